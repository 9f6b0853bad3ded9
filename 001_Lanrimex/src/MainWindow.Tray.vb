' Moves exam problems from the search-result grid (fgResult) into the test tray grid (fgWel),
' either from checked rows or by drag and drop, and handles the tray's row reordering, clearing,
' printing and column order. Each candidate row must carry the edit flag and pass
' OpenWpFileWithRow before CopyToWelFromResult copies it into a copy of the tray table and rebinds
' the grid. Two pieces of shared state tie the handlers together: the drag source and data
' (pv_sDragDropSource, pv_objDragDropData) are set outside these handlers and consumed and cleared
' on drop, and nDraggingColumnWel is set when a column drag starts and read when it ends.
' ExportResult separately writes the result grid to a quoted CSV file.
Imports System.Text
Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports System.Drawing.Printing
Imports System.Windows.Xps
Imports System.Windows.Controls.PrintDialog
Imports Lanrimex.Func.xFunc
Imports Lanrimex.Func.xBtn
Imports Lanrimex.Func.xHistory

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Identifies which control a drag started from; fgWel_PreviewDrop compares pv_sDragDropSource
    ''' against these two values.
    ''' </summary>
    Private Const STR_DDRESULT As String = "fgResult"
    Private Const STR_DDHISTORY As String = "tvHistory"

    'チェックされた問題をテストトレイに取り込み
    Private Sub CopyToWel()
        ' Problems are collected across all checked rows so that one summary message is shown
        ' after the loop instead of one per row.
        Dim bHenshuNashi As Boolean = False
        Dim bOpenError As Boolean = False
        Dim sMsg As String
        Try
            Me.Focus()
            Me.Cursor = Cursors.Wait
            DoEvents()
            ' Only checked rows are considered. A checked row without the edit flag sets
            ' bHenshuNashi, and one whose file fails to open sets bOpenError. The False that
            ' CopyToWelFromResult returns for a duplicate is discarded, so already-present rows
            ' are skipped without a message.
            For Each aRow As C1.WPF.FlexGrid.BoundRow In fgResult.Rows
                If CType(aRow("チェック"), Boolean) Then
                    If aRow("編集") = pv_sHensyuExist Then
                        If OpenWpFileWithRow(False, fgResult, aRow.Index, True) Then
                            CopyToWelFromResult(aRow.Index)
                        Else
                            bOpenError = True
                        End If
                    Else
                        bHenshuNashi = True
                    End If
                End If
            Next aRow
            Me.Cursor = Nothing
            ' The three branches cover every combination of the two flags, and no message appears
            ' when neither is set. For example, one checked row without the edit flag plus one
            ' whose file fails sets both flags and gives the combined message.
            If bHenshuNashi = True And bOpenError = False Then
                ' 編集なしがある場合
                sMsg = "編集なしの問題が含まれています。" & vbCrLf & "これをテストトレイに入れられませんでした。"
                MessageBox.Show(sMsg, "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            ElseIf bHenshuNashi = False And bOpenError = True Then
                ' エラーがある場合
                sMsg = "ワープロファイルが参照先にない問題が含まれています。" & vbCrLf & "これをテストトレイに入れられませんでした。"
                MessageBox.Show(sMsg, "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            ElseIf bHenshuNashi = True And bOpenError = True Then
                ' 編集なし＆エラーがある場合
                sMsg = "ワープロファイルが参照先にない問題や編集なしの問題が含まれています。" & vbCrLf & "これをテストトレイに入れられませんでした。"
                MessageBox.Show(sMsg, "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
        Catch ex As Exception
            ' The cursor is reset before the message box so it is normal while the box is shown;
            ' Finally resets it again on every path.
            Me.Cursor = Nothing
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

    'テストトレイに取り込み
    Private Function CopyToWelFromResult(nRow As Integer) As Boolean
        ' Returns True only when a row was actually added. It returns False when the problem code
        ' is already in the tray or when an exception was reported.
        CopyToWelFromResult = False
        Try
            Me.Focus()
            Me.Cursor = Cursors.Wait
            DoEvents()

            ' nRow is used as an index into the result grid's DataView, so it must match the
            ' view's current order.
            Dim aRowR As DataRow = CType(fgResult.ItemsSource, System.Data.DataView).Item(nRow).Row
            ' The tray table is copied, changed, and then rebound as a new view, so the grid never
            ' edits the table it is currently bound to.
            Dim aDataTable As DataTable = CType(fgWel.ItemsSource, System.Data.DataView).Table.Copy
            ' Single quotes are doubled so that a code containing one does not break the filter
            ' expression; a code A'1 becomes 問題コード = 'A''1'.
            Dim sSelect As String = "問題コード = '" & aRowR("問題コード").ToString.Replace("'", "''") & "'"

            ' OrElse skips the Select when the tray is empty. Otherwise a row is added only if no
            ' tray row has the same problem code, so problem code is the duplicate key.
            If 0 >= fgWel.Rows.Count OrElse 0 >= aDataTable.Select(sSelect).Length Then
                ' すでに存在しなければ
                Dim aRowT As DataRow = aDataTable.NewRow
                ' New tray rows start checked, whatever the check state of the source row.
                aRowT("チェック") = True
                aRowT("新着") = aRowR("新着")
                aRowT("編集") = aRowR("編集")
                aRowT("解答") = aRowR("解答")
                aRowT("年度") = aRowR("年度")
                aRowT("校種") = aRowR("校種")
                aRowT("県名") = aRowR("県名")
                aRowT("大学") = aRowR("大学")
                aRowT("学部学科") = aRowR("学部学科")
                aRowT("日程") = aRowR("日程")
                aRowT("大問") = aRowR("大問")
                aRowT("分類１") = aRowR("分類１")
                aRowT("分類２") = aRowR("分類２")
                aRowT("分類３") = aRowR("分類３")
                aRowT("分類４") = aRowR("分類４")
                aRowT("分類５") = aRowR("分類５")
                aRowT("分類６") = aRowR("分類６")
                aRowT("分類７") = aRowR("分類７")
                aRowT("分類８") = aRowR("分類８")
                aRowT("難易度") = aRowR("難易度")
                aRowT("解答方式") = aRowR("解答方式")
                aRowT("メモ") = aRowR("メモ")
                aRowT("問題コード") = aRowR("問題コード")
                aRowT("非_CommonNo") = aRowR("非_CommonNo")
                aRowT("非_NyushiInfo") = aRowR("非_NyushiInfo")
                aRowT("非_FileID") = aRowR("非_FileID")
                ' Records the search condition in effect when the row was added; a blank or
                ' whitespace-only condition is stored as a single space.
                aRowT("非_検索条件") = IIf(Trim(pv_sNowJK) = "", " ", pv_sNowJK)
                aDataTable.Rows.Add(aRowT)
                fgWel.ItemsSource = aDataTable.AsDataView
                ' Every rebind in this file is followed by InitializeWelGrid with the saved
                ' column-order string.
                InitializeWelGrid(LanrimexUserSettings.Instance.columnsOrderWel)
                CopyToWelFromResult = True
            End If
        Catch ex As Exception
            Me.Cursor = Nothing
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            Me.Cursor = Nothing
        End Try
    End Function


    ''' <summary>
    ''' 検索結果をエクスポート
    ''' </summary>
    ''' <param name="sFilePath"></param>
    ''' <returns></returns>
    Public Function ExportResult(sFilePath As String) As String

        ' Returns an empty string on success, or "number:description" on failure, so the caller
        ' tests for an empty result rather than catching exceptions.
        Dim sErrMsg As String = ""
        Dim sWork As String = ""

        Try
            Me.Cursor = Cursors.Wait
            DoEvents()
            ' The old file is deleted first because File.OpenWrite does not truncate; a shorter
            ' export would otherwise leave stale bytes at the end.
            If System.IO.File.Exists(sFilePath) = True Then
                System.IO.File.Delete(sFilePath)
            End If
            Using aFileStream As FileStream = System.IO.File.OpenWrite(sFilePath)
                ' Encoding.Default makes the file's encoding follow the runtime and machine
                ' defaults.
                Using aStreamWriter As StreamWriter = New StreamWriter(aFileStream, System.Text.Encoding.Default)
                    aStreamWriter.BaseStream.Seek(0, SeekOrigin.End)
                    ' The header has 21 fields, and each data row writes the same 21 in the same
                    ' order. The last header, 共通問題情報, is filled from 非_CommonNo. The check, 新着,
                    ' 問題コード and the other 非_ columns are not exported.
                    sWork = """編集"",""解答"",""年度"",""校種"",""県名"",""大学"",""学部学科"",""日程"",""大問"",""分類１"",""分類２"",""分類３"",""分類４"",""分類５"",""分類６"",""分類７"",""分類８"",""難易度"",""解答方式"",""メモ"",""共通問題情報"""
                    aStreamWriter.WriteLine(sWork)

                    With fgResult
                        ' Rows are written in the grid's current display order; view refreshes are
                        ' deferred while the loop runs.
                        Using .CollectionView.DeferRefresh()
                            For Each aRow As C1.WPF.FlexGrid.BoundRow In .Rows
                                ' Each value is concatenated with "" so that Nothing becomes an
                                ' empty field, and embedded double quotes are doubled. For
                                ' example, ab"c is written as "ab""c".
                                sWork = """" & (aRow("編集") & "").Replace("""", """""") & """," _
                                    & """" & (aRow("解答") & "").Replace("""", """""") & """," _
                                    & """" & (aRow("年度") & "").Replace("""", """""") & """," _
                                    & """" & (aRow("校種") & "").Replace("""", """""") & """," _
                                    & """" & (aRow("県名") & "").Replace("""", """""") & """," _
                                    & """" & (aRow("大学") & "").Replace("""", """""") & """," _
                                    & """" & (aRow("学部学科") & "").Replace("""", """""") & """," _
                                    & """" & (aRow("日程") & "").Replace("""", """""") & """," _
                                    & """" & (aRow("大問") & "").Replace("""", """""") & """," _
                                    & """" & (aRow("分類１") & "").Replace("""", """""") & """," _
                                    & """" & (aRow("分類２") & "").Replace("""", """""") & """," _
                                    & """" & (aRow("分類３") & "").Replace("""", """""") & """," _
                                    & """" & (aRow("分類４") & "").Replace("""", """""") & """," _
                                    & """" & (aRow("分類５") & "").Replace("""", """""") & """," _
                                    & """" & (aRow("分類６") & "").Replace("""", """""") & """," _
                                    & """" & (aRow("分類７") & "").Replace("""", """""") & """," _
                                    & """" & (aRow("分類８") & "").Replace("""", """""") & """," _
                                    & """" & (aRow("難易度") & "").Replace("""", """""") & """," _
                                    & """" & (aRow("解答方式") & "").Replace("""", """""") & """," _
                                    & """" & (aRow("メモ") & "").Replace("""", """""") & """," _
                                    & """" & (aRow("非_CommonNo") & "").Replace("""", """""") & """"

                                aStreamWriter.WriteLine(sWork)
                            Next
                        End Using
                    End With
                    ' Flushing and closing inside Try means any write failure is caught and
                    ' returned as the error string.
                    aStreamWriter.Flush()
                    aStreamWriter.Close()
                End Using
                aFileStream.Close()
            End Using

        Catch ex As Exception
            ' The error text comes from Err rather than ex, giving the same number:description
            ' format used by the message boxes.
            sErrMsg = Err.Number & ":" & Err.Description
        Finally
            Me.Cursor = Nothing
            ExportResult = sErrMsg
        End Try
    End Function

    Private Sub fgWel_DraggedColumn(sender As Object, e As C1.WPF.FlexGrid.CellRangeEventArgs) Handles fgWel.DraggedColumn
        Dim aFlexGrid As C1.WPF.FlexGrid.C1FlexGrid
        Dim aDataTable As DataTable
        Dim sWork As String
        Dim sWork2 As String

        Try
            ' A value below 0 means no drag start was recorded, and an unchanged column means
            ' nothing moved; in both cases no order is changed.
            If nDraggingColumnWel < 0 OrElse e.Column = nDraggingColumnWel Then
                Return
            End If
            aFlexGrid = CType(sender, C1.WPF.FlexGrid.C1FlexGrid)
            aDataTable = CType(aFlexGrid.ItemsSource, DataView).Table
            ' The DataTable column is moved too, so the bound data keeps the same order as the
            ' grid's columns.
            aDataTable.Columns(nDraggingColumnWel).SetOrdinal(e.Column)

            With LanrimexUserSettings.Instance
                ' columnsOrderWel holds one character per column, and string position = grid
                ' column − 1. With order "0123456789ABCDEFGHIJKL", dragging column 3 to column 1
                ' removes "2" to give "013456…", then inserts it at position 0 to give "2013456…".
                sWork = .columnsOrderWel.Substring(nDraggingColumnWel - 1, 1)
                sWork2 = .columnsOrderWel.Remove(nDraggingColumnWel - 1, 1)
                .columnsOrderWel = sWork2.Insert(e.Column - 1, sWork)
            End With
            ' Resetting to -1 makes a later DraggedColumn with no matching DraggingColumn a no-op.
            nDraggingColumnWel = -1
            RecordColumnsOrderWel()

            ' The reset-columns menu is enabled only while the order differs from the 22-character
            ' default string.
            MenuEResetColumnsWel.IsEnabled = LanrimexUserSettings.Instance.columnsOrderWel <> "0123456789ABCDEFGHIJKL"


        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub fgWel_DraggingColumn(sender As Object, e As C1.WPF.FlexGrid.CellRangeEventArgs) Handles fgWel.DraggingColumn
        Try
            ' Remembers the starting column for fgWel_DraggedColumn, which needs it to move both
            ' the table column and the order string.
            nDraggingColumnWel = e.Column
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub fgWel_GotFocus(sender As Object, e As RoutedEventArgs) Handles fgWel.GotFocus
        ' Focus, selection changes and right-clicks all refresh the tray state through
        ' EnableWelGrid.
        EnableWelGrid()
    End Sub

    Private Sub fgWel_SelectionChanged(sender As Object, e As C1.WPF.FlexGrid.CellRangeEventArgs) Handles fgWel.SelectionChanged
        Try
            EnableWelGrid()
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub fgWel_PreviewDrop(sender As Object, e As DragEventArgs) Handles fgWel.PreviewDrop

        If sender Is Nothing Then Exit Sub
        Try
            ' pv_sDragDropSource is set when a drag begins elsewhere; a drop from any other source
            ' does nothing.
            Select Case pv_sDragDropSource
                Case STR_DDRESULT
                    ' Unlike CopyToWel, each rejected row here gets its own message box. The
                    ' checks run in this order: year set up, edit flag, file opens, not already in
                    ' the tray.
                    For Each aItem As Object In CType(pv_objDragDropData, IEnumerable)
                        Dim aRow As C1.WPF.FlexGrid.BoundRow = TryCast(aItem, C1.WPF.FlexGrid.BoundRow)
                        ' 年度 is converted with CType, so a non-numeric year throws. The outer
                        ' Catch then reports the error and skips the remaining dragged rows.
                        Dim nNen As Integer = CType(GetStringFromGrid(fgResult, aRow.Index, "年度"), Integer)
                        If IsDataSetup(nNen) = False Then
                            MessageBox.Show("セットアップされていない年度のデータはトレイに入れることはできません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                            Continue For
                        End If
                        If GetStringFromGrid(fgResult, aRow.Index, "編集") <> pv_sHensyuExist Then
                            MessageBox.Show("編集なしの問題はテストトレイに入れられません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                        ElseIf OpenWpFileWithRow(False, fgResult, aRow.Index, True) = False Then
                            MessageBox.Show("ワープロファイルが参照先にないためテストトレイに入れられません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                        Else
                            If CopyToWelFromResult(aRow.Index) = False Then
                                MessageBox.Show("すでに追加されています。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                            End If
                        End If
                    Next
                Case STR_DDHISTORY
                    ' A drop from the history tree is handed to CopyToWelFromHistory with False.
                    CopyToWelFromHistory(False)
            End Select
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            ' Both values are cleared in Finally so that a later drop cannot reuse stale drag
            ' data, even after an error.
            pv_sDragDropSource = String.Empty
            pv_objDragDropData = Nothing
        End Try
    End Sub

    Private Sub fgWel_PreviewMouseRightButtonDown(sender As Object, e As MouseButtonEventArgs) Handles fgWel.PreviewMouseRightButtonDown
        Try
            EnableWelGrid()
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub btnUp_Click(sender As Object, e As RoutedEventArgs) Handles btnUp.Click
        Try
            Me.Focus()
            With fgWel
                ' The first row cannot move up, and -1 (no selection) fails this test as well.
                If 0 < .SelectedIndex Then
                    Call PlaySoundFile("Click4.wav")
                    Dim nRow As Integer = .SelectedIndex
                    Dim aDataTable As DataTable = CType(.ItemsSource, DataView).Table.Copy
                    ' The two adjacent rows exchange all their values through ItemArray in the
                    ' copied table, which is then rebound.
                    Dim aRowT As Object() = aDataTable.Rows(nRow).ItemArray
                    Dim aRowT2 As Object() = aDataTable.Rows(nRow - 1).ItemArray
                    aDataTable.Rows(nRow).ItemArray = aRowT2
                    aDataTable.Rows(nRow - 1).ItemArray = aRowT
                    .ItemsSource = aDataTable.AsDataView
                    ' The copied table keeps the saved column order, so the saved order is applied.
                    InitializeWelGrid(LanrimexUserSettings.Instance.columnsOrderWel)
                    ' The selection follows the moved row and keeps the current column.
                    .Select(nRow - 1, .Selection.Column, True)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub btnDown_Click(sender As Object, e As RoutedEventArgs) Handles btnDown.Click
        Try
            Me.Focus()
            With fgWel
                ' Requires a selection that is not on the last row, since the row below is swapped
                ' in.
                If -1 < .SelectedIndex AndAlso .SelectedIndex < .Rows.Count - 1 Then
                    Call PlaySoundFile("Click4.wav")
                    Dim nRow As Integer = .SelectedIndex
                    Dim aDataTable As DataTable = CType(.ItemsSource, DataView).Table.Copy
                    Dim aRowT As Object() = aDataTable.Rows(nRow).ItemArray
                    Dim aRowT2 As Object() = aDataTable.Rows(nRow + 1).ItemArray
                    aDataTable.Rows(nRow).ItemArray = aRowT2
                    aDataTable.Rows(nRow + 1).ItemArray = aRowT
                    .ItemsSource = aDataTable.AsDataView
                    ' Same swap-and-rebind as btnUp_Click, but with the row below.
                    InitializeWelGrid(LanrimexUserSettings.Instance.columnsOrderWel)
                    .Select(nRow + 1, .Selection.Column, True)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub btnPrintTest_Click(sender As Object, e As RoutedEventArgs) Handles btnPrintTest.Click
        Try
            Call PlaySoundFile("Type.wav")
            ' The sound plays before OpenMakeTest, which builds the test from the tray.
            OpenMakeTest()
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub btnClearAll_Click(sender As Object, e As RoutedEventArgs) Handles btnClearAll.Click
        Try
            Me.Focus()
            With fgWel
                ' Nothing happens when the tray is already empty.
                If 0 < .Rows.Count Then
                    ' Confirmation is shown only while showDialogTrayClear is True. Choosing not
                    ' to be asked again turns it off for this session and saves it as
                    ' "True"/"False" through SetRegValue.
                    If LanrimexUserSettings.Instance.showDialogTrayClear Then
                        Dim w As New AlertTrayClearWindow() With {
                        .Owner = Me
                    }
                        w.ShowDialog()
                        If w.IsDontCare Then
                            LanrimexUserSettings.Instance.showDialogTrayClear = False
                            SetRegValue("ShowDialogTrayClear", LanrimexUserSettings.Instance.showDialogTrayClear.ToString)
                        End If
                        ' Cancelling returns before clearing, but a "don't ask again" choice made
                        ' in the same dialog has already been saved.
                        If w.IsClearYes = False Then Return
                    End If
                    ' After the tray is emptied, the grid is reinitialised with the saved column
                    ' order, and the result grid state is then refreshed.
                    ResetWelGrid()
                    InitializeWelGrid(LanrimexUserSettings.Instance.columnsOrderWel)

                    Call PlaySoundFile("Click4.wav")
                    EnableResultGrid()
                End If

            End With
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

End Class
