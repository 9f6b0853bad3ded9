' Handles the search-result grid fgResult in the main window and fills a history record from the
' database. Column drags are reordered in the bound DataTable and mirrored in a per-column order
' string in the user settings. Left-button presses, moves and releases form a small state machine
' through pv_pointDropDownInitial: a press on a data cell arms it, a move of at least 10 pixels
' starts a copy drag toward the tray grid fgWel, and a release or drop disarms it. Double-click
' and the context menu add one row to the tray, the buttons move the selection or bulk-toggle
' checks, and every handler reports exceptions in a message box instead of letting them propagate.
Imports System.Data.OleDb
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports C1.WPF.FlexGrid

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Fills typHistory in place through ByRef using two queries keyed by the caller-set sDaimonNo,
    ''' sSetName and dtDate. It returns an empty string on success or "number:description" when any
    ''' step throws, in which case fields already assigned keep their new values.
    ''' </summary>
    Private Function GetHistoryOtherInfo(ByRef typHistory As mdlCommon.HISTORY) As String
        Dim sMsg As String = ""
        Try
            ' ReDim Preserve sizes both arrays to eight slots (0 to 7) while keeping existing
            ' values, so the fixed indexes written below cannot go out of range.
            ReDim Preserve typHistory.sBunrui(7)
            ReDim Preserve typHistory.sBunruiNew(7)
            Using dbConnection = New OleDbConnection()
                dbConnection.ConnectionString = CreateDBConnStr()
                'History recordset
                Dim sSQL = "SELECT " _
                         & "MainIndex.FileID, " _
                         & "BunruiIndex.bunruiName, " _
                         & "BunruiIndex_1.bunruiName, " _
                         & "BunruiIndex_2.bunruiName, " _
                         & "BunruiIndex_3.bunruiName, " _
                         & "BunruiIndex_4.bunruiName, " _
                         & "BunruiIndex_5.bunruiName, " _
                         & "BunruiIndex_6.bunruiName, " _
                         & "BunruiIndex_7.bunruiName, " _
                         & "ExistIndex.ExistName, " _
                         & "ExistIndex_1.ExistName, " _
                         & "NanidoIndex.NanidoName, " _
                         & "KaihouIndex.KaihouName, " _
                         & "MainIndex.DaimonID, " _
                         & "MainIndex.CommonNo, " _
                         & "FileIndex.NyushiInfo " _
                         & "FROM 検索結果表示用クエリ WHERE " _
                         & "MainIndex.DaimonNo = ?"
                ' OleDb binds ? placeholders by position, not by name, so the parameter name is
                ' only a label. A Nothing DaimonNo is sent as an empty string. Fill opens and
                ' closes the connection itself, and the SELECT list order must match the item
                ' indexes 0 to 15 read below.
                Using dbComm1 = New OleDbDataAdapter(sSQL, dbConnection)
                    dbComm1.SelectCommand.Parameters.AddWithValue("@DaimonNo", If(typHistory.sDaimonNo, ""))
                    Dim dsDataSet1 As New DataSet
                    dbComm1.Fill(dsDataSet1)
                    If 0 < dsDataSet1.Tables(0).Rows.Count Then
                        ' Only the first row is used when several records share the same DaimonNo.
                        Dim dr1 As DataRow = dsDataSet1.Tables(0).Rows(0)
                        typHistory.sFileID = dr1.Item(0).ToString
                        typHistory.sBunrui(0) = dr1.Item(1).ToString
                        typHistory.sBunrui(1) = dr1.Item(2).ToString
                        typHistory.sBunrui(2) = dr1.Item(3).ToString
                        typHistory.sBunrui(3) = dr1.Item(4).ToString
                        typHistory.sBunrui(4) = dr1.Item(5).ToString
                        typHistory.sBunrui(5) = dr1.Item(6).ToString
                        typHistory.sBunrui(6) = dr1.Item(7).ToString
                        typHistory.sBunrui(7) = dr1.Item(8).ToString
                        ' sBunruiNew is cleared on both branches, so after this call it never
                        ' carries values from the caller.
                        typHistory.sBunruiNew(0) = ""
                        typHistory.sBunruiNew(1) = ""
                        typHistory.sBunruiNew(2) = ""
                        typHistory.sBunruiNew(3) = ""
                        typHistory.sBunruiNew(4) = ""
                        typHistory.sBunruiNew(5) = ""
                        typHistory.sBunruiNew(6) = ""
                        typHistory.sBunruiNew(7) = ""
                        typHistory.sHenshu = dr1.Item(9).ToString
                        typHistory.sKaitou = dr1.Item(10).ToString
                        typHistory.sNannido = dr1.Item(11).ToString
                        typHistory.sHoshiki = dr1.Item(12).ToString
                        ' Prefixing "0" turns an empty or Null field into "0", which gives 0. For
                        ' example, "12" becomes "012", which gives 12. A non-numeric value makes
                        ' CInt throw, and the error text is returned.
                        typHistory.nDaimonID = CInt("0" & dr1.Item(13).ToString)
                        typHistory.sCommonNo = dr1.Item(14).ToString
                        typHistory.sNyushiInfo = dr1.Item(15).ToString
                        dr1 = Nothing
                    Else
                        ' With no matching record, every field is reset so that no stale values
                        ' from an earlier history entry remain.
                        typHistory.sFileID = ""
                        typHistory.sBunrui(0) = ""
                        typHistory.sBunrui(1) = ""
                        typHistory.sBunrui(2) = ""
                        typHistory.sBunrui(3) = ""
                        typHistory.sBunrui(4) = ""
                        typHistory.sBunrui(5) = ""
                        typHistory.sBunrui(6) = ""
                        typHistory.sBunrui(7) = ""
                        typHistory.sBunruiNew(0) = ""
                        typHistory.sBunruiNew(1) = ""
                        typHistory.sBunruiNew(2) = ""
                        typHistory.sBunruiNew(3) = ""
                        typHistory.sBunruiNew(4) = ""
                        typHistory.sBunruiNew(5) = ""
                        typHistory.sBunruiNew(6) = ""
                        typHistory.sBunruiNew(7) = ""
                        typHistory.sHenshu = ""
                        typHistory.sKaitou = ""
                        typHistory.sNannido = ""
                        typHistory.sHoshiki = ""
                        typHistory.nDaimonID = 0
                        typHistory.sCommonNo = ""
                        typHistory.sNyushiInfo = ""
                    End If
                End Using
                ' The date is spliced into the SQL text between # delimiters rather than bound, so
                ' the match depends on how typHistory.dtDate converts to text compared with the
                ' first ten characters of the Date column.
                sSQL = "SELECT TestMemo, FindItems FROM TestLogIndex WHERE " _
                     & "LEFT(Date, 10) = #" & typHistory.dtDate & "# AND " _
                     & "SetName        = ? AND " _
                     & "DaimonNo       = ?"
                Using dbComm2 = New OleDbDataAdapter(sSQL, dbConnection)
                    ' These two parameters must be added in the same order as the placeholders,
                    ' SetName then DaimonNo, because binding is positional.
                    dbComm2.SelectCommand.Parameters.AddWithValue("@SetName", If(typHistory.sSetName, ""))
                    dbComm2.SelectCommand.Parameters.AddWithValue("@DaimonNo", If(typHistory.sDaimonNo, ""))
                    Dim dsDataSet2 As New DataSet
                    dbComm2.Fill(dsDataSet2)
                    ' As with the first query, only the first matching log row supplies the memo
                    ' and search items. When there is no row, both become empty strings.
                    If 0 < dsDataSet2.Tables(0).Rows.Count Then
                        Dim dr2 As DataRow = dsDataSet2.Tables(0).Rows(0)
                        typHistory.sMemo = dr2.Item(0).ToString
                        typHistory.sFindItems = dr2.Item(1).ToString
                        dr2 = Nothing
                    Else
                        typHistory.sMemo = ""
                        typHistory.sFindItems = ""
                    End If
                End Using
                dbConnection.Close()
            End Using
        Catch ex As Exception
            ' The VB Err object reflects the caught exception, so its number and description form
            ' the returned message.
            sMsg = Err.Number & ":" & Err.Description
        Finally
            ' Assigning to the function name in Finally sets the return value on both the success
            ' and the failure paths.
            GetHistoryOtherInfo = sMsg
        End Try
    End Function

    ''' <summary>
    ''' Completes a column drag that began in fgResult_DraggingColumn. The column is moved in the
    ''' underlying DataTable, and the same move is applied to columnsOrderResult, where character i
    ''' stands for grid column i + 1. For example, dragging column 3 to column 1 in
    ''' "0123456789ABCDEFGHIJKL" takes "2", leaving "013456789ABCDEFGHIJKL", and inserts it at index
    ''' 0, giving "2013456789ABCDEFGHIJKL".
    ''' </summary>
    Private Sub fgResult_DraggedColumn(sender As Object, e As CellRangeEventArgs) Handles fgResult.DraggedColumn
        Try
            ' A value of -1 means no drag start was recorded. Dropping at the same position
            ' changes nothing, so neither the table nor the settings are touched.
            If nDraggingColumnResult < 0 OrElse e.Column = nDraggingColumnResult Then Exit Sub
            Dim fgThis As C1FlexGrid = sender
            Dim dv As DataView = fgThis.ItemsSource
            ' SetOrdinal reorders the DataTable column itself, so the DataView bound to the grid
            ' follows the new order.
            dv.Table.Columns(nDraggingColumnResult).SetOrdinal(e.Column)

            With LanrimexUserSettings.Instance
                Dim s As String = .columnsOrderResult.Substring(nDraggingColumnResult - 1, 1)
                .columnsOrderResult = .columnsOrderResult.Remove(nDraggingColumnResult - 1, 1).Insert(e.Column - 1, s)
            End With
            ' Resetting to -1 disarms the handler so a stray DraggedColumn without a matching
            ' DraggingColumn is ignored.
            nDraggingColumnResult = -1
            RecordColumnsOrderResult()
            ' The reset menu item is enabled only when the order differs from the 22-character
            ' identity string, that is, after at least one effective move.
            MenuEResetColumnsResult.IsEnabled = LanrimexUserSettings.Instance.columnsOrderResult <> "0123456789ABCDEFGHIJKL"
        Catch ex As Exception
            ' Every handler here follows the same pattern: it shows the method name, error number
            ' and description in a message box rather than rethrowing.
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" &
                                   Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub fgResult_DraggingColumn(sender As Object, e As CellRangeEventArgs) Handles fgResult.DraggingColumn
        Try
            ' Records the source column index for fgResult_DraggedColumn to read when the drag
            ' ends.
            nDraggingColumnResult = e.Column
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" &
                                   Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub fgResult_GotFocus(sender As Object, e As RoutedEventArgs) Handles fgResult.GotFocus
        EnableResultGrid()
    End Sub

    Private Sub fgResult_SelectionChanged(sender As Object, e As CellRangeEventArgs) Handles fgResult.SelectionChanged
        Try
            ' Shows the selected row as a 1-based record number, so row 0 displays as 1.
            txtRecCount.Text = e.Row + 1
            EnableResultGrid()
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" &
                                   Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Acts only on a double-click in a row header. The row must have the 編集 value equal to
    ''' pv_sHensyuExist, and its word-processor file must open. CopyToWelFromResult returning False
    ''' is reported as the row already being in the tray.
    ''' </summary>
    Private Sub fgResult_DoubleClick(sender As Object, e As MouseButtonEventArgs) Handles fgResult.DoubleClick
        Try
            If sender Is Nothing Then Exit Sub
            Dim fgThis As C1FlexGrid = TryCast(sender, C1FlexGrid)
            If fgThis.Rows.Count < 1 Then Exit Sub
            Dim hti As HitTestInfo = fgThis.HitTest(e)
            If hti.CellType <> CellType.RowHeader Then Exit Sub
            If GetStringFromGrid(fgThis, hti.Row, "編集") <> pv_sHensyuExist Then
                MessageBox.Show("編集なしの問題はテストトレイに入れられません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
                Exit Sub
            End If
            If Not OpenWpFileWithRow(False, fgThis, hti.Row, True) Then
                MessageBox.Show("ワープロファイルが参照先にないためテストトレイに入れられません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
                Exit Sub
            End If
            If Not CopyToWelFromResult(hti.Row) Then
                MessageBox.Show("すでに追加されています。", "メッセージ", MessageBoxButton.OK, MessageBoxImage.Warning)
            End If
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" &
                                   Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub fgResult_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles fgResult.PreviewMouseLeftButtonDown
        Try
            If sender Is Nothing Or e.OriginalSource Is Nothing Then Exit Sub

            ' Only a press on a data cell arms a row drag, so header clicks used for sorting,
            ' column dragging or row-header double-clicks never start one.
            If (TryCast(sender, C1FlexGrid)).HitTest(e).CellType <> CellType.Cell Then
                Exit Sub
            End If
            ' The press point is stored in screen coordinates, and its non-default value is what
            ' PreviewMouseMove treats as "armed". fgWel is opened to drops so the tray can receive
            ' the rows.
            pv_pointDropDownInitial = Me.PointToScreen(e.GetPosition(Me))
            fgWel.AllowDrop = True
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" &
                                   Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub fgResult_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles fgResult.PreviewMouseLeftButtonUp
        Try
            If sender Is Nothing Or e.OriginalSource Is Nothing Then Exit Sub
            ' Any release disarms the drag by restoring the default Point and closes fgWel to
            ' drops again.
            pv_pointDropDownInitial = New Point
            fgWel.AllowDrop = False

            Dim fgThis As C1FlexGrid = TryCast(sender, C1FlexGrid)
            Dim hti As HitTestInfo = fgThis.HitTest(e)
            If hti.CellType <> CellType.Cell Then Exit Sub
            ' Releasing on the チェック cell forces the check back to False when the row's 年度 value
            ' fails IsDataSetup, so such rows cannot stay checked by mouse.
            If fgThis.Columns(hti.Column).ColumnName = "チェック" Then
                With fgThis.Rows(hti.Row)
                    If Not (IsDataSetup(.Item("年度"))) Then
                        .Item("チェック") = False
                    End If
                End With
            End If
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" &
                                   Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub fgResult_PreviewMouseMove(sender As Object, e As MouseEventArgs) Handles fgResult.PreviewMouseMove
        Try
            ' The drag proceeds only when a press was armed and the left button is still down.
            If sender Is Nothing Or pv_pointDropDownInitial.Equals(New Point) Or e.LeftButton = MouseButtonState.Released Then Exit Sub
            Dim pointDropDownCurrent As Point = Me.PointToScreen(e.GetPosition(Me))
            Dim distance As Vector = pv_pointDropDownInitial - pointDropDownCurrent
            ' Movement of less than 10 screen pixels is ignored so a plain click does not start a
            ' drag. For example, moving from (100,100) to (106,108) gives a length of exactly 10,
            ' so the drag starts.
            If distance.Length < 10 Then Exit Sub
            Dim fgThis As C1FlexGrid = TryCast(sender, C1FlexGrid)
            fgThis.AllowDrop = True
            ' The drop target reads the source tag and the selected rows from these shared fields.
            ' The DoDragDrop payload carries only the grid name, and the call blocks until the
            ' drop completes or is cancelled.
            pv_sDragDropSource = STR_DDRESULT
            pv_objDragDropData = fgThis.Rows.Selected
            DragDrop.DoDragDrop(sender, fgThis.Name, DragDropEffects.Copy)
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" &
                                   Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub fgResult_QueryContinueDrag(sender As Object, e As QueryContinueDragEventArgs) Handles fgResult.QueryContinueDrag
        Try
            ' When the left button is no longer held during the drag, the drop is committed and
            ' the armed state is cleared, because PreviewMouseLeftButtonUp may not fire on this
            ' grid during the drag loop.
            If (e.KeyStates And DragDropKeyStates.LeftMouseButton) = 0 Then
                e.Action = DragAction.Drop
                pv_pointDropDownInitial = New Point
                TryCast(sender, C1FlexGrid).AllowDrop = False
            End If
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" &
                                   Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub fgResult_PreviewMouseRightButtonDown(sender As Object, e As MouseButtonEventArgs) Handles fgResult.PreviewMouseRightButtonDown
        Try
            EnableResultGrid()
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" &
                                   Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub fgResult_SortedColumn(sender As Object, e As CellRangeEventArgs) Handles fgResult.SortedColumn
        Try
            ' After a sort, the preview is refreshed for the current row. The second argument is
            ' True only when more than one item is selected.
            ShowCurrentPreview(CType(sender, C1FlexGrid), (1 < CType(sender, C1FlexGrid).SelectedItems.Count))
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" &
                                   Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub btnRecFirst_Click(sender As Object, e As RoutedEventArgs) Handles btnRecFirst.Click
        Try
            With fgResult
                ' Jumps to row 0 while keeping the current column. The same Select call shape is
                ' used by the other navigation buttons.
                .Select(0, .Selection.Column, True)
            End With
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" &
                                   Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub btnRecPrev_Click(sender As Object, e As RoutedEventArgs) Handles btnRecPrev.Click
        Try
            With fgResult
                ' Guards against moving above row 0. btnRecNext applies the matching guard at the
                ' last row.
                If 0 < .SelectedIndex Then
                    .Select(.SelectedIndex - 1, .Selection.Column, True)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" &
                                   Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub btnRecNext_Click(sender As Object, e As RoutedEventArgs) Handles btnRecNext.Click
        Try
            With fgResult
                If .SelectedIndex < .Rows.Count - 1 Then
                    .Select(.SelectedIndex + 1, .Selection.Column, True)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" &
                                   Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub btnRecLast_Click(sender As Object, e As RoutedEventArgs) Handles btnRecLast.Click
        Try
            With fgResult
                ' Jumps to the final row in the same column.
                .Select(.Rows.Count - 1, .Selection.Column, True)
            End With
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" &
                                   Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub btnAllChecked_Click(sender As Object, e As RoutedEventArgs) Handles btnAllChecked.Click
        Try
            Me.Focus()
            PlaySoundFile("Click4.wav")
            ' Checks every row. btnAllUnChecked passes False in the same position, and both pass
            ' False as the third argument.
            AllRowsCheckControl(fgResult, True, False)
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" &
                                   Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub btnAllUnChecked_Click(sender As Object, e As RoutedEventArgs) Handles btnAllUnChecked.Click
        Try
            Me.Focus()
            PlaySoundFile("Click4.wav")
            AllRowsCheckControl(fgResult, False, False)
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" &
                                   Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub btnPutTray_Click(sender As Object, e As RoutedEventArgs) Handles btnPutTray.Click
        Try
            Me.Focus()
            PlaySoundFile("Click4.wav")
            ' Unlike the double-click and context-menu paths, the tray copy here runs without the
            ' 編集 or file checks in this handler, and any checks are left to CopyToWel.
            CopyToWel()
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" &
                                   Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub btnExpResult_Click(sender As Object, e As RoutedEventArgs) Handles btnExpResult.Click
        Try
            Me.Focus()
            PlaySoundFile("Click4.wav")
            ' Runs the export through the menu handler and then refreshes the grid-dependent UI
            ' state.
            MenuTResultExp_PerformClick()
            EnableResultGrid()
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" &
                                   Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub ContextMenuResult_TrayIn_Click(sender As Object, e As RoutedEventArgs) Handles ContextMenuResult_TrayIn.Click
        Try
            PlaySoundFile("Type.wav")
            ' Works on the selected row rather than on a hit-tested row. OpenWpFile is given the
            ' grid, not the row index.
            Dim row As Integer = fgResult.SelectedIndex
            If GetStringFromGrid(fgResult, row, "編集") <> pv_sHensyuExist Then
                MessageBox.Show("編集なしの問題はテストトレイに入れられません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
                Exit Sub
            End If
            If Not OpenWpFile(False, fgResult, True, False) Then
                MessageBox.Show("ワープロファイルが参照先にないためテストトレイに入れられません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
                Exit Sub
            End If
            ' The result of CopyToWelFromResult is ignored here, so a row already in the tray
            ' gives no message on this path, unlike the double-click path.
            CopyToWelFromResult(row)
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" &
                                   Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub ContextMenuResult_CheckOn_Click(sender As Object, e As RoutedEventArgs) Handles ContextMenuResult_CheckOn.Click
        Try
            With fgResult
                ' Sets the check directly on the selected row, without the IsDataSetup test that
                ' the mouse-release path applies.
                .Item(.SelectedIndex, "チェック") = True
            End With
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" &
                            Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub ContextMenuResult_CheckOff_Click(sender As Object, e As RoutedEventArgs) Handles ContextMenuResult_CheckOff.Click
        Try
            With fgResult
                ' Clears the check on the selected row, which needs no data condition.
                .Item(.SelectedIndex, "チェック") = False
            End With
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" &
                            Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

End Class
