' Keeps the search trail in fgSearchTree as a one-row strip with one column per search step, and
' moves between steps by reloading fgResult from the SQL saved for that step. pb_nSearchTreeIndex
' is the current step and is shared by three arrays: fgSearchTree columns, pv_sSTColumn labels and
' pb_sSQLHistory statements, so step i means column i, label i and SQL i. Going back or jumping to
' a column only hides later columns with zero width, which lets ForwardJK show them again.
' AddSearchTree cuts those columns off for good before it appends a new step. The same region also
' handles the history tree's double-click and drag start, and a splitter button that hides itself
' after a short delay.
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Partial Public Class MainWindow
	Inherits System.Windows.Window

#Region " SearchTree系、JK系,History系 "
	Private Sub btnJKBack_Click(sender As Object, e As RoutedEventArgs) Handles btnJKBack.Click
		Try
			BackJK()
		Catch ex As Exception
			' The catch blocks in this file report errors the same way: the failing method's name,
			' the Err number and its description in an error box, instead of passing the exception
			' on.
			MessageBox.Show(MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
	End Sub

	Private Sub btnJKForward_Click(sender As Object, e As RoutedEventArgs) Handles btnJKForward.Click
		Try
			ForwardJK()
		Catch ex As Exception
			MessageBox.Show(MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
	End Sub

	Private Sub btnClearJoken_Click(sender As Object, e As RoutedEventArgs) Handles btnClearJoken.Click
		Try
			PlaySoundFile("Click4.wav")
			ClearJoken()
		Catch ex As Exception
			MessageBox.Show(MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
	End Sub

	'SearchTreeのカラムを選択している時
	Private Sub fgSearchTree_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles fgSearchTree.PreviewMouseLeftButtonDown
		Try
			' The press only records which column was hit; the release handler decides whether it
			' counts as a click.
			If sender Is Nothing Or e.OriginalSource Is Nothing Then Return
			Dim hti As C1.WPF.FlexGrid.HitTestInfo = TryCast(sender, C1.WPF.FlexGrid.C1FlexGrid).HitTest(e)
			If hti.CellType <> C1.WPF.FlexGrid.CellType.Cell Then
				' -1 marks a press outside a data cell, such as on a header, so the release that
				' follows selects nothing.
				pv_nSTMouseDownCol = -1
				Return
			End If
			pv_nSTMouseDownCol = hti.Column
		Catch ex As Exception
			MessageBox.Show(MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
	End Sub

	'SearchTreeのカラムを選択して離した時
	Private Sub fgSearchTree_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles fgSearchTree.PreviewMouseLeftButtonUp
		Try
			If sender Is Nothing Or e.OriginalSource Is Nothing Then Return
			Dim hti As C1.WPF.FlexGrid.HitTestInfo = TryCast(sender, C1.WPF.FlexGrid.C1FlexGrid).HitTest(e)
			If hti.CellType = C1.WPF.FlexGrid.CellType.Cell Then
				' A step is chosen only when press and release land on the same column. For
				' example, pressing on column 2 and releasing on column 3 does nothing.
				If pv_nSTMouseDownCol = hti.Column Then
					If pv_nSTMouseDownCol <> -1 Then
						GetSearchTreeItem(pv_nSTMouseDownCol)
					End If
				End If
			End If
			' The stored column is cleared after every release, so a stale press can never pair
			' with a later release.
			pv_nSTMouseDownCol = -1
		Catch ex As Exception
			MessageBox.Show(MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
	End Sub

	Private Sub fgSearchTree_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles fgSearchTree.SizeChanged
		ResizeSearchTree()
	End Sub

	'SearchTree初期化
	Private Sub InitSearchTree()
		Try
			With fgSearchTree
				' Clearing rows as well makes AddSearchTree create the single row again, so the
				' grid starts as exactly one cell holding STR_ALLRECORDS at step 0.
				.Rows.Clear()
				.Columns.Clear()
				.Foreground = Brushes.Blue
				pb_nSearchTreeIndex = 0
				AddSearchTree(STR_ALLRECORDS)
				pv_sNowJK = ""
			End With
		Catch ex As Exception
			MessageBox.Show(MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
	End Sub

	'SearchTree色設定
	Private Sub SetColorSearchTree(nItemIndex As Integer)
		Try
			With fgSearchTree
				' The loop runs over the label array's bounds and indexes Columns with the same i,
				' so it relies on the column count matching pv_sSTColumn.
				For i = LBound(pv_sSTColumn) To UBound(pv_sSTColumn)
					' Columns after the chosen step get zero width but stay in the grid. Zero
					' width is also how IsExistSearchTree tells a hidden step apart.
					If nItemIndex < i Then
						.Columns(i).Width = New GridLength(0)
					Else
						.Columns(i).Width = New GridLength(1, GridUnitType.Auto)
						.AutoSizeColumn(i, 0)
					End If
				Next
			End With
		Catch ex As Exception
			MessageBox.Show(MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
	End Sub

	'SearchTree項目追加
	Private Sub AddSearchTree(sItem As String)
		Try
			Dim column As New C1.WPF.FlexGrid.Column
			column.HorizontalAlignment = HorizontalAlignment.Left
			column.VerticalAlignment = VerticalAlignment.Center
			column.Foreground = Brushes.Blue
			With fgSearchTree
				' With the index at k, columns k and after are removed so the new step lands at
				' position k. For example, columns [All, A, B, C] with the index at 2 become [All,
				' A] and then [All, A, new].
				If 0 < pb_nSearchTreeIndex Then
					For i As Integer = .Columns.Count - 1 To pb_nSearchTreeIndex Step -1
						.Columns.RemoveAt(i)
					Next
				End If
				.Columns.Add(column)
				If .Rows.Count < 1 Then
					.Rows.Add(New C1.WPF.FlexGrid.Row)
				End If
				' The label array is cut to the same length, and the new label goes at the current
				' index, matching the new column.
				ReDim Preserve pv_sSTColumn(0 To pb_nSearchTreeIndex)
				pv_sSTColumn(pb_nSearchTreeIndex) = sItem
				.Item(0, .Columns.Count - 1) = sItem
				.Select(0, .Columns.Count - 1, True)
				.AutoSizeColumn(.Columns.Count - 1, 0)
				' The underline on the newest column marks it as the current end of the trail.
				.Columns(.Columns.Count - 1).CellStyle.TextDecorations = TextDecorations.Underline
			End With
			pv_sNowJK = GetSearchTreeJK()
			ResizeSearchTree()
		Catch ex As Exception
			MessageBox.Show(MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
	End Sub
	'SearchTree項目があるかを調べる
	Private Function IsExistSearchTree(sItem As String) As Boolean
		IsExistSearchTree = False
		Try
			With fgSearchTree
				' At step 0 only the all-records column exists, so the answer is False without any
				' check.
				If 0 < pb_nSearchTreeIndex Then
					For i As Integer = LBound(pv_sSTColumn) To UBound(pv_sSTColumn)
						' A label only counts while its column is visible. A step hidden by going
						' back has zero width and is not found. An Auto width has Value 1, so a
						' visible column passes.
						If pv_sSTColumn(i) = sItem And 0 < .Columns(i).Width.Value Then
							IsExistSearchTree = True
							Exit Function
						End If
					Next i
				End If
			End With
		Catch ex As Exception
			MessageBox.Show(MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
	End Function

	'SearchTreeの現在のjoken
	Private Function GetSearchTreeJK() As String
		GetSearchTreeJK = ""
		If pb_nSearchTreeIndex = 0 Then Exit Function
		Try
			Dim sJK As String = ""
			' Starts at 1 so the all-records label at 0 is never part of the condition. Labels are
			' joined up to the current step. For example, labels [All, "A", "B", "C"] with the
			' index at 2 give "AB".
			For i As Integer = LBound(pv_sSTColumn) + 1 To UBound(pv_sSTColumn)
				sJK &= pv_sSTColumn(i)
				If i = pb_nSearchTreeIndex Then Exit For
			Next
			GetSearchTreeJK = sJK
		Catch ex As Exception
			MessageBox.Show(MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
	End Function

	'SearchTree非表示表示切り替え（項目数で判定）
	Private Sub ResizeSearchTree()
		Try
			With fgSearchTree
				Dim nWidth As Double = 0
				For Each column As C1.WPF.FlexGrid.Column In .Columns
					nWidth += column.ActualWidth
				Next
				' The strip gets 26 units of height when the columns' total actual width fits the
				' grid, and 40 when it does not.
				If nWidth <= .ActualWidth Then
					SearchTreeHeight.Height = New GridLength(26)
				Else
					SearchTreeHeight.Height = New GridLength(40)
				End If
			End With
		Catch ex As Exception
			MessageBox.Show(MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try

		' This sits outside the Try, so the keyword highlight runs even if measuring the columns
		' failed.
		KaniHyouji_HilightKeyword()
	End Sub

	Private Sub BackJK()
		Try
			Me.Focus()
			' At step 0 there is nothing before the all-records view, so nothing happens, not even
			' the click sound.
			If pb_nSearchTreeIndex = 0 Then Exit Sub
			PlaySoundFile("Click4.wav")
			Me.Cursor = Cursors.Wait
			' Lets the wait cursor show before the record query, which may take a while.
			DoEvents()
			If 0 < pb_nSearchTreeIndex Then pb_nSearchTreeIndex -= 1
			SetColorSearchTree(pb_nSearchTreeIndex)
			' The history position follows the trail index, so pb_sSQLHistory(i) must hold the SQL
			' that produced step i.
			pb_nSQLHistoryCount = pb_nSearchTreeIndex
			pb_sSQLstring = pb_sSQLHistory(pb_nSQLHistoryCount)
			Dim nRecCount As Integer = GetRecords(fgResult)
			ShowRecCount()
			If nRecCount <= 0 Then
				' The cursor is reset before the warning so the message box does not appear under
				' a wait cursor. The query's result stays shown even when it is empty.
				Me.Cursor = Nothing
				MessageBox.Show("該当するデータが１件もありません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
			End If
			SetWhereHistory(pb_sSQLstring)
			pv_sNowJK = GetSearchTreeJK()

			ResizeSearchTree()
		Catch ex As Exception
			Me.Cursor = Nothing
			MessageBox.Show(MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
		Finally
			' Finally restores the cursor on every path out of the method, including the early
			' exit at step 0.
			Me.Cursor = Nothing
		End Try
	End Sub

	Private Sub ForwardJK()
		Try
			Me.Focus()
			Dim nCount As Integer = fgSearchTree.Columns.Count
			' A single column means only the all-records step exists, so there is nothing ahead to
			' show.
			If nCount <= 1 Then Exit Sub
			' Forward only reveals columns that are already there. For example, with 4 columns,
			' index 3 stops here, and index 2 moves to 3.
			If nCount <= pb_nSearchTreeIndex + 1 Then Exit Sub
			PlaySoundFile("Click4.wav")
			Me.Cursor = Cursors.Wait
			DoEvents()
			pb_nSearchTreeIndex += 1
			SetColorSearchTree(pb_nSearchTreeIndex)
			pb_nSQLHistoryCount = pb_nSearchTreeIndex
			pb_sSQLstring = pb_sSQLHistory(pb_nSQLHistoryCount)
			Dim nRecCount As Integer = GetRecords(fgResult)
			ShowRecCount()
			If nRecCount <= 0 Then
				Me.Cursor = Nothing
				MessageBox.Show("該当するデータが１件もありません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
			End If
			SetWhereHistory(pb_sSQLstring)
			pv_sNowJK = GetSearchTreeJK()

			ResizeSearchTree()
		Catch ex As Exception
			Me.Cursor = Nothing
			MessageBox.Show(MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
		Finally
			Me.Cursor = Nothing
		End Try
	End Sub

	''' <summary>
	''' Called on a completed click on a column. It jumps the trail straight to that column and runs
	''' the same reload steps as BackJK and ForwardJK.
	''' </summary>
	Private Sub GetSearchTreeItem(nColumnIndex As Integer)
		Try
			Me.Focus()
			PlaySoundFile("Click4.wav")
			Me.Cursor = Cursors.Wait
			DoEvents()
			' A click on a later, still-visible column moves forward. A click on an earlier column
			' hides every column after it.
			pb_nSearchTreeIndex = nColumnIndex
			SetColorSearchTree(pb_nSearchTreeIndex)
			pb_nSQLHistoryCount = pb_nSearchTreeIndex
			pb_sSQLstring = pb_sSQLHistory(pb_nSQLHistoryCount)
			Dim nRecCount As Integer = GetRecords(fgResult)
			ShowRecCount()
			If nRecCount <= 0 Then
				Me.Cursor = Nothing
				MessageBox.Show("該当するデータが１件もありません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
			End If
			SetWhereHistory(pb_sSQLstring)
			pv_sNowJK = GetSearchTreeJK()

			ResizeSearchTree()
		Catch ex As Exception
			Me.Cursor = Nothing
			MessageBox.Show(MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
		Finally
			Me.Cursor = Nothing
		End Try
	End Sub

	Private Sub btnInpHistory_Click(sender As Object, e As RoutedEventArgs) Handles btnInpHistory.Click
		Try
			Me.Focus()
			PlaySoundFile("Click4.wav")
			MenuTHistoryInp_PerformClick()
		Catch ex As Exception
			MessageBox.Show(MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
	End Sub

	Private Sub btnExpHistory_Click(sender As Object, e As RoutedEventArgs) Handles btnExpHistory.Click
		Try
			Me.Focus()
			PlaySoundFile("Click4.wav")
			MenuTHistoryExp_PerformClick()
		Catch ex As Exception
			MessageBox.Show(MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
	End Sub

	'AreaHistory系
	Private Sub TimerOfAreaHistorySplitter_Tick(sender As Object, e As EventArgs)
		' Fires once. The handler is removed and the field cleared, so the next mouse-leave builds
		' a new timer instead of reusing this one.
		RemoveHandler pv_TimerOfAreaHistorySplitter.Tick, AddressOf TimerOfAreaHistorySplitter_Tick
		pv_TimerOfAreaHistorySplitter.Stop()
		pv_TimerOfAreaHistorySplitter = Nothing
		btnAreaHistorySplitter.Visibility = Visibility.Collapsed
	End Sub

	Private Sub AreaHistorySplitter_MouseEnter(sender As Object, e As Input.MouseEventArgs) Handles AreaHistorySplitter.MouseEnter
		' Entering the splitter cancels a pending hide and shows the button.
		If pv_TimerOfAreaHistorySplitter IsNot Nothing Then
			pv_TimerOfAreaHistorySplitter.Stop()
			pv_TimerOfAreaHistorySplitter = Nothing
		End If
		btnAreaHistorySplitter.Visibility = Visibility.Visible
	End Sub

	Private Sub AreaHistorySplitter_MouseLeave(sender As Object, e As Input.MouseEventArgs) Handles AreaHistorySplitter.MouseLeave
		If pv_TimerOfAreaHistorySplitter Is Nothing Then
			pv_TimerOfAreaHistorySplitter = New System.Windows.Threading.DispatcherTimer(System.Windows.Threading.DispatcherPriority.Normal)
			AddHandler pv_TimerOfAreaHistorySplitter.Tick, AddressOf TimerOfAreaHistorySplitter_Tick
			' 5,000,000 ticks of 100 ns make a delay of 0.5 seconds before the button hides.
			pv_TimerOfAreaHistorySplitter.Interval = New TimeSpan(5000000)
			pv_TimerOfAreaHistorySplitter.Start()
		End If
	End Sub

	Private Sub btnAreaHistorySplitter_MouseEnter(sender As Object, e As Input.MouseEventArgs) Handles btnAreaHistorySplitter.MouseEnter
		' Moving the pointer from the splitter onto the button cancels the timer started by the
		' splitter's leave, so the button stays visible.
		If pv_TimerOfAreaHistorySplitter IsNot Nothing Then
			pv_TimerOfAreaHistorySplitter.Stop()
			pv_TimerOfAreaHistorySplitter = Nothing
		End If
	End Sub

	Private Sub btnAreaHistorySplitter_MouseLeave(sender As Object, e As Input.MouseEventArgs) Handles btnAreaHistorySplitter.MouseLeave
		' Leaving either the splitter or the button starts the hide timer only if one is not
		' already running, so there is never more than one.
		If pv_TimerOfAreaHistorySplitter Is Nothing Then
			pv_TimerOfAreaHistorySplitter = New System.Windows.Threading.DispatcherTimer(System.Windows.Threading.DispatcherPriority.Normal)
			AddHandler pv_TimerOfAreaHistorySplitter.Tick, AddressOf TimerOfAreaHistorySplitter_Tick
			pv_TimerOfAreaHistorySplitter.Interval = New TimeSpan(5000000)
			pv_TimerOfAreaHistorySplitter.Start()
		End If
	End Sub

	Private Sub btnAreaHistorySplitter_Click(sender As Object, e As RoutedEventArgs) Handles btnAreaHistorySplitter.Click
		'MenuESearchAreaをCheck反転してPerformClickすることで他の場所の指定とも連動する
		MenuESearchArea.IsChecked = Not MenuESearchArea.IsChecked
		MenuESearchArea_PerformClick()
	End Sub

	Private Sub tvHistory_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles tvHistory.MouseDoubleClick
		Try
			'CopyToWel以外はCopy反応になってしまうので
			If sender Is Nothing Or e.OriginalSource Is Nothing Then Return
			'Hitテストの結果
			Dim pRes As IInputElement = TryCast(sender, C1.WPF.C1TreeView).InputHitTest(e.GetPosition(CType(sender, IInputElement)))
			' A hit on a Border means the double-click was not on an item, so nothing is copied.
			If pRes.GetType() = GetType(System.Windows.Controls.Border) Then
				Return
			Else
				CopyToWelFromHistory(True)
			End If
		Catch ex As Exception
			MessageBox.Show(MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
	End Sub

	'drag and dropでhistory から引き込むため
	Private Sub tvHistory_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles tvHistory.PreviewMouseLeftButtonDown
		Try
			If sender Is Nothing Or e.OriginalSource Is Nothing Then Return
			Dim tv As C1.WPF.C1TreeView = TryCast(sender, C1.WPF.C1TreeView)
			'Hitテストの結果
			Dim pRes As IInputElement = tv.InputHitTest(e.GetPosition(CType(sender, IInputElement)))
			If pRes.GetType() = GetType(System.Windows.Controls.Border) Then
				Return
			Else
				If tv.SelectedItem IsNot Nothing Then
					' When the selected node's header is plain text, the node under the pointer is
					' selected, but only if its header text is not empty. Otherwise the current
					' selection just gets focus.
					If tv.SelectedItem.Header.GetType Is System.Type.GetType("System.String") Then
						If tv.GetNode(e.GetPosition(Me)).Header.ToString <> "" Then
							tv.GetNode(e.GetPosition(Me)).IsSelected = True
						End If
					Else
						tv.SelectedItem.Focus()
					End If
				End If

				' Saves the screen point where the press happened and lets fgWel accept drops for
				' as long as the button is held.
				pv_pointDropDownInitial = Me.PointToScreen(e.GetPosition(Me))
				fgWel.AllowDrop = True
			End If
		Catch ex As Exception
			MessageBox.Show(MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
	End Sub

	Private Sub tvHistory_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles tvHistory.PreviewMouseLeftButtonUp
		Try
			If sender Is Nothing Or e.OriginalSource Is Nothing Then Return
			' On release the start point goes back to (0,0) and fgWel stops accepting drops, so
			' drops are possible only between a press on the history tree and its release.
			pv_pointDropDownInitial = New Point()
			fgWel.AllowDrop = False
		Catch ex As Exception
			MessageBox.Show(MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
	End Sub
#End Region

End Class
