' Handles the option window's data-folder, template and output-layout controls: picking and
' checking per-year data folders, adding, dropping and deleting template files, and showing a
' layout preview. Each year from 2000 to 2019 has a button that sends its text box's path through
' the shared folder picker OpenCommonDialog. Template files are copied into or deleted from the
' "Word" or "Ichitaro" subfolder of LanrimexCommonSettings.Instance.initTempDir, chosen by which
' of rdoWord and rdoIchitaro is checked. After each change SetPaperSizeList rebuilds
' lboxPaperFormat, and the user's defTemplate is selected again when it is still listed. Errors
' are reported in a message box built from the method name, Err.Number and Err.Description.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Runtime.InteropServices.Marshal
Imports Lanrimex.Core.Config

Partial Public Class OptionWindow
    Inherits System.Windows.Window

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        '### 2020.01.27 #################################################
        pb_bChangeConfigFlag = False
        pb_bChangeConfigFlag2 = False
        pv_bWindowClose = True
        Me.Close() ' ＯＫボタンと同じ動作で閉じる。
    End Sub

    ''' <summary>
    ''' Each year's handler follows the same pattern: pass the year's text box and its year to
    ''' OpenCommonDialog, which uses the year only in the dialog title. An empty result means the
    ''' dialog was cancelled or failed, so the current text stays; only a real pick overwrites it.
    ''' </summary>
    Private Sub btnDirEdit2019_Click(sender As Object, e As RoutedEventArgs) Handles btnDirEdit2019.Click
        Dim sTmp As String
        sTmp = Me.OpenCommonDialog(Me.txtDir2019.Text, 2019)
        If sTmp <> "" Then Me.txtDir2019.Text = sTmp
    End Sub
    Private Sub btnDirEdit2018_Click(sender As Object, e As RoutedEventArgs) Handles btnDirEdit2018.Click
        Dim sTmp As String
        sTmp = Me.OpenCommonDialog(Me.txtDir2018.Text, 2018)
        If sTmp <> "" Then Me.txtDir2018.Text = sTmp
    End Sub
    Private Sub btnDirEdit2017_Click(sender As Object, e As RoutedEventArgs) Handles btnDirEdit2017.Click
        Dim sTmp As String
        sTmp = Me.OpenCommonDialog(Me.txtDir2017.Text, 2017)
        If sTmp <> "" Then Me.txtDir2017.Text = sTmp
    End Sub

    Private Sub btnDirEdit2016_Click(sender As Object, e As RoutedEventArgs) Handles btnDirEdit2016.Click
        Dim sTmp As String
        sTmp = Me.OpenCommonDialog(Me.txtDir2016.Text, 2016)
        If sTmp <> "" Then Me.txtDir2016.Text = sTmp
    End Sub

    Private Sub btnDirEdit2015_Click(sender As Object, e As RoutedEventArgs) Handles btnDirEdit2015.Click
        Dim sTmp As String
        sTmp = Me.OpenCommonDialog(Me.txtDir2015.Text, 2015)
        If sTmp <> "" Then Me.txtDir2015.Text = sTmp
    End Sub

    Private Sub btnDirEdit2014_Click(sender As Object, e As RoutedEventArgs) Handles btnDirEdit2014.Click
        Dim sTmp As String
        sTmp = Me.OpenCommonDialog(Me.txtDir2014.Text, 2014)
        If sTmp <> "" Then Me.txtDir2014.Text = sTmp
    End Sub

    Private Sub btnDirEdit2013_Click(sender As Object, e As RoutedEventArgs) Handles btnDirEdit2013.Click
        Dim sTmp As String
        sTmp = Me.OpenCommonDialog(Me.txtDir2013.Text, 2013)
        If sTmp <> "" Then Me.txtDir2013.Text = sTmp
    End Sub


    Private Sub btnDirEdit2012_Click(sender As Object, e As RoutedEventArgs) Handles btnDirEdit2012.Click
        Dim sTmp As String
        sTmp = Me.OpenCommonDialog(Me.txtDir2012.Text, 2012)
        If sTmp <> "" Then Me.txtDir2012.Text = sTmp
    End Sub


    Private Sub btnDirEdit2011_Click(sender As Object, e As RoutedEventArgs) Handles btnDirEdit2011.Click
        Dim sTmp As String
        sTmp = Me.OpenCommonDialog(Me.txtDir2011.Text, 2011)
        If sTmp <> "" Then Me.txtDir2011.Text = sTmp
    End Sub

    Private Sub btnDirEdit2010_Click(sender As Object, e As RoutedEventArgs) Handles btnDirEdit2010.Click
        Dim sTmp As String
        sTmp = Me.OpenCommonDialog(Me.txtDir2010.Text, 2010)
        If sTmp <> "" Then Me.txtDir2010.Text = sTmp
    End Sub

    Private Sub btnDirEdit2009_Click(sender As Object, e As RoutedEventArgs) Handles btnDirEdit2009.Click
        Dim sTmp As String
        sTmp = Me.OpenCommonDialog(Me.txtDir2009.Text, 2009)
        If sTmp <> "" Then Me.txtDir2009.Text = sTmp
    End Sub

    Private Sub btnDirEdit2008_Click(sender As Object, e As RoutedEventArgs) Handles btnDirEdit2008.Click
        Dim sTmp As String
        sTmp = Me.OpenCommonDialog(Me.txtDir2008.Text, 2008)
        If sTmp <> "" Then Me.txtDir2008.Text = sTmp
    End Sub


    Private Sub btnDirEdit2007_Click(sender As Object, e As RoutedEventArgs) Handles btnDirEdit2007.Click
        Dim sTmp As String
        sTmp = Me.OpenCommonDialog(Me.txtDir2007.Text, 2007)
        If sTmp <> "" Then Me.txtDir2007.Text = sTmp
    End Sub


    Private Sub btnDirEdit2006_Click(sender As Object, e As RoutedEventArgs) Handles btnDirEdit2006.Click
        Dim sTmp As String
        sTmp = Me.OpenCommonDialog(Me.txtDir2006.Text, 2006)
        If sTmp <> "" Then Me.txtDir2006.Text = sTmp
    End Sub


    Private Sub btnDirEdit2005_Click(sender As Object, e As RoutedEventArgs) Handles btnDirEdit2005.Click
        Dim sTmp As String
        sTmp = Me.OpenCommonDialog(Me.txtDir2005.Text, 2005)
        If sTmp <> "" Then Me.txtDir2005.Text = sTmp
    End Sub
    Private Sub btnDirEdit2004_Click(sender As Object, e As RoutedEventArgs) Handles btnDirEdit2004.Click
        Dim sTmp As String
        sTmp = Me.OpenCommonDialog(Me.txtDir2004.Text, 2004)
        If sTmp <> "" Then Me.txtDir2004.Text = sTmp
    End Sub

    Private Sub btnDirEdit2003_Click(sender As Object, e As RoutedEventArgs) Handles btnDirEdit2003.Click
        Dim sTmp As String
        sTmp = Me.OpenCommonDialog(Me.txtDir2003.Text, 2003)
        If sTmp <> "" Then Me.txtDir2003.Text = sTmp
    End Sub

    Private Sub btnDirEdit2002_Click(sender As Object, e As RoutedEventArgs) Handles btnDirEdit2002.Click
        Dim sTmp As String
        sTmp = Me.OpenCommonDialog(Me.txtDir2002.Text, 2002)
        If sTmp <> "" Then Me.txtDir2002.Text = sTmp
    End Sub

    Private Sub btnDirEdit2001_Click(sender As Object, e As RoutedEventArgs) Handles btnDirEdit2001.Click
        Dim sTmp As String
        sTmp = Me.OpenCommonDialog(Me.txtDir2001.Text, 2001)
        If sTmp <> "" Then Me.txtDir2001.Text = sTmp
    End Sub

    Private Sub btnDirEdit2000_Click(sender As Object, e As RoutedEventArgs) Handles btnDirEdit2000.Click
        Dim sTmp As String
        sTmp = Me.OpenCommonDialog(Me.txtDir2000.Text, 2000)
        If sTmp <> "" Then Me.txtDir2000.Text = sTmp
    End Sub

    ''' <summary>
    ''' Returns "" on cancel or error, and callers treat "" as keeping the current path. The title
    ''' carries the year and subject code, so nYear 2019 gives "Lanrimex2019データフォルダ（TestDoc_" followed by
    ''' MY_SUBJECT_CODE.
    ''' </summary>
    Private Function OpenCommonDialog(sCurrentDir As String, nYear As Integer) As String
        ' Starts empty so that every path except an Ok result returns "", including a caught
        ' exception.
        Dim sResultDir As String = ""
        Try
            ' Using disposes the native dialog even when ShowDialog throws.
            Using dlg = New Microsoft.WindowsAPICodePack.Dialogs.CommonOpenFileDialog("Lanrimex" & nYear & "データフォルダ（TestDoc_" & MY_SUBJECT_CODE & "）を指定してください。")
                With dlg
                    ' Folder-picker mode makes FileName return the chosen folder rather than a
                    ' file.
                    .IsFolderPicker = True
                    .InitialDirectory = sCurrentDir
                    .AddToMostRecentlyUsedList = False
                    .AllowNonFileSystemItems = False
                    ' The current path serves as both the initial and the default directory, so
                    ' the dialog opens on the folder already set for that year.
                    .DefaultDirectory = sCurrentDir
                    .EnsureFileExists = True
                    .EnsurePathExists = True
                    .EnsureReadOnly = False
                    .EnsureValidNames = True
                    .ShowPlacesList = True
                    .ShowHiddenItems = False
                    .Multiselect = False
                    ' [開く]ボタンがクリックされたとき
                    If dlg.ShowDialog() = Microsoft.WindowsAPICodePack.Dialogs.CommonFileDialogResult.Ok Then
                        ' Read only on Ok; cancelling leaves sResultDir as "".
                        sResultDir = dlg.FileName
                    End If
                End With
            End Using
        Catch ex As Exception
            ' Inside a VB Catch, Err is filled from the caught exception, so Err.Number and
            ' Err.Description describe ex.
            Windows.MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            ' Runs after both success and error, bringing this window back to the front once the
            ' picker closes.
            Me.Activate()
        End Try
        Return sResultDir
    End Function

    ''' <summary>
    ''' Checks one year's folder setting and returns True when the setting is acceptable. An empty
    ''' setting is accepted and also unchecks the optional year check box, which means that year is
    ''' not used. A non-empty path must pass IsExistDataDir for its year. Any exception shows an
    ''' error box and returns False.
    ''' </summary>
    Private Function IsFolderExist(nYear As Integer, txtDir As System.Windows.Controls.TextBox, Optional chkYear As System.Windows.Controls.CheckBox = Nothing) As Boolean
        Dim bResult As Boolean = False
        Try
            ' Trimming first means a path typed as "  C:\x  " is both tested and saved back as
            ' "C:\x", and a box holding only spaces counts as empty.
            Dim sTmp As String = txtDir.Text.Trim
            txtDir.Text = sTmp ' 末尾の空白を除去した状態で更新
            If sTmp <> "" Then
                If IsExistDataDir(nYear, sTmp) = False Then
                    ' Switches to the first tab before warning, so the text box that receives
                    ' focus afterwards is on screen.
                    Me.TabCtrOption.SelectedIndex = 0
                    Windows.MessageBox.Show("設定したデータフォルダは存在しません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
                    txtDir.Focus()
                Else
                    bResult = True
                End If
            Else
                bResult = True
                ' The year box is blank here, so its check box is cleared to keep the two
                ' consistent.
                If chkYear IsNot Nothing Then chkYear.IsChecked = False
            End If

        Catch ex As Exception
            Windows.MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        Return bResult
    End Function

    '### 2020.10.12 ################################################
    '   複写元のテンプレートファイルをWordのテンプレートのみにする
    Private Sub rdoWord_Checked(sender As Object, e As RoutedEventArgs) Handles rdoWord.Checked
        ' Refills the template list from the "Word" set whenever that mode is chosen.
        SetPaperSizeList(Me.lboxPaperFormat, "Word")
    End Sub

    Private Sub rdoIchitaro_Checked(sender As Object, e As RoutedEventArgs) Handles rdoIchitaro.Checked
        ' Same as rdoWord_Checked, but for the "Ichitaro" set.
        SetPaperSizeList(Me.lboxPaperFormat, "Ichitaro")
    End Sub

    '### 2020.10.07 ################################################
    Private Sub btnAddTemplate_Click(sender As Object, e As RoutedEventArgs) Handles btnAddTemplate.Click
        ' Lets the user add template files through a file dialog. Only files of the current mode's
        ' type are copied into its subfolder of initTempDir, and the list is then rebuilt.
        Try
            Dim dialog As New Microsoft.Win32.OpenFileDialog
            dialog.FileName = ""
            ' The dialog opens in the user's Documents folder, and RestoreDirectory puts the
            ' process's current directory back after it closes.
            dialog.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            ' The filter follows the checked mode, so only the extensions that the loop below will
            ' accept for that mode are offered.
            If rdoWord.IsChecked Then
                dialog.Filter = "Wordのﾃﾝﾌﾟﾚｰﾄ(*.dot;*.dotx)|*.dot;*.dotx"
            Else
                dialog.Filter = "一太郎のﾃﾝﾌﾟﾚｰﾄ(*.jtt;*.jttc)|*.jtt;*.jttc"
            End If
            dialog.Title = "追加するテンプレートを選択してください"
            ' ファイル名が存在しない場合に警告メッセージを表示する
            dialog.RestoreDirectory = True
            dialog.CheckFileExists = True
            dialog.CheckPathExists = True
            '↓複数のファイルを選択する
            dialog.Multiselect = True
            ' ShowDialog returns a nullable Boolean; a Nothing or False result skips the whole
            ' block.
            If dialog.ShowDialog(Me) Then
                For Each s In dialog.FileNames
                    Console.WriteLine(s)
                    ' A missing file ends the handler at once. Files already copied stay copied,
                    ' but the list is not refreshed.
                    If System.IO.File.Exists(s) = False Then
                        Exit Sub
                    End If
                    Dim sExt As String = System.IO.Path.GetExtension(s).ToLower
                    ' The extension test ignores case, so "SAMPLE.DOT" is treated as ".dot".
                    ' A template for the other word processor is skipped without ending
                    ' the loop.
                    If sExt = ".dot" OrElse sExt = ".dotx" Then
                        If rdoWord.IsChecked Then
                            Try
                                ' The copy keeps the source file name. AllDialogs lets the system
                                ' show its progress and overwrite prompts, and DoNothing makes a
                                ' user cancel return quietly instead of throwing. Any other copy
                                ' error is swallowed, so one failed file does not stop the rest.
                                My.Computer.FileSystem.CopyFile(s, System.IO.Path.Combine(LanrimexCommonSettings.Instance.initTempDir, "Word", System.IO.Path.GetFileName(s)),
                                                Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                            Catch ex As Exception
                            End Try
                        End If
                    ElseIf sExt = ".jtt" OrElse sExt = ".jttc" Then
                        If rdoIchitaro.IsChecked Then
                            Try
                                My.Computer.FileSystem.CopyFile(s, System.IO.Path.Combine(LanrimexCommonSettings.Instance.initTempDir, "Ichitaro", System.IO.Path.GetFileName(s)),
                                                Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                            Catch ex As Exception
                            End Try
                        End If
                    Else
                        ' Any other extension ends the handler, skipping the list refresh below.
                        ' It can only be reached by typing a name that the filter does not match.
                        Exit Sub
                    End If
                Next

                '----------------------------------------------
                If rdoWord.IsChecked Then
                    ' The list is rebuilt from the subfolder so it now includes the files just
                    ' copied.
                    SetPaperSizeList(Me.lboxPaperFormat, "Word")
                Else
                    SetPaperSizeList(Me.lboxPaperFormat, "Ichitaro")
                End If
                With Me.lboxPaperFormat
                    ' Index 0 is the fallback. If defTemplate is in the rebuilt list, its position
                    ' wins: with defTemplate "B.dotx" at index 2, SelectedIndex becomes 2.
                    .SelectedIndex = 0
                    If Not IsNothing(LanrimexUserSettings.Instance.defTemplate) Then
                        For j As Integer = 0 To .Items.Count - 1
                            If LanrimexUserSettings.Instance.defTemplate = .Items(j) Then
                                .SelectedIndex = j
                                Exit For
                            End If
                        Next
                    End If
                End With
            End If
        Catch ex As Exception
            Windows.MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub lboxPaperFormat_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lboxPaperFormat.SelectionChanged
        ' Starts False, so every early exit and every error leaves the delete menu disabled. The
        ' Finally block applies the value even after Exit Sub.
        Dim bEnabled As Boolean = False
        Try
            If Not IsNothing(LanrimexUserSettings.Instance.defTemplate) Then
                ' Deletion is offered only when a default template is set, an item is selected,
                ' and that item is not the default template.
                Dim s As String = lboxPaperFormat.SelectedItem
                If Not IsNothing(s) Then
                    If LanrimexUserSettings.Instance.defTemplate <> s Then
                        '   システムのテンプレートかどうか
                        For Each sSys In pv_csSystemTemplate
                            If rdoWord.IsChecked Then
                                If (sSys & ".dot").ToLower <> s.ToLower Then
                                    Continue For
                                End If
                            Else
                                If (sSys & ".jtt").ToLower <> s.ToLower Then
                                    Continue For
                                End If
                            End If
                            Exit Sub
                        Next
                        ' Reached only when the loop finds no matching system template.
                        bEnabled = True
                    End If
                End If
            End If
        Catch ex As Exception
            Windows.MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            Me.ContextMenuPaperFormat_Delete.IsEnabled = bEnabled
        End Try
    End Sub

    '### 2020.10.07 ################################################
    '   テンプレーの削除
    Private Sub ContextMenuPaperFormat_Delete_Click(sender As Object, e As RoutedEventArgs) Handles ContextMenuPaperFormat_Delete.Click
        Try
            ' Deletes the selected template from the current mode's subfolder after the user
            ' confirms.
            Dim sTemplate As String = lboxPaperFormat.SelectedItem
            ' The last argument makes Cancel the default button, so pressing Enter does not
            ' delete.
            If System.Windows.MessageBox.Show("本当に「" & sTemplate & "」を削除しますか？", "確認",
                            System.Windows.MessageBoxButton.OKCancel,
                            System.Windows.MessageBoxImage.Question,
                            System.Windows.MessageBoxResult.Cancel) = Windows.MessageBoxResult.OK Then
                If rdoWord.IsChecked Then
                    Try
                        ' The file goes to the Recycle Bin. The list is rebuilt and the default
                        ' template reselected only if DeleteFile does not throw; a failure leaves
                        ' the list as it was, with no message.
                        My.Computer.FileSystem.DeleteFile(System.IO.Path.Combine(LanrimexCommonSettings.Instance.initTempDir, "Word", sTemplate),
                                                          Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                        SetPaperSizeList(Me.lboxPaperFormat, "Word")
                        With Me.lboxPaperFormat
                            .SelectedIndex = 0
                            If Not IsNothing(LanrimexUserSettings.Instance.defTemplate) Then
                                For j As Integer = 0 To .Items.Count - 1
                                    If LanrimexUserSettings.Instance.defTemplate = .Items(j) Then
                                        .SelectedIndex = j
                                        Exit For
                                    End If
                                Next
                            End If
                        End With
                    Catch ex As Exception
                    End Try
                Else
                    Try
                        ' Same steps as the Word branch, applied to the "Ichitaro" subfolder.
                        My.Computer.FileSystem.DeleteFile(System.IO.Path.Combine(LanrimexCommonSettings.Instance.initTempDir, "Ichitaro", sTemplate),
                                                          Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                        SetPaperSizeList(Me.lboxPaperFormat, "Ichitaro")
                        With Me.lboxPaperFormat
                            .SelectedIndex = 0
                            If Not IsNothing(LanrimexUserSettings.Instance.defTemplate) Then
                                For j As Integer = 0 To .Items.Count - 1
                                    If LanrimexUserSettings.Instance.defTemplate = .Items(j) Then
                                        .SelectedIndex = j
                                        Exit For
                                    End If
                                Next
                            End If
                        End With
                    Catch ex As Exception
                    End Try
                End If
            End If
        Catch ex As Exception
            Windows.MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    '### 2020.10.07 ################################################
    Private Sub lboxPaperFormat_Drop(sender As Object, e As DragEventArgs) Handles lboxPaperFormat.Drop
        Try
            ' Drop receives the files that PreviewDragOver accepted and copies them the same way
            ' btnAddTemplate_Click does.
            Dim files() As String = CType(e.Data.GetData(DataFormats.FileDrop), String())

            ' Data that is not a file drop gives Nothing here, and nothing happens.
            If files IsNot Nothing Then
                For Each s In files
                    If System.IO.File.Exists(s) = False Then
                        Exit Sub
                    End If
                    ' Unlike the dialog path, the extension is compared as it is, so "A.DOT" falls
                    ' to the Else branch and ends the handler.
                    Dim sExt As String = System.IO.Path.GetExtension(s)
                    ' A file of the other mode's type is skipped, and the loop moves on to the
                    ' next file.
                    If sExt = ".dot" OrElse sExt = ".dotx" Then
                        If rdoWord.IsChecked Then
                            Try
                                My.Computer.FileSystem.CopyFile(s, System.IO.Path.Combine(LanrimexCommonSettings.Instance.initTempDir, "Word", System.IO.Path.GetFileName(s)),
                                                Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                            Catch ex As Exception
                            End Try
                        End If
                    ElseIf sExt = ".jtt" OrElse sExt = ".jttc" Then
                        If rdoIchitaro.IsChecked Then
                            Try
                                My.Computer.FileSystem.CopyFile(s, System.IO.Path.Combine(LanrimexCommonSettings.Instance.initTempDir, "Ichitaro", System.IO.Path.GetFileName(s)),
                                                Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                            Catch ex As Exception
                            End Try
                        End If
                    Else
                        ' An unknown extension ends the handler. Earlier files stay copied, but
                        ' the list below is not rebuilt.
                        Exit Sub
                    End If
                Next

                '-------------------------------------
                If rdoWord.IsChecked Then
                    SetPaperSizeList(Me.lboxPaperFormat, "Word")
                Else
                    SetPaperSizeList(Me.lboxPaperFormat, "Ichitaro")
                End If
                ' Reselects the default template in the rebuilt list, as after the dialog copy.
                With Me.lboxPaperFormat
                    .SelectedIndex = 0
                    If Not IsNothing(LanrimexUserSettings.Instance.defTemplate) Then
                        For j As Integer = 0 To .Items.Count - 1
                            If LanrimexUserSettings.Instance.defTemplate = .Items(j) Then
                                .SelectedIndex = j
                                Exit For
                            End If
                        Next
                    End If
                End With

            End If
        Catch ex As Exception
            Windows.MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Decides the drag cursor. Every dropped file must exist and have the current mode's
    ''' extension; the first one that fails sets None and jumps past the Copy assignment.
    ''' </summary>
    Private Sub lboxPaperFormat_PreviewDragOver(sender As Object, e As DragEventArgs) Handles lboxPaperFormat.PreviewDragOver
        Try
            ' When the drag carries no file list, Effects is left as it was.
            If e.Data.GetDataPresent(DataFormats.FileDrop) Then
                Dim files() As String = CType(e.Data.GetData(DataFormats.FileDrop), String())
                For Each s In files
                    If System.IO.File.Exists(s) = False Then
                        e.Effects = DragDropEffects.None
                        GoTo _EndFunction
                    End If
                    Dim sExt As String = System.IO.Path.GetExtension(s)
                    ' Dragging "a.dot" and "b.txt" in Word mode passes the first file, then
                    ' "b.txt" reaches the Else branch and the drop is refused.
                    If sExt = ".dot" OrElse sExt = ".dotx" Then
                        If rdoWord.IsChecked <> True Then
                            e.Effects = DragDropEffects.None
                            GoTo _EndFunction
                        End If
                    ElseIf sExt = ".jtt" OrElse sExt = ".jttc" Then
                        If rdoIchitaro.IsChecked <> True Then
                            e.Effects = DragDropEffects.None
                            GoTo _EndFunction
                        End If
                    Else
                        e.Effects = DragDropEffects.None
                        GoTo _EndFunction
                    End If
                Next
                ' Reached only when the loop finishes with every file accepted.
                e.Effects = DragDropEffects.Copy
_EndFunction:
            End If
            ' Marking the event handled keeps the effect chosen here from being changed by later
            ' DragOver handling on the list.
            e.Handled = True
        Catch ex As Exception
            Windows.MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub rdoKougo_Checked(sender As Object, e As RoutedEventArgs) Handles rdoKougo.Checked
        ' Each layout radio button sends its OutputLayout value to ViewOutputLayout, which renders
        ' the matching sample into rchJunjoSample.
        ViewOutputLayout(OutputLayout.各問の最後に解答解説がつく, Me.rchJunjoSample)
    End Sub

    Private Sub rdoBetubetu_Checked(sender As Object, e As RoutedEventArgs) Handles rdoBetubetu.Checked
        ViewOutputLayout(OutputLayout.解答解説例は別途Wordにて作成, Me.rchJunjoSample)
    End Sub

    Private Sub rdoMondaiOnly_Checked(sender As Object, e As RoutedEventArgs) Handles rdoMondaiOnly.Checked
        ViewOutputLayout(OutputLayout.問題のみの範囲, Me.rchJunjoSample)
    End Sub

    Private Sub rdoKaitouOnly_Checked(sender As Object, e As RoutedEventArgs) Handles rdoKaitouOnly.Checked
        ViewOutputLayout(OutputLayout.解答解説の範囲, Me.rchJunjoSample)
    End Sub

    Private Sub imgKougo_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles imgKougo.MouseLeftButtonDown
        ' Clicking a layout image checks its radio button, which raises Checked and updates the
        ' preview. Clicking the image of a layout that is already checked raises no Checked event,
        ' so nothing is redrawn.
        Me.rdoKougo.IsChecked = True
    End Sub

    Private Sub imgBetubetu_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles imgBetubetu.MouseLeftButtonDown
        Me.rdoBetubetu.IsChecked = True
    End Sub

    Private Sub imgMondaiOnly_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles imgMondaiOnly.MouseLeftButtonDown
        Me.rdoMondaiOnly.IsChecked = True
    End Sub

    Private Sub imgKaitouOnly_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles imgKaitouOnly.MouseLeftButtonDown
        Me.rdoKaitouOnly.IsChecked = True
    End Sub
End Class
