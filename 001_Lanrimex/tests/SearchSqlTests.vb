Public Class SearchSqlTests
    ' 検索する年度を決める（他は外す）
    Private Sub SearchYears(ParamArray nYears() As Integer)
        StartSubject()
        For i As Integer = 0 To 19
            LanrimexUserSettings.Instance.support(i) = nYears.Contains(2000 + i)
        Next
    End Sub

    ' 条件を足すたびに、検索対象の年度から始まる Where 条件と、それを使った SQL 文になる
    <Fact>
    Public Sub ConditionsBecomeTheSearchSql()
        SearchYears(2018, 2019)
        InitSQL()
        MakeJokenKousyu(1)
        MakeJokenHensyuAriNashi(True)
        Assert.Equal("MainIndex.NendoCode IN (2018,2019) AND UnivIndex.KousyuCode = 1 AND MainIndex.DocExistCode = True", pb_sSQLstringWhere)
        Assert.Equal("SELECT " & pb_sSQLstringField & " FROM 検索結果表示用クエリ WHERE " & pb_sSQLstringWhere &
                     " ORDER BY MainIndex.FileID, MainIndex.DaimonID", pb_sSQLstring)
    End Sub

    ' 全年度が対象なら年度で絞らない
    <Fact>
    Public Sub EveryYearSearchedNeedsNoYearCondition()
        SearchYears(Enumerable.Range(2000, 20).ToArray)
        InitSQL()
        Assert.Equal("MainIndex.FileID <> 0", pb_sSQLstringWhere)
    End Sub

    ' 検索結果の列は、ユーザーが並べた順（columnsOrderResult）で選ばれる
    <Fact>
    Public Sub ResultColumnsFollowTheSavedOrder()
        StartSubject()
        LanrimexUserSettings.Instance.columnsOrderResult = "3L0"
        Dim sFields As String = RemakeSQL()
        Assert.True(sFields.IndexOf("AS チェック") < sFields.IndexOf("AS 年度"))
        Assert.True(sFields.IndexOf("AS 年度") < sFields.IndexOf("AS 問題コード"))
        Assert.True(sFields.IndexOf("AS 問題コード") < sFields.IndexOf("新着"))
        Assert.DoesNotContain("AS 大学", sFields)
        Assert.EndsWith("AS 非_検索条件", sFields)
        LanrimexUserSettings.Instance.columnsOrderResult = "0123456789ABCDEFGHIJKL"
    End Sub

    ' 自由語句と除外語句の ' と LIKE の記号はそのままでは SQL に入らない。本文の語句はスペースで分けて全部を含むもの
    <Fact>
    Public Sub FreeWordsAreEscapedAndSplit()
        SearchYears(2019)
        pb_sSQLstringWhere = ""
        MakeJokenWord(1, "a'b%c")
        Assert.Equal("(   MainIndex.MainMemo LIKE '%a’b[%]c%' OR MainIndex.ExtraMemo LIKE '%a’b[%]c%' OR MainIndex.SourceText LIKE '%a’b[%]c%')", pb_sSQLstringWhere)
        pb_sSQLstringWhere = ""
        MakeJokenWord(3, "力 速度")
        Assert.Equal("(MainIndex.ExamText LIKE '%力%' AND MainIndex.ExamText LIKE '%速度%')", pb_sSQLstringWhere)
        pb_sSQLstringWhere = ""
        MakeJokenWord(3, """a b""", Nothing, Nothing, "c'd")
        Assert.Equal("(MainIndex.ExamText LIKE '%a b%') AND NOT (MainIndex.ExamText LIKE '%c’d%')", pb_sSQLstringWhere)
    End Sub

    ' 分類を複数選ぶと OR でまとめ、NOT はまとめた全体にかかる。大分類（下３桁が 000）は先頭１桁で比べる
    <Fact>
    Public Sub SeveralCategoriesAreGroupedUnderOneNot()
        SearchYears(2019)
        pb_sSQLstringWhere = ""
        MakeJokenBunrui({"1000", "2310"}, 1, True)
        Assert.StartsWith(" NOT((  (NOT ISNULL(MainIndex.Bunrui1))AND LEFT(MainIndex.Bunrui1,1)=1 OR", pb_sSQLstringWhere)
        Assert.Contains(")OR(  (NOT ISNULL(MainIndex.Bunrui1))AND MainIndex.Bunrui1=2310 OR", pb_sSQLstringWhere)
        Assert.EndsWith("AND MainIndex.Bunrui8=2310))", pb_sSQLstringWhere)
    End Sub
End Class
