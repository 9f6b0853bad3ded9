' A four-step wizard window that carries user data from an earlier installation's Access databases
' into the new ones. The Loaded handler hides the main window, disables the close button, fills
' the labels from the old program name and version, and shows panel 1. The Forward and Back
' handlers change pv_nPanelNum, and PanelControl redraws the panels and buttons from that number
' alone. Leaving panel 3 shows panel 4, runs UpdateNewDB on the UI thread and then sets
' pv_bWindowClose so the Closing handler lets the window close. UpdateNewDB copies keyword,
' history, memo and update-log rows chosen by checkboxes, each by filling a DataTable and
' executing one literal SQL statement per row.
Imports Data = System.Data
Imports System.Windows
Imports System.Windows.Input

Public Class SucceedDBWindow

    ''' <summary>
    ''' While this is False the Closing handler cancels every close request. Only btnForward_Click
    ''' sets it True, just before it closes the window after the update, so the window cannot be
    ''' closed part-way through the wizard.
    ''' </summary>
    Private pv_bWindowClose As Boolean = False
    ''' <summary>
    ''' Current wizard step, read by PanelControl. Back is disabled on steps 1 and 4, so the buttons
    ''' keep this value within 1 to 4.
    ''' </summary>
    Private pv_nPanelNum As Integer = 0
    Private pv_bIsAlertUninstall As Boolean = True

    ''' <summary>
    ''' The parameter defaults to False, so the field's True initializer is overwritten on every
    ''' construction.
    ''' </summary>
    Sub New(Optional ByVal bIsAlertUninstall As Boolean = False)

        InitializeComponent()
        pv_bIsAlertUninstall = bIsAlertUninstall

    End Sub

    Private Sub SucceedDBWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' The close button is disabled and the main window collapsed before any label is filled,
        ' so only this wizard is visible while it runs.
        Dim WindowNotClose As WindowNotClose = New WindowNotClose()
        WindowNotClose.DisabledCloseButton(Me)
        My.Application.MainWindow.Visibility = Visibility.Collapsed

        '表示2件目
        lblSubjectName.Content = "Lanrimex2019 " & LanrimexSettings.Instance.subjectNameJP & " Ver 2.0"
        ' With an empty version string the labels leave out the "Ver." part. For example, name "X"
        ' with version "3.0" gives "[  X Ver. 3.0  ]", and with an empty version it gives "[  X
        ' ]".
        If "" <> pb_sOldIndexFileVersion Then
            lblFoundVer.Content = "[  " & pb_sOldProgramName & " Ver. " & pb_sOldIndexFileVersion & "  ]"
            lblSucceedType.Content = "( " & pb_sOldProgramName & " Ver. " & pb_sOldIndexFileVersion & " → Lanrimex2019 Ver 2.0 )"
        Else
            lblFoundVer.Content = "[  " & pb_sOldProgramName & "  ]"
            lblSucceedType.Content = "( " & pb_sOldProgramName & " → Lanrimex2019 Ver 2.0 )"
        End If

        pv_nPanelNum = 1
        Call PanelControl()

    End Sub

    ''' <summary>
    ''' Any close request that arrives before the update has finished is cancelled, including one
    ''' from the keyboard.
    ''' </summary>
    Private Sub SucceedDBWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        If pv_bWindowClose = True Then
            e.Cancel = False
        Else
            e.Cancel = True
        End If

    End Sub

    ''' <summary>
    ''' All four panels are hidden first, so exactly one is visible afterwards. A number outside 1
    ''' to 4 would leave all four hidden and the buttons unchanged.
    ''' </summary>
    Private Sub PanelControl()

        Panel_1.Visibility = Visibility.Hidden
        Panel_2.Visibility = Visibility.Hidden
        Panel_3.Visibility = Visibility.Hidden
        Panel_4.Visibility = Visibility.Hidden

        Select Case pv_nPanelNum
            Case 1
                Panel_1.Visibility = Visibility.Visible
                btnForward.Content = "次へ"
                btnForward.IsEnabled = True
                btnBack.IsEnabled = False
            Case 2
                Panel_2.Visibility = Visibility.Visible
                btnForward.Content = "次へ"
                btnForward.IsEnabled = True
                btnBack.IsEnabled = True
            Case 3
                Panel_3.Visibility = Visibility.Visible
                btnForward.Content = "完了"
                btnForward.IsEnabled = True
                btnBack.IsEnabled = True
            ' On step 4 both buttons are disabled, so no second click can start another update
            ' while UpdateNewDB runs.
            Case 4
                Panel_4.Visibility = Visibility.Visible
                btnForward.Content = "完了"
                btnForward.IsEnabled = False
                btnBack.IsEnabled = False
        End Select

    End Sub

    ''' <summary>
    ''' Step 4 is drawn before the update starts. UpdateNewDB catches its own exceptions, so the
    ''' window closes whether or not the update succeeded.
    ''' </summary>
    Private Sub btnForward_Click(sender As Object, e As RoutedEventArgs) Handles btnForward.Click

        If pv_nPanelNum = 3 Then
            pv_nPanelNum = 4
            Call PanelControl()

            'データベースのアップデート
            Call UpdateNewDB()

            pv_bWindowClose = True
            Me.Close()
            Exit Sub
        End If

        ' Reached from steps 1 and 2 only, because step 3 returns above and the Forward button is
        ' disabled on step 4.
        pv_nPanelNum += 1
        Call PanelControl()

    End Sub

    ''' <summary>
    ''' Back is enabled only on steps 2 and 3, so this lands on step 1 or 2.
    ''' </summary>
    Private Sub btnBack_Click(sender As Object, e As RoutedEventArgs) Handles btnBack.Click

        pv_nPanelNum -= 1
        Call PanelControl()

    End Sub

    ''' <summary>
    ''' Each statement runs on its own with no transaction, so rows written before a failure stay in
    ''' the target databases. The outer Catch ends the method at the first exception.
    ''' </summary>
    Private Sub UpdateNewDB()

        Try

            ' The wait cursor is set before the long database work begins, and both the success
            ' path and the error path reset it to Nothing.
            Me.Cursor = Cursors.Wait
            Call DoEvents()

            Dim newIndexCmd As New System.Data.OleDb.OleDbCommand
            Dim newcmd As New System.Data.OleDb.OleDbCommand
            Dim updcmd As New System.Data.OleDb.OleDbCommand

            ' The last four characters of the index path, such as ".mdb", are replaced. For
            ' example, "C:\db\Index.mdb" gives "C:\db\Index_Master.mdb" and
            ' "C:\db\Index_Update.mdb". A path shorter than four characters makes the length
            ' negative, and Strings.Left then throws.
            Dim strMasterFilePath As String = Strings.Left(pb_sIndexFilePath, pb_sIndexFilePath.Length - 4) & "_Master.mdb"
            Dim strUpdateLogFilePath As String = Strings.Left(pb_sIndexFilePath, pb_sIndexFilePath.Length - 4) & "_Update.mdb"
            ' Subject code "T" gives "UpdateLog_T.mdb" and "Z" gives "UpdateLog_Z.mdb". Any other
            ' code gives "UpdateLog.mdb", because at most one of the two IIf calls adds a suffix.
            Dim strNewUpdLogPath As String = System.IO.Path.Combine(LanrimexCommonSettings.Instance.databaseDir, "UpdateLog" & IIf(MY_SUBJECT_CODE = "T", "_" & MY_SUBJECT_CODE, "").ToString() & IIf(MY_SUBJECT_CODE = "Z", "_" & MY_SUBJECT_CODE, "").ToString() & ".mdb")
            Dim strOldUpdLogPath As String = System.IO.Path.Combine(LanrimexCommonSettings.Instance.databaseDir, "UpdateLog00" & IIf(MY_SUBJECT_CODE = "T", "_" & MY_SUBJECT_CODE, "").ToString() & IIf(MY_SUBJECT_CODE = "Z", "_" & MY_SUBJECT_CODE, "").ToString() & ".mdb")
            Dim strPassword As String = ""
            Dim bIsMasterUpdated As Boolean = False
            Dim strSQL As String = ""

            ' The three named older programs share one password. Any other old program name uses
            ' the same password the new databases open with.
            Select Case pb_sOldProgramName    '旧プログラムのバージョンにより、検証コードを変更する
                Case "Lanrimex2006"
                    strPassword = "OLD_DB_PASSWORD"
                Case "Lanrimex2005"
                    strPassword = "OLD_DB_PASSWORD"
                Case "Lanrimex2004"
                    strPassword = "OLD_DB_PASSWORD"
                Case Else
                    strPassword = "DB_PASSWORD"
            End Select

            ' Both the Master file and the Update file must exist. VB's And does not
            ' short-circuit, so both existence checks always run.
            If System.IO.File.Exists(strMasterFilePath) And System.IO.File.Exists(strUpdateLogFilePath) Then
                bIsMasterUpdated = True
            Else
                bIsMasterUpdated = False
            End If

            ' Only newcn is opened explicitly. The adapters on oldcn and masteredcn open and close
            ' their connection themselves during Fill. The Master and Update connections are
            ' opened and closed around each block that writes through newcmd.
            Using oldcn As New Data.OleDb.OleDbConnection   '旧DB接続用
                oldcn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & pb_sOldIndexFilePath & ";Jet OLEDB:Database Password=" & strPassword & ";"

                Using newcn As New Data.OleDb.OleDbConnection   '新DB接続用
                    newcn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & pb_sNewIndexFilePath & ";Jet OLEDB:Database Password=DB_PASSWORD;"

                    Using masteredcn As New Data.OleDb.OleDbConnection    'Master用新DB接続用
                        masteredcn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strMasterFilePath & ";Jet OLEDB:Database Password=DB_PASSWORD;"

                        Using updateedcn As New Data.OleDb.OleDbConnection    'Update用新DB接続用
                            updateedcn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strUpdateLogFilePath & ";Jet OLEDB:Database Password=DB_PASSWORD;"

                            newcn.Open()
                            ' Reads from the old database go only through the adapters on oldcn.
                            newIndexCmd.Connection = newcn

                            'キーワードデータの移動（取り込みはせず、すべてアップデート可）
                            If chkFreeWord.IsChecked Then
                                ' Each keyword row is inserted with positional VALUES. KeyID is
                                ' unquoted, single quotes in the keyword are doubled (O'Neil
                                ' becomes 'O''Neil'), and the date is reformatted. A null KeyDate
                                ' makes CDate("") throw, which aborts the whole update.
                                strSQL = "SELECT KeyID, KeyWord, KeyDate FROM KeyIndex"
                                Using keywdadapt As New Data.OleDb.OleDbDataAdapter(strSQL, oldcn)
                                    Dim keywdds As New DataSet
                                    keywdadapt.Fill(keywdds)
                                    Dim keywdtable As DataTable = keywdds.Tables(0)
                                    For i = 0 To keywdtable.Rows.Count - 1
                                        strSQL = "INSERT INTO KeyIndex VALUES(" &
                                                 keywdtable.Rows(i)("KeyID") & "," &
                                                 "'" & Replace("" & keywdtable.Rows(i)("KeyWord"), "'", "''", 1, -1, CompareMethod.Text) & "'," &
                                                 "'" & Format(CDate("" & keywdtable.Rows(i)("KeyDate")), "yyyy/MM/dd HH:mm:ss") & "'" &
                                                 ")"
                                        newIndexCmd.CommandText = strSQL
                                        newIndexCmd.ExecuteNonQuery()
                                    Next i
                                    keywdtable = Nothing
                                End Using
                            End If

                            '履歴データの移動（取り込みはせず、すべてコピー可）
                            If chkHistory.IsChecked Then
                                ' Fifteen columns are read but sixteen values are inserted: an
                                ' empty string is placed before SetName, so the target
                                ' TestLogIndex has one more column at that position than the
                                ' SELECT list.
                                strSQL = "SELECT TestKey,TestID,Date,FileNo,NendoCode,Daigakumei,NitteiHoushiki,GakubuGakka,MondaiNo,FindItems,TestMemo,DaimonNo,KousyuName,PrefName,SetName FROM TestLogIndex"
                                Using historyadapt As New Data.OleDb.OleDbDataAdapter(strSQL, oldcn)
                                    Dim historyds As New DataSet
                                    historyadapt.Fill(historyds)
                                    Dim historytable As DataTable = historyds.Tables(0)
                                    For i = 0 To historytable.Rows.Count - 1
                                        strSQL = "INSERT INTO TestLogIndex VALUES(" &
                                                    historytable.Rows(i)("TestKey") & "," &
                                                    "" & historytable.Rows(i)("TestID") & "," &
                                                    "'" & Format(CDate("" & historytable.Rows(i)("Date")), "yyyy/MM/dd HH:mm:ss") & "'," &
                                                    "'" & Replace("" & historytable.Rows(i)("FileNo"), "'", "''", 1, -1, CompareMethod.Text) & "'," &
                                                    "'" & Replace("" & historytable.Rows(i)("NendoCode"), "'", "''", 1, -1, CompareMethod.Text) & "'," &
                                                    "'" & Replace("" & historytable.Rows(i)("Daigakumei"), "'", "''", 1, -1, CompareMethod.Text) & "'," &
                                                    "'" & Replace("" & historytable.Rows(i)("NitteiHoushiki"), "'", "''", 1, -1, CompareMethod.Text) & "'," &
                                                    "'" & Replace("" & historytable.Rows(i)("GakubuGakka"), "'", "''", 1, -1, CompareMethod.Text) & "'," &
                                                    "'" & Replace("" & historytable.Rows(i)("MondaiNo"), "'", "''", 1, -1, CompareMethod.Text) & "'," &
                                                    "'" & Replace("" & historytable.Rows(i)("FindItems"), "'", "''", 1, -1, CompareMethod.Text) & "'," &
                                                    "'" & Replace("" & historytable.Rows(i)("TestMemo"), "'", "''", 1, -1, CompareMethod.Text) & "'," &
                                                    "'" & Replace("" & historytable.Rows(i)("DaimonNo"), "'", "''", 1, -1, CompareMethod.Text) & "'," &
                                                    "'" & Replace("" & historytable.Rows(i)("KousyuName"), "'", "''", 1, -1, CompareMethod.Text) & "'," &
                                                    "'" & Replace("" & historytable.Rows(i)("PrefName"), "'", "''", 1, -1, CompareMethod.Text) & "'," &
                                                    "''," &
                                                    "'" & Replace("" & historytable.Rows(i)("SetName"), "'", "''", 1, -1, CompareMethod.Text) & "'" &
                                                    ")"
                                        newIndexCmd.CommandText = strSQL
                                        newIndexCmd.ExecuteNonQuery()
                                    Next i
                                    historytable = Nothing
                                End Using
                            End If

                            '問題別メモ
                            If chkMainMemo.IsChecked Then
                                ' AND binds tighter than OR, so a row qualifies when either memo
                                ' is non-null and not blank after RTRIM.
                                strSQL = "SELECT FileID,DaimonID,MainMemo,ExtraMemo FROM MainIndex WHERE RTRIM(MainMemo)<>'' AND MainMemo IS NOT NULL OR RTRIM(ExtraMemo)<>'' AND ExtraMemo IS NOT NULL"

                                'Masterの処理が失敗していた場合
                                If bIsMasterUpdated = True Then
                                    Using mymainadapt As New Data.OleDb.OleDbDataAdapter(strSQL, masteredcn)
                                        Dim mymainds As New DataSet
                                        mymainadapt.Fill(mymainds)
                                        Dim mymaintable As DataTable = mymainds.Tables(0)

                                        If bIsMasterUpdated = True Then
                                            updateedcn.Open()
                                            newcmd.Connection = updateedcn
                                        Else
                                            masteredcn.Open()
                                            newcmd.Connection = masteredcn
                                        End If

                                        For i = 0 To mymaintable.Rows.Count - 1
                                            ' A blank or null memo is written as a single space.
                                            ' For example, MainMemo "note" with a null ExtraMemo
                                            ' is written back as 'note' and ' '.
                                            If "" & mymaintable.Rows(i)("MainMemo") = "" Then mymaintable.Rows(i)("MainMemo") = " "
                                            If "" & mymaintable.Rows(i)("ExtraMemo") = "" Then mymaintable.Rows(i)("ExtraMemo") = " "
                                            strSQL = "UPDATE MainIndex SET " &
                                                        "MainMemo='" & Replace("" & mymaintable.Rows(i)("MainMemo"), "'", "''", 1, -1, CompareMethod.Text) & "'," &
                                                        "ExtraMemo='" & Replace("" & mymaintable.Rows(i)("ExtraMemo"), "'", "''", 1, -1, CompareMethod.Text) & "' WHERE FileID=" & mymaintable.Rows(i)("FileID") & " " &
                                                        "AND DaimonID=" & mymaintable.Rows(i)("DaimonID")
                                            newcmd.CommandText = strSQL
                                            newcmd.ExecuteNonQuery()
                                        Next i

                                        If bIsMasterUpdated = True Then
                                            updateedcn.Close()
                                        Else
                                            masteredcn.Close()
                                        End If

                                        mymaintable = Nothing
                                    End Using

                                    GoTo CompDBTrans    'DB更新処理をスキップする

                                End If

                                ' Reached only when bIsMasterUpdated is False, so the rows come
                                ' from the old database and are written into the Master file.
                                Using mainadapt As New Data.OleDb.OleDbDataAdapter(strSQL, oldcn)
                                    Dim mainds As New DataSet
                                    mainadapt.Fill(mainds)
                                    Dim maintable As DataTable = mainds.Tables(0)

                                    'Masterの処理が失敗していた場合（ここをClose状態にしなければ以下Updateが失敗する）
                                    If bIsMasterUpdated = True Then
                                        updateedcn.Open()
                                        newcmd.Connection = updateedcn
                                    Else
                                        masteredcn.Open()
                                        newcmd.Connection = masteredcn
                                    End If

                                    For i = 0 To maintable.Rows.Count - 1
                                        If "" & maintable.Rows(i)("MainMemo") = "" Then maintable.Rows(i)("MainMemo") = " "
                                        If "" & maintable.Rows(i)("ExtraMemo") = "" Then maintable.Rows(i)("ExtraMemo") = " "
                                        strSQL = "UPDATE MainIndex SET " &
                                                    "MainMemo='" & Replace("" & maintable.Rows(i)("MainMemo"), "'", "''", 1, -1, CompareMethod.Text) & "'," &
                                                    "ExtraMemo='" & Replace("" & maintable.Rows(i)("ExtraMemo"), "'", "''", 1, -1, CompareMethod.Text) & "' WHERE FileID=" & maintable.Rows(i)("FileID") & " " &
                                                    "AND DaimonID=" & maintable.Rows(i)("DaimonID")
                                        newcmd.CommandText = strSQL
                                        newcmd.ExecuteNonQuery()
                                    Next i

                                    If bIsMasterUpdated = True Then
                                        updateedcn.Close()
                                    Else
                                        masteredcn.Close()
                                    End If

                                    maintable = Nothing
                                End Using
                            End If

' Reached both by the GoTo and by normal flow, including when chkMainMemo is unchecked.
CompDBTrans:    'DB更新のスキップ

                            'すべてのデータ処理が成功したら、Masterを更新
                            If bIsMasterUpdated = True Then
                                updateedcn.Open()
                                newcmd.Connection = updateedcn

                                '現在の日付をUpdateVerが2のデータに対してセット
                                strSQL = "UPDATE MainIndex SET " &
                                        "UpdateDate=#" & Format(Now, "yyyy/MM/dd") & "# WHERE UpdateVer=2"
                                newcmd.CommandText = strSQL
                                newcmd.ExecuteNonQuery()
                                updateedcn.Close()

                                'ファイルの入れ替え処理
                                ' Swap order matters. The master is renamed first so its name
                                ' is free for the update file, and the timestamped copy is
                                ' deleted last. A rename failure puts the master back under
                                ' its own name and is reported; a failed delete is ignored.
                                Dim renstr As String = strMasterFilePath & "_" & Format(Now, "yyyyMMddHHmmss")
                                ' The backup name is the master path followed by "_" and a
                                ' 14-digit timestamp.
                                Rename(strMasterFilePath, renstr)
                                Try
                                    Rename(strUpdateLogFilePath, strMasterFilePath)
                                Catch ex As Exception
                                    Rename(renstr, strMasterFilePath)
                                    Throw
                                End Try
                                Try
                                    Kill(renstr)
                                Catch ex As Exception

                                End Try

                            End If

                            ' Closing a connection that is already closed does nothing, so these
                            ' closes are harmless on every path.
                            updateedcn.Close()

                        End Using

                        masteredcn.Close()

                    End Using

                    newcn.Close()

                End Using

                oldcn.Close()

            End Using

            'アップデートログの移動
            If chkUpdateLog.IsChecked Then
                ' The update-log connections carry no database password. Rows are read from the
                ' UpdateLog00 file and written into the UpdateLog file.
                Using oldupdcn As New Data.OleDb.OleDbConnection   '旧UpdateLogDB接続用
                    oldupdcn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strOldUpdLogPath & ";"

                    Using newupdcn As New Data.OleDb.OleDbConnection   '新UpdateLogDB接続用
                        newupdcn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strNewUpdLogPath & ";"

                        newupdcn.Open()
                        updcmd.Connection = newupdcn

                        'アップデートログデータの移動
                        strSQL = "SELECT Nendo,ID,Date,FileName,UpdDate,Text,Priority,Ver,Release FROM WebUpdateLog"
                        Using updlogadapt As New Data.OleDb.OleDbDataAdapter(strSQL, oldupdcn)
                            Dim updlogds As New DataSet
                            updlogadapt.Fill(updlogds)
                            Dim updlogtable As DataTable = updlogds.Tables(0)
                            For i = 0 To updlogtable.Rows.Count - 1
                                ' Nendo, ID, Priority, Ver and Release are written unquoted, so
                                ' they are treated as numeric. Both date columns are reformatted,
                                ' and a null value in either of them makes CDate throw.
                                strSQL = "INSERT INTO WebUpdateLog VALUES(" &
                                                updlogtable.Rows(i)("Nendo") & "," &
                                                "" & updlogtable.Rows(i)("ID") & "," &
                                                "'" & Format(CDate("" & updlogtable.Rows(i)("Date")), "yyyy/MM/dd HH:mm:ss") & "'," &
                                                "'" & Replace("" & updlogtable.Rows(i)("FileName"), "'", "''", 1, -1, CompareMethod.Text) & "'," &
                                                "'" & Format(CDate("" & updlogtable.Rows(i)("UpdDate")), "yyyy/MM/dd HH:mm:ss") & "'," &
                                                "'" & Replace("" & updlogtable.Rows(i)("Text"), "'", "''", 1, -1, CompareMethod.Text) & "'," &
                                                "" & updlogtable.Rows(i)("Priority") & "," &
                                                "" & updlogtable.Rows(i)("Ver") & "," &
                                                "" & updlogtable.Rows(i)("Release") & "" &
                                            ")"
                                updcmd.CommandText = strSQL
                                Try
                                    updcmd.ExecuteNonQuery()
                                Catch ex As Exception
                                    ' An error whose Err.Number is 5 skips only this row. Any
                                    ' other error is rethrown to the outer Catch and stops the
                                    ' update.
                                    If Err.Number <> 5 Then
                                        Throw
                                    End If
                                End Try
                            Next i
                            updlogtable = Nothing
                        End Using

                        newupdcn.Close()

                    End Using

                    oldupdcn.Close()

                End Using
                Try
                    ' The old update-log file is deleted only after every row has been processed,
                    ' and a failed delete is ignored. After an earlier exception this line is
                    ' never reached.
                    Kill(strOldUpdLogPath)
                Catch ex As Exception

                End Try
            End If

            Me.Cursor = Nothing
            Call DoEvents()

            ' The success message appears only when no exception has reached the outer Catch.
            MessageBox.Show("データベースの更新が完了しました。", "メッセージ", MessageBoxButton.OK, MessageBoxImage.Information)

        Catch ex As Exception

            Me.Cursor = Nothing
            Call DoEvents()

            ' The message shows the current method name, the VB error number and the error
            ' description.
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbNewLine & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)

        End Try

    End Sub


End Class
