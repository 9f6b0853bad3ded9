Public Class SettingsTests
    ' 保存した設定を読み直すと同じ値になる。SetRegValue で１つだけ保存した値も同じ名前で読まれる
    <Fact>
    Public Sub SavedSettingsAreReadBack()
        StartSubject()
        With LanrimexUserSettings.Instance
            .initDocApp = "Ichitaro" : .support(5) = True : .updateMode = 2 : .columnsOrderResult = "L0123456789ABCDEFGHIJK"
            pb_sProxyURL = "proxy.lan"
            Assert.True(SaveLanrimexUserSetting())
            .initDocApp = "" : .support(5) = False : .updateMode = 0 : .columnsOrderResult = "" : pb_sProxyURL = ""
            .showDialogTrayClear = False
            SetRegValue("ShowDialogTrayClear", .showDialogTrayClear.ToString)
            .columnsOrderWel = "K0123456789ABCDEFGHIJL"
            RecordColumnsOrderWel()
            .showDialogTrayClear = True : .columnsOrderWel = ""

            ReadLanrimexSetting()
            Assert.Equal("Ichitaro", .initDocApp)
            Assert.True(.support(5))
            Assert.Equal(2, .updateMode)
            Assert.Equal("L0123456789ABCDEFGHIJK", .columnsOrderResult)
            Assert.Equal("proxy.lan", pb_sProxyURL)
            Assert.False(.showDialogTrayClear)
            Assert.Equal("K0123456789ABCDEFGHIJL", .columnsOrderWel)
        End With
    End Sub

    ' 検索対象の年度でデータフォルダがないものは、起動時の確認で「参照できない」になる。
    ' ただしインストール元のドライブ（ディスク）から読む今年度は、起動時に DataRefWindow がディスクを求める
    <Fact>
    Public Sub SearchedYearWithoutItsDataFolderIsReported()
        StartSubject()
        LanrimexUserSettings.Instance.support(5) = True
        LanrimexUserSettings.Instance.support(6) = True
        SetRegValue("Select18", "True") : SetRegValue("Select19", "True")
        SetRegValueUAC(True, True, "", "", "")
        SetRegValueUAC(False, True, "", "DataDir05", IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N")))
        SetRegValueUAC(False, True, "", "DataDir06", IO.Path.GetTempPath())
        SetRegValueUAC(False, True, "", "SourceDir", "Q:\")
        SetRegValueUAC(False, True, "", "DataDir18", "Q:\TestDoc_P")
        SetRegValueUAC(False, True, "", "DataDir19", "Q:\TestDoc_P")
        Assert.True(SetRegValueUAC(False, True, "", "", ""))

        ReadLanrimexSetting()
        Assert.True(pb_bDataRefNone(5))
        Assert.False(pb_bDataRefNone(6))
        Assert.True(pb_bDataRefNone(18))
        Assert.False(pb_bDataRefNone(19))
    End Sub
End Class
