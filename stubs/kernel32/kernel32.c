/*
 * Stand-in for the four activation-context functions of Windows' KERNEL32.dll that
 * SimConnect_ActivationContextHelper (src/SimConnect_Ops.vb) calls. Windows can't be had here, so
 * the build compiles this into libkernel32.so beside SolriZa.dll, and SolriZa.dll.config maps
 * KERNEL32.dll onto it for Mono. A context is given for a manifest file that exists.
 */
#include <stdint.h>
#include <unistd.h>

/* The ACTCTX structure as SimConnect_ActivationContextHelper passes it. */
typedef struct {
    int32_t cbSize;
    uint32_t dwFlags;
    const char *lpSource;
    uint16_t wProcessorArchitecture;
    uint16_t wLangId;
    const char *lpAssemblyDirectory;
    const char *lpResourceName;
    const char *lpApplicationName;
} ACTCTX;

#define INVALID_HANDLE_VALUE ((void *)(intptr_t)-1)

static intptr_t last_handle;
static uint32_t last_cookie;

static int given(void *hActCtx)
{
    return (intptr_t)hActCtx > 0 && (intptr_t)hActCtx <= last_handle;
}

void *CreateActCtx(const ACTCTX *contextData)
{
    if (contextData->lpSource == NULL || access(contextData->lpSource, F_OK) != 0)
        return INVALID_HANDLE_VALUE;
    return (void *)++last_handle;
}

int32_t ActivateActCtx(void *hActCtx, uint32_t *lpCookie)
{
    if (!given(hActCtx))
        return 0;
    *lpCookie = ++last_cookie;
    return 1;
}

int32_t DeactivateActCtx(uint32_t dwFlags, uint32_t lpCookie)
{
    return lpCookie > 0 && lpCookie <= last_cookie;
}

int32_t ReleaseActCtx(void *hActCtx)
{
    return given(hActCtx);
}
