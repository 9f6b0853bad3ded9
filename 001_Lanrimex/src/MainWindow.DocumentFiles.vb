Imports Microsoft.WindowsAPICodePack.Dialogs.Controls
Imports C1.WPF.FlexGrid
Imports System.Data.OleDb
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Input

Partial Public Class MainWindow
    Inherits System.Windows.Window

    '---ファイルを開く情報内容表示
    Private Function OpenFileInfo(ByVal fgGrid As C1.WPF.FlexGrid.C1FlexGrid, Optional ByVal bExistCheck As Boolean = False) As Boolean
        Dim bRet As Boolean = True
        Dim nRow As Integer
        Dim sDaimonCode As String = ""

        Try
            nRow = fgGrid.SelectedIndex
            sDaimonCode = GetStringFromGrid(fgGrid, nRow, "問題コード")
            If bExistCheck Then
                bRet = IsDataSetup(GetYearFromFileName(sDaimonCode))
            Else
                If Not IsUserRegistDone() Then
                    MessageBox.Show("キー登録をすませてから実行してください。", "メッセージ", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                    '対象ユーザー初期化
                    WriteRegistInfo("")
                    Return bRet
                End If

                Try
                    Me.Cursor = Cursors.Wait : DoEvents()
                    '解説HTML
                    sDaimonCode = "https://www.publisher.example/user/lanrimex2019/info.php?fid=" & sDaimonCode & "&k=" & EncryptKey(Format(Now(), "yyyyMMddHHmmss") & LanrimexCommonSettings.Instance.serialKey)
                    System.Diagnostics.Process.Start(sDaimonCode)
                Catch ex As Exception
                Finally
                    Me.Cursor = Nothing
                End Try
            End If
        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return bRet
    End Function

    '---文字列暗号化
    Private Function EncryptKey(ByRef sCode As String) As String
        Dim sKey As String = "CHANGEME"
        Dim DES As New System.Security.Cryptography.DESCryptoServiceProvider
        DES.Key = System.Text.Encoding.ASCII.GetBytes(sKey)
        Dim bs As Byte() = System.Text.Encoding.ASCII.GetBytes(sCode)
        Dim ms As New System.IO.MemoryStream
        Dim cs As New System.Security.Cryptography.CryptoStream(ms, DES.CreateEncryptor, System.Security.Cryptography.CryptoStreamMode.Write)
        Dim sData As String = ""
        Dim i As Integer

        cs.Write(bs, 0, bs.Length)
        cs.Close()
        bs = ms.ToArray
        ms.Close()
        sData = ""
        For i = LBound(DES.IV) To UBound(DES.IV)
            sData = sData & Right("00" & Hex(DES.IV(i)), 2)
        Next i
        For i = LBound(bs) To UBound(bs)
            sData = sData & Right("00" & Hex(bs(i)), 2)
        Next i
        EncryptKey = StrConv(sData, vbLowerCase)
    End Function

    '---文書ファイルオープン
    Private Function OpenDocFile(ByVal fgGrid As C1.WPF.FlexGrid.C1FlexGrid, Optional ByVal bJumpAns As Boolean = False, Optional ByVal bExistCheck As Boolean = False) As Boolean
        Dim bRet As Boolean = True
        Dim sDaimonCode As String
        Dim nRow As Integer
        Dim nYear As Integer

        Try
            Me.Cursor = Cursors.Wait : DoEvents()

            nRow = fgGrid.SelectedIndex
            sDaimonCode = GetStringFromGrid(fgGrid, nRow, "問題コード")
            nYear = GetYearFromFileName(sDaimonCode)
            bRet = OpenDocFileSub(sDaimonCode, nYear, bJumpAns, bExistCheck)
        Catch ex As Exception
            bRet = False
            Me.Cursor = Nothing
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            Me.Cursor = Nothing
        End Try

        If bRet And Not bExistCheck Then ShowDialogDocOpened()

        Return bRet
    End Function

    '---文書ファイルオープンサブ
    Private Function OpenDocFileSub(ByVal sDaimonNo As String, ByVal nYear As Integer, ByVal bJumpAns As Boolean, ByVal bExistCheck As Boolean) As Boolean
        Dim bRet As Boolean = False
        Dim sID As String = ""
        Dim sSubDir As String
        Dim sApp As String = ""
        Dim sFileExt As String = ""
        Dim sFile As String = ""
        Dim sBM As String = ""
        Dim sError As String
        Dim nNo As Integer

        Dim objDoc As Object = Nothing
        Try
            '文書タイプ
            If LanrimexUserSettings.Instance.initDocApp.ToUpper = "WORD" Then
                sApp = "Word" : sFileExt = ".DOC"
            Else
                sApp = "Ichitaro" : sFileExt = ".JTD"
            End If
            sError = GetFileNo(sDaimonNo, sID, nNo)
            If sError <> "" Then
                MessageBox.Show(sError, "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Function
            End If
            '文書ファイル名生成
            sFile = System.IO.Path.Combine(LanrimexCommonSettings.Instance.dataDir(nYear - 2000), sApp, sID.Substring(0, 4), sID & IIf((2010) <= nYear And bJumpAns, "a", "") & sFileExt)
            'ファイル存在チェック
            If Not System.IO.File.Exists(sFile) Then
                If bExistCheck Then
                    bRet = False : Exit Function
                End If
                MessageBox.Show("指定されたファイルが存在しません。" & vbCrLf & "ファイル名：" & sFile, "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Function
            ElseIf bExistCheck Then
                Dim oInfo As New System.IO.FileInfo(sFile)
                Dim fs As System.Security.AccessControl.FileSecurity = oInfo.GetAccessControl()
                Dim bWriteFlg As Boolean = False
                Try
                    For Each rule As System.Security.AccessControl.FileSystemAccessRule In fs.GetAccessRules(True, True, GetType(System.Security.Principal.NTAccount)).Cast(Of Object)().Where(Function(n) (0 < InStr(TryCast(n, System.Security.AccessControl.FileSystemAccessRule).IdentityReference.Value.ToUpper, "\USERS")) Or (0 < InStr(TryCast(n, System.Security.AccessControl.FileSystemAccessRule).IdentityReference.Value.ToUpper, "\AUTHENTICATED USERS")))
                        If (rule.FileSystemRights And System.Security.AccessControl.FileSystemRights.Write) = System.Security.AccessControl.FileSystemRights.Write And (rule.FileSystemRights And System.Security.AccessControl.FileSystemRights.Modify) = System.Security.AccessControl.FileSystemRights.Modify _
                                AndAlso (System.IO.File.GetAttributes(sFile) And System.IO.FileAttributes.ReadOnly) <> System.IO.FileAttributes.ReadOnly Then
                            bWriteFlg = True : Exit For
                        End If
                    Next rule
                Catch ex As Exception
                End Try
                bRet = bWriteFlg : Return bRet
            End If
            'ジャンプ先ブックマーク
            Try
                If 2004 <= nYear Then
                    sBM = IIf(bJumpAns, "【解答】", "【問題】")
                ElseIf bJumpAns Then
                    If MY_SUBJECT_CODE = "J" Then
                        sBM = BOOKMARK_JANS(CDbl(Right(sDaimonNo, 1)) - 1)
                    Else
                        sBM = BOOKMARK_ANS(CDbl(Right(sDaimonNo, 1)) - 1)
                    End If
                Else
                    If MY_SUBJECT_CODE = "J" Then
                        sBM = BOOKMARK_JDOC(CDbl(Right(sDaimonNo, 1)) - 1)
                    Else
                        sBM = BOOKMARK_DOC(CDbl(Right(sDaimonNo, 1)) - 1)
                    End If
                End If
            Catch ex As Exception
            End Try
            If LanrimexUserSettings.Instance.initDocApp.ToUpper = "WORD" Then
                If CreateObjectWord(objDoc) Then objDoc.Visible = False
                With objDoc
                    Try
                        .Documents.Open(sFile)
                        If (15 <= .Version) Then
                            .ActiveWindow.View.ReadingLayout = False
                        End If
                        'ブックマークへ移動
                        If sBM <> "" Then
                            .Selection.GoTo(wdGoToBookmark, , , sBM)
                        End If
                    Catch ex As Exception
                    Finally
                        .Visible = True
                        .Activate()
                        objDoc = Nothing
                    End Try
                End With
            Else
                CreateObjectTaro(objDoc)
                With objDoc
                    Try
                        .Visible = False
                        .Documents.Open(sFile)
                        'ブックマークへ移動
                        If sBM <> "" Then
                            .TaroLibrary.JumpBookmark(sBM)
                        End If
                    Catch ex As Exception
                    Finally
                        .Visible = True
                    End Try
                End With
            End If
            bRet = True
        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return bRet
    End Function

    Public Function GetStringFromGrid(ByVal fgGrid As C1.WPF.FlexGrid.C1FlexGrid, ByVal nRow As Integer, ByVal sColName As String) As String
        Dim sData As String = ""

        Try
            sData = fgGrid(nRow, sColName) & ""
        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return sData
    End Function

    '---備考更新
    Private Sub UpdateBikou()
        Dim sBikou As String = ""
        Dim sDaimon As String = ""
        Dim sSQL As String = ""

        Try
            If txtBikou.IsReadOnly Then Return

            sBikou = Trim(txtBikou.Text)
            Select Case pv_nActiveGrid
                Case 0  'fgResult
                    sDaimon = GetStringFromGrid(fgResult, fgResult.SelectedIndex, "問題コード")
                Case 1  'fgWel
                    sDaimon = GetStringFromGrid(fgWel, fgWel.SelectedIndex, "問題コード")
            End Select
            sSQL = "UPDATE MainIndex SET ExtraMemo=? WHERE DaimonNo=?"

            '更新
            Using cn As New OleDb.OleDbConnection
                cn.ConnectionString = CreateDBConnStr()
                cn.Open()

                Using cmd As New OleDb.OleDbCommand(sSQL, cn)
                    cmd.Parameters.AddWithValue("@ExtraMemo", IIf(sBikou <> "", sBikou, " "))
                    cmd.Parameters.AddWithValue("@DaimonNo", sDaimon)
                    cmd.ExecuteNonQuery()
                End Using

                cn.Close()
            End Using

            Using cn As New OleDb.OleDbConnection
                cn.ConnectionString = CreateMasterDBConnStr()
                cn.Open()

                Using cmd As New OleDb.OleDbCommand(sSQL, cn)
                    cmd.Parameters.AddWithValue("@ExtraMemo", IIf(sBikou <> "", sBikou, " "))
                    cmd.Parameters.AddWithValue("@DaimonNo", sDaimon)
                    cmd.ExecuteNonQuery()
                End Using

                cn.Close()
            End Using
        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    '---問題メモ更新
    Private Sub UpdateMemo()
        Dim nRow As Integer = 0
        Dim sMemo As String = ""
        Dim sDaimon As String = ""
        Dim sSQL As String = ""
        Dim dvResult As DataView = Nothing
        Dim dvWel As DataView = Nothing

        Try
            If txtMemo.IsReadOnly Then Return

            sMemo = Trim(txtMemo.Text)
            Select Case pv_nActiveGrid
                Case 0  'fgResult
                    nRow = fgResult.SelectedIndex
                    sDaimon = GetStringFromGrid(fgResult, nRow, "問題コード")
                    dvResult = fgResult.ItemsSource
                    dvWel = fgWel.ItemsSource
                Case 1  'fgWel
                    nRow = fgWel.SelectedIndex
                    sDaimon = GetStringFromGrid(fgWel, nRow, "問題コード")
                    dvResult = fgWel.ItemsSource
                    dvWel = fgResult.ItemsSource
            End Select

            '更新用SQL作成
            sSQL = "UPDATE MainIndex SET MainMemo=? WHERE DaimonNo=?"

            '更新
            Using cn As New OleDb.OleDbConnection
                cn.ConnectionString = CreateDBConnStr()
                cn.Open()

                Using cmd As New OleDb.OleDbCommand(sSQL, cn)
                    cmd.Parameters.AddWithValue("@MainMemo", IIf(sMemo <> "", sMemo, " "))
                    cmd.Parameters.AddWithValue("@DaimonNo", sDaimon)
                    cmd.ExecuteNonQuery()
                End Using

                cn.Close()
            End Using

            Using cn As New OleDb.OleDbConnection
                cn.ConnectionString = CreateMasterDBConnStr()
                cn.Open()

                Using cmd As New OleDb.OleDbCommand(sSQL, cn)
                    cmd.Parameters.AddWithValue("@MainMemo", IIf(sMemo <> "", sMemo, " "))
                    cmd.Parameters.AddWithValue("@DaimonNo", sDaimon)
                    cmd.ExecuteNonQuery()
                End Using

                cn.Close()
            End Using

            dvResult(nRow)("メモ") = sMemo
            Try
                Dim dvFind As New DataView(dvWel.Table, "", "問題コード", DataViewRowState.CurrentRows)
                dvFind.FindRows(sDaimon).First()("メモ") = sMemo
            Catch ex As Exception
            End Try
        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub SetPreviewEnable()
        Try
            If LanrimexUserSettings.Instance.zenbunKensakuPreview.ToLower = "Normal".ToLower Then
                cboFreeWord.IsEnabled = True : btnGo.IsEnabled = True : btnJKOption.IsEnabled = True
                gboxKensakuTaisyou.IsEnabled = True : gboxListJunjo.IsEnabled = True
                pnlKaniHyouji.Height = New GridLength(1, GridUnitType.Star)
                pnlTabCtrPreview.Height = GridLength.Auto
            Else
                cboFreeWord.IsEnabled = False : btnGo.IsEnabled = False : btnJKOption.IsEnabled = False
                gboxKensakuTaisyou.IsEnabled = False : gboxListJunjo.IsEnabled = False
                pnlKaniHyouji.Height = New GridLength(0)
                pnlTabCtrPreview.Height = New GridLength(1, GridUnitType.Star)
            End If
        Catch ex As Exception
            MessageBox.Show(MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

End Class
