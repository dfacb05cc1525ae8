/*
 * Stand-in for the four activation-context functions of Windows' KERNEL32.dll that
 * SimConnect_ActivationContextHelper (src/SimConnect_Ops.vb) calls. Windows can't be had here, so
 * the build compiles this into libkernel32.so beside SolriZa.dll, and SolriZa.dll.config maps
 * KERNEL32.dll onto it for Mono. A context is given for a manifest file that exists. As on
 * Windows, a handle and a cookie are pointer-sized: each is the address of its slot below.
 */
#include <errno.h>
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
#define SLOTS 4096

static char contexts[SLOTS], activations[SLOTS];
static uintptr_t last_handle, last_cookie;

static int given(uintptr_t value, const char *slots, uintptr_t last)
{
    return value > (uintptr_t)slots && value <= (uintptr_t)slots + last;
}

void *CreateActCtx(const ACTCTX *contextData)
{
    if (contextData->lpSource == NULL || last_handle + 1 >= SLOTS) {
        errno = EINVAL;
        return INVALID_HANDLE_VALUE;
    }
    if (access(contextData->lpSource, F_OK) != 0)
        return INVALID_HANDLE_VALUE; /* errno tells why */
    return contexts + ++last_handle;
}

int32_t ActivateActCtx(void *hActCtx, uintptr_t *lpCookie)
{
    if (!given((uintptr_t)hActCtx, contexts, last_handle) || last_cookie + 1 >= SLOTS)
        return 0;
    *lpCookie = (uintptr_t)(activations + ++last_cookie);
    return 1;
}

int32_t DeactivateActCtx(uint32_t dwFlags, uintptr_t ulCookie)
{
    return given(ulCookie, activations, last_cookie);
}

int32_t ReleaseActCtx(void *hActCtx)
{
    return given((uintptr_t)hActCtx, contexts, last_handle);
}
