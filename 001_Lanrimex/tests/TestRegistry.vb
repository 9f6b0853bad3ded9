<Assembly: CollectionBehavior(DisableTestParallelization:=True)>   ' the modules' state is shared

Friend Module TestRegistry
    ' The run settings (Lanrimex.Tests.vbproj) point HOME and MONO_REGISTRY_PATH at a temporary
    ' folder; it is emptied once, before the first test, so every run starts without settings.
    Private ReadOnly bEmptied As Boolean = EmptyRegistryFolder()

    Private Function EmptyRegistryFolder() As Boolean
        Dim sHome As String = Environment.GetEnvironmentVariable("HOME")
        Assert.EndsWith("lanrimex-tests", sHome)
        If IO.Directory.Exists(sHome) Then IO.Directory.Delete(sHome, True)
        Return True
    End Function

    ' 教科を設定して、その教科の設定を読む（clsBoot.main と同じ）
    Public Sub StartSubject()
        If bEmptied Then setSubjectCode()
    End Sub
End Module
