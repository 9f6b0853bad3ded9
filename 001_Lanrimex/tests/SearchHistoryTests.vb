Public Class SearchHistoryTests
    ' 検索ツリーの各段の SQL は履歴に残り、該当なしの取消しで前の段の条件に戻る
    <Fact>
    Public Sub RollbackReturnsToTheEarlierConditions()
        StartSubject()
        For i As Integer = 0 To 19
            LanrimexUserSettings.Instance.support(i) = (i = 19)
        Next
        ' 起動時（MainWindow_Loaded）：全レコードの SQL が履歴の 0 段目
        InitSQL()
        pb_nSearchTreeIndex = -1
        AddSQLhistory()
        pb_nSearchTreeIndex = 0
        ' 1段目：校種で絞り込んで該当あり
        MakeJokenKousyu(2)
        pb_nSearchTreeIndex += 1
        Dim sStep1 As String = pb_sSQLstring
        ' 2段目：該当なしなので取り消す
        MakeJokenNanido({1, 3}, True)
        Assert.EndsWith("MainIndex.NanidoCode NOT IN(1,3)", pb_sSQLstringWhere)
        RollbackSQLHistory()
        Assert.Equal(sStep1, pb_sSQLstring)
        Assert.Equal("MainIndex.NendoCode IN (2019) AND UnivIndex.KousyuCode = 2", pb_sSQLstringWhere.Trim)
    End Sub
End Class
