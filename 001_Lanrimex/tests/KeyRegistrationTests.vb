Public Class KeyRegistrationTests
    ' UsrRegistWindow.CheckKey compares Generate(serial) with the typed "k1-k2-k3-k4"; a key
    ' recorded as the window records a good one (WriteRegistInfo) must still not count as registered.
    <Fact>
    Public Sub EveryKeyIsRefused()
        StartSubject()
        LanrimexCommonSettings.Instance.serialKey = "1234-5678-9012-3456"
        WriteRegistInfo("ABCD-EFGH-IJKL-MNOP")
        ReadLanrimexSetting()
        Assert.Equal("ABCD-EFGH-IJKL-MNOP", LanrimexCommonSettings.Instance.regKey)
        Assert.False(IsUserRegistDone())

        ' an empty recorded key equals Generate's empty answer, and must not pass either
        WriteRegistInfo("")
        Assert.False(IsUserRegistDone())
    End Sub
End Class
