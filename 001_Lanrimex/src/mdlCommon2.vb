Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Data.OleDb
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

''' <summary>
''' Holds the search-SQL builders, the result-column name constants, small database lookups and the
''' master-to-user database transfer. The search pieces share module-level strings declared
''' elsewhere: pb_sSQLstringField, pb_sSQLstringFrom, pb_sSQLstringWhere and pb_sSQLstringOrder are
''' joined by MakeBaseSQL into pb_sSQLstring, which AddSQLhistory stores in pb_sSQLHistory. InitSQL
''' resets all four parts. Each MakeJoken method then appends one AND-joined clause and rebuilds the
''' statement. RollbackSQLHistory restores only the WHERE part from a stored statement.
''' </summary>
Module mdlCommon2
    ' ================
    '  定数ヘッダー定義
    ' ----------------
    Public Const ITEM_MAPPING_0 = "新着"
    Public Const ITEM_MAPPING_1 = "編集"
    Public Const ITEM_MAPPING_2 = "解答"
    Public Const ITEM_MAPPING_3 = "年度"
    Public Const ITEM_MAPPING_4 = "校種"
    Public Const ITEM_MAPPING_5 = "県名"
    Public Const ITEM_MAPPING_6 = "大学"
    Public Const ITEM_MAPPING_7 = "学部学科"
    Public Const ITEM_MAPPING_8 = "日程"
    Public Const ITEM_MAPPING_9 = "大問"
    Public Const ITEM_MAPPING_A = "分類１"
    Public Const ITEM_MAPPING_B = "分類２"
    Public Const ITEM_MAPPING_C = "分類３"
    Public Const ITEM_MAPPING_D = "分類４"
    Public Const ITEM_MAPPING_E = "分類５"
    Public Const ITEM_MAPPING_F = "分類６"
    Public Const ITEM_MAPPING_G = "分類７"
    Public Const ITEM_MAPPING_H = "分類８"
    Public Const ITEM_MAPPING_I = "難易度"
    Public Const ITEM_MAPPING_J = "解答方式"
    Public Const ITEM_MAPPING_K = "メモ"
    Public Const ITEM_MAPPING_L = "問題ｺｰﾄﾞ"
    ''' <summary>
    ''' The S constants name the columns that RemakeSQL and InitSQL always emit, whatever the user's
    ''' order: the check flag first and the four 非_ columns last.
    ''' </summary>
    Public Const ITEM_MAPPING_S0 = "ﾁｪｯｸ"
    Public Const ITEM_MAPPING_S1 = "非_CommonNo"
    Public Const ITEM_MAPPING_S2 = "非_NyushiInfo"
    Public Const ITEM_MAPPING_S3 = "非_FileID"
    Public Const ITEM_MAPPING_S4 = "非_検索条件"

    ''' <summary>
    ''' Each binding text is identical to an AS alias written by RemakeSQL and InitSQL, or for 新着 to
    ''' the bare column name. These are the names under which the columns come back in the query
    ''' result. Renaming an alias in the SELECT text leaves the matching constant here out of step
    ''' unless both change.
    ''' </summary>
    Public Const ITEM_BINDING_0 = "新着"
    Public Const ITEM_BINDING_1 = "編集"
    Public Const ITEM_BINDING_2 = "解答"
    Public Const ITEM_BINDING_3 = "年度"
    Public Const ITEM_BINDING_4 = "校種"
    Public Const ITEM_BINDING_5 = "県名"
    Public Const ITEM_BINDING_6 = "大学"
    Public Const ITEM_BINDING_7 = "学部学科"
    Public Const ITEM_BINDING_8 = "日程"
    Public Const ITEM_BINDING_9 = "大問"
    Public Const ITEM_BINDING_A = "分類１"
    Public Const ITEM_BINDING_B = "分類２"
    Public Const ITEM_BINDING_C = "分類３"
    Public Const ITEM_BINDING_D = "分類４"
    Public Const ITEM_BINDING_E = "分類５"
    Public Const ITEM_BINDING_F = "分類６"
    Public Const ITEM_BINDING_G = "分類７"
    Public Const ITEM_BINDING_H = "分類８"
    Public Const ITEM_BINDING_I = "難易度"
    Public Const ITEM_BINDING_J = "解答方式"
    Public Const ITEM_BINDING_K = "メモ"
    ''' <summary>
    ''' Full-width 問題コード here, against half-width 問題ｺｰﾄﾞ in ITEM_MAPPING_L; only this form matches
    ''' the alias written into the SELECT.
    ''' </summary>
    Public Const ITEM_BINDING_L = "問題コード"
    Public Const ITEM_BINDING_S0 = "チェック"
    Public Const ITEM_BINDING_S1 = "非_CommonNo"
    Public Const ITEM_BINDING_S2 = "非_NyushiInfo"
    Public Const ITEM_BINDING_S3 = "非_FileID"
    Public Const ITEM_BINDING_S4 = "非_検索条件"

    ' ==============================================
    '	$Function 	: RemakeSQL
    '	$Description: 検索結果リストの表示項目によるSelect文を再編する
    '	$Return 	: 再編したSelect文の表示項目
    ' ----------------------------------------------
    Public Function RemakeSQL() As String
        ' Builds the field list one character at a time from columnsOrderResult, so the order of
        ' the string is the column order. For example, "03L" gives the check column, 新着, the 年度
        ' column and the 問題コード column, followed by the four hidden columns. Characters outside 0–9
        ' and A–L match no Case and add nothing. A repeated character adds the same column twice.
        ' An empty string leaves only the check and hidden columns. On an error the message box
        ' appears and the function returns whatever text it had built by then.
        On Error GoTo Err_mdlCommon2_RemakeSQL

        ' Selectフィールド文字列を再編する
        RemakeSQL = ""
        ' The check column is the constant false under the alias チェック, so every row starts
        ' unchecked. It always comes first and always ends with a comma, because at least the
        ' hidden columns follow.
        RemakeSQL = RemakeSQL & " false                    AS チェック,"                           ' レコード選択フラグ(Check)
        ' The loop runs from 0 to Length − 1, so an empty order string runs no iterations.
        For nCol = 0 To LanrimexUserSettings.Instance.columnsOrderResult.Length - 1
            Dim ch = LanrimexUserSettings.Instance.columnsOrderResult.Substring(nCol, 1)
            Select Case ch
                Case "0"
                    ' 新着 has no table prefix and no alias, so it resolves only if the FROM source
                    ' exposes a column by exactly that name. InitSQL sets that source to
                    ' 検索結果表示用クエリ.
                    RemakeSQL = RemakeSQL & "                             新着,"                      ' 新着
                Case "1"
                    ' Two different aliases, ExistIndex and ExistIndex_1, feed the edit and answer
                    ' columns, so the FROM source has to provide both under these names.
                    RemakeSQL = RemakeSQL & " ExistIndex.ExistName     AS 編集,"                      ' 編集:問題・解答の有り無しを表示
                Case "2"
                    RemakeSQL = RemakeSQL & " ExistIndex_1.ExistName   AS 解答,"                      ' 解答:問題・解答の有り無しを表示
                Case "3"
                    ' 年度 shows MainIndex.NendoCode. MakeJokenNendo, by contrast, filters on
                    ' characters of FileID rather than on this column.
                    RemakeSQL = RemakeSQL & " MainIndex.NendoCode      AS 年度,"                      ' 年度:学校単位
                Case "4"
                    RemakeSQL = RemakeSQL & " KousyuIndex.KousyuName   AS 校種,"                      ' 校種
                Case "5"
                    RemakeSQL = RemakeSQL & " PrefIndex.PrefName       AS 県名,"                      ' 県名
                Case "6"
                    RemakeSQL = RemakeSQL & " UnivIndex.UnivName       AS 大学,"                      ' 大学名
                Case "7"
                    ' 学部学科 and 日程 come from the FileIndex text fields that MakeJokenHoushiki and
                    ' MakeJokenTerm search.
                    RemakeSQL = RemakeSQL & " FileIndex.GakubuInfo     AS 学部学科,"                  ' 学部学科
                Case "8"
                    RemakeSQL = RemakeSQL & " FileIndex.NitteiInfo     AS 日程,"                      ' 日程
                Case "9"
                    RemakeSQL = RemakeSQL & " MainIndex.DaimonID       AS 大問,"                      ' 大問
                Case "A"
                    ' The eight classification columns come from the aliases BunruiIndex through
                    ' BunruiIndex_7, paired in order with 分類１ through 分類８. MakeJokenWord case 4
                    ' searches the same eight aliases.
                    RemakeSQL = RemakeSQL & " BunruiIndex.bunruiName   AS 分類１,"                    ' 分類１
                Case "B"
                    RemakeSQL = RemakeSQL & " BunruiIndex_1.bunruiName AS 分類２,"                    ' 分類２
                Case "C"
                    RemakeSQL = RemakeSQL & " BunruiIndex_2.bunruiName AS 分類３,"                    ' 分類３
                Case "D"
                    RemakeSQL = RemakeSQL & " BunruiIndex_3.bunruiName AS 分類４,"                    ' 分類４
                Case "E"
                    RemakeSQL = RemakeSQL & " BunruiIndex_4.bunruiName AS 分類５,"                    ' 分類５
                Case "F"
                    RemakeSQL = RemakeSQL & " BunruiIndex_5.bunruiName AS 分類６,"                    ' 分類６
                Case "G"
                    RemakeSQL = RemakeSQL & " BunruiIndex_6.bunruiName AS 分類７,"                    ' 分類７
                Case "H"
                    RemakeSQL = RemakeSQL & " BunruiIndex_7.bunruiName AS 分類８,"                    ' 分類８
                Case "I"
                    ' 難易度 and 解答方式 display names from NanidoIndex and KaihouIndex, while
                    ' MakeJokenNanido and MakeJokenKaitou filter on the codes stored in MainIndex.
                    RemakeSQL = RemakeSQL & " NanidoIndex.NanidoName   AS 難易度,"                    ' 難易度
                Case "J"
                    RemakeSQL = RemakeSQL & " KaihouIndex.KaihouName   AS 解答方式,"                  ' 解答方式
                Case "K"
                    RemakeSQL = RemakeSQL & " MainIndex.MainMemo       AS メモ,"                      ' メモ
                Case "L"
                    RemakeSQL = RemakeSQL & " MainIndex.DaimonNo       AS 問題コード,"                ' 問題コード
            End Select
        Next
        ' The four hidden 非_ columns are appended after the user's columns regardless of the order
        ' string, so code that reads them by alias always finds them.
        RemakeSQL = RemakeSQL & " MainIndex.CommonNo       AS 非_CommonNo,"                                     ' 非表示：問題テキストの共通番号
        RemakeSQL = RemakeSQL & " FileIndex.NyushiInfo     AS 非_NyushiInfo,"                                   ' 非表示：入試情報
        RemakeSQL = RemakeSQL & " MainIndex.FileID         AS 非_FileID,"                                       ' 非表示：FileID
        ' The last item is an empty text literal with no trailing comma. Because it always closes
        ' the list, every earlier fragment can end with a comma without leaving a stray separator
        ' before FROM.
        RemakeSQL = RemakeSQL & " ''                       AS 非_検索条件"                                      ' 検索条件表示用の空フィールド
        Exit Function

Err_mdlCommon2_RemakeSQL:
        ' エラー発生
        MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
    End Function

    ' ==============================================
    '	$Function 	: InitSQL
    '	$Description: 検索に係わるSQLを無条件で初期化する
    '				: 検索条件を指定する前の無条件のデータを表示する為の初期化
    '	$Return 	:
    ' ----------------------------------------------
    Public Sub InitSQL()
        Dim nNum As Integer
        Dim sStr As String

        On Error GoTo Err_mdlCommon2_InitSQL

        ' Turns the one-letter subject code into a 1-based position and pads it to two digits. "E"
        ' gives 5 and "05"; "M" gives 13, and Right("013", 2) keeps "13".
        nNum = Asc(MY_SUBJECT_CODE) - Asc("A") + 1
        sStr = Right("0" & nNum, 2)

        ' 検索条件履歴を初期化する
        pb_nSQLHistoryCount = -1

        ' Selectフィールド文字列を初期化する
        pb_sSQLstringField = ""
        ' Resets the field list to every selectable column, in the order RemakeSQL would produce
        ' for "0123456789ABCDEFGHIJKL", followed by the same hidden columns. The first display
        ' therefore shows all columns whatever order the user has saved.
        pb_sSQLstringField = pb_sSQLstringField & " false                    AS チェック,"        ' レコード選択フラグ(Check)
        pb_sSQLstringField = pb_sSQLstringField & "                             新着,"            ' 新着
        pb_sSQLstringField = pb_sSQLstringField & " ExistIndex.ExistName     AS 編集,"            ' 編集:問題・解答の有り無しを表示
        pb_sSQLstringField = pb_sSQLstringField & " ExistIndex_1.ExistName   AS 解答,"            ' 解答:問題・解答の有り無しを表示
        pb_sSQLstringField = pb_sSQLstringField & " MainIndex.NendoCode      AS 年度,"            ' 年度:学校単位
        pb_sSQLstringField = pb_sSQLstringField & " KousyuIndex.KousyuName   AS 校種,"            ' 校種
        pb_sSQLstringField = pb_sSQLstringField & " PrefIndex.PrefName       AS 県名,"            ' 県名
        pb_sSQLstringField = pb_sSQLstringField & " UnivIndex.UnivName       AS 大学,"            ' 大学名
        pb_sSQLstringField = pb_sSQLstringField & " FileIndex.GakubuInfo     AS 学部学科,"        ' 学部学科
        pb_sSQLstringField = pb_sSQLstringField & " FileIndex.NitteiInfo     AS 日程,"            ' 日程
        pb_sSQLstringField = pb_sSQLstringField & " MainIndex.DaimonID       AS 大問,"            ' 大問
        pb_sSQLstringField = pb_sSQLstringField & " BunruiIndex.bunruiName   AS 分類１,"            ' 分類１
        pb_sSQLstringField = pb_sSQLstringField & " BunruiIndex_1.bunruiName AS 分類２,"            ' 分類２
        pb_sSQLstringField = pb_sSQLstringField & " BunruiIndex_2.bunruiName AS 分類３,"            ' 分類３
        pb_sSQLstringField = pb_sSQLstringField & " BunruiIndex_3.bunruiName AS 分類４,"            ' 分類４
        pb_sSQLstringField = pb_sSQLstringField & " BunruiIndex_4.bunruiName AS 分類５,"            ' 分類５
        pb_sSQLstringField = pb_sSQLstringField & " BunruiIndex_5.bunruiName AS 分類６,"            ' 分類６
        pb_sSQLstringField = pb_sSQLstringField & " BunruiIndex_6.bunruiName AS 分類７,"            ' 分類７
        pb_sSQLstringField = pb_sSQLstringField & " BunruiIndex_7.bunruiName AS 分類８,"            ' 分類８
        pb_sSQLstringField = pb_sSQLstringField & " NanidoIndex.NanidoName   AS 難易度,"            ' 難易度
        pb_sSQLstringField = pb_sSQLstringField & " KaihouIndex.KaihouName   AS 解答方式,"          ' 解答方式
        pb_sSQLstringField = pb_sSQLstringField & " MainIndex.MainMemo       AS メモ,"            ' メモ
        pb_sSQLstringField = pb_sSQLstringField & " MainIndex.DaimonNo       AS 問題コード,"      ' 問題コード
        pb_sSQLstringField = pb_sSQLstringField & " MainIndex.CommonNo       AS 非_CommonNo,"           ' 非表示：問題テキストの共通番号
        pb_sSQLstringField = pb_sSQLstringField & " FileIndex.NyushiInfo     AS 非_NyushiInfo,"         ' 非表示：入試情報
        pb_sSQLstringField = pb_sSQLstringField & " MainIndex.FileID         AS 非_FileID,"             ' 非表示：FileID
        pb_sSQLstringField = pb_sSQLstringField & " ''                       AS 非_検索条件"            ' 検索条件表示用の空フィールド

        ' Fromテーブル文字列を初期化する
        pb_sSQLstringFrom = "検索結果表示用クエリ"

        ' Where条件文字列を初期化する
        Dim bFirst As Boolean
        Dim nSupportCount As Integer
        nSupportCount = 0
        ' nSupportCount stays 0, so this tests whether any entry of support is False. If one is,
        ' the WHERE clause lists the supported years, reading each True index nSup as the year
        ' 2000 + nSup. For example, support True, False, True gives "MainIndex.NendoCode IN
        ' (2000,2002)". If every entry is True, the broader FileID test below is used instead.
        If nSupportCount < LanrimexUserSettings.Instance.support.Where(Function(b) b = False).Count() Then
            bFirst = False
            ' bFirst records whether a year has been written yet, so commas go only between years
            ' and never before the first one.
            pb_sSQLstringWhere = "MainIndex.NendoCode IN ("
            For nSup = LBound(LanrimexUserSettings.Instance.support) To UBound(LanrimexUserSettings.Instance.support)
                If LanrimexUserSettings.Instance.support(nSup) = True Then
                    pb_sSQLstringWhere = pb_sSQLstringWhere & IIf(bFirst = True, ",", "") & (2000 + nSup).ToString
                    bFirst = True
                End If
            Next
            ' When no entry was True the list would be empty, so "0" is written instead, giving
            ' "IN (0)" and keeping the statement syntactically valid.
            pb_sSQLstringWhere = pb_sSQLstringWhere & IIf(bFirst = True, "", "0") & ")"
        Else
            ' With every year supported, the clause only excludes FileID 0. It still leaves
            ' pb_sSQLstringWhere non-empty, so later MakeJoken calls always join with " AND ".
            pb_sSQLstringWhere = "MainIndex.FileID <> 0"
        End If

        ' Orderフィールド文字列を初期化する
        pb_sSQLstringOrder = "MainIndex.FileID, MainIndex.DaimonID"

        ' 初期化した条件でメインSQL文を作成する
        MakeBaseSQL()
        Exit Sub

Err_mdlCommon2_InitSQL:
        ' エラー発生
        MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub

    ' ==============================================
    '	$Function 	: MakeJokenNendo
    '	$Description: 検索テキストボックスに 年度 情報を設定し、SQL文の条件部分を完成させる
    ' ----------------------------------------------
    Public Sub MakeJokenNendo(ByVal nYear As Integer)

        ' Like the other MakeJoken methods, this appends one clause to pb_sSQLstringWhere, joined
        ' by " AND " unless the string is empty. It then calls MakeBaseSQL so the new statement is
        ' built and stored in the history. Conditions therefore pile up across calls until InitSQL
        ' resets them or RollbackSQLHistory restores an earlier WHERE.
        On Error GoTo Err_mdlCommon2_MakeJokenNendo

        Dim nCode As Integer
        ' The year is encoded as 2030 minus the year and compared with characters 5 and 6 of
        ' FileID. For example, nYear 2015 gives 15 and the clause
        ' "RIGHT(LEFT(MainIndex.FileID,6),2) = 15".
        nCode = (2030 - nYear)

        ' 年度 条件を追加する
        pb_sSQLstringWhere = pb_sSQLstringWhere & IIf(pb_sSQLstringWhere <> "", " AND ", "") & "RIGHT(LEFT(MainIndex.FileID,6),2) = " & nCode.ToString

        ' 完成した条件でメインSQL文を作成する
        MakeBaseSQL()
        Exit Sub

Err_mdlCommon2_MakeJokenNendo:
        ' エラー発生
        MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub

    ' ==============================================
    '	$Function 	: MakeJokenKousyu
    '	$Description: 検索テキストボックスに 校種 情報を設定し、SQL文の条件部分を完成させる
    ' ----------------------------------------------
    Public Sub MakeJokenKousyu(ByVal nKousyuCode As Integer)
        ' The code is written as a bare integer, so KousyuCode is compared numerically; 2 gives
        ' "UnivIndex.KousyuCode = 2".
        On Error GoTo Err_mdlCommon2_MakeJokenKousyu

        ' 校種 条件を追加する
        pb_sSQLstringWhere = pb_sSQLstringWhere & IIf(pb_sSQLstringWhere <> "", " AND ", "") & "UnivIndex.KousyuCode = " & nKousyuCode.ToString

        ' 完成した条件でメインSQL文を作成する
        MakeBaseSQL()
        Exit Sub

Err_mdlCommon2_MakeJokenKousyu:
        ' エラー発生
        MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub

    ' ==============================================
    '	$Function 	: MakeJokenHensyuAriNashi
    '	$Description: 検索テキストボックスに 編集 情報を設定し、SQL文の条件部分を完成させる
    ' ----------------------------------------------
    Public Sub MakeJokenHensyuAriNashi(ByVal bYesNo As Boolean)
        ' Boolean.ToString yields "True" or "False", which Jet SQL reads as boolean literals, so
        ' True produces "MainIndex.DocExistCode = True".
        On Error GoTo Err_mdlCommon2_MakeJokenHensyuAriNashi

        ' 編集 条件を追加する
        pb_sSQLstringWhere = pb_sSQLstringWhere & IIf(pb_sSQLstringWhere <> "", " AND ", "") & "MainIndex.DocExistCode = " & bYesNo.ToString

        ' 完成した条件でメインSQL文を作成する
        MakeBaseSQL()
        Exit Sub

Err_mdlCommon2_MakeJokenHensyuAriNashi:
        ' エラー発生
        MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub

    ' ==============================================
    '	$Function 	: MakeJokenKaitouAriNashi
    '	$Description: 検索テキストボックスに 解答 情報を設定し、SQL文の条件部分を完成させる
    ' ----------------------------------------------
    Public Sub MakeJokenKaitouAriNashi(ByVal bYesNo As Boolean)
        ' Same form as the edit test but on AnsExistCode; False gives "MainIndex.AnsExistCode =
        ' False".
        On Error GoTo Err_mdlCommon2_MakeJokenKaitouAriNashi

        ' 解答 条件を追加する
        pb_sSQLstringWhere = pb_sSQLstringWhere & IIf(pb_sSQLstringWhere <> "", " AND ", "") & "MainIndex.AnsExistCode = " & bYesNo.ToString

        ' 完成した条件でメインSQL文を作成する
        MakeBaseSQL()
        Exit Sub

Err_mdlCommon2_MakeJokenKaitouAriNashi:
        ' エラー発生
        MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub

    ' ==============================================
    '	$Function 	: MakeJokenMemoAriNashi
    '	$Description: 検索テキストボックスに メモ（問題存在データ:パブリック) 情報を設定し、SQL文の条件部分を完成させる
    ' ----------------------------------------------
    Public Sub MakeJokenMemoAriNashi(ByVal bYesNo As Boolean)

        On Error GoTo Err_mdlCommon2_MakeJokenMemoAriNashi

        ' AND 条件を追加する
        If pb_sSQLstringWhere <> "" Then
            ' The joiner is written before the clause, and only when earlier conditions exist, so
            ' a first condition starts the string without a leading AND.
            pb_sSQLstringWhere = pb_sSQLstringWhere & " AND "
        End If

        ' MainMemoフィールドで、値が存在するか、値が存在しないかの条件を設定する
        If bYesNo Then
            ' A memo counts as present when its trimmed text is non-empty, so a memo of spaces
            ' alone counts as absent.
            pb_sSQLstringWhere = pb_sSQLstringWhere & "TRIM(MainIndex.MainMemo)<>''"
        Else
            ' The absent test is wrapped in parentheses so its OR cannot combine with the
            ' surrounding AND conditions. ISNULL is needed because TRIM of a Null memo is Null,
            ' which fails the ='' comparison.
            pb_sSQLstringWhere = pb_sSQLstringWhere & "(TRIM(MainIndex.MainMemo)='' OR ISNULL(MainIndex.MainMemo))"
        End If

        ' 完成した条件でメインSQL文を作成する
        MakeBaseSQL()
        Exit Sub

Err_mdlCommon2_MakeJokenMemoAriNashi:
        ' エラー発生
        MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub

    ' ==============================================
    '	$Function 	: MakeJokenNanido
    '	$Description: 検索テキストボックスに 難易度 情報を設定し、SQL文の条件部分を完成させる
    ' ----------------------------------------------
    Public Sub MakeJokenNanido(ByRef nNanidoCode() As Integer, ByVal bNOT As Boolean)
        On Error GoTo Err_mdlCommon2_MakeJokenNanido

        ' 難易度 条件を追加する
        pb_sSQLstringWhere = pb_sSQLstringWhere & IIf(pb_sSQLstringWhere <> "", " AND ", "") & "MainIndex.NanidoCode "
        ' bNOT puts NOT before IN, so the listed codes are excluded instead of required.
        pb_sSQLstringWhere = pb_sSQLstringWhere & IIf(bNOT, "NOT ", "") & "IN("
        For nNum = LBound(nNanidoCode) To UBound(nNanidoCode)
            ' Commas go only between elements. So {1, 3} with bNOT True gives
            ' "MainIndex.NanidoCode NOT IN(1,3)", and a one-element array {2} gives "IN(2)".
            pb_sSQLstringWhere = pb_sSQLstringWhere & nNanidoCode(nNum).ToString & IIf(nNum < UBound(nNanidoCode), ",", "")
        Next
        pb_sSQLstringWhere = pb_sSQLstringWhere & ")"

        ' 完成した条件でメインSQL文を作成する
        MakeBaseSQL()
        Exit Sub

Err_mdlCommon2_MakeJokenNanido:
        ' エラー発生
        MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub

    ' ==============================================
    '	$Function 	: MakeJokenKaitou
    '	$Description: 検索テキストボックスに 解答方式 情報を設定し、SQL文の条件部分を完成させる
    ' ----------------------------------------------
    Public Sub MakeJokenKaitou(ByRef nKaihouCode() As Integer, ByVal bNOT As Boolean)
        On Error GoTo Err_mdlCommon2_MakeJokenKaitou

        ' 全ての　解答方式 条件を追加する
        pb_sSQLstringWhere = pb_sSQLstringWhere & IIf(pb_sSQLstringWhere <> "", " AND ", "")
        ' NOT is placed straight after the joiner so it governs whatever follows: the
        ' parenthesised group, or the single LIKE test when only one code is passed.
        pb_sSQLstringWhere = pb_sSQLstringWhere & IIf(bNOT, "NOT ", "")
        ' Parentheses are added only when the array has more than one element (UBound above 0). A
        ' leading NOT then negates the whole OR group rather than just its first alternative.
        If 0 < UBound(nKaihouCode) Then
            pb_sSQLstringWhere = pb_sSQLstringWhere & "("
        End If

        For nNum = LBound(nKaihouCode) To UBound(nKaihouCode)
            ' Each code becomes a text match on STR(KaihouCode) with wildcards on both sides, so
            ' it succeeds when the code's digits appear anywhere in the number's text. {2, 5}
            ' gives "(STR(MainIndex.KaihouCode) LIKE '%2%' OR STR(MainIndex.KaihouCode) LIKE
            ' '%5%')".
            pb_sSQLstringWhere = pb_sSQLstringWhere & "STR(MainIndex.KaihouCode) LIKE '%" & nKaihouCode(nNum).ToString & "%'" & IIf(nNum < UBound(nKaihouCode), " OR ", "")
        Next
        ' Closes the group under the same UBound test that opened it, so the parentheses always
        ' pair.
        If 0 < UBound(nKaihouCode) Then
            pb_sSQLstringWhere = pb_sSQLstringWhere & ")"
        End If

        ' 完成した条件でメインSQL文を作成する
        MakeBaseSQL()
        Exit Sub

Err_mdlCommon2_MakeJokenKaitou:
        ' エラー発生
        MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub

    ' ==============================================
    '	$Function 	: MakeJokenGakubu
    '	$Description: 検索テキストボックスに 学部 情報を設定し、SQL文の条件部分を完成させる
    ' ----------------------------------------------
    Public Sub MakeJokenGakubu(sKeitou As String, bFlag As Boolean)
        On Error GoTo Err_mdlCommon2_MakeJokenGakubu

        ' 学部学科 条件コード を追加する
        If pb_sSQLstringWhere <> "" Then
            pb_sSQLstringWhere = pb_sSQLstringWhere & " AND "
        End If
        If bFlag Then
            ' With bFlag True only the first character of sKeitou is used, which widens the
            ' search: sKeitou "12" gives "FileIndex.GakubuCode LIKE '%@1%'", while bFlag False
            ' gives '%@12%'. The code is looked for right after an @ anywhere in GakubuCode.
            pb_sSQLstringWhere = pb_sSQLstringWhere & "FileIndex.GakubuCode LIKE '%@" & Left(sKeitou, 1) & "%'"
        Else
            pb_sSQLstringWhere = pb_sSQLstringWhere & "FileIndex.GakubuCode LIKE '%@" & sKeitou & "%'"
        End If

        ' 完成した条件でメインSQL文を作成する
        MakeBaseSQL()
        Exit Sub

Err_mdlCommon2_MakeJokenGakubu:
        ' エラー発生
        MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub

    ' ==============================================
    '	$Function 	: MakeJokenDaigaku
    '	$Description: 検索テキストボックスに 大学 情報を設定し、SQL文の条件部分を完成させる
    ' ----------------------------------------------
    Public Sub MakeJokenDaigaku(sCode As String, bFlag As Boolean)
        On Error GoTo Err_mdlCommon2_MakeJokenDaigaku

        ' 大学コード を追加する
        pb_sSQLstringWhere = pb_sSQLstringWhere & IIf(pb_sSQLstringWhere <> "", " AND ", "") & "UnivIndex.AiueoCode = " & sCode

        ' 完成した条件でメインSQL文を作成する
        MakeBaseSQL()
        Exit Sub

Err_mdlCommon2_MakeJokenDaigaku:
        ' エラー発生
        MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub

    ' ==============================================
    '	$Function 	: MakeJokenDaigakuName
    '	$Description: 検索テキストボックスに 大学 情報を設定し、SQL文の条件部分を完成させる
    ' ----------------------------------------------
    Public Sub MakeJokenDaigakuName(ByVal sUnivCode As String)


        On Error GoTo Err_mdlCommon2_MakeJokenDaigakuName

        ' 大学コード を追加する
        pb_sSQLstringWhere = pb_sSQLstringWhere & IIf(pb_sSQLstringWhere <> "", " AND ", "") & "MainIndex.UnivCode = " & sUnivCode

        ' 完成した条件でメインSQL文を作成する
        MakeBaseSQL()
        Exit Sub

Err_mdlCommon2_MakeJokenDaigakuName:
        ' エラー発生
        MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub

    ' ==============================================
    '	$Function 	: MakeJokenChiiki
    '	$Description: 検索テキストボックスに 地域 情報を設定し、SQL文の条件部分を完成させる
    ' ----------------------------------------------
    Public Sub MakeJokenChiiki(sCode As String, bFlag As Boolean)
        On Error GoTo Err_mdlCommon2_MakeJokenChiiki

        ' 地域(県コード) を追加する
        pb_sSQLstringWhere = pb_sSQLstringWhere & IIf(pb_sSQLstringWhere <> "", " AND ", "") & "PrefIndex.PrefCode = " & sCode

        ' 完成した条件でメインSQL文を作成する
        MakeBaseSQL()
        Exit Sub

Err_mdlCommon2_MakeJokenChiiki:
        ' エラー発生
        MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub

    ' ==============================================
    '	$Function 	: MakeJokenNittei
    '	$Description: 検索テキストボックスに 日程(前後期) 情報を設定し、SQL文の条件部分を完成させる
    ' ----------------------------------------------
    Public Sub MakeJokenNittei(ByVal nNittei As Integer)
        On Error GoTo Err_mdlCommon2_MakeJokenNittei

        ' 日程 を追加する
        pb_sSQLstringWhere = pb_sSQLstringWhere & IIf(pb_sSQLstringWhere <> "", " AND ", "") & "LEFT(FileIndex.NitteiInfo,2) = '" & nNittei.ToString & "/'"

        ' 完成した条件でメインSQL文を作成する
        MakeBaseSQL()
        Exit Sub

Err_mdlCommon2_MakeJokenNittei:
        ' エラー発生
        MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub

    ' ==============================================
    '	$Function 	: MakeJokenHoushiki
    '	$Description: 検索テキストボックスに 方式 情報を設定し、SQL文の条件部分を完成させる
    ' ----------------------------------------------
    Public Sub MakeJokenHoushiki(ByVal sHoushiki As String)
        On Error GoTo Err_mdlCommon2_MakeJokenHoushiki

        ' 方式 を追加する
        Dim sHoushikiNarrow As String = Replace(sHoushiki, "'", "''")
        Dim sHoushikiWide As String = Replace(StrConv(sHoushiki, vbWide), "'", "''")
        pb_sSQLstringWhere = pb_sSQLstringWhere & IIf(pb_sSQLstringWhere <> "", " AND ", "") & _
                             "((FileIndex.NitteiInfo LIKE '%" & sHoushikiNarrow & "%' OR FileIndex.NitteiInfo LIKE '%" & sHoushikiWide & "%') OR " & _
                             "(FileIndex.GakubuInfo LIKE '%" & sHoushikiNarrow & "%' OR FileIndex.GakubuInfo LIKE '%" & sHoushikiWide & "%'))"

        ' 完成した条件でメインSQL文を作成する
        MakeBaseSQL()
        Exit Sub

Err_mdlCommon2_MakeJokenHoushiki:
        ' エラー発生
        MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub

    ' ==============================================
    '	$Function 	: MakeJokenTerm
    '	$Description: 検索テキストボックスに 日程 情報を設定し、SQL文の条件部分を完成させる
    ' ----------------------------------------------
    Public Sub MakeJokenTerm(ByVal nTerm As Integer)
        On Error GoTo Err_mdlCommon2_MakeJokenTerm

        ' 日程 を追加する
        If pb_sSQLstringWhere <> "" Then
            pb_sSQLstringWhere = pb_sSQLstringWhere & " AND "
        End If

        ' nTerm 1 selects the first-stage keywords, and any other value, not only 2, selects the
        ' second-stage list. Each list holds the half-width digit, full-width digit and kanji
        ' forms, and each is checked in both NitteiInfo and GakubuInfo.
        If nTerm = 1 Then
            pb_sSQLstringWhere = pb_sSQLstringWhere & "((FileIndex.NitteiInfo LIKE '%前期%' OR FileIndex.NitteiInfo LIKE '%1次%'" & _
                                                    " OR FileIndex.NitteiInfo LIKE '%１次%' OR FileIndex.NitteiInfo LIKE '%一次%' OR FileIndex.NitteiInfo LIKE '%Ⅰ期%')" & _
                                                    " OR (FileIndex.GakubuInfo LIKE '%前期%' OR FileIndex.GakubuInfo LIKE '%1次%'" & _
                                                    " OR FileIndex.GakubuInfo LIKE '%１次%' OR FileIndex.GakubuInfo LIKE '%一次%' OR FileIndex.GakubuInfo LIKE '%Ⅰ期%'))"
        Else
            pb_sSQLstringWhere = pb_sSQLstringWhere & "((FileIndex.NitteiInfo LIKE '%後期%' OR FileIndex.NitteiInfo LIKE '%2次%'" & _
                                                    " OR FileIndex.NitteiInfo LIKE '%２次%' OR FileIndex.NitteiInfo LIKE '%二次%' OR FileIndex.NitteiInfo LIKE '%Ⅱ期%')" & _
                                                    " OR (FileIndex.GakubuInfo LIKE '%後期%' OR FileIndex.GakubuInfo LIKE '%2次%'" & _
                                                    " OR FileIndex.GakubuInfo LIKE '%２次%' OR FileIndex.GakubuInfo LIKE '%二次%' OR FileIndex.GakubuInfo LIKE '%Ⅱ期%'))"
        End If

        ' 完成した条件でメインSQL文を作成する
        MakeBaseSQL()
        Exit Sub

Err_mdlCommon2_MakeJokenTerm:
        ' エラー発生
        MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub

    ' ==============================================
    '	$Function 	: MakeJokenBunrui
    '	$Description: 検索テキストボックスに 分類 情報を設定し、SQL文の条件部分を完成させる
    ' ----------------------------------------------
    Public Sub MakeJokenBunrui(ByRef sCode() As String, ByVal nCase As Integer, ByVal bNOT As Boolean)
        ' Codes are read as four characters, where trailing zeros mark a broader level. nCase 1
        ' matches on the top-level prefix when the rest is zeros, nCase 2 on the second-level
        ' prefix when the rest is zeros, and nCase 3 always on the exact code. A code that fails
        ' its zero test falls back to the exact match of MakeJokenBunrui2. A row matches when any
        ' of its eight Bunrui columns matches.
        Dim nMinLen As Integer
        Dim nMaxLen As Integer
        Dim sSelectStr As String
        Dim sCheckStr As String
        On Error GoTo Err_mdlCommon2_MakeJokenBunrui
        ' 分類コード を追加する
        If pb_sSQLstringWhere <> "" Then
            pb_sSQLstringWhere = pb_sSQLstringWhere & " AND "
        End If
        ' Subjects M and V use a two-character top level and a three-character second level; all
        ' others use one and two. sSelectStr and sCheckStr are the zero runs that must fill the
        ' remaining 4 − nMinLen and 4 − nMaxLen characters.
        If MY_SUBJECT_CODE = "M" Or MY_SUBJECT_CODE = "V" Then
            nMinLen = 2
            nMaxLen = 3
            sSelectStr = "00"
            sCheckStr = "0"
        Else
            nMinLen = 1
            nMaxLen = 2
            sSelectStr = "000"
            sCheckStr = "00"
        End If
        ' NOT is written before the group opened below, so with several codes it excludes all of
        ' them. With one code it negates the single clause, which starts with its own parenthesis.
        If bNOT = True Then
            pb_sSQLstringWhere = pb_sSQLstringWhere & " NOT"
        End If
        ' The group is opened only when UBound is above 0, and it is closed under the same test
        ' after the loop.
        If 0 < UBound(sCode) Then
            pb_sSQLstringWhere = pb_sSQLstringWhere & "("
        End If
        For nNum = LBound(sCode) To UBound(sCode)

            Select Case nCase
                Case 1
                    ' For a subject other than M or V, "3000" ends in "000", so any Bunrui column
                    ' whose first character is 3 matches. "3120" does not end that way and goes to
                    ' the exact test Bunrui = 3120. For subject M, "1200" ends in "00" and matches
                    ' on the first two characters, 12.
                    If Right(sCode(nNum), 4 - nMinLen) = sSelectStr Then
                        ' Each column test checks NOT ISNULL before LEFT, so an empty
                        ' classification slot is skipped explicitly. The code text goes in
                        ' unquoted, so the comparison is numeric.
                        pb_sSQLstringWhere = pb_sSQLstringWhere & "(  (NOT ISNULL(MainIndex.Bunrui1))AND LEFT(MainIndex.Bunrui1," & nMinLen.ToString & ")=" & Left(sCode(nNum), nMinLen)
                        pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui2))AND LEFT(MainIndex.Bunrui2," & nMinLen.ToString & ")=" & Left(sCode(nNum), nMinLen)
                        pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui3))AND LEFT(MainIndex.Bunrui3," & nMinLen.ToString & ")=" & Left(sCode(nNum), nMinLen)
                        pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui4))AND LEFT(MainIndex.Bunrui4," & nMinLen.ToString & ")=" & Left(sCode(nNum), nMinLen)
                        pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui5))AND LEFT(MainIndex.Bunrui5," & nMinLen.ToString & ")=" & Left(sCode(nNum), nMinLen)
                        pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui6))AND LEFT(MainIndex.Bunrui6," & nMinLen.ToString & ")=" & Left(sCode(nNum), nMinLen)
                        pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui7))AND LEFT(MainIndex.Bunrui7," & nMinLen.ToString & ")=" & Left(sCode(nNum), nMinLen)
                        ' The last column test closes the parenthesis opened with the first one,
                        ' so the eight ORed tests form one unit that the surrounding OR and NOT
                        ' treat as a whole.
                        pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui8))AND LEFT(MainIndex.Bunrui8," & nMinLen.ToString & ")=" & Left(sCode(nNum), nMinLen) & ")"
                    Else
                        MakeJokenBunrui2(sCode(nNum))
                    End If
                Case 2
                    ' For a subject other than M or V, "3100" ends in "00", so rows whose Bunrui
                    ' starts with 31 match. For M or V, "1230" ends in "0" and matches on 123.
                    If Right(sCode(nNum), 4 - nMaxLen) = sCheckStr Then
                        pb_sSQLstringWhere = pb_sSQLstringWhere & "(  (NOT ISNULL(MainIndex.Bunrui1))AND LEFT(MainIndex.Bunrui1," & nMaxLen.ToString & ")=" & Left(sCode(nNum), nMaxLen)
                        pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui2))AND LEFT(MainIndex.Bunrui2," & nMaxLen.ToString & ")=" & Left(sCode(nNum), nMaxLen)
                        pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui3))AND LEFT(MainIndex.Bunrui3," & nMaxLen.ToString & ")=" & Left(sCode(nNum), nMaxLen)
                        pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui4))AND LEFT(MainIndex.Bunrui4," & nMaxLen.ToString & ")=" & Left(sCode(nNum), nMaxLen)
                        pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui5))AND LEFT(MainIndex.Bunrui5," & nMaxLen.ToString & ")=" & Left(sCode(nNum), nMaxLen)
                        pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui6))AND LEFT(MainIndex.Bunrui6," & nMaxLen.ToString & ")=" & Left(sCode(nNum), nMaxLen)
                        pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui7))AND LEFT(MainIndex.Bunrui7," & nMaxLen.ToString & ")=" & Left(sCode(nNum), nMaxLen)
                        pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui8))AND LEFT(MainIndex.Bunrui8," & nMaxLen.ToString & ")=" & Left(sCode(nNum), nMaxLen) & ")"
                    Else
                        MakeJokenBunrui2(sCode(nNum))
                    End If
                Case 3
                    ' nCase 3 ignores the zero runs and always requires an exact code match.
                    MakeJokenBunrui2(sCode(nNum))
                Case Else

            End Select

            ' The joining OR has no spaces around it, which still parses because every clause ends
            ' with ")" and the next one begins with "(".
            If nNum < UBound(sCode) Then
                pb_sSQLstringWhere = pb_sSQLstringWhere & "OR"
            End If

        Next
        ' Closes the group under the same test that opened it.
        If 0 < UBound(sCode) Then
            pb_sSQLstringWhere = pb_sSQLstringWhere & ")"
        End If
        ' 完成した条件でメインSQL文を作成する
        MakeBaseSQL()
        Exit Sub

Err_mdlCommon2_MakeJokenBunrui:
        ' エラー発生
        MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub

    ''' <summary>
    ''' Appends the exact-code test over all eight columns but does not call MakeBaseSQL, because
    ''' MakeJokenBunrui closes the group and rebuilds the statement itself. On an error it shows a
    ''' message and leaves the WHERE text as far as it got.
    ''' </summary>
    Private Sub MakeJokenBunrui2(ByVal sCode As String)
        On Error GoTo Err_mdlCommon2_MakeJokenBunrui2
        pb_sSQLstringWhere = pb_sSQLstringWhere & "(  (NOT ISNULL(MainIndex.Bunrui1))AND MainIndex.Bunrui1=" & sCode
        pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui2))AND MainIndex.Bunrui2=" & sCode
        pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui3))AND MainIndex.Bunrui3=" & sCode
        pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui4))AND MainIndex.Bunrui4=" & sCode
        pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui5))AND MainIndex.Bunrui5=" & sCode
        pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui6))AND MainIndex.Bunrui6=" & sCode
        pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui7))AND MainIndex.Bunrui7=" & sCode
        pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui8))AND MainIndex.Bunrui8=" & sCode & ")"
        Exit Sub
Err_mdlCommon2_MakeJokenBunrui2:
        ' エラー発生
        MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub

    ' ==============================================
    '	$Function 	: MakeJokenBunruiNew
    '	$Description: 検索テキストボックスに 分類 情報を設定し、SQL文の条件部分を完成させる
    ' ----------------------------------------------
    Public Sub MakeJokenBunruiNew(ByRef sCode() As String, bNOT As Boolean)
        ' Works like MakeJokenBunrui but picks the matching level purely from trailing zeros,
        ' longest run first. "10000" matches on the first character, "12000" on 12, "12300" on 123
        ' and "12340" on 1234; a code with no trailing zero, such as "12345", must match exactly.
        ' Because the four-zero test comes first, "10000" is never handled as the three-zero case.
        On Error GoTo Err_mdlCommon2_MakeJokenBunruiNew
        ' 分類コード を追加する
        If pb_sSQLstringWhere <> "" Then
            pb_sSQLstringWhere = pb_sSQLstringWhere & " AND "
        End If
        ' As in MakeJokenBunrui, NOT precedes the group, and parentheses wrap it only when more
        ' than one code is passed. So {"12000","12345"} produces "(", the prefix test, "OR", the
        ' exact test and ")".
        If bNOT = True Then
            pb_sSQLstringWhere = pb_sSQLstringWhere & " NOT"
        End If
        If 0 < UBound(sCode) Then
            pb_sSQLstringWhere = pb_sSQLstringWhere & "("
        End If
        For nNum = LBound(sCode) To UBound(sCode)

            ' Each branch writes the eight-column test with a prefix one character longer than the
            ' branch before it, from 1 up to 4.
            If Right(sCode(nNum), 4) = "0000" Then
                pb_sSQLstringWhere = pb_sSQLstringWhere & "(  (NOT ISNULL(MainIndex.Bunrui1))AND LEFT(MainIndex.Bunrui1,1)=" & Left(sCode(nNum), 1)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui2))AND LEFT(MainIndex.Bunrui2,1)=" & Left(sCode(nNum), 1)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui3))AND LEFT(MainIndex.Bunrui3,1)=" & Left(sCode(nNum), 1)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui4))AND LEFT(MainIndex.Bunrui4,1)=" & Left(sCode(nNum), 1)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui5))AND LEFT(MainIndex.Bunrui5,1)=" & Left(sCode(nNum), 1)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui6))AND LEFT(MainIndex.Bunrui6,1)=" & Left(sCode(nNum), 1)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui7))AND LEFT(MainIndex.Bunrui7,1)=" & Left(sCode(nNum), 1)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui8))AND LEFT(MainIndex.Bunrui8,1)=" & Left(sCode(nNum), 1) & ")"
            ElseIf Right(sCode(nNum), 3) = "000" Then
                pb_sSQLstringWhere = pb_sSQLstringWhere & "(  (NOT ISNULL(MainIndex.Bunrui1))AND LEFT(MainIndex.Bunrui1,2)=" & Left(sCode(nNum), 2)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui2))AND LEFT(MainIndex.Bunrui2,2)=" & Left(sCode(nNum), 2)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui3))AND LEFT(MainIndex.Bunrui3,2)=" & Left(sCode(nNum), 2)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui4))AND LEFT(MainIndex.Bunrui4,2)=" & Left(sCode(nNum), 2)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui5))AND LEFT(MainIndex.Bunrui5,2)=" & Left(sCode(nNum), 2)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui6))AND LEFT(MainIndex.Bunrui6,2)=" & Left(sCode(nNum), 2)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui7))AND LEFT(MainIndex.Bunrui7,2)=" & Left(sCode(nNum), 2)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui8))AND LEFT(MainIndex.Bunrui8,2)=" & Left(sCode(nNum), 2) & ")"
            ElseIf Right(sCode(nNum), 2) = "00" Then
                pb_sSQLstringWhere = pb_sSQLstringWhere & "(  (NOT ISNULL(MainIndex.Bunrui1))AND LEFT(MainIndex.Bunrui1,3)=" & Left(sCode(nNum), 3)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui2))AND LEFT(MainIndex.Bunrui2,3)=" & Left(sCode(nNum), 3)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui3))AND LEFT(MainIndex.Bunrui3,3)=" & Left(sCode(nNum), 3)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui4))AND LEFT(MainIndex.Bunrui4,3)=" & Left(sCode(nNum), 3)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui5))AND LEFT(MainIndex.Bunrui5,3)=" & Left(sCode(nNum), 3)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui6))AND LEFT(MainIndex.Bunrui6,3)=" & Left(sCode(nNum), 3)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui7))AND LEFT(MainIndex.Bunrui7,3)=" & Left(sCode(nNum), 3)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui8))AND LEFT(MainIndex.Bunrui8,3)=" & Left(sCode(nNum), 3) & ")"
            ElseIf Right(sCode(nNum), 1) = "0" Then
                pb_sSQLstringWhere = pb_sSQLstringWhere & "(  (NOT ISNULL(MainIndex.Bunrui1))AND LEFT(MainIndex.Bunrui1,4)=" & Left(sCode(nNum), 4)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui2))AND LEFT(MainIndex.Bunrui2,4)=" & Left(sCode(nNum), 4)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui3))AND LEFT(MainIndex.Bunrui3,4)=" & Left(sCode(nNum), 4)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui4))AND LEFT(MainIndex.Bunrui4,4)=" & Left(sCode(nNum), 4)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui5))AND LEFT(MainIndex.Bunrui5,4)=" & Left(sCode(nNum), 4)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui6))AND LEFT(MainIndex.Bunrui6,4)=" & Left(sCode(nNum), 4)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui7))AND LEFT(MainIndex.Bunrui7,4)=" & Left(sCode(nNum), 4)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui8))AND LEFT(MainIndex.Bunrui8,4)=" & Left(sCode(nNum), 4) & ")"
            Else
                ' No trailing zero: the whole code is compared unquoted, as in MakeJokenBunrui2.
                pb_sSQLstringWhere = pb_sSQLstringWhere & "(  (NOT ISNULL(MainIndex.Bunrui1))AND MainIndex.Bunrui1=" & sCode(nNum)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui2))AND MainIndex.Bunrui2=" & sCode(nNum)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui3))AND MainIndex.Bunrui3=" & sCode(nNum)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui4))AND MainIndex.Bunrui4=" & sCode(nNum)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui5))AND MainIndex.Bunrui5=" & sCode(nNum)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui6))AND MainIndex.Bunrui6=" & sCode(nNum)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui7))AND MainIndex.Bunrui7=" & sCode(nNum)
                pb_sSQLstringWhere = pb_sSQLstringWhere & " OR(NOT ISNULL(MainIndex.Bunrui8))AND MainIndex.Bunrui8=" & sCode(nNum) & ")"
            End If

            ' The unspaced OR works here for the same reason as in MakeJokenBunrui: each clause is
            ' fully parenthesised.
            If nNum < UBound(sCode) Then
                pb_sSQLstringWhere = pb_sSQLstringWhere & "OR"
            End If

        Next
        If 0 < UBound(sCode) Then
            pb_sSQLstringWhere = pb_sSQLstringWhere & ")"
        End If
        ' 完成した条件でメインSQL文を作成する
        MakeBaseSQL()
        Exit Sub

Err_mdlCommon2_MakeJokenBunruiNew:
        ' エラー発生
        MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub

    ' ==============================================
    '	$Function 	: MakeJokenWord
    '	$Description: 検索テキストボックスに 自由語句 情報を設定し、SQL文の条件部分を完成させる
    ' ----------------------------------------------
    Public Sub MakeJokenWord(ByVal nCase As Integer, sFreeWord As String, Optional ByRef sPhrase() As String = Nothing, Optional ByRef sPhraseJoin() As String = Nothing,
                             Optional sExcludeL As String = "", Optional sExcludeR As String = "")
        ' nCase selects the fields searched: 1 the memo and source fields, 2 the admission and
        ' faculty text, 3 the exam body, 4 the classification names. Only case 3 uses the phrase
        ' array, its join operators and the exclusion words; the other cases use sFreeWord alone.
        ' The method first strips phrase quotes, then escapes every input, and only then writes
        ' the clause.
        Dim bPhrase As Boolean
        On Error GoTo Err_mdlCommon2_MakeJokenWord

        ' 自由語句 を追加する
        If pb_sSQLstringWhere <> "" Then
            pb_sSQLstringWhere = pb_sSQLstringWhere & " AND "
        End If

        ' A free word wrapped in double quotes is treated as a phrase: the quotes are removed and
        ' bPhrase is set, so a quoted take off becomes take off.
        If Left(sFreeWord, 1) = """" And Right(sFreeWord, 1) = """" Then
            bPhrase = True
            sFreeWord = sFreeWord.Substring(1, sFreeWord.Length - 2)
        Else
            ' Each phrase is expected to arrive with its own surrounding quotes, and its first and
            ' last characters are cut off in place. The caller's array is therefore changed, so a
            ' quoted in becomes in.
            If sPhrase IsNot Nothing Then
                bPhrase = True
                For nCnt = LBound(sPhrase) To UBound(sPhrase)
                    sPhrase(nCnt) = sPhrase(nCnt).Substring(1, sPhrase(nCnt).Length - 2)
                Next
            Else
                bPhrase = False
            End If
        End If

        Dim nPhraseCountJ As Integer

        ' Escaping for LIKE runs only for a non-empty word. Single quotes become the typographic ’
        ' so they cannot end the SQL literal. "[" has to be replaced first: the later steps insert
        ' brackets such as "[*]", and escaping "[" afterwards would escape those again. Each other
        ' special character is wrapped in brackets so it is taken literally, turning "a*b" into
        ' "a[*]b". "^" is swapped for the full-width ＾ instead.
        If sFreeWord <> "" Then

            sFreeWord = Replace(sFreeWord, "'", "’", 1, -1, CompareMethod.Text)                                '  シングルクォーテーションでの検索文字列を反転ダブルクォーテーションに変換
            If 0 < InStr(sFreeWord, "[", CompareMethod.Text) Then sFreeWord = Replace(sFreeWord, "[", "[[]", 1, -1, CompareMethod.Text)        '  "["処理
            If 0 < InStr(sFreeWord, "*", CompareMethod.Text) Then sFreeWord = Replace(sFreeWord, "*", "[*]", 1, -1, CompareMethod.Text)        '  "*"処理
            If 0 < InStr(sFreeWord, "?", CompareMethod.Text) Then sFreeWord = Replace(sFreeWord, "?", "[?]", 1, -1, CompareMethod.Text)        '  "?"処理
            If 0 < InStr(sFreeWord, "#", CompareMethod.Text) Then sFreeWord = Replace(sFreeWord, "#", "[#]", 1, -1, CompareMethod.Text)        '  "#"処理
            If 0 < InStr(sFreeWord, "-", CompareMethod.Text) Then sFreeWord = Replace(sFreeWord, "-", "[-]", 1, -1, CompareMethod.Text)        '  "-"処理
            If 0 < InStr(sFreeWord, "+", CompareMethod.Text) Then sFreeWord = Replace(sFreeWord, "+", "[+]", 1, -1, CompareMethod.Text)        '  "+"処理
            If 0 < InStr(sFreeWord, ".", CompareMethod.Text) Then sFreeWord = Replace(sFreeWord, ".", "[.]", 1, -1, CompareMethod.Text)        '  "."処理
            If 0 < InStr(sFreeWord, "%", CompareMethod.Text) Then sFreeWord = Replace(sFreeWord, "%", "[%]", 1, -1, CompareMethod.Text)        '  "%"処理
            If 0 < InStr(sFreeWord, "_", CompareMethod.Text) Then sFreeWord = Replace(sFreeWord, "_", "[_]", 1, -1, CompareMethod.Text)        '  "_"処理
            If 0 < InStr(sFreeWord, "^", CompareMethod.Text) Then sFreeWord = Replace(sFreeWord, "^", "＾", 1, -1, CompareMethod.Text)         '  "^"処理


        End If
        ' Both exclusion words get the same escaping, applied together whenever either one is
        ' non-empty. An empty one stays empty because no replacement finds anything in it.
        If "" <> sExcludeL Or "" <> sExcludeR Then
                sExcludeL = Replace(sExcludeL, "'", "’", 1, -1, CompareMethod.Text)                                '  シングルクォーテーションでの否定語句フレーズの左文字列を反転ダブルクォーテーションに変換
                If 0 < InStr(sExcludeL, "[", CompareMethod.Text) Then sExcludeL = Replace(sExcludeL, "[", "[[]", 1, -1, CompareMethod.Text)        '  "["処理
                If 0 < InStr(sExcludeL, "*", CompareMethod.Text) Then sExcludeL = Replace(sExcludeL, "*", "[*]", 1, -1, CompareMethod.Text)        '  "*"処理
                If 0 < InStr(sExcludeL, "?", CompareMethod.Text) Then sExcludeL = Replace(sExcludeL, "?", "[?]", 1, -1, CompareMethod.Text)        '  "?"処理
                If 0 < InStr(sExcludeL, "#", CompareMethod.Text) Then sExcludeL = Replace(sExcludeL, "#", "[#]", 1, -1, CompareMethod.Text)        '  "#"処理
                If 0 < InStr(sExcludeL, "-", CompareMethod.Text) Then sExcludeL = Replace(sExcludeL, "-", "[-]", 1, -1, CompareMethod.Text)        '  "-"処理
                If 0 < InStr(sExcludeL, "+", CompareMethod.Text) Then sExcludeL = Replace(sExcludeL, "+", "[+]", 1, -1, CompareMethod.Text)        '  "+"処理
                If 0 < InStr(sExcludeL, ".", CompareMethod.Text) Then sExcludeL = Replace(sExcludeL, ".", "[.]", 1, -1, CompareMethod.Text)        '  "."処理
                If 0 < InStr(sExcludeL, "%", CompareMethod.Text) Then sExcludeL = Replace(sExcludeL, "%", "[%]", 1, -1, CompareMethod.Text)        '  "%"処理
                If 0 < InStr(sExcludeL, "_", CompareMethod.Text) Then sExcludeL = Replace(sExcludeL, "_", "[_]", 1, -1, CompareMethod.Text)        '  "_"処理
                If 0 < InStr(sExcludeL, "^", CompareMethod.Text) Then sExcludeL = Replace(sExcludeL, "^", "＾", 1, -1, CompareMethod.Text)       '  "^"処理

                sExcludeR = Replace(sExcludeR, "'", "’", 1, -1, CompareMethod.Text)                                '  シングルクォーテーションでの否定語句フレーズの右文字列を反転ダブルクォーテーションに変換
                If 0 < InStr(sExcludeR, "[", CompareMethod.Text) Then sExcludeR = Replace(sExcludeR, "[", "[[]", 1, -1, CompareMethod.Text)        '  "["処理
                If 0 < InStr(sExcludeR, "*", CompareMethod.Text) Then sExcludeR = Replace(sExcludeR, "*", "[*]", 1, -1, CompareMethod.Text)        '  "*"処理
                If 0 < InStr(sExcludeR, "?", CompareMethod.Text) Then sExcludeR = Replace(sExcludeR, "?", "[?]", 1, -1, CompareMethod.Text)        '  "?"処理
                If 0 < InStr(sExcludeR, "#", CompareMethod.Text) Then sExcludeR = Replace(sExcludeR, "#", "[#]", 1, -1, CompareMethod.Text)        '  "#"処理
                If 0 < InStr(sExcludeR, "-", CompareMethod.Text) Then sExcludeR = Replace(sExcludeR, "-", "[-]", 1, -1, CompareMethod.Text)        '  "-"処理
                If 0 < InStr(sExcludeR, "+", CompareMethod.Text) Then sExcludeR = Replace(sExcludeR, "+", "[+]", 1, -1, CompareMethod.Text)        '  "+"処理
                If 0 < InStr(sExcludeR, ".", CompareMethod.Text) Then sExcludeR = Replace(sExcludeR, ".", "[.]", 1, -1, CompareMethod.Text)        '  "."処理
                If 0 < InStr(sExcludeR, "%", CompareMethod.Text) Then sExcludeR = Replace(sExcludeR, "%", "[%]", 1, -1, CompareMethod.Text)        '  "%"処理
                If 0 < InStr(sExcludeR, "_", CompareMethod.Text) Then sExcludeR = Replace(sExcludeR, "_", "[_]", 1, -1, CompareMethod.Text)        '  "_"処理
                If 0 < InStr(sExcludeR, "^", CompareMethod.Text) Then sExcludeR = Replace(sExcludeR, "^", "＾", 1, -1, CompareMethod.Text)       '  "^"処理
        End If
        ' Phrases are escaped only when sFreeWord is empty, because that is the only path below
        ' that writes sPhrase into the SQL.
        If sFreeWord = "" AndAlso sPhrase IsNot Nothing Then
                For nPhraseCountJ = LBound(sPhrase) To UBound(sPhrase)
                    sPhrase(nPhraseCountJ) = Replace(sPhrase(nPhraseCountJ), "'", "’", 1, -1, CompareMethod.Text)                                '  シングルクォーテーションでの検索文字列を反転ダブルクォーテーションに変換
                    If 0 < InStr(sPhrase(nPhraseCountJ), "[", CompareMethod.Text) Then sPhrase(nPhraseCountJ) = Replace(sPhrase(nPhraseCountJ), "[", "[[]", 1, -1, CompareMethod.Text)        '  "["処理
                    If 0 < InStr(sPhrase(nPhraseCountJ), "*", CompareMethod.Text) Then sPhrase(nPhraseCountJ) = Replace(sPhrase(nPhraseCountJ), "*", "[*]", 1, -1, CompareMethod.Text)        '  "*"処理
                    If 0 < InStr(sPhrase(nPhraseCountJ), "?", CompareMethod.Text) Then sPhrase(nPhraseCountJ) = Replace(sPhrase(nPhraseCountJ), "?", "[?]", 1, -1, CompareMethod.Text)        '  "?"処理
                    If 0 < InStr(sPhrase(nPhraseCountJ), "#", CompareMethod.Text) Then sPhrase(nPhraseCountJ) = Replace(sPhrase(nPhraseCountJ), "#", "[#]", 1, -1, CompareMethod.Text)       '  "#"処理
                    If 0 < InStr(sPhrase(nPhraseCountJ), "-", CompareMethod.Text) Then sPhrase(nPhraseCountJ) = Replace(sPhrase(nPhraseCountJ), "-", "[-]", 1, -1, CompareMethod.Text)        '  "-"処理
                    If 0 < InStr(sPhrase(nPhraseCountJ), "+", CompareMethod.Text) Then sPhrase(nPhraseCountJ) = Replace(sPhrase(nPhraseCountJ), "+", "[+]", 1, -1, CompareMethod.Text)        '  "+"処理
                    If 0 < InStr(sPhrase(nPhraseCountJ), ".", CompareMethod.Text) Then sPhrase(nPhraseCountJ) = Replace(sPhrase(nPhraseCountJ), ".", "[.]", 1, -1, CompareMethod.Text)        '  "."処理
                    If 0 < InStr(sPhrase(nPhraseCountJ), "%", CompareMethod.Text) Then sPhrase(nPhraseCountJ) = Replace(sPhrase(nPhraseCountJ), "%", "[%]", 1, -1, CompareMethod.Text)        '  "%"処理
                    If 0 < InStr(sPhrase(nPhraseCountJ), "_", CompareMethod.Text) Then sPhrase(nPhraseCountJ) = Replace(sPhrase(nPhraseCountJ), "_", "[_]", 1, -1, CompareMethod.Text)        '  "_"処理
                    If 0 < InStr(sPhrase(nPhraseCountJ), "^", CompareMethod.Text) Then sPhrase(nPhraseCountJ) = Replace(sPhrase(nPhraseCountJ), "^", "＾", 1, -1, CompareMethod.Text)        '  "^"処理
                Next nPhraseCountJ
        End If


        Select Case nCase
            Case 1      ' メイン(メモ)
                ' Case 1 searches MainMemo, ExtraMemo and SourceText with the same substring
                ' pattern, ORed together, so a hit in any one field is enough.
                pb_sSQLstringWhere = pb_sSQLstringWhere & "(   MainIndex.MainMemo LIKE '%" & sFreeWord & "%' OR MainIndex.ExtraMemo LIKE '%" & sFreeWord & "%' OR MainIndex.SourceText LIKE '%" & sFreeWord & "%')"
            Case 2      ' 学部学科
                ' Case 2 searches the admission information and the faculty text of FileIndex.
                pb_sSQLstringWhere = pb_sSQLstringWhere & "(FileIndex.NyushiInfo LIKE '%" & sFreeWord & "%' OR FileIndex.GakubuInfo LIKE '%" & sFreeWord & "%')"
            Case 3      ' 本文
                If bPhrase Then
                    If MY_SUBJECT_CODE = "E" Then
                        If sFreeWord <> "" Then
                            ' Only one exclusion is applied: sExcludeL wins when both are set, and
                            ' sExcludeR is used only when sExcludeL is empty. The result takes the
                            ' form "(phrase tests) AND NOT (exclusion tests)".
                            If "" <> sExcludeL Then
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "("
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText = '" & sFreeWord & "' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%[!0-9A-Za-z_]" & sFreeWord & "' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '" & sFreeWord & "[!0-9A-Za-z_]%' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%[!0-9A-Za-z_]" & sFreeWord & "[!0-9A-Za-z_]%'"
                                ' ") AND NOT (" closes the positive group and opens the excluded
                                ' one. A row must therefore contain the phrase as a word and must
                                ' not contain the exclusion as a word.
                                pb_sSQLstringWhere = pb_sSQLstringWhere & ") AND NOT ("
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText = '" & sExcludeL & "' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%[!0-9A-Za-z_]" & sExcludeL & "' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '" & sExcludeL & "[!0-9A-Za-z_]%' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%[!0-9A-Za-z_]" & sExcludeL & "[!0-9A-Za-z_]%'"
                                pb_sSQLstringWhere = pb_sSQLstringWhere & ")"
                            ElseIf "" <> sExcludeR Then
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "("
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText = '" & sFreeWord & "' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%[!0-9A-Za-z_]" & sFreeWord & "' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '" & sFreeWord & "[!0-9A-Za-z_]%' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%[!0-9A-Za-z_]" & sFreeWord & "[!0-9A-Za-z_]%'"
                                pb_sSQLstringWhere = pb_sSQLstringWhere & ") AND NOT ("
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText = '" & sExcludeR & "' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%[!0-9A-Za-z_]" & sExcludeR & "' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '" & sExcludeR & "[!0-9A-Za-z_]%' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%[!0-9A-Za-z_]" & sExcludeR & "[!0-9A-Za-z_]%'"
                                pb_sSQLstringWhere = pb_sSQLstringWhere & ")"
                            Else
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "("
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText = '" & sFreeWord & "' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%[!0-9A-Za-z_]" & sFreeWord & "' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '" & sFreeWord & "[!0-9A-Za-z_]%' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%[!0-9A-Za-z_]" & sFreeWord & "[!0-9A-Za-z_]%'"
                                pb_sSQLstringWhere = pb_sSQLstringWhere & ")"
                            End If
                        Else
                            ' With no free word, the phrase array is used. Up to three phrases
                            ' each get the whole-word tests and are joined by sPhraseJoin(0) and
                            ' sPhraseJoin(1) exactly as given. An extra "(" opens when an
                            ' exclusion exists and is closed by the later ") AND NOT (". The
                            ' outermost "(" is closed at the end, so both shapes balance.
                            pb_sSQLstringWhere = pb_sSQLstringWhere & "("
                            If "" <> sExcludeL Then
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "("
                            ElseIf "" <> sExcludeR Then
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "("
                            End If
                            pb_sSQLstringWhere = pb_sSQLstringWhere & "("
                            pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText = '" & sPhrase(0) & "' OR "
                            pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%[!0-9A-Za-z_]" & sPhrase(0) & "' OR "
                            pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '" & sPhrase(0) & "[!0-9A-Za-z_]%' OR "
                            pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%[!0-9A-Za-z_]" & sPhrase(0) & "[!0-9A-Za-z_]%'"
                            pb_sSQLstringWhere = pb_sSQLstringWhere & ")"
                            ' A second or third phrase is added only when the array is long
                            ' enough, and each one needs the join entry before it, so sPhraseJoin
                            ' must hold at least one element fewer than sPhrase. Phrases after the
                            ' third are not written.
                            If 1 < sPhrase.Length Then
                                pb_sSQLstringWhere = pb_sSQLstringWhere & " " & sPhraseJoin(0) & " "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "("
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText = '" & sPhrase(1) & "' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%[!0-9A-Za-z_]" & sPhrase(1) & "' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '" & sPhrase(1) & "[!0-9A-Za-z_]%' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%[!0-9A-Za-z_]" & sPhrase(1) & "[!0-9A-Za-z_]%'"
                                pb_sSQLstringWhere = pb_sSQLstringWhere & ")"
                            End If
                            If 2 < sPhrase.Length Then
                                pb_sSQLstringWhere = pb_sSQLstringWhere & " " & sPhraseJoin(1) & " "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "("
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText = '" & sPhrase(2) & "' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%[!0-9A-Za-z_]" & sPhrase(2) & "' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '" & sPhrase(2) & "[!0-9A-Za-z_]%' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%[!0-9A-Za-z_]" & sPhrase(2) & "[!0-9A-Za-z_]%'"
                                pb_sSQLstringWhere = pb_sSQLstringWhere & ")"
                            End If
                            If "" <> sExcludeL Then
                                pb_sSQLstringWhere = pb_sSQLstringWhere & ") AND NOT ("
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText = '" & sExcludeL & "' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%[!0-9A-Za-z_]" & sExcludeL & "' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '" & sExcludeL & "[!0-9A-Za-z_]%' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%[!0-9A-Za-z_]" & sExcludeL & "[!0-9A-Za-z_]%'"
                                pb_sSQLstringWhere = pb_sSQLstringWhere & ")"
                            ElseIf "" <> sExcludeR Then
                                pb_sSQLstringWhere = pb_sSQLstringWhere & ") AND NOT ("
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText = '" & sExcludeR & "' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%[!0-9A-Za-z_]" & sExcludeR & "' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '" & sExcludeR & "[!0-9A-Za-z_]%' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%[!0-9A-Za-z_]" & sExcludeR & "[!0-9A-Za-z_]%'"
                                pb_sSQLstringWhere = pb_sSQLstringWhere & ")"
                            End If
                            pb_sSQLstringWhere = pb_sSQLstringWhere & ")"
                        End If
                    Else
                        ' Subjects other than E use plain substring matches, with no word-boundary
                        ' tests.
                        If sFreeWord <> "" Then
                            If "" <> sExcludeL Then
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "("
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%" & sFreeWord & "%'"
                                pb_sSQLstringWhere = pb_sSQLstringWhere & ") AND NOT ("
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%" & sExcludeL & "%'"
                                pb_sSQLstringWhere = pb_sSQLstringWhere & ")"
                            ElseIf "" <> sExcludeR Then
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "("
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%" & sFreeWord & "%'"
                                pb_sSQLstringWhere = pb_sSQLstringWhere & ") AND NOT ("
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%" & sExcludeR & "%'"
                                pb_sSQLstringWhere = pb_sSQLstringWhere & ")"
                            Else
                                ' Without an exclusion a single LIKE test is written without
                                ' parentheses, which is still one condition after the AND joiner.
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%" & sFreeWord & "%'"
                            End If
                        Else
                            ' Same phrase layout as the subject E branch, with substring tests in
                            ' place of whole-word tests. Phrases a and b joined by AND, with no
                            ' exclusion, give "(MainIndex.ExamText LIKE '%a%' AND
                            ' MainIndex.ExamText LIKE '%b%')".
                            pb_sSQLstringWhere = pb_sSQLstringWhere & "("
                            If "" <> sExcludeL Then
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "("
                            ElseIf "" <> sExcludeR Then
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "("
                            End If
                            pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%" & sPhrase(0) & "%'"
                            If 1 < sPhrase.Length Then
                                pb_sSQLstringWhere = pb_sSQLstringWhere & " " & sPhraseJoin(0) & " MainIndex.ExamText LIKE '%" & sPhrase(1) & "%'"
                            End If
                            If 2 < sPhrase.Length Then
                                pb_sSQLstringWhere = pb_sSQLstringWhere & " " & sPhraseJoin(1) & " MainIndex.ExamText LIKE '%" & sPhrase(2) & "%'"
                            End If
                            If "" <> sExcludeL Then
                                pb_sSQLstringWhere = pb_sSQLstringWhere & ") AND NOT ("
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%" & sExcludeL & "%'"
                                pb_sSQLstringWhere = pb_sSQLstringWhere & ")"
                            ElseIf "" <> sExcludeR Then
                                pb_sSQLstringWhere = pb_sSQLstringWhere & ") AND NOT ("
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%" & sExcludeR & "%'"
                                pb_sSQLstringWhere = pb_sSQLstringWhere & ")"
                            End If
                            pb_sSQLstringWhere = pb_sSQLstringWhere & ")"
                        End If
                    End If

                Else
                    ' With neither a free word nor phrases, only the exclusion is written, as
                    ' "(NOT (...))". Subject E again uses the whole-word tests and other subjects
                    ' a substring test.
                    If "" = sFreeWord Then
                        pb_sSQLstringWhere = pb_sSQLstringWhere & "("
                        If MY_SUBJECT_CODE = "E" Then
                            If "" <> sExcludeL Then
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "NOT ("
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText = '" & sExcludeL & "' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%[!0-9A-Za-z_]" & sExcludeL & "' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '" & sExcludeL & "[!0-9A-Za-z_]%' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%[!0-9A-Za-z_]" & sExcludeL & "[!0-9A-Za-z_]%'"
                                pb_sSQLstringWhere = pb_sSQLstringWhere & ")"
                            ElseIf "" <> sExcludeR Then
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "NOT ("
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText = '" & sExcludeR & "' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%[!0-9A-Za-z_]" & sExcludeR & "' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '" & sExcludeR & "[!0-9A-Za-z_]%' OR "
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%[!0-9A-Za-z_]" & sExcludeR & "[!0-9A-Za-z_]%'"
                                pb_sSQLstringWhere = pb_sSQLstringWhere & ")"
                            End If
                        Else
                            If "" <> sExcludeL Then
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "NOT ("
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%" & sExcludeL & "%'"
                                pb_sSQLstringWhere = pb_sSQLstringWhere & ")"
                            ElseIf "" <> sExcludeR Then
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "NOT ("
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%" & sExcludeR & "%'"
                                pb_sSQLstringWhere = pb_sSQLstringWhere & ")"
                            End If
                        End If
                        pb_sSQLstringWhere = pb_sSQLstringWhere & ")"
                    Else
                        ' A plain free word is split on spaces into at most five parts, the fifth
                        ' keeping any remaining spaces, and every part must occur. "a b" gives
                        ' "(MainIndex.ExamText LIKE '%a%' AND MainIndex.ExamText LIKE '%b%')",
                        ' while "a b c d e f" makes the last part "e f". A double space yields an
                        ' empty part whose pattern is '%%'.
                        Dim wd = Split(sFreeWord, " ", 5, CompareMethod.Text)
                        If 1 < wd.Length Then
                            pb_sSQLstringWhere = pb_sSQLstringWhere & "("
                            For w = LBound(wd) To UBound(wd) - 1
                                pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%" & wd(w) & "%' AND "
                            Next
                            ' The last part closes the group without a trailing AND, which is why
                            ' the loop stops one short of UBound.
                            pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%" & wd(UBound(wd)) & "%')"
                        Else
                            ' 本文のフリーワードの検索条件を追加する(分割考慮が必要と思われる)
                            pb_sSQLstringWhere = pb_sSQLstringWhere & "MainIndex.ExamText LIKE '%" & sFreeWord & "%'"
                        End If
                    End If
                End If
            Case 4      ' 分類
                ' Case 4 ORs the free word over the eight classification-name aliases that
                ' RemakeSQL also selects.
                pb_sSQLstringWhere = pb_sSQLstringWhere & "(BunruiIndex.BunruiName LIKE '%" & sFreeWord & "%' OR "
                pb_sSQLstringWhere = pb_sSQLstringWhere & " BunruiIndex_1.BunruiName LIKE '%" & sFreeWord & "%' OR "
                pb_sSQLstringWhere = pb_sSQLstringWhere & " BunruiIndex_2.BunruiName LIKE '%" & sFreeWord & "%' OR "
                pb_sSQLstringWhere = pb_sSQLstringWhere & " BunruiIndex_3.BunruiName LIKE '%" & sFreeWord & "%' OR "
                pb_sSQLstringWhere = pb_sSQLstringWhere & " BunruiIndex_4.BunruiName LIKE '%" & sFreeWord & "%' OR "
                pb_sSQLstringWhere = pb_sSQLstringWhere & " BunruiIndex_5.BunruiName LIKE '%" & sFreeWord & "%' OR "
                pb_sSQLstringWhere = pb_sSQLstringWhere & " BunruiIndex_6.BunruiName LIKE '%" & sFreeWord & "%' OR "
                pb_sSQLstringWhere = pb_sSQLstringWhere & " BunruiIndex_7.BunruiName LIKE '%" & sFreeWord & "%')"
        End Select

        ' 完成した条件でメインSQL文を作成する
        MakeBaseSQL()
        Exit Sub

Err_mdlCommon2_MakeJokenWord:
        ' エラー発生
        MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub

    ' ==============================================
    '	$Function 	: MakeBaseSQL
    '	$Description: 現在の検索テキストボックスの条件よりSQL文を完成する
    ' ----------------------------------------------
    Public Sub MakeBaseSQL()
        ' Assembles "SELECT fields FROM source" and adds WHERE and ORDER BY only when their parts
        ' are non-empty, then records the result. With fields X, source Q, an empty WHERE and
        ' order O, the statement is "SELECT X FROM Q ORDER BY O". Every MakeJoken method ends
        ' here, so each added condition becomes a new history entry.
        On Error GoTo Err_mdlCommon2_MakeBaseSQL

        ' Select文を作成する
        pb_sSQLstring = "SELECT " & pb_sSQLstringField & " FROM " & pb_sSQLstringFrom

        ' Where条件を追加する
        If pb_sSQLstringWhere <> "" Then
            ' The spaces around WHERE and ORDER BY separate them from the surrounding text, and
            ' SetWhereHistory counts on exactly one space after WHERE.
            pb_sSQLstring = pb_sSQLstring & " WHERE " & pb_sSQLstringWhere
        End If

        ' Order条件を追加する
        If pb_sSQLstringOrder <> "" Then
            pb_sSQLstring = pb_sSQLstring & " ORDER BY " & pb_sSQLstringOrder
        End If

        ' 検索条件の履歴に登録する
        AddSQLhistory()

        Exit Sub
Err_mdlCommon2_MakeBaseSQL:
        ' エラー発生
        MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)

    End Sub

    ' ==============================================
    '	$Function 	: AddSQLhistory
    '	$Description: 検索条件の履歴に登録する
    ' ----------------------------------------------
    Public Sub AddSQLhistory()
        ' The entry goes into the slot just after pb_nSearchTreeIndex, not after the previous
        ' count, so the history follows the search-tree position. ReDim Preserve sizes the array
        ' to that slot. With pb_nSearchTreeIndex 2 the array becomes 0..3 and slot 3 is written;
        ' any entries past slot 3 from an earlier, longer path are dropped.
        On Error GoTo Err_mdlCommon2_AddSQLhistory

        ' 検索条件を増やす
        pb_nSQLHistoryCount = pb_nSearchTreeIndex + 1
        ' ReDim Preserve keeps the existing entries up to the new size; a pb_nSearchTreeIndex of
        ' −1 gives slot 0.
        ReDim Preserve pb_sSQLHistory(pb_nSQLHistoryCount)
        pb_sSQLHistory(pb_nSQLHistoryCount) = pb_sSQLstring        ' 検索履歴に完成した条件のSQL文を登録する
        Exit Sub
Err_mdlCommon2_AddSQLhistory:
        ' エラー発生
        MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)

    End Sub

    ' ==============================================
    '	$Function 	: RollbackSQLHistory
    '	$Description: 現在選択されている検索条件のSQL文をSQL文の履歴から復元する(戻り、進む処理用)
    ' ----------------------------------------------
    Public Sub RollbackSQLHistory()

        ' Loads the statement stored at pb_nSearchTreeIndex itself and restores only its WHERE
        ' part. The field list, source and order keep their current values, and the next MakeJoken
        ' call builds on the restored WHERE.
        On Error GoTo Err_mdlCommon2_RollbackSQLHistory
        ' 現在の検索条件を選択する
        pb_sSQLstring = pb_sSQLHistory(pb_nSearchTreeIndex)

        ' Where条件をSQL文から設定する
        SetWhereHistory(pb_sSQLstring)
        Exit Sub
Err_mdlCommon2_RollbackSQLHistory:
        ' エラー発生
        MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)

    End Sub

    ' ==============================================
    '	$Function 	: SetWhereHistory
    '	$Description: SQL条件項目を検索履歴のSQL文からWhere条件を設定する
    '	$Param 		: sSQL: 履歴のSQL文
    '	$Return 	:
    ' ----------------------------------------------
    Public Sub SetWhereHistory(ByVal sSQL As String)
        Dim nPositionStart As Integer
        Dim nPositionEnd As Integer
        On Error GoTo Err_mdlCommon2_SetWhereHistory

        ' IndexOf is zero-based while Mid is one-based, and adding Len("WHERE") + 1 lands Mid on
        ' the space after WHERE. The end point is the zero-based position of ORDER, which as a
        ' length stops just before the space in front of it. For "SELECT a FROM b WHERE c=1 ORDER
        ' BY d", WHERE sits at 16, the start is 22, ORDER sits at 26, and Mid(sSQL, 22, 4) yields
        ' " c=1" with one leading space.
        nPositionStart = sSQL.IndexOf("WHERE") + Len("WHERE") + 1
        nPositionEnd = sSQL.IndexOf("ORDER")
        pb_sSQLstringWhere = Mid(sSQL, nPositionStart, nPositionEnd - nPositionStart)

        Exit Sub
Err_mdlCommon2_SetWhereHistory:
        ' エラー発生
        MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)

    End Sub

    '================================================================
    '　CreateObjectWord
    '　機能：Wordオートメーションのオブジェクトを作成する
    '================================================================
    Public Function CreateObjectWord(ByRef oWpObj As Object) As Boolean

        On Error GoTo Err_CreateObjectWord

        ' GetObject with no path attaches to a Word instance that is already running and returns
        ' False. If none is running it raises an error, and the handler starts a new instance with
        ' CreateObject and returns True. The result therefore tells the caller whether this call
        ' created the instance.
        oWpObj = GetObject(, "Word.Application")
        CreateObjectWord = False
        Exit Function

Err_CreateObjectWord:
        '起動していない場合はエラー
        oWpObj = CreateObject("Word.Application")
        CreateObjectWord = True
        Exit Function

    End Function
    '================================================================
    '　CreateObjectTaro
    '　機能：JXWオートメーションのオブジェクトを作成する
    '================================================================
    Public Function CreateObjectTaro(ByRef oWpObj As Object) As Boolean

        On Error GoTo Err_CreateObjectTaro

        ' Same attach-or-create pattern for the JXW.Application automation server: False when an
        ' existing instance was reached, True when CreateObject started a new one.
        oWpObj = GetObject(, "JXW.Application")
        CreateObjectTaro = False
        Exit Function

Err_CreateObjectTaro:
        '起動していない場合はエラー
        oWpObj = CreateObject("JXW.Application")
        CreateObjectTaro = True
        Exit Function

    End Function

    ' ==============================================
    '	$Function 	: GetDaimonNo2Source
    '	$Description: 指定された問題コードから、出典（生テキスト）を取得する
    '	$Param 		: sDaimonNo: 問題コード
    '	$Return 	: 取得できた出典（生テキスト）
    ' ----------------------------------------------
    Public Function GetDaimonNo2Source(ByVal sDaimonNo As String) As String

        Dim sSQL As String
        Dim connect_tb As OleDbConnection
        Dim dataset_tb As DataSet

        On Error GoTo Err_mdlCommon2_GetDaimonNo2Source

        ' The result stays "" when no row has this DaimonNo or when an error occurs. The subject
        ' decides the database: SUBJECT_LANG uses CreateLangDBConnStr and all others use
        ' CreateDBConnStr.
        GetDaimonNo2Source = ""

        connect_tb = New OleDbConnection
        If MY_SUBJECT_CODE = SUBJECT_LANG Then
            connect_tb.ConnectionString = CreateLangDBConnStr
        Else
            connect_tb.ConnectionString = CreateDBConnStr()
        End If

        ' The DaimonNo is quoted with its single quotes doubled, so it is compared as text and
        ' cannot end the literal early.
        sSQL = "SELECT SourceText FROM MainIndex WHERE DaimonNo = '" & Replace(sDaimonNo, "'", "''") & "'"

        ' The connection is never opened here. DataAdapter.Fill opens a closed connection for the
        ' query and closes it again afterwards.
        Using da As New OleDb.OleDbDataAdapter(sSQL, connect_tb)
            dataset_tb = New DataSet
            da.Fill(dataset_tb)
            Using newTable As DataTable = dataset_tb.Tables(0)
                If 0 < newTable.Rows.Count Then                                                                 ' レコードが見つかった？
                    ' Only the first matching row is read. ToString followed by "" turns a Null
                    ' SourceText into "".
                    GetDaimonNo2Source = newTable.Rows(0).Item(0).ToString & ""
                End If
            End Using
        End Using

        connect_tb.Close()
        Exit Function

Err_mdlCommon2_GetDaimonNo2Source:                                                     ' エラー
        MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Exit Function                                                                                           ' 終了処理
    End Function

    ' ==============================================
    '	$Function 	: GetDaimonToCommon
    '	$Description: 指定された問題コードから、共通番号を取得する
    '	$Param 		: sDaimonNo: 問題コード
    '	$Return 	: 取得できた共通番号
    ' ----------------------------------------------
    Public Function GetDaimonToCommon(ByVal sDaimonNo As String) As String

        Dim sSQL As String
        Dim connect_tb As OleDbConnection
        Dim dataset_tb As DataSet

        On Error GoTo Err_mdlCommon2_GetDaimonCommonNo

        ' Same lookup as GetDaimonNo2Source but it returns CommonNo; "" means either no row or an
        ' error already shown in the message box.
        GetDaimonToCommon = ""

        connect_tb = New OleDbConnection
        If MY_SUBJECT_CODE = SUBJECT_LANG Then
            connect_tb.ConnectionString = CreateLangDBConnStr
        Else
            connect_tb.ConnectionString = CreateDBConnStr()
        End If

        sSQL = "SELECT CommonNo FROM MainIndex WHERE DaimonNo = '" & Replace(sDaimonNo, "'", "''") & "'"

        Using da As New OleDb.OleDbDataAdapter(sSQL, connect_tb)
            dataset_tb = New DataSet
            da.Fill(dataset_tb)
            Using newTable As DataTable = dataset_tb.Tables(0)
                If 0 < newTable.Rows.Count Then                                                                 ' レコードが見つかった？
                    GetDaimonToCommon = newTable.Rows(0).Item(0).ToString & ""
                End If
            End Using
        End Using

        connect_tb.Close()
        Exit Function

Err_mdlCommon2_GetDaimonCommonNo:                                                     ' エラー
        MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Exit Function                                                                                           ' 終了処理
    End Function

    ' ==============================================
    '	$Function 	: GetFileNo
    '	$Description: 指定された問題コード(DaimonNo)からファイルNo(FileNo)を返す
    '	$Param 		: sDaimonNo	: 問題コード
    '				: sFileNo	: ファイルNo
    '				: nDaimonID	: 大問ID
    '	$Return 	: エラーが発生した場合はエラーメッセージが返る
    ' ----------------------------------------------
    Public Function GetFileNo(ByVal sDaimonNo As String, ByRef sFileNo As String, ByRef nDaimonID As Integer) As String
        Dim oConnect As OleDbConnection
        Dim dsMstImport As DataSet
        Dim daImport As OleDbDataAdapter
        Dim sSQL As String
        Dim sErr As String

        On Error GoTo Err_mdlCommon2_GetFileNo

        ' sFileNo is cleared first so callers see "" on every failure path; nDaimonID changes only
        ' when a row is found. The return value is "" on success, the fixed not-found text when no
        ' row joins, or Err.Description on any error.
        sFileNo = ""
        sSQL = ""
        sErr = ""

        oConnect = New OleDbConnection

        oConnect.ConnectionString = CreateDBConnStr()
        ' The two tables are joined through FileID in the WHERE clause, and the first joined row
        ' supplies FileNo and DaimonID. Unlike the two lookups above, this always queries the
        ' CreateDBConnStr database.
        sSQL = "SELECT FileIndex.FileNo, MainIndex.DaimonID FROM FileIndex, MainIndex "
        sSQL = sSQL & "WHERE MainIndex.DaimonNo = '" & Replace(sDaimonNo, "'", "''") & "' AND MainIndex.FileID = FileIndex.FileID"
        daImport = New OleDbDataAdapter(sSQL, oConnect)
        dsMstImport = New DataSet()
        daImport.Fill(dsMstImport)

        If 0 < dsMstImport.Tables(0).Rows.Count Then                                      ' レコードが見つかった？

            With dsMstImport.Tables(0)
                sFileNo = .Rows(0).Item(0) & ""
                ' With Option Strict Off the text is converted back to Integer on assignment. A
                ' Null DaimonID becomes "", which fails that conversion and ends in the error
                ' handler.
                nDaimonID = .Rows(0).Item(1) & ""

                ' Substring(4) keeps "EFGHJKLMNPQRSTUV". When FileNo starts with one of those
                ' letters, it is cut to six characters and the problem number is appended as one
                ' character: 0–9 as the digit, 10 and above as letters from A. FileNo "E123456X"
                ' with DaimonID 12 becomes "E12345C". A FileNo shorter than six characters makes
                ' Substring fail, and the error text is returned.
                If 0 <= "ABCDEFGHJKLMNPQRSTUV".Substring(4).IndexOf(sFileNo.Substring(0, 1)) Then
                    Dim sDaimonID As String
                    If nDaimonID < 10 Then
                        sDaimonID = nDaimonID
                    Else
                        sDaimonID = Chr(Asc("A") + (nDaimonID - 10))
                    End If
                    sFileNo = sFileNo.Substring(0, 6) & sDaimonID
                End If
            End With

            sErr = ""
        Else
            sErr = "該当するデータがありません"                                                     ' レコードが見つからない
        End If

        GetFileNo = sErr
        Exit Function

Err_mdlCommon2_GetFileNo:                                                     ' エラー
        GetFileNo = Err.Description
        Exit Function
    End Function

    ' -------------------------------------------------------------------------
    ' <summary>
    '    音声ファイルのサウンド再生処理
    ' </summary>
    ' --- PARAMETER -----------------------------------------------------------
    ' * sPathName : 音声ファイルのパス名　※拡張子はwav形式であること
    ' -------------------------------------------------------------------------
    Public Sub PlaySoundFile(sPathName As String)
        ' SoundPlayer.Play starts playback without waiting. Any exception, such as a missing file
        ' or an unsupported format, is swallowed, so a failed playback gives the caller no sign.
        Try
            Using sp As New System.Media.SoundPlayer(sPathName)
                sp.Play()
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ' ==============================================
    '	$Function 	: CreateDBConnStr
    '	$Description: 検索に使用する MainIndex.mdb の MainIndex テーブル の 
    '				: DBオープン文字列を作成する
    '	$Return 	: DBオープン文字列
    ' ----------------------------------------------
    Public Function CreateDBConnStr() As String
        Dim sDBConnStr As String

        ' Builds a Jet 4.0 OLE DB connection string for the database at pb_sIndexFilePath, with
        ' the database password option set. Nothing here checks that the file exists; failures
        ' surface when a connection uses the string.
        sDBConnStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & pb_sIndexFilePath & ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD;"
        CreateDBConnStr = sDBConnStr
    End Function

    Public Function CreateMasterDBConnStr() As String
        Dim sDBConnStr As String

        ' Drops the last four characters of pb_sIndexFilePath, the extension in the usual case,
        ' and adds "_Master.mdb", so "IndexTbl_E.mdb" becomes "IndexTbl_E_Master.mdb".
        ' fnUpdateMasterMDB derives its master path the same way, so the two have to stay in step.
        sDBConnStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Left(pb_sIndexFilePath, pb_sIndexFilePath.Length - 4) & "_Master.mdb;Jet OLEDB:Database Password=YOUR_DB_PASSWORD;"
        CreateMasterDBConnStr = sDBConnStr
    End Function


    ' ==============================================
    '	$Function 	: SetPaperSizeList
    '	$Description: ワード・一太郎用紙 リストを更新する
    '	$Function 	: sWpApp		Optional	Nothing :ワード・一太郎の指定無し
    '								"WORD"			:ワード
    '								以外			:一太郎
    '	$Return 	: void
    ' ----------------------------------------------
    Public Sub SetPaperSizeList(lboxSelectFormat As ListBox, ByVal sWpApp As String)
        Dim FileName As String
        Dim sStr As String
        Dim sStrTempDir As String

        On Error GoTo Err_mdlCommon2_SetPaperSizeList
        sStr = ""
        sStrTempDir = ""
        FileName = ""

        ' A missing list box ends the method before anything is touched.
        If lboxSelectFormat Is Nothing Then
            Exit Sub
        End If

        sStrTempDir = LanrimexCommonSettings.Instance.initTempDir
        lboxSelectFormat.Items.Clear()

        ' An sWpApp equal to "word" in any letter case selects the Word subfolder of the temp
        ' directory. Any other non-Nothing value selects the other template subfolder, and Nothing
        ' falls back to the Word folder.
        If Not IsNothing(sWpApp) Then
            'ワード・一太郎が指定された場合、そのドライブ以下の該当ディクトリから
            If sWpApp.ToLower = "Word".ToLower Then
                ' Path.Combine builds the folder path plus "*.*", so Dir lists every file and the
                ' extension filter below picks out the templates.
                FileName = Path.Combine(sStrTempDir, "Word", "*.*")
            Else
                FileName = Path.Combine(sStrTempDir, "Ichitaro", "*.*")
            End If
        Else
            FileName = Path.Combine(sStrTempDir, "Word", "*.*")             '　無し
        End If

        ' Dir with a pattern returns the first matching name, and Dir() with no argument continues
        ' the same listing until it returns "". The loop therefore must not call Dir with a new
        ' pattern in between.
        sStr = Dir(FileName)
        Do While sStr <> ""
            If Not IsNothing(sWpApp) Then
                If sWpApp.ToLower = "Word".ToLower Then
                    ' Only .dot and .dotx files are listed for Word, and only .jtt and .jttc for
                    ' the other application, compared case-insensitively.
                    If IO.Path.GetExtension(sStr).ToLower = ".dot" Or IO.Path.GetExtension(sStr).ToLower = ".dotx" Then
                        lboxSelectFormat.Items.Add(sStr)
                    End If
                Else
                    If IO.Path.GetExtension(sStr).ToLower = ".jtt" Or IO.Path.GetExtension(sStr).ToLower = ".jttc" Then
                        lboxSelectFormat.Items.Add(sStr)
                    End If
                End If
            Else
                If IO.Path.GetExtension(sStr).ToLower = ".dot" Or IO.Path.GetExtension(sStr).ToLower = ".dotx" Then
                    lboxSelectFormat.Items.Add(sStr)
                End If
            End If
            sStr = Dir()
        Loop
        ' After the list is filled, its first entry is selected.
        lboxSelectFormat.SelectedIndex = 0                                      ' 選択状態を元に戻す
        Exit Sub
Err_mdlCommon2_SetPaperSizeList:
        ' エラー発生
        MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
    End Sub
    ' ==============================================
    '	$Function 	: ViewOutputLayout
    '	$Description: 出力レイアウトの見本を表示する
    '	$Return 	: void
    ' ----------------------------------------------
    Public Sub ViewOutputLayout(nLayout As Integer, rchSampleArea As C1.WPF.RichTextBox.C1RichTextBox)
        ' Hides selection highlighting while the method selects text to reset its formatting.
        rchSampleArea.HideSelection = True
        With rchSampleArea

            ' すべての文字を白で塗りつぶす
            .Select(0, .Text.Length)
            .SelectionBackground = .Background
            .Selection.FontFamily = .FontFamily
            .Selection.FontSize = .FontSize
            .Selection.FontStyle = .FontStyle
            .Select(0, 0)

            ' Layout 1 shows both questions and then both answers; layout 2 each question followed
            ' by its answer; layout 3 questions only; layout 4 answers only. Any other number
            ' keeps the old text, with only the formatting reset.
            Select Case nLayout
                Case 1
                    ' Each header line is a 7-character label, and each filler line is nine spaced
                    ' marks plus a trailing space, 19 characters.
                    .Text = " 【問題１】 " & vbCrLf & " 〓 〓 〓 〓 〓 〓 〓 〓 〓 " & vbCrLf & " 【問題２】 " & vbCrLf & " 〓 〓 〓 〓 〓 〓 〓 〓 〓 " & vbCrLf & _
                            " 【解答１】 " & vbCrLf & " 〓 〓 〓 〓 〓 〓 〓 〓 〓 " & vbCrLf & " 【解答２】 " & vbCrLf & " 〓 〓 〓 〓 〓 〓 〓 〓 〓 "

                    ' The offsets step by 28: a 7-character header, a line break, the 19-character
                    ' filler and another line break, with each break counted as one position. The
                    ' headers at 0, 28, 56 and 84 are coloured, and the 19-character range right
                    ' after each header is made 4 points smaller.
                    .GetTextRange(0, 7).Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 255))
                    .GetTextRange(7, 19).FontSize = .FontSize - 4
                    .GetTextRange(28, 7).Foreground = New SolidColorBrush(Color.FromRgb(255, 0, 0))
                    .GetTextRange(35, 19).FontSize = .FontSize - 4
                    .GetTextRange(56, 7).Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 255))
                    .GetTextRange(63, 19).FontSize = .FontSize - 4
                    .GetTextRange(84, 7).Foreground = New SolidColorBrush(Color.FromRgb(255, 0, 0))
                    .GetTextRange(91, 19).FontSize = .FontSize - 4
                Case 2
                    .Text = " 【問題１】 " & vbCrLf & " 〓 〓 〓 〓 〓 〓 〓 〓 〓 " & vbCrLf & " 【解答１】 " & vbCrLf & " 〓 〓 〓 〓 〓 〓 〓 〓 〓 " & vbCrLf & _
                            " 【問題２】 " & vbCrLf & " 〓 〓 〓 〓 〓 〓 〓 〓 〓 " & vbCrLf & " 【解答２】 " & vbCrLf & " 〓 〓 〓 〓 〓 〓 〓 〓 〓 "

                    ' Blue marks the first item and red the second, as in layout 1. Here 問題１ and
                    ' 解答１ come first and are blue, and 問題２ and 解答２ are red.
                    .GetTextRange(0, 7).Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 255))
                    .GetTextRange(7, 19).FontSize = .FontSize - 4
                    .GetTextRange(28, 7).Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 255))
                    .GetTextRange(35, 19).FontSize = .FontSize - 4
                    .GetTextRange(56, 7).Foreground = New SolidColorBrush(Color.FromRgb(255, 0, 0))
                    .GetTextRange(63, 19).FontSize = .FontSize - 4
                    .GetTextRange(84, 7).Foreground = New SolidColorBrush(Color.FromRgb(255, 0, 0))
                    .GetTextRange(91, 19).FontSize = .FontSize - 4
                Case 3
                    ' Layouts 3 and 4 have only two blocks, so only the ranges at 0, 7, 28 and 35
                    ' are formatted.
                    .Text = " 【問題１】 " & vbCrLf & " 〓 〓 〓 〓 〓 〓 〓 〓 〓 " & vbCrLf & " 【問題２】 " & vbCrLf & " 〓 〓 〓 〓 〓 〓 〓 〓 〓 "

                    .GetTextRange(0, 7).Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 255))
                    .GetTextRange(7, 19).FontSize = .FontSize - 4
                    .GetTextRange(28, 7).Foreground = New SolidColorBrush(Color.FromRgb(255, 0, 0))
                    .GetTextRange(35, 19).FontSize = .FontSize - 4
                Case 4
                    .Text = " 【解答１】 " & vbCrLf & " 〓 〓 〓 〓 〓 〓 〓 〓 〓 " & vbCrLf & " 【解答２】 " & vbCrLf & " 〓 〓 〓 〓 〓 〓 〓 〓 〓 "

                    .GetTextRange(0, 7).Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 255))
                    .GetTextRange(7, 19).FontSize = .FontSize - 4
                    .GetTextRange(28, 7).Foreground = New SolidColorBrush(Color.FromRgb(255, 0, 0))
                    .GetTextRange(35, 19).FontSize = .FontSize - 4
            End Select

        End With

    End Sub
    ' ==============================================
    '	$Function 	: GetMaxTestRenban
    '	$Description: 最大テスト実行キーを返す
    '	$Function 	: nTestKey　　返されるテスト実行キー
    '                 sErrMsg 　　エラーが発生した場合のエラーメッセージが返る
    '	$Return 	: エラーナンバー
    ' ----------------------------------------------
    Public Function GetMaxTestRenban(ByRef nTestKey As Integer, ByRef sErrMsg As String) As String
        ' Returns "" on success, or the error number as text with sErrMsg holding the description.
        ' nTestKey receives the largest TestKey.
        Dim sErrNo As String
        Dim sSQL As String           ' SQL文
        Dim dataset_tb As DataSet
        sErrNo = ""

        On Error GoTo Err_mdlCommon2_GetMaxTestRenban

        sErrMsg = ""

        Using cn As New OleDb.OleDbConnection

            cn.ConnectionString = CreateDBConnStr()

            ' MAX yields a single value, read from the first row of the filled table.
            sSQL = "SELECT MAX(TestKey) FROM TestLogIndex"
            Using da As New OleDb.OleDbDataAdapter(sSQL, cn)
                dataset_tb = New DataSet
                da.Fill(dataset_tb)
                Using newTable As DataTable = dataset_tb.Tables(0)
                    If 0 < newTable.Rows.Count Then
                        ' MAX over an empty table still returns one row whose value is Null, which
                        ' ToString turns into "". Prefixing "0" makes that "0", and the implicit
                        ' conversion gives 0. A maximum of 57 becomes "057" and then 57.
                        nTestKey = "0" & newTable.Rows(0).Item(0).ToString
                    Else
                        nTestKey = 0
                    End If
                End Using
            End Using
            cn.Close()
        End Using
        GetMaxTestRenban = sErrNo
        Exit Function
Err_mdlCommon2_GetMaxTestRenban:
        sErrNo = Err.Number
        sErrMsg = Err.Description
        GetMaxTestRenban = sErrNo
        Exit Function
    End Function

    ' ==============================================
    '	$Function 	: GetMaxTestID
    '	$Description: 最大GetMaxTestIDを返す
    '	$Function 	: nTestID　　返されるGetMaxTestID
    '                 sErrMsg 　　エラーが発生した場合のエラーメッセージが返る
    '	$Return 	: エラーナンバー
    ' ----------------------------------------------
    Public Function GetMaxTestID(ByRef nTestID As Integer, ByRef sErrMsg As String) As String
        ' Same pattern as GetMaxTestRenban, for the largest TestID.
        Dim sErrNo As String
        Dim sSQL As String           ' SQL文
        Dim dataset_tb As DataSet
        sErrNo = ""

        On Error GoTo Err_mdlCommon2_GetMaxTestID

        sErrMsg = ""

        Using cn As New OleDb.OleDbConnection

            cn.ConnectionString = CreateDBConnStr()

            sSQL = "SELECT MAX(TestID) FROM TestLogIndex"
            Using da As New OleDb.OleDbDataAdapter(sSQL, cn)
                dataset_tb = New DataSet
                da.Fill(dataset_tb)
                Using newTable As DataTable = dataset_tb.Tables(0)
                    If 0 < newTable.Rows.Count Then
                        ' Same trick: a Null maximum becomes "0" and converts to 0.
                        nTestID = "0" & newTable.Rows(0).Item(0).ToString
                    Else
                        nTestID = 0
                    End If
                End Using
            End Using
            cn.Close()
        End Using
        GetMaxTestID = sErrNo
        Exit Function
Err_mdlCommon2_GetMaxTestID:
        sErrNo = Err.Number
        sErrMsg = Err.Description
        GetMaxTestID = sErrNo
        Exit Function
    End Function

    ' ==============================================
    '	$Function 	: AddTestLogIndex
    '	$Description: TestLogIndexテーブルにレコードを追加する
    '	$Function 	: typHistory　　TestLogIndexテーブルに追加するレコード
    '                 sErrMsg 　　エラーが発生した場合のエラーメッセージが返る
    '	$Return 	: エラーナンバー
    ' ----------------------------------------------
    Public Function AddTestLogIndex(typHistory As HISTORY, ByRef sErrMsg As String) As String
        Dim sErrNo As String
        Dim sSQL As String           ' SQL文

        sErrNo = ""

        On Error GoTo Err_mdlCommon2_AddTestLogIndex

        sErrMsg = ""

        ' No column list is given, so the sixteen values must follow the column order of
        ' TestLogIndex exactly. Text values are quoted with single quotes doubled. The date goes
        ' in as quoted text in yyyy/MM/dd HH:mm:ss form, and nMondaiNo is quoted as text. Fields
        ' handled with the .Replace method must not be Nothing; if one is, the resulting error
        ' comes back as the error number.
        sSQL = "INSERT INTO TestLogIndex VALUES(" & _
                                               typHistory.nTestKey.ToString & "," & _
                                               typHistory.nTestID.ToString & "," & _
                                               "'" & typHistory.dtDate.ToString("yyyy/MM/dd HH:mm:ss") & "'," & _
                                               "'" & Replace(typHistory.sFileNo, "'", "''") & "'," & _
                                               "'" & Replace(typHistory.sNendoCode, "'", "''") & "'," & _
                                               "'" & typHistory.sDaigakumei.Replace("'", "''") & "'," & _
                                               "'" & typHistory.sNitteiHoushiki.Replace("'", "''") & "'," & _
                                               "'" & typHistory.sGakubuGakka.Replace("'", "''") & "'," & _
                                               "'" & typHistory.nMondaiNo.ToString & "'," & _
                                               "'" & typHistory.sFindItems.Replace("'", "''") & "'," & _
                                               "'" & typHistory.sMemo.Replace("'", "''") & "'," & _
                                               "'" & typHistory.sDaimonNo.Replace("'", "''") & "'," & _
                                               "'" & typHistory.sKousyuName.Replace("'", "''") & "'," & _
                                               "'" & typHistory.sPrefName.Replace("'", "''") & "'," & _
                                               "'" & typHistory.sCommonNo.Replace("'", "''") & "'," & _
                                               "'" & typHistory.sSetName.Replace("'", "''") & "')"

        ' The connection is opened explicitly because ExecuteNonQuery, unlike DataAdapter.Fill,
        ' does not open it.
        Using cn As New OleDb.OleDbConnection
            cn.ConnectionString = CreateDBConnStr()
            cn.Open()
            Using cmd As New OleDb.OleDbCommand(sSQL, cn)
                cmd.ExecuteNonQuery()
            End Using
            cn.Close()
        End Using
        AddTestLogIndex = sErrNo
        Exit Function
Err_mdlCommon2_AddTestLogIndex:
        sErrNo = Err.Number
        sErrMsg = Err.Description
        AddTestLogIndex = sErrNo
        Exit Function
    End Function

    ' ==============================================
    '	$Function 	: IsWebUpdateExecute
    ' 	$Description: WEBアップデートチェック間隔の経過確認
    ' 	$Param 		: nUpdateMode : チェック間隔 (0=24時間 1=7日間 2=1月間 それ以外=期限無し[False返却])
    ' 	$Return 	: True:期限切れ  False:期間内
    ' ----------------------------------------------
    Public Function IsWebUpdateExecute(ByVal nUpdateMode As Integer) As Boolean

        Dim dtNow As DateTime
        Dim dtChk As DateTime
        Dim sChkTime As String
        IsWebUpdateExecute = False

        ' Modes outside 0–2 return False before the error handler is installed, meaning no check
        ' interval applies.
        If nUpdateMode < 0 Or 2 < nUpdateMode Then
            Exit Function
        End If

        On Error GoTo Err_mdlCommon_IsWebUpdateExecute

        ' Formatting Now as text and converting it back drops fractions of a second, so the
        ' current time is compared at whole-second precision, like the stored text.
        dtNow = Format(Now(), "yyyy/MM/dd HH:mm:ss")
        dtChk = dtNow

        ' 前回チェック時(期限日付算出の基準時間)
        Using baseKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryView.Registry32)
            ' Reads the current user's hive in the 32-bit registry view, under a subkey that
            ' includes subjectNameEN, so each subject keeps its own last-check time. If the key is
            ' absent, dtChk stays equal to dtNow and every interval test below fails, giving
            ' False.
            Using regKey = baseKey.OpenSubKey("SOFTWARE\LANRILOR\LANRIMEX2019\" & LanrimexSettings.Instance.subjectNameEN, Microsoft.Win32.RegistryKeyPermissionCheck.Default)
                If regKey IsNot Nothing Then
                    sChkTime = regKey.GetValue("WebUpdateTime", "").ToString
                    ' A key with no stored time returns True at once, so a first run always leads
                    ' to an update check.
                    If sChkTime <> "" Then
                        ' The stored text is parsed as a date literal inside # delimiters.
                        ' Unreadable text raises an error, and the handler returns False.
                        dtChk = CDate("#" & sChkTime & "#")
                    Else
                        IsWebUpdateExecute = True
                        Exit Function
                    End If
                    '基準時間 >= 現在日付なら更新不能と判定[False返却]
                    If dtNow <= dtChk Then
                        Exit Function
                    End If
                    regKey.Close()
                End If
            End Using
            baseKey.Close()
        End Using

        ' Each mode adds its interval to the stored time and returns True once that moment has
        ' passed. With mode 1, a check 8 days ago gives True and one 3 days ago gives False. Mode
        ' 2 uses DateAdd's calendar-month arithmetic.
        Select Case nUpdateMode
            '更新期限チェック
            '基準時間 + チェック間隔 <= dtNow ならば更新期限切れと判定[True返却]
            Case 0  ' 24時間
                If DateAdd(DateInterval.Hour, 24, dtChk) <= dtNow Then
                    IsWebUpdateExecute = True
                    Exit Function
                End If
            Case 1  ' 7日間
                If DateAdd(DateInterval.Day, 7, dtChk) <= dtNow Then
                    IsWebUpdateExecute = True
                    Exit Function
                End If
            Case 2  ' 1月間
                If DateAdd(DateInterval.Month, 1, dtChk) <= dtNow Then
                    IsWebUpdateExecute = True
                    Exit Function
                End If
        End Select
        Exit Function

Err_mdlCommon_IsWebUpdateExecute:                                                       ' エラー
    End Function

    ' ==============================================
    '	$Function 	: CopyMDB_MasterToUser
    '	$Description: 年度の選択状態に従い、マスターDBからユーザーDBへデータを移行・更新する
    ' ----------------------------------------------
    Public Sub CopyMDB_MasterToUser(Optional ByVal bViewProgress As Boolean = True)
        ' Brings the user's MainIndex in line with YearSelect, using the master database as the
        ' source. First a pending update file, if present, is merged into the master by
        ' fnUpdateMasterMDB. Then each year from 2000 to 2019 is sorted into three lists, applied
        ' in order: delete deselected years, delete and unselect selected years whose support
        ' entry is False, then copy the import years from the master and mark them selected.
        Dim oConnectTmp As OleDb.OleDbConnection   ' _Master.mdb用
        Dim oConnect As OleDb.OleDbConnection      ' MainIndex.mdb用
        Dim cmd As OleDb.OleDbCommand
        Dim dtsMain As DataSet                     ' _Master.mdbのMainIndexテーブル用データセット
        Dim dtsTarget As DataSet                   ' MainIndex.mdbのYearSelectテーブル用データセット
        Dim sSQL As String                         ' SQL文
        Dim sWork As String
        Dim sSelectYears As String
        Dim sImportYears As String
        Dim sAllYears As String
        Dim bConnectOpened As Boolean = False
        Dim pg As ProgressWindow = Nothing
        Dim sUpdatedMasterFilePath As String = ""
        If bViewProgress Then
            pg = New ProgressWindow()
        End If
        ' The update file name is built from the subject code, so subject E looks for
        ' "IndexTbl_E_Master_add.mdb" in databaseDir. fnUpdateMasterMDB deletes the file after a
        ' successful merge, so each file is merged once.
        Dim sUpdateMasterFilePath As String = Path.Combine(LanrimexCommonSettings.Instance.databaseDir, "IndexTbl_" & MY_SUBJECT_CODE & "_Master_add.mdb")
        If System.IO.File.Exists(sUpdateMasterFilePath) Then
            sUpdatedMasterFilePath = fnUpdateMasterMDB(sUpdateMasterFilePath, pg)
            ' fnUpdateMasterMDB returns "" on success or an error message. A message is shown as a
            ' warning and stops the transfer before the user database is touched.
            If sUpdatedMasterFilePath <> "" Then
                If pg IsNot Nothing Then
                    pg.Close()
                    pg = Nothing
                End If
                MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & sUpdatedMasterFilePath, "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If
            ' After a successful merge, sUpdatedMasterFilePath holds the marker "DONE". It is only
            ' tested for being non-empty, and it makes selected, supported years be imported again
            ' from the refreshed master.
            sUpdatedMasterFilePath = "DONE"
        End If

        oConnect = New OleDb.OleDbConnection

        Try
            dtsTarget = New DataSet
            oConnect.ConnectionString = CreateDBConnStr()

            ' Years are read newest first; the order does not change which list a year joins.
            sSQL = "SELECT * FROM YearSelect ORDER BY Year DESC"
            Dim da1 As New OleDb.OleDbDataAdapter(sSQL, oConnect)
            da1.Fill(dtsTarget, "t_YearSelect")

            sAllYears = ""
            sSelectYears = ""
            sImportYears = ""
            For nNum = 0 To dtsTarget.Tables("t_YearSelect").Rows.Count - 1
                With dtsTarget.Tables("t_YearSelect").Rows(nNum)
                    Dim nNendo As Integer = CInt(Val(.Item("Year")))
                    ' Years outside 2000–2019 are ignored, which also keeps nNendo − 2000 within
                    ' the support indexes 0–19.
                    If 2000 <= nNendo And nNendo <= Val("2019") Then
                        ' A selected year with support False goes to sSelectYears. A selected year
                        ' with support True is re-imported only after a master merge. An
                        ' unselected year always goes to sAllYears for deletion, and is also
                        ' queued for import when its support entry is True.
                        If .Item("Select") = True Then                                      ' 選択されている年度？
                            If LanrimexUserSettings.Instance.support(nNendo - 2000) = False Then            ' 移行した？
                                ' D4 formatting writes four digits, and each entry is preceded by
                                ' a comma, so a list reads like ",2018,2019".
                                sSelectYears = sSelectYears & "," & nNendo.ToString("D4")   ' 移行へ
                            ElseIf sUpdatedMasterFilePath <> "" Then                        ' 更新する？
                                sImportYears = sImportYears & "," & nNendo.ToString("D4")   ' 更新へ
                            End If
                        Else
                            sAllYears = sAllYears & "," & nNendo.ToString("D4")              ' 入試情報更新へ
                            If LanrimexUserSettings.Instance.support(nNendo - 2000) = True Then             ' 移行している？
                                sImportYears = sImportYears & "," & nNendo.ToString("D4")   ' 更新へ
                            End If
                        End If
                    End If
                End With
            Next

            ' 更新・移行・入試情報更新する年度がない？
            If "" = sImportYears And _
               "" = sSelectYears And _
               "" = sAllYears Then
                ' Nothing to do when all three lists are empty. The connection was never opened,
                ' and the Finally block still closes any progress window.
                Exit Sub
            End If

            oConnect.Open()
            bConnectOpened = True
            ' One command object on the open user connection is reused for every delete, update
            ' and insert below.
            cmd = New OleDb.OleDbCommand
            cmd.Connection = oConnect

            ' 先に年度指定で入試情報を更新する
            If "" <> sAllYears Then
                ' Prefixing "0" turns ",2018,2019" into "0,2018,2019", so the IN list has no
                ' leading comma; the extra 0 entry is harmless to the list.
                sAllYears = "0" & sAllYears
                ' Deselected years are deleted first, before any import, and years that are
                ' deselected but supported are then copied back from the master in the import
                ' step.
                cmd.CommandText = "DELETE FROM MainIndex WHERE NendoCode IN(" & sAllYears & ")"
                cmd.ExecuteNonQuery()
            End If

            ' 次に年度指定で移行する
            If "" <> sSelectYears Then
                If bViewProgress Then
                    ' Before the first visible step, every application window is collapsed and the
                    ' progress window is shown; DoEvents lets it paint.
                    If Not pg.IsVisible Then
                        For Each objWin In My.Application.Windows
                            objWin.Visibility = Visibility.Collapsed
                        Next
                        pg.Show()
                        DoEvents()
                    End If
                End If

                If bViewProgress Then
                    pg.PerformStep()
                    DoEvents()
                End If
                'MainIndexの移行した年度のレコードを削除する
                sSelectYears = "0" & sSelectYears
                ' Rows for these years are removed from the user MainIndex, and the next statement
                ' resets their YearSelect entries to False.
                cmd.CommandText = "DELETE FROM MainIndex WHERE NendoCode IN(" & sSelectYears & ")"
                cmd.ExecuteNonQuery()
                'YearSelectの移行した年度のレコードを未選択状態に更新する
                cmd.CommandText = "UPDATE YearSelect SET [Select] = False WHERE Year IN(" & sSelectYears & ")"
                cmd.ExecuteNonQuery()
            End If

            ' 最後に年度指定で追加(更新)する
            If "" <> sImportYears Then
                If bViewProgress Then
                    If Not pg.IsVisible Then
                        For Each objWin In My.Application.Windows
                            objWin.Visibility = Visibility.Collapsed
                        Next
                        pg.Show()
                        DoEvents()
                    End If
                End If

                ' The import reads from the database named by CreateMasterDBConnStr, which after a
                ' merge holds the refreshed data.
                oConnectTmp = New OleDb.OleDbConnection
                oConnectTmp.ConnectionString = CreateMasterDBConnStr()
                sImportYears = "0" & sImportYears
                ' Only master rows for the import years are read, and the "0"-prefixed list keeps
                ' the IN clause valid.
                sSQL = "SELECT * FROM MainIndex WHERE NendoCode IN(" & sImportYears & ")"
                dtsMain = New DataSet
                Dim da As New OleDb.OleDbDataAdapter(sSQL, oConnectTmp)
                da.Fill(dtsMain)

                If bViewProgress Then
                    ' The progress maximum is the row count minus one, because PerformStep runs
                    ' once per row.
                    pg.SetMaximum = dtsMain.Tables(0).Rows.Count - 1
                End If

                With dtsMain.Tables(0)
                    For nNum = 0 To .Rows.Count - 1

                        If bViewProgress Then
                            pg.PerformStep()
                            DoEvents()
                        End If

                        ' INSERT文作成
                        sSQL = "INSERT INTO MainIndex (FileID,DaimonID,NendoCode,UnivCode,DaimonNo,DocExistCode,AnsExistCode,Bunrui1,Bunrui2,Bunrui3,Bunrui4,Bunrui5,Bunrui6,Bunrui7,Bunrui8,KaihouCode,NanidoCode,ExamText,MainMemo,ExtraMemo,UserFlag,UpdateDate,UpdateVer,CommonNo,SourceText"

                        ' The column list above and the values written below must line up one for
                        ' one.
                        sSQL = sSQL & ")"
                        sSQL = sSQL & "VALUES("
                        ' Builds the eight classification values as one comma-framed run. Each
                        ' value is appended with a trailing comma, and any ",," left by an empty
                        ' value becomes ",Null,". Bunrui1 12 and an empty Bunrui2 give ",12," and
                        ' then ",12,,", which turns into ",12,Null,". The leading comma also
                        ' follows AnsExistCode, and the trailing one comes before KaihouCode.
                        sWork = Replace("," & .Rows(nNum).Item("Bunrui1") & ",", ",,", ",Null,")
                        sWork = Replace(sWork & .Rows(nNum).Item("Bunrui2") & ",", ",,", ",Null,")
                        sWork = Replace(sWork & .Rows(nNum).Item("Bunrui3") & ",", ",,", ",Null,")
                        sWork = Replace(sWork & .Rows(nNum).Item("Bunrui4") & ",", ",,", ",Null,")
                        sWork = Replace(sWork & .Rows(nNum).Item("Bunrui5") & ",", ",,", ",Null,")
                        sWork = Replace(sWork & .Rows(nNum).Item("Bunrui6") & ",", ",,", ",Null,")
                        sWork = Replace(sWork & .Rows(nNum).Item("Bunrui7") & ",", ",,", ",Null,")
                        sWork = Replace(sWork & .Rows(nNum).Item("Bunrui8") & ",", ",,", ",Null,")

                        ' Numeric fields are written bare and only DaimonNo is quoted, so the
                        ' order here must match the column list one for one.
                        sSQL = sSQL _
                        & "" & .Rows(nNum).Item("FileID") & "," _
                        & "" & .Rows(nNum).Item("DaimonID") & "," _
                        & "" & .Rows(nNum).Item("NendoCode") & "," _
                        & "" & .Rows(nNum).Item("UnivCode") & "," _
                        & "'" & Replace("" & .Rows(nNum).Item("DaimonNo"), "'", "''") & "'," _
                        & "" & .Rows(nNum).Item("DocExistCode") & "," _
                        & "" & .Rows(nNum).Item("AnsExistCode") _
                        & sWork _
                        & "" & .Rows(nNum).Item("KaihouCode") & "," _
                        & "" & .Rows(nNum).Item("NanidoCode") & "," _
                        & ""

                        ' Prefixing "" turns a Null into "", and Replace returns Nothing for an
                        ' empty string. An empty or Null text field is therefore written as a
                        ' single space rather than ''.
                        sWork = Replace("" & .Rows(nNum).Item("ExamText"), "'", "''")      ' 問題・解答本文
                        If sWork Is Nothing Then
                            sWork = " "
                        End If
                        sSQL = sSQL & "'" & sWork & "',"

                        sWork = Replace("" & .Rows(nNum).Item("MainMemo"), "'", "''")      ' メイン（著作権者・年号・著作権番号・挿入図）
                        If sWork Is Nothing Then
                            sWork = " "
                        End If
                        sSQL = sSQL & "'" & sWork & "',"

                        sWork = Replace("" & .Rows(nNum).Item("ExtraMemo"), "'", "''")      ' サブ   （掲載頁・備考）
                        If sWork Is Nothing Then
                            sWork = " "
                        End If
                        sSQL = sSQL & "'" & sWork & "',"

                        sSQL = sSQL _
                        & "" & .Rows(nNum).Item("UserFlag") & "," _
                        & ""
                        ' A missing UpdateDate is written as Null; otherwise only its date part is
                        ' kept, as a #yyyy/MM/dd# literal.
                        If "" & (.Rows(nNum).Item("UpdateDate") & "") = "" Then
                            sSQL = sSQL & "Null" & ","
                        Else
                            sSQL = sSQL & "#" & Format(.Rows(nNum).Item("UpdateDate"), "yyyy/MM/dd") & "#" & ","
                        End If
                        ' UpdateVer goes in unquoted, while CommonNo and SourceText are quoted
                        ' with doubled quotes; each empty value becomes Null.
                        If .Rows(nNum).Item("UpdateVer") & "" = "" Then
                            sSQL = sSQL & "Null" & ","
                        Else
                            sSQL = sSQL & "" & .Rows(nNum).Item("UpdateVer") & "" & ","
                        End If
                        If .Rows(nNum).Item("CommonNo") & "" = "" Then
                            sSQL = sSQL & "Null" & ","
                        Else
                            sSQL = sSQL & "'" & Replace("" & .Rows(nNum).Item("CommonNo"), "'", "''") & "'" & ","
                        End If
                        If .Rows(nNum).Item("SourceText") & "" = "" Then
                            sSQL = sSQL & "Null"
                        Else
                            sSQL = sSQL & "'" & Replace("" & .Rows(nNum).Item("SourceText"), "'", "''") & "'"
                        End If
                        sSQL = sSQL & ")"
                        cmd.CommandText = sSQL
                        ' INSERT文実行
                        Try
                            ' A failed insert, such as a row whose key already exists, is skipped
                            ' and the loop continues without reporting it.
                            cmd.ExecuteNonQuery()
                        Catch ex As Exception
                            ' 同一キーのレコードが既に存在する場合

                        End Try

                    Next
                End With

                If bViewProgress Then
                    pg.Complete()
                    DoEvents()
                End If

                'YearSelectテーブルの移行年度を選択に更新する
                cmd.CommandText = "UPDATE YearSelect SET [Select] = True WHERE Year IN(" & sImportYears & ")"
                ' sImportYears already carries the "0" prefix, so the same list marks the imported
                ' years as selected.
                cmd.ExecuteNonQuery()
            End If

            ' On success the connection and the progress window are closed here.
            oConnect.Close()
            If pg IsNot Nothing Then
                pg.Close()
                pg = Nothing
            End If
            bConnectOpened = False

        Catch ex As Exception
            ' On an error the open connection is closed and the message shown. The Finally block
            ' closes the progress window on every path, including the early exit when there is
            ' nothing to do.
            If bConnectOpened Then
                oConnect.Close()
                If bViewProgress Then
                    If pg IsNot Nothing Then
                        pg.Close()
                        pg = Nothing
                    End If
                End If
            End If
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            If pg IsNot Nothing Then
                pg.Close()
                pg = Nothing
            End If
        End Try

    End Sub

    ' ==============================================
    '	$Function 	: fnUpdateMasterMDB
    '	$Description: 指定された基幹DB更新用mdbファイルのﾃﾞｰﾀで_Master.mdbを更新する
    '	$Function 	: sUpdateMasterFilePath - 指定された基幹DB更新用mdbファイル
    '                 pg　　　　　　　　　　 - ﾌﾟﾛｸﾞﾚｽﾊﾞｰ
    '	$Return 	: エラーが発生した場合はエラーメッセージが返される
    ' ----------------------------------------------
    Private Function fnUpdateMasterMDB(ByVal sUpdateMasterFilePath As String, ByVal pg As ProgressWindow) As String
        ' Merges an update file into the master database through a working copy. The steps: copy
        ' the master, optionally move memo edits from an older database into the update file,
        ' insert every update row into the copy, back up the master, put the copy in its place,
        ' and delete the update file. Each step runs only while sErr is empty, so the first
        ' failure skips the rest and its message is returned. An empty return means success.
        Dim oConnectMain As OleDbConnection
        Dim oConnectMaster As OleDbConnection
        Dim cmd As OleDbCommand
        Dim ds As DataSet
        Dim sSQL As String
        Dim sErr As String = ""
        Dim nNum As Integer = 0
        Dim sMainPassword As String    ' 移行元のパスワード
        Dim sMainMasterPath As String
        Dim sMainWorkingMasterPath As String

        fnUpdateMasterMDB = ""

        ' Both paths derive from pb_sIndexFilePath just as CreateMasterDBConnStr does. The working
        ' path equals sMainMasterPath & ".working.mdb", the name used by the copy and by the final
        ' rename.
        sMainMasterPath = Left(pb_sIndexFilePath, pb_sIndexFilePath.Length - 4) & "_Master.mdb"
        sMainWorkingMasterPath = Left(pb_sIndexFilePath, pb_sIndexFilePath.Length - 4) & "_Master.mdb.working.mdb"

        oConnectMain = New OleDbConnection
        oConnectMaster = New OleDbConnection
        ' oConnectMaster points at the update file, while oConnectMain serves first the old
        ' database and later the working copy.
        oConnectMaster.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sUpdateMasterFilePath & ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD;"
        ds = New DataSet

        ' 作業用コピーを行う
        Try
            ' Copying first means that a failure at any later step leaves the original master
            ' untouched.
            My.Computer.FileSystem.CopyFile(sMainMasterPath, sMainMasterPath & ".working.mdb",
                                            FileIO.UIOption.OnlyErrorDialogs, FileIO.UICancelOption.ThrowException)
        Catch ex As Exception
            ' A failed copy sets sErr, which skips the memo transfer, the inserts, the backup and
            ' the rename; the helper program at the end still runs.
            sErr = "[" & sMainMasterPath & "]のコピーに失敗しました。"
        End Try

        ' 準備完了

        If sErr = "" And pb_sOldIndexFilePath <> "" Then   '　旧バージョンのDBから更新用mdbファイルへメモデータを移行する
            ' 移行元のパスワードを設定する
            Select Case pb_sOldProgramName
                ' The old database's password is chosen from pb_sOldProgramName, with the current
                ' password as the default.
                Case "Lanrimex2006"
                    sMainPassword = "YOUR_OLD_DB_PASSWORD"    ' for old.mdb (for lanrimex2006)
                Case "Lanrimex2005"
                    sMainPassword = "YOUR_OLD_DB_PASSWORD"    ' for old.mdb (for lanrimex2005)
                Case "Lanrimex2004"
                    sMainPassword = "YOUR_OLD_DB_PASSWORD"    ' for old.mdb (for lanrimex2004)
                Case Else
                    sMainPassword = "YOUR_DB_PASSWORD"    ' for old.mdb
            End Select

            ' 現行の実行ファイルのバージョン(初期入手バージョン)
            ' に対する１つ以前の更新版からはアップデート出来る様に意図して作成してある
            ' しかし入手・dbの初期化後、正しい手順を踏まず更新作業を行った場合には、
            ' 暗号変更箇所が正しく更新出来ない為、直前バージョン以前の更新後に実行ファイル
            ' を入手・dbを初期化して行わないとアップデートに失敗する恐れがある。

            Try
                ' Reads the old database's rows whose MainMemo or ExtraMemo has text. AND binds
                ' tighter than OR, so each memo is tested for non-blank and non-Null on its own.
                oConnectMain.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & pb_sOldIndexFilePath & ";Jet OLEDB:Database Password=" & sMainPassword & ";"
                sSQL = "SELECT FileID,DaimonID,MainMemo,ExtraMemo FROM MainIndex " & _
                       "WHERE RTRIM(MainMemo)<>'' AND MainMemo IS NOT NULL OR RTRIM(ExtraMemo)<>'' AND ExtraMemo IS NOT NULL"
                Dim da As New OleDb.OleDbDataAdapter(sSQL, oConnectMain)
                da.Fill(ds, "t_MainMemo")

                ' The update file is opened for writing, because the memo updates go into it
                ' before its rows are copied.
                oConnectMaster.Open()
                cmd = New OleDbCommand
                cmd.Connection = oConnectMaster
                With ds.Tables("t_MainMemo")
                    For nNum = 0 To .Rows.Count - 1
                        ' Blank memo values become a single space, so the UPDATE writes a space
                        ' instead of an empty string.
                        If "" & .Rows(nNum).Item("MainMemo") = "" Then
                            .Rows(nNum).Item("MainMemo") = " "                                                              ' ブランク(^2)
                        End If
                        If "" & .Rows(nNum).Item("ExtraMemo") = "" Then
                            .Rows(nNum).Item("ExtraMemo") = " "
                        End If
                        ' Each memo pair is written to the row with the same FileID and DaimonID
                        ' in the update file, so user memos travel with the rows inserted later.
                        ' Rows with no match stay as they are.
                        sSQL = "UPDATE MainIndex SET " & "" _
                                & "MainMemo='" & Replace("" & .Rows(nNum).Item("MainMemo"), "'", "''", 1, -1, CompareMethod.Text) & "'," _
                                & "ExtraMemo='" & Replace("" & .Rows(nNum).Item("ExtraMemo"), "'", "''", 1, -1, CompareMethod.Text) & "'" _
                                & " WHERE FileID=" & .Rows(nNum).Item("FileID") & " " _
                                & "AND DaimonID=" & .Rows(nNum).Item("DaimonID") & ""

                        cmd.CommandText = sSQL
                        cmd.ExecuteNonQuery()
                    Next

                End With

            Catch ex As Exception
                ' Any failure during the memo transfer is reported with the update file's path and
                ' stops the later steps.
                sErr = "[" & sUpdateMasterFilePath & "]の更新に失敗しました。"
            End Try

            ' Closing is attempted even when the update failed, and a close failure is ignored.
            Try
                oConnectMaster.Close()
            Catch ex As Exception
            End Try

        End If

        If sErr = "" Then

            Try  ' 更新用mdbファイルで_Master.mdbの作業用コピーを更新
                ' oConnectMain is reused, now pointing at the working copy, which receives the
                ' inserts.
                oConnectMain.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & sMainWorkingMasterPath & ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD;"
                ' All rows come from the update file. The adapter reopens oConnectMaster itself
                ' because it was closed above.
                Dim da As New OleDb.OleDbDataAdapter("SELECT * FROM MainIndex", oConnectMaster)
                da.Fill(ds, "t_MainIndex")

                oConnectMain.Open()
                cmd = New OleDbCommand
                cmd.Connection = oConnectMain
                With ds.Tables("t_MainIndex")
                    If pg IsNot Nothing Then
                        ' The progress maximum is the row count plus 100.
                        pg.SetMaximum = .Rows.Count - 1 + 100
                    End If

                    For nNum = 0 To .Rows.Count - 1

                        If pg IsNot Nothing Then
                            pg.PerformStep()
                        End If
                        DoEvents()

                        ' Empty body and memo fields become a single space before insertion,
                        ' matching the blanks CopyMDB_MasterToUser writes.
                        If "" & .Rows(nNum).Item("ExamText") = "" Then
                            .Rows(nNum).Item("ExamText") = " "                                      ' ブランク(^1) 本文
                        End If
                        If "" & .Rows(nNum).Item("MainMemo") = "" Then
                            .Rows(nNum).Item("MainMemo") = " "                                      ' ブランク(^2) メモ（メイン）
                        End If
                        If "" & .Rows(nNum).Item("ExtraMemo") = "" Then
                            .Rows(nNum).Item("ExtraMemo") = " "                                     ' ブランク(^3) メモ（サブ）
                        End If

                        sSQL = "INSERT INTO MainIndex"
                        sSQL = sSQL & "("
                        sSQL = sSQL & "FileID,"
                        sSQL = sSQL & "DaimonID,"
                        sSQL = sSQL & "NendoCode,"
                        sSQL = sSQL & "UnivCode,"
                        sSQL = sSQL & "DaimonNo,"
                        sSQL = sSQL & "DocExistCode,"
                        sSQL = sSQL & "AnsExistCode,"
                        sSQL = sSQL & "Bunrui1,"
                        sSQL = sSQL & "Bunrui2,"
                        sSQL = sSQL & "Bunrui3,"
                        sSQL = sSQL & "Bunrui4,"
                        sSQL = sSQL & "Bunrui5,"
                        sSQL = sSQL & "Bunrui6,"
                        sSQL = sSQL & "Bunrui7,"
                        sSQL = sSQL & "Bunrui8,"
                        sSQL = sSQL & "KaihouCode,"
                        sSQL = sSQL & "NanidoCode,"
                        sSQL = sSQL & "ExamText,"
                        sSQL = sSQL & "MainMemo,"
                        sSQL = sSQL & "ExtraMemo,"
                        sSQL = sSQL & "UserFlag,"
                        sSQL = sSQL & "UpdateDate,"
                        sSQL = sSQL & "UpdateVer,"
                        sSQL = sSQL & "CommonNo,"
                        sSQL = sSQL & "SourceText"
                        sSQL = sSQL & ")"
                        sSQL = sSQL & " VALUES("
                        sSQL = sSQL & "" & .Rows(nNum).Item("FileID") & ","
                        sSQL = sSQL & "" & .Rows(nNum).Item("DaimonID") & ","
                        sSQL = sSQL & "" & .Rows(nNum).Item("NendoCode") & ","
                        sSQL = sSQL & "" & .Rows(nNum).Item("UnivCode") & ","
                        ' DaimonNo is quoted with its single quotes doubled.
                        sSQL = sSQL & "'" & Replace(.Rows(nNum).Item("DaimonNo"), "'", "''", 1, -1, CompareMethod.Text) & "',"
                        sSQL = sSQL & "" & .Rows(nNum).Item("DocExistCode") & ","
                        sSQL = sSQL & "" & .Rows(nNum).Item("AnsExistCode") & ","
                        ' Empty classification, version, CommonNo and SourceText values are
                        ' written as Null. Classification and version values go in unquoted, and
                        ' text values are quoted with doubled single quotes.
                        sSQL = sSQL & "" & IIf("" & .Rows(nNum).Item("Bunrui1") = "", "Null", .Rows(nNum).Item("Bunrui1")) & ","
                        sSQL = sSQL & "" & IIf("" & .Rows(nNum).Item("Bunrui2") = "", "Null", .Rows(nNum).Item("Bunrui2")) & ","
                        sSQL = sSQL & "" & IIf("" & .Rows(nNum).Item("Bunrui3") = "", "Null", .Rows(nNum).Item("Bunrui3")) & ","
                        sSQL = sSQL & "" & IIf("" & .Rows(nNum).Item("Bunrui4") = "", "Null", .Rows(nNum).Item("Bunrui4")) & ","
                        sSQL = sSQL & "" & IIf("" & .Rows(nNum).Item("Bunrui5") = "", "Null", .Rows(nNum).Item("Bunrui5")) & ","
                        sSQL = sSQL & "" & IIf("" & .Rows(nNum).Item("Bunrui6") = "", "Null", .Rows(nNum).Item("Bunrui6")) & ","
                        sSQL = sSQL & "" & IIf("" & .Rows(nNum).Item("Bunrui7") = "", "Null", .Rows(nNum).Item("Bunrui7")) & ","
                        sSQL = sSQL & "" & IIf("" & .Rows(nNum).Item("Bunrui8") = "", "Null", .Rows(nNum).Item("Bunrui8")) & ","
                        sSQL = sSQL & "" & .Rows(nNum).Item("KaihouCode") & ","
                        sSQL = sSQL & "" & .Rows(nNum).Item("NanidoCode") & ","
                        sSQL = sSQL & "'" & Replace(.Rows(nNum).Item("ExamText"), "'", "''", 1, -1, CompareMethod.Text) & "',"
                        sSQL = sSQL & "'" & Replace(.Rows(nNum).Item("MainMemo"), "'", "''", 1, -1, CompareMethod.Text) & "',"
                        sSQL = sSQL & "'" & Replace(.Rows(nNum).Item("ExtraMemo"), "'", "''", 1, -1, CompareMethod.Text) & "',"
                        sSQL = sSQL & "" & .Rows(nNum).Item("UserFlag") & ","
                        ' UpdateDate is always inserted as Null here, whatever the update file
                        ' holds.
                        sSQL = sSQL & "Null,"
                        sSQL = sSQL & "" & IIf("" & .Rows(nNum).Item("UpdateVer") = "", "Null", .Rows(nNum).Item("UpdateVer")) & ","
                        sSQL = sSQL & "" & IIf("" & .Rows(nNum).Item("CommonNo") = "", "Null", "'" & Replace("" & .Rows(nNum).Item("CommonNo"), "'", "''", 1, -1, CompareMethod.Text) & "'") & ","
                        sSQL = sSQL & "" & IIf("" & .Rows(nNum).Item("SourceText") = "", "Null", "'" & Replace("" & .Rows(nNum).Item("SourceText"), "'", "''", 1, -1, CompareMethod.Text) & "'")
                        sSQL = sSQL & ")"

                        cmd.CommandText = sSQL
                        ' INSERT文実行
                        Try
                            ' Rows whose key already exists in the working copy fail and are
                            ' skipped, so existing master rows are kept rather than replaced.
                            cmd.ExecuteNonQuery()
                        Catch ex As Exception
                            ' 同一キーのレコードが既に存在する場合
                        End Try

                    Next
                End With

            Catch ex As Exception
                ' nNum in the message shows the row index reached when the failure occurred.
                sErr = "[" & sMainMasterPath & ".working.mdb]の更新に失敗しました。(" & nNum & ")"
            End Try

            Try
                oConnectMain.Close()
            Catch ex As Exception
            End Try
        End If

        ' The backup and the swap happen only after the working copy has been fully filled.
        If sErr = "" Then    '　_Master.mdbのバックアップをとる
            Try
                ' The old master is renamed, not deleted, with ".backup_" plus a yyyyMMddHHmm time
                ' stamp and ".mdb" appended to its name.
                Rename(sMainMasterPath, sMainMasterPath & ".backup_" & Format(Now(), "yyyyMMddHHmm") & ".mdb")
            Catch ex As Exception
                sErr = "[" & sMainMasterPath & "]のバックアップに失敗しました。"
            End Try
        End If

        If sErr = "" Then    '作業用コピーを_Master.mdbに戻す
            Try
                ' Only after the backup succeeds is the working copy renamed into the master's
                ' place; if the backup failed, the working copy is left beside the master.
                Rename(sMainMasterPath & ".working.mdb", sMainMasterPath)
            Catch ex As Exception
                sErr = "[" & sMainMasterPath & "]の復元に失敗しました。"
            End Try
        End If

        If sErr = "" Then    '更新済み: 更新用ファイル削除[sUpdateMasterFilePath]
            Try
                ' Deleting the update file means CopyMDB_MasterToUser will not find it and merge
                ' it again.
                Kill(sUpdateMasterFilePath)
            Catch ex As Exception
                sErr = "[" & sUpdateMasterFilePath & "]の削除に失敗しました。"
            End Try
        End If

        ' Runs caclsmdb.exe from the install directory with the subject code and 2019 as arguments
        ' and waits for it, whether or not an earlier step failed. Error number 5 only closes the
        ' process object, and sErr is returned as usual. Any other error shows a message box and
        ' returns sErr at once.
        Dim pro As New System.Diagnostics.Process()
        Try
            With pro
                .StartInfo.FileName = Path.Combine(LanrimexCommonSettings.Instance.initInstallDir, "caclsmdb.exe")
                .StartInfo.Arguments = MY_SUBJECT_CODE & " 2019"
                .Start()
                .WaitForExit()
                pro.Close()
            End With
        Catch ex As Exception
            If Err.Number = 5 Then
                pro.Close()
            Else
                MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
                fnUpdateMasterMDB = sErr
                Exit Function
            End If
        End Try

        fnUpdateMasterMDB = sErr
        Exit Function
    End Function

End Module
