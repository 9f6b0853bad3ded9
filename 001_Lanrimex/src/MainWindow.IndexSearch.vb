' Drives the keyword and index search side of the main window against an OLE DB database. A typed
' keyword goes through InsertKeyword, which inserts a new KeyIndex row or refreshes its KeyDate,
' and SetKeyword reloads the keyword combo box from that table, while DelKeyIndex trims the table
' to its twenty newest rows. The letter buttons all feed JKSakuinList, which lists the SakuinIndex
' entries for one first letter and fills three parallel arrays of search names in the same order
' as the list box. btnJKSakuin_Click reads those arrays at the selected index, builds a keyword
' and runs it through JKFreeWord, which hands it to MakeJokenWord and GetRecords and advances the
' search-tree index when rows were found.
Option Explicit On

Imports System.Windows
Imports C1.WPF
Imports System.Windows.Controls
Imports System.Data.OleDb
Imports System.Data.Common
Imports Microsoft.WindowsAPICodePack.Dialogs

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Search names for each entry shown in lboxJKSakuin, indexed the same as the list items.
    ''' JKSakuinList rebuilds all three together and btnJKSakuin_Click reads them at the list's
    ''' selected index, so the three arrays and the list must be filled in the same order.
    ''' </summary>
    Private sJKSakuinListSearchName1() As String
    Private sJKSakuinListSearchName2() As String
    Private sJKSakuinListSearchName3() As String

    ''' <summary>
    ''' Runs one search and returns the number of records GetRecords loaded into fgResult. It
    ''' returns 0 when nothing matched or when an error was raised before GetRecords returned. nCase
    ''' and the exclusion strings are handed to MakeJokenWord unchanged.
    ''' </summary>
    Private Function JKFreeWord(ByVal nCase As Integer, ByRef sFreeWord As String, _
        Optional ByRef sPhrase() As String = Nothing, _
        Optional ByRef sPhraseJoin() As String = Nothing, _
        Optional ByVal sExcludeL As String = "", Optional ByVal sExcludeR As String = "") As Integer

        Dim nRecCount As Integer = 0

        Try
            Cursor = Input.Cursors.Wait
            DoEvents()

            ' A non-empty free word takes precedence and the phrase arrays are then not passed at
            ' all, so sPhrase and sPhraseJoin only matter when sFreeWord is empty.
            If sFreeWord <> "" Then
                MakeJokenWord(nCase, sFreeWord, Nothing, Nothing, sExcludeL, sExcludeR)
            Else
                MakeJokenWord(nCase, sFreeWord, sPhrase, sPhraseJoin, sExcludeL, sExcludeR)
            End If

            ' The count stored here is what the function returns through the Finally block, even
            ' if ShowRecCount or a later step throws.
            nRecCount = GetRecords(fgResult)
            ShowRecCount()

            ' Only a search that found rows advances pb_nSearchTreeIndex; SetColorSearchTree below
            ' runs in both cases with the current value.
            If 0 < nRecCount Then
                pb_nSearchTreeIndex += 1
            Else
                ' The wait cursor is cleared before the dialog so the message box is not shown
                ' under it.
                Cursor = Nothing
                MessageBox.Show("該当するデータが１件もありません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If

            SetColorSearchTree(pb_nSearchTreeIndex)
        Catch ex As Exception
            Cursor = Nothing
            ' Errors are reported as method name, error number and description rather than
            ' rethrown, so callers only see the result count.
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & CStr(Err.Number) & vbCrLf & _
                Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            ' Assigning the result in Finally makes it run on both the normal and the error path,
            ' and the cursor is reset here whatever happened.
            JKFreeWord = nRecCount
            Cursor = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Reloads cboFreeWord from KeyIndex. With rdoHidukeJun checked the newest KeyDate comes first;
    ''' otherwise the keywords are sorted by their text. The list is cleared before filling, so an
    ''' empty table leaves an empty combo box.
    ''' </summary>
    Private Sub SetKeyword()
        Dim sSQL As String = ""

        Try
            If pb_sIndexFilePath = "" Then GetDBFilePath()

            Using cn As New OleDbConnection
                cn.ConnectionString = CreateDBConnStr()
                sSQL = "SELECT KeyWord FROM KeyIndex "
                If rdoHidukeJun.IsChecked = True Then
                    sSQL &= "ORDER BY KeyDate DESC"
                Else
                    sSQL &= "ORDER BY KeyWord"
                End If

                Using da As New OleDbDataAdapter(sSQL, cn)
                    Dim ds As New DataSet
                    ' Fill opens and closes the closed connection on its own, so no explicit Open
                    ' is needed before reading.
                    da.Fill(ds)
                    Dim nCount As Integer = ds.Tables(0).Rows.Count
                    cboFreeWord.Items.Clear()
                    If 0 < nCount Then
                        For i As Integer = 0 To nCount - 1
                            ' Appending an empty string turns a DBNull keyword into empty text
                            ' instead of failing the add.
                            cboFreeWord.Items.Add(ds.Tables(0).Rows(i).Item(0) & "")
                        Next
                    End If
                End Using
                cn.Close()
            End Using
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & CStr(Err.Number) & vbCrLf & _
                Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Records the text in cboFreeWord as a used keyword by looking it up by its trimmed text, then
    ''' inserting a new KeyIndex row when none exists or refreshing the existing row's KeyDate. Both
    ''' helpers read cboFreeWord themselves, so the combo text must stay the same between the lookup
    ''' and the write.
    ''' </summary>
    Private Sub InsertKeyword()
        Dim sSQL As String
        Dim sResult As String

        Try
            Using cn As New OleDbConnection
                cn.ConnectionString = CreateDBConnStr()

                sSQL = "SELECT KeyID FROM KeyIndex WHERE KeyWord = ?"

                Using da As New OleDbDataAdapter(sSQL, cn)
                    ' OLE DB parameters are positional; the name given here only labels the value
                    ' bound to the single question mark.
                    da.SelectCommand.Parameters.AddWithValue("@KeyWord", Trim(cboFreeWord.Text))
                    Dim ds As New DataSet
                    da.Fill(ds)
                    Dim nCount As Integer = ds.Tables(0).Rows.Count

                    sResult = ""

                    ' A keyword present more than once still takes the update branch, and
                    ' SetKeyDate then updates every row with that text.
                    If nCount = 0 Then
                        'New
                        SetKeyIndex(sResult)
                    Else
                        'Update
                        SetKeyDate(sResult)
                    End If
                End Using
                cn.Close()
            End Using
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & CStr(Err.Number) & vbCrLf & _
                Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Sets KeyDate of every KeyIndex row whose KeyWord equals the trimmed combo text to the
    ''' current time. Returns an empty string on success; on failure it returns the error number as
    ''' text and puts the description into sResult, without showing a message.
    ''' </summary>
    Public Function SetKeyDate(ByRef sResult As String) As String
        Dim sSQL As String
        SetKeyDate = ""

        Try
            sResult = ""

            Using cn As New OleDbConnection
                ' The time goes into the SQL text as a quoted literal while the keyword is bound
                ' as a parameter.
                sSQL = "UPDATE KeyIndex SET KeyDate = '" & _
                       Format(Now, "") & "' WHERE KeyWord = ?"
                cn.ConnectionString = CreateDBConnStr()
                cn.Open()

                Using cmd As New OleDbCommand(sSQL, cn)
                    cmd.Parameters.AddWithValue("@KeyWord", Trim(cboFreeWord.Text))
                    cmd.ExecuteNonQuery()
                End Using

                cn.Close()
            End Using
        Catch ex As Exception
            sResult = Err.Description
            SetKeyDate = CStr(Err.Number)
        End Try

    End Function

    ''' <summary>
    ''' Adds a KeyIndex row with the next KeyID, the trimmed combo text and the current time,
    ''' reporting failure the same way as SetKeyDate through the return value and sResult.
    ''' </summary>
    Public Function SetKeyIndex(ByRef sResult As String) As String
        Dim nMaxID As Integer
        Dim sSQL As String
        SetKeyIndex = ""

        Try
            sResult = ""
            Using cn As New OleDbConnection
                ' GetMaxKeyID runs its own query on a separate connection before this one is
                ' opened, so the ID is chosen before the insert runs.
                nMaxID = GetMaxKeyID()

                ' No column list is given, so the values must follow the table's column order of
                ' ID, keyword and date. For example, with a current highest KeyID of 7 the new row
                ' gets ID 8.
                sSQL = "INSERT INTO KeyIndex VALUES(" & _
                       nMaxID.ToString() & ",?,'" & _
                       Format(Now, "") & "')"
                cn.ConnectionString = CreateDBConnStr()
                cn.Open()

                Using cmd As New OleDbCommand(sSQL, cn)
                    cmd.Parameters.AddWithValue("@KeyWord", Trim(cboFreeWord.Text))
                    cmd.ExecuteNonQuery()
                End Using

                cn.Close()
            End Using
        Catch ex As Exception
            sResult = Err.Description
            SetKeyIndex = CStr(Err.Number)
        End Try

    End Function

    ''' <summary>
    ''' Returns the KeyID to use for the next insert: one more than the current maximum, or 1 when
    ''' the table is empty. On an error it shows a message and returns 0.
    ''' </summary>
    Public Function GetMaxKeyID() As Integer
        Dim sSQL As String
        GetMaxKeyID = 0

        Try
            Using cn As New OleDbConnection
                cn.ConnectionString = CreateDBConnStr()
                sSQL = "SELECT MAX(KeyID) FROM KeyIndex "

                Using da As New OleDbDataAdapter(sSQL, cn)
                    Dim ds As New DataSet
                    da.Fill(ds)
                    ' MAX over an empty table yields a null, which the concatenation turns into an
                    ' empty string; that case starts numbering at 1.
                    If ds.Tables(0).Rows(0).Item(0) & "" = "" Then
                        GetMaxKeyID = 1
                    Else
                        ' Example: with KeyIDs 3, 5 and 9 present this returns 10.
                        GetMaxKeyID = CInt(ds.Tables(0).Rows(0).Item(0) + 1)
                    End If
                End Using
                cn.Close()
            End Using
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & CStr(Err.Number) & vbCrLf & _
                Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Function

    ''' <summary>
    ''' Keeps only the twenty KeyIndex rows with the latest KeyDate by deleting from the oldest end.
    ''' The rows are read in ascending KeyDate order, so the first rows of the set are the ones
    ''' removed. The return value stays empty.
    ''' </summary>
    Private Function DelKeyIndex(ByRef sResult As String) As String
        Dim sSQL As String = ""
        Dim nRecCount As Integer
        DelKeyIndex = ""

        Try
            Using cn As New OleDbConnection
                cn.ConnectionString = CreateDBConnStr()
                sSQL = "SELECT KeyID FROM KeyIndex ORDER BY KeyDate"

                Using da As New OleDbDataAdapter(sSQL, cn)
                    Dim ds As New DataSet
                    da.Fill(ds)
                    nRecCount = ds.Tables(0).Rows.Count
                    ' Example: with 23 rows the loop runs three times, deleting the rows at
                    ' positions 0, 1 and 2 and leaving 20; with 20 or fewer rows nothing is
                    ' deleted.
                    If 20 < nRecCount Then
                        Dim i As Integer = 0
                        Do While 20 < nRecCount
                           sSQL = "DELETE FROM KeyIndex WHERE KeyID = " & _
                                       ds.Tables(0).Rows(i).Item(0).ToString()

                            ' The connection is opened and closed around each single delete
                            ' because Fill has already closed it after reading.
                            Using cmd As OleDbCommand = New OleDbCommand(sSQL, cn)
                                cn.Open()
                                cmd.ExecuteNonQuery()
                                cn.Close()
                            End Using
                            nRecCount = nRecCount - 1
                            i = i + 1
                        Loop
                    End If
                End Using
                cn.Close()
            End Using
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & CStr(Err.Number) & vbCrLf & _
                Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Function

    ''' <summary>
    ''' Each letter button passes its own caption as the first letter to list, so the caption text
    ''' must equal the FirstLetter values stored in SakuinIndex.
    ''' </summary>
    Private Sub btnSakuinA_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinA.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinI_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinI.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinU_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinU.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinE_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinE.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinO_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinO.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinKa_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinKa.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinKi_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinKi.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinKu_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinKu.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinKe_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinKe.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinKo_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinKo.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinSa_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinSa.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinSi_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinSi.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinSu_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinSu.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinSe_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinSe.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinSo_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinSo.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinTa_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinTa.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinTi_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinTi.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinTu_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinTu.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinTe_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinTe.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinTo_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinTo.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinNa_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinNa.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinNi_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinNi.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinNu_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinNu.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinNe_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinNe.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinNo_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinNo.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinHa_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinHa.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinHi_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinHi.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinHu_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinHu.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinHe_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinHe.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinHo_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinHo.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinMa_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinMa.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinMi_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinMi.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinMu_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinMu.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinMe_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinMe.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinMo_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinMo.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinYa_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinYa.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinYu_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinYu.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinYo_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinYo.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinRa_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinRa.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinRi_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinRi.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinRu_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinRu.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinRe_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinRe.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinRo_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinRo.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinWa_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinWa.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    Private Sub btnSakuinWo_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinWo.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    ''' <summary>
    ''' Like every other letter button, this one only forwards its caption; which entries appear
    ''' depends entirely on JKSakuinList.
    ''' </summary>
    Private Sub btnSakuinWn_Click(sender As Object, e As RoutedEventArgs) Handles btnSakuinWn.Click
        JKSakuinList(CType(sender, Button).Content.ToString)
    End Sub

    ''' <summary>
    ''' Runs an index search for the entry selected in lboxJKSakuin. The selected index is used
    ''' directly into the search-name arrays, which only works because JKSakuinList adds list items
    ''' and array entries in the same order.
    ''' </summary>
    Private Sub btnJKSakuin_Click(sender As Object, e As RoutedEventArgs) Handles btnJKSakuin.Click
        Dim sKey As String = ""
        Dim sKwd As String = ""

        Dim nCase As Integer
        Dim nResult As Integer
        Dim sPhrase() As String = Nothing
        Dim sPhraseJoin() As String = Nothing

        Try
            '20180514 重複クリック防止のため対応 Start
            Me.Focus()
            If 0 = lboxJKSakuin.SelectedItems.Count Then Exit Sub
            Call PlaySoundFile("Click4.wav")
            '20180514 重複クリック防止のため対応 End
            Dim nSelectedValue = lboxJKSakuin.SelectedIndex
            Dim sWord1 = Trim(sJKSakuinListSearchName1(nSelectedValue))
            Dim sWord2 = Trim(sJKSakuinListSearchName2(nSelectedValue))
            Dim sWord3 = Trim(sJKSakuinListSearchName3(nSelectedValue))

            ' Non-empty search names after the first are joined by single spaces and empty ones
            ' are dropped. For names "A", "" and "C" the keyword becomes "A C" and the tree key
            ' becomes ">索引 [A C]".
            sKwd = sWord1 & IIf("" = sWord2, "", " ") & sWord2 & _
               IIf("" = sWord3, "", " ") & sWord3
            sKey = ">索引 [" & sKwd & "]"

            '検索履歴にない場合
            If Not IsExistSearchTree(sKey) Then
                ' The entry's date is refreshed before the search, so it changes even when the
                ' search then finds no rows.
                Call UpdateSakuinDate(Trim(lboxJKSakuin.SelectedItem.ToString))
                nCase = 3
                ' Because sKwd is passed as the free word, the empty phrase arrays only reach
                ' MakeJokenWord if all three search names were empty.
                nResult = Me.JKFreeWord(nCase, sKwd, sPhrase, sPhraseJoin)

                ' A search with hits is added to the search tree; one with no hits, including one
                ' cut short by an error inside JKFreeWord, calls RollbackSQLHistory instead.
                If 0 <> nResult Then
                    Debug.Print("nResult=" & CStr(nResult))
                    Call AddSearchTree(sKey)
                Else
                    Call RollbackSQLHistory()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & CStr(Err.Number) & vbCrLf & _
                Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Fills lboxJKSakuin with the SakuinIndex entries whose FirstLetter is sMoji, in two groups.
    ''' First come up to SAKUIN_TOP_BOLD entries that have a SearchDate, newest first, then every
    ''' other entry for that letter by SakuinID. The three search-name arrays are rebuilt to match
    ''' the list position for position.
    ''' </summary>
    Private Sub JKSakuinList(ByVal sMoji As String)
        Dim sSQL As String
        Dim i As Integer
        Dim j As Integer
        Dim nCount1 As Integer = 0
        Dim nCount2 As Integer = 0
        Dim dr As DataRow
        ' Holds the SakuinIDs of the recent entries so the second query can leave them out; its
        ' bounds 0 to 3 give four slots.
        Dim nID(3) As Long

        Try
            Using cn As New OleDbConnection
                cn.ConnectionString = CreateDBConnStr()
                ' The letter is written into the query inside single quotes; ties on SearchDate
                ' are broken by SakuinID so the recent order is stable.
                sSQL = "SELECT TOP " & CStr(SAKUIN_TOP_BOLD) & _
                    " DisplayName, SakuinID, SearchName1, SearchName2, SearchName3" & _
                    " FROM SakuinIndex" & _
                    " WHERE FirstLetter = '" & sMoji & "'" & _
                    " AND SearchDate IS NOT NULL" & _
                    " ORDER BY SearchDate DESC, SakuinID"

                Using da As New OleDbDataAdapter(sSQL, cn)
                    Dim ds As New DataSet
                    da.Fill(ds)

                    nCount1 = ds.Tables(0).Rows.Count

                    ' With no recent rows this creates empty arrays with upper bound -1, which the
                    ' ReDim Preserve further down then grows.
                    ReDim sJKSakuinListSearchName1(0 To nCount1 - 1)
                    ReDim sJKSakuinListSearchName2(0 To nCount1 - 1)
                    ReDim sJKSakuinListSearchName3(0 To nCount1 - 1)

                    ' nSakuinBold records how many leading list items come from this recent group.
                    nSakuinBold = nCount1
                    lboxJKSakuin.Items.Clear()
                    If 0 < nCount1 Then
                        For i = 0 To nCount1 - 1
                            dr = ds.Tables(0).Rows(i)
                            lboxJKSakuin.Items.Add(dr.Item(0))
                            ' SakuinID is kept only for the recent rows, because only they need
                            ' excluding from the second query.
                            nID(i) = CLng(dr.Item(1))
                            sJKSakuinListSearchName1(i) = CStr(dr.Item(2) & "")
                            sJKSakuinListSearchName2(i) = CStr(dr.Item(3) & "")
                            sJKSakuinListSearchName3(i) = CStr(dr.Item(4) & "")
                        Next i
                    End If
                End Using
                '---
                sSQL = "SELECT DisplayName, SakuinID, SearchName1, SearchName2, SearchName3" & _
                    " FROM SakuinIndex" & _
                    " WHERE FirstLetter = '" & sMoji & "'"
                For i = 0 To SAKUIN_TOP_BOLD - 1
                    ' Each recent entry is excluded by ID so it is not listed twice. Slots of nID
                    ' that were not filled stay 0, so with fewer than three recent entries the
                    ' extra conditions exclude SakuinID 0.
                    sSQL &= " AND SakuinID <> " & CStr(nID(i))
                Next
                ' The remaining entries carry no SearchDate condition and follow the recent group
                ' in SakuinID order.
                sSQL &= " ORDER BY SakuinID"

                Using da As New OleDbDataAdapter(sSQL, cn)
                    Dim ds As New DataSet
                    da.Fill(ds)
                    nCount2 = ds.Tables(0).Rows.Count

                    ' The arrays grow to hold both groups while Preserve keeps the recent names at
                    ' the front. Example: 2 recent and 5 other entries give arrays of 7, with
                    ' indices 0 and 1 for the recent group and 2 to 6 for the rest, matching the
                    ' list items.
                    ReDim Preserve sJKSakuinListSearchName1(0 To nCount1 + nCount2 - 1)
                    ReDim Preserve sJKSakuinListSearchName2(0 To nCount1 + nCount2 - 1)
                    ReDim Preserve sJKSakuinListSearchName3(0 To nCount1 + nCount2 - 1)

                    If 0 <> nCount2 Then
                        For i = 0 To nCount2 - 1
                            dr = ds.Tables(0).Rows(i)
                            lboxJKSakuin.Items.Add(dr.Item(0))
                            ' Offsetting by nCount1 places each name in the same slot as the list
                            ' item added just above.
                            sJKSakuinListSearchName1(nCount1 + i) = CStr(dr.Item(2) & "")
                            sJKSakuinListSearchName2(nCount1 + i) = CStr(dr.Item(3) & "")
                            sJKSakuinListSearchName3(nCount1 + i) = CStr(dr.Item(4) & "")
                        Next i
                    End If

                End Using
                cn.Close()
            End Using
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & CStr(Err.Number) & vbCrLf & _
                Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

End Class
