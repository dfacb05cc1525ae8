Imports System.IO
Imports SolriZa
Imports Xunit

Public Class ActivationContextTests

    <Fact>
    Public Sub ContextFromAManifestIsCreatedActivatedDeactivatedAndReleased()
        Dim manifest As String = Path.GetTempFileName()
        ' This is the smallest manifest the test relies on: an empty assembly element in the
        ' asm.v1 namespace, enough for a context to be created from it.
        File.WriteAllText(manifest, "<assembly xmlns=""urn:schemas-microsoft-com:asm.v1"" manifestVersion=""1.0""/>")
        Dim helper As New SimConnect_ActivationContextHelper()
        Dim dwError As UInteger
        Try
            Assert.True(helper.CreateContext(manifest, Path.GetDirectoryName(manifest), dwError))
            Dim cookie As IntPtr = helper.ActivateContext(dwError)
            Assert.NotEqual(IntPtr.Zero, cookie)
            ' Deactivation takes the cookie that activation returned and comes before the release,
            ' which is the order the helper is used in here.
            Assert.True(helper.DeactivateContext(cookie, dwError))
            Assert.True(helper.ReleaseContext(dwError))
        Finally
            File.Delete(manifest)
        End Try
    End Sub

    <Fact>
    Public Sub ContextWithoutAManifestFileFailsAndGivesNoCookie()
        Dim helper As New SimConnect_ActivationContextHelper()
        Dim dwError As UInteger
        Assert.False(helper.CreateContext(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()), Path.GetTempPath(), dwError))
        Assert.NotEqual(0UI, dwError)
        ' After a failed create there is no context, so activation gives a zero cookie and
        ' deactivating with that cookie fails.
        Dim cookie As IntPtr = helper.ActivateContext(dwError)
        Assert.Equal(IntPtr.Zero, cookie)
        Assert.False(helper.DeactivateContext(cookie, dwError))
    End Sub

End Class
