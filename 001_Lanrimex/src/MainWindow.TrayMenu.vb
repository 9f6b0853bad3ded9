' Manages the test tray grid fgWel in the main window: its context-menu commands, the start of
' test making, and rebuilding its empty table. Most menu handlers play a click sound and check
' that the grid has rows or a selection. They then pass fgWel to file-opening or check-setting
' helpers elsewhere in the class. Removing rows edits a copy of the bound DataTable, rebinds it
' and reinitialises the grid with the saved column order. ResetWelGrid builds its columns from
' that same order string, LanrimexUserSettings.Instance.columnsOrderWel, and every handler reports
' exceptions in a message box.
Imports System.Reflection
Imports System.Windows.Threading
Imports C1
Imports C1.WPF.FlexGrid
Imports System.Windows.Xps.Packaging
Imports C1.WPF.RichTextBox
Imports Microsoft.Win32
Imports Lanrimex.Tscript
Imports System.Windows.Controls.Primitives
Imports System.ComponentModel
Imports C1.WPF

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "P操作するメソッドエリア--------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------"
#Region "M_ContextMenu：タスクトレイ"

    ''' <summary>
    ''' Removes the selected tray rows after the click sound, and does nothing when no row is
    ''' selected.
    ''' </summary>
    Private Sub ContextMenuWel_TrayOut_Click(sender As Object, e As RoutedEventArgs) Handles ContextMenuWel_TrayOut.Click
        Try
            PlaySoundFile("Type.wav")
            With fgWel
                ' The selected rows leave the tray. As when a problem is added, the edit is made
                ' on a copy of the table, found by 問題コード, and the grid is then rebound to it.
                If 0 < .SelectedItems.Count Then
                    ' The loop below still reads DataRowViews from the old bound view through
                    ' SelectedItems, so removing rows from the copy does not disturb that
                    ' iteration.
                    Dim aDataTable As DataTable = CType(.ItemsSource, DataView).Table.Copy
                    For Each aRowV As DataRowView In .SelectedItems
                        ' Doubling single quotes keeps a code containing an apostrophe inside the
                        ' filter literal, so A'1 becomes 'A''1'. Select returns an array, so rows
                        ' can be removed inside this loop, and every row sharing the code is
                        ' removed.
                        For Each aRowT As DataRow In aDataTable.Select("問題コード = '" & aRowV("問題コード").ToString.Replace("'", "''") & "'")
                            aDataTable.Rows.Remove(aRowT)
                        Next
                    Next
                    ' After rebinding, InitializeWelGrid is given the saved column order and
                    ' EnableWelGrid runs after it.
                    .ItemsSource = aDataTable.AsDataView
                    InitializeWelGrid(LanrimexUserSettings.Instance.columnsOrderWel)
                    EnableWelGrid()
                End If
            End With
        Catch ex As Exception
            ' In a VB Catch block the Err object holds the caught exception, so the message shows
            ' the method name, a # and the error number, then the description on the next line.
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Hands the tray grid to OpenFile with the "PDF" kind; skipped when the tray has no rows.
    ''' </summary>
    Private Sub ContextMenuWel_PDF_Click(sender As Object, e As RoutedEventArgs) Handles ContextMenuWel_PDF.Click
        Try
            PlaySoundFile("Type.wav")
            If fgWel.Rows.Count > 0 Then
                Call OpenFile("PDF", fgWel, False)
            End If
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as the PDF command, but through OpenTxtFile.
    ''' </summary>
    Private Sub ContextMenuWel_TXT_Click(sender As Object, e As RoutedEventArgs) Handles ContextMenuWel_TXT.Click
        Try
            PlaySoundFile("Type.wav")
            If fgWel.Rows.Count > 0 Then
                Call OpenTxtFile(fgWel, False)
            End If
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    ''' <summary>
    ''' This command and WpAppAll differ only in OpenWpFile's first argument: False here, True in
    ''' the All variant.
    ''' </summary>
    Private Sub ContextMenuWel_WpApp_Click(sender As Object, e As RoutedEventArgs) Handles ContextMenuWel_WpApp.Click
        Try
            PlaySoundFile("Type.wav")
            If fgWel.Rows.Count > 0 Then
                Call OpenWpFile(False, fgWel, False, False)
            End If
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    Private Sub ContextMenuWel_WpAppAll_Click(sender As Object, e As RoutedEventArgs) Handles ContextMenuWel_WpAppAll.Click
        Try
            PlaySoundFile("Type.wav")
            If fgWel.Rows.Count > 0 Then
                Call OpenWpFile(True, fgWel, False, False)
            End If
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Turns every row's check on through AllRowsCheckControl; unlike the file commands, the two
    ''' check handlers play no sound.
    ''' </summary>
    Private Sub ContextMenuWel_AllCheckOn_Click(sender As Object, e As RoutedEventArgs) Handles ContextMenuWel_AllCheckOn.Click
        Try
            AllRowsCheckControl(fgWel, True, True)
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
    Private Sub ContextMenuWel_AllCheckOff_Click(sender As Object, e As RoutedEventArgs) Handles ContextMenuWel_AllCheckOff.Click
        Try
            AllRowsCheckControl(fgWel, False, True)
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Checks the tray and its check count before opening the test-making wizard, and refreshes the
    ''' history after the wizard closes.
    ''' </summary>
    Private Sub OpenMakeTest()
        Try
            ' Focus is taken back to this window before any warning dialog is shown.
            Me.Focus()
            If fgWel.Rows.Count = 0 Then
                MessageBox.Show("作成する問題をテストトレイに追加してください。", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
                Exit Sub
            End If
            Dim rows As IEnumerable(Of DataRow) = fgWel.Rows.Cast(Of DataRow)()
            ' Counts the rows whose チェック value converts to True; CBool throws on a value it cannot
            ' convert, which lands in the Catch.
            Dim chkCnt As Integer = 0
            ' チェック数を計算する 
            For Each row As BoundRow In fgWel.Rows
                If CBool(row("チェック")) = True Then
                    chkCnt += 1
                End If
            Next
            ' Limits by example: 0 checks warns and stops; 100 or more is refused; 21 to 99 needs
            ' confirmation; 1 to 20 goes straight to the wizard.
            If chkCnt = 0 Then
                MessageBox.Show("チェックが１つもつけられていません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
                Exit Sub
            ElseIf chkCnt >= 100 Then
                MessageBox.Show("一度に100問以上のテスト作成はできません。" & vbCrLf & "テスト作成の問題数を減らしてください。", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
                Exit Sub
            ElseIf chkCnt > 20 Then
                ' With, for example, 25 checks, a confirmation window owned by this one opens
                ' modally, and test making goes on only if its IsMakeTest is true after it closes.
                Dim alertWindow As New AlertMakeTestWindow With {
                    .Owner = Me
                }
                Call alertWindow.ShowDialog()
                If alertWindow.IsMakeTest Then
                Else
                    Exit Sub
                End If
            End If
            ' The wizard gets both fgResult and fgWel and is shown modally, so ViewHistory runs
            ' only once it has closed, whatever the wizard did.
            Dim wizWindow As New MakeTestWizWindow(fgResult, fgWel) With {
                .Owner = Me
            }
            Call wizWindow.ShowDialog()
            Call ViewHistory()
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Binds fgWel to a new empty table whose visible columns follow the saved column order.
    ''' </summary>
    Private Sub ResetWelGrid()
        Try
            Dim dtg As New DataTable
            ' Each of the 22 characters of this key string maps to one column name, so 0 is 新着 and
            ' L is 問題コード.
            Dim dtgDictionary As New Dictionary(Of String, String) From {
                {"0123456789ABCDEFGHIJKL".Substring(0, 1), "新着"},
                {"0123456789ABCDEFGHIJKL".Substring(1, 1), "編集"},
                {"0123456789ABCDEFGHIJKL".Substring(2, 1), "解答"},
                {"0123456789ABCDEFGHIJKL".Substring(3, 1), "年度"},
                {"0123456789ABCDEFGHIJKL".Substring(4, 1), "校種"},
                {"0123456789ABCDEFGHIJKL".Substring(5, 1), "県名"},
                {"0123456789ABCDEFGHIJKL".Substring(6, 1), "大学"},
                {"0123456789ABCDEFGHIJKL".Substring(7, 1), "学部学科"},
                {"0123456789ABCDEFGHIJKL".Substring(8, 1), "日程"},
                {"0123456789ABCDEFGHIJKL".Substring(9, 1), "大問"},
                {"0123456789ABCDEFGHIJKL".Substring(10, 1), "分類１"},
                {"0123456789ABCDEFGHIJKL".Substring(11, 1), "分類２"},
                {"0123456789ABCDEFGHIJKL".Substring(12, 1), "分類３"},
                {"0123456789ABCDEFGHIJKL".Substring(13, 1), "分類４"},
                {"0123456789ABCDEFGHIJKL".Substring(14, 1), "分類５"},
                {"0123456789ABCDEFGHIJKL".Substring(15, 1), "分類６"},
                {"0123456789ABCDEFGHIJKL".Substring(16, 1), "分類７"},
                {"0123456789ABCDEFGHIJKL".Substring(17, 1), "分類８"},
                {"0123456789ABCDEFGHIJKL".Substring(18, 1), "難易度"},
                {"0123456789ABCDEFGHIJKL".Substring(19, 1), "解答方式"},
                {"0123456789ABCDEFGHIJKL".Substring(20, 1), "メモ"},
                {"0123456789ABCDEFGHIJKL".Substring(21, 1), "問題コード"}
            }
            ' チェック is always the first column; it stays outside the order string, so the user
            ' cannot move it.
            dtg.Columns.Add("チェック", GetType(String))
            ' Each character of columnsOrderWel picks the next column, so an order starting with
            ' L0 puts 問題コード right after チェック and then 新着. A string shorter than 22 characters
            ' makes Substring throw, and an unknown character makes the dictionary lookup throw. A
            ' repeated character makes Columns.Add throw on the duplicate name. The Catch reports
            ' each of these, and fgWel is then not rebound.
            dtg.Columns.Add(dtgDictionary(LanrimexUserSettings.Instance.columnsOrderWel.Substring(0, 1)), GetType(String))
            dtg.Columns.Add(dtgDictionary(LanrimexUserSettings.Instance.columnsOrderWel.Substring(1, 1)), GetType(String))
            dtg.Columns.Add(dtgDictionary(LanrimexUserSettings.Instance.columnsOrderWel.Substring(2, 1)), GetType(String))
            dtg.Columns.Add(dtgDictionary(LanrimexUserSettings.Instance.columnsOrderWel.Substring(3, 1)), GetType(String))
            dtg.Columns.Add(dtgDictionary(LanrimexUserSettings.Instance.columnsOrderWel.Substring(4, 1)), GetType(String))
            dtg.Columns.Add(dtgDictionary(LanrimexUserSettings.Instance.columnsOrderWel.Substring(5, 1)), GetType(String))
            dtg.Columns.Add(dtgDictionary(LanrimexUserSettings.Instance.columnsOrderWel.Substring(6, 1)), GetType(String))
            dtg.Columns.Add(dtgDictionary(LanrimexUserSettings.Instance.columnsOrderWel.Substring(7, 1)), GetType(String))
            dtg.Columns.Add(dtgDictionary(LanrimexUserSettings.Instance.columnsOrderWel.Substring(8, 1)), GetType(String))
            dtg.Columns.Add(dtgDictionary(LanrimexUserSettings.Instance.columnsOrderWel.Substring(9, 1)), GetType(String))
            dtg.Columns.Add(dtgDictionary(LanrimexUserSettings.Instance.columnsOrderWel.Substring(10, 1)), GetType(String))
            dtg.Columns.Add(dtgDictionary(LanrimexUserSettings.Instance.columnsOrderWel.Substring(11, 1)), GetType(String))
            dtg.Columns.Add(dtgDictionary(LanrimexUserSettings.Instance.columnsOrderWel.Substring(12, 1)), GetType(String))
            dtg.Columns.Add(dtgDictionary(LanrimexUserSettings.Instance.columnsOrderWel.Substring(13, 1)), GetType(String))
            dtg.Columns.Add(dtgDictionary(LanrimexUserSettings.Instance.columnsOrderWel.Substring(14, 1)), GetType(String))
            dtg.Columns.Add(dtgDictionary(LanrimexUserSettings.Instance.columnsOrderWel.Substring(15, 1)), GetType(String))
            dtg.Columns.Add(dtgDictionary(LanrimexUserSettings.Instance.columnsOrderWel.Substring(16, 1)), GetType(String))
            dtg.Columns.Add(dtgDictionary(LanrimexUserSettings.Instance.columnsOrderWel.Substring(17, 1)), GetType(String))
            dtg.Columns.Add(dtgDictionary(LanrimexUserSettings.Instance.columnsOrderWel.Substring(18, 1)), GetType(String))
            dtg.Columns.Add(dtgDictionary(LanrimexUserSettings.Instance.columnsOrderWel.Substring(19, 1)), GetType(String))
            dtg.Columns.Add(dtgDictionary(LanrimexUserSettings.Instance.columnsOrderWel.Substring(20, 1)), GetType(String))
            dtg.Columns.Add(dtgDictionary(LanrimexUserSettings.Instance.columnsOrderWel.Substring(21, 1)), GetType(String))
            ' The four 非_ columns always come last and are not in the order string; every column,
            ' including these, is typed String.
            dtg.Columns.Add("非_CommonNo", GetType(String))
            dtg.Columns.Add("非_NyushiInfo", GetType(String))
            dtg.Columns.Add("非_FileID", GetType(String))
            dtg.Columns.Add("非_検索条件", GetType(String))
            dtgDictionary = Nothing
            ' Binding an empty view clears the tray grid while keeping the column layout.
            fgWel.ItemsSource = dtg.AsDataView

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

#End Region
End Class
