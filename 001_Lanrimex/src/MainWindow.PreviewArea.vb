' Sets up the new-arrivals grid fgWel and handles the preview area and the buttons that open
' items. InitializeWelGrid lays out fgWel's columns from a column-order string, and EnableWelGrid
' makes fgWel the active grid by restyling both fgWel and fgResult. The shared field
' pv_nActiveGrid (0 for fgResult, 1 for fgWel) decides which grid the open buttons act on.
' pv_TimerOfAreaPrevSplitter is created when the mouse leaves the splitter or its button and
' thrown away on re-entry or on its tick, so the splitter button hides only after the pointer has
' been gone for half a second. Text-size choices are written to LanrimexUserSettings and saved at
' once.
Option Explicit On
Option Strict On

Imports System.Windows
Imports System.Windows.Media   '  必要（FontSizeプロパティーのため）
Imports System.Windows.Threading   'タイマー使用のため
Imports C1.WPF.FlexGrid

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "共通宣言部"

#End Region

    ''' <summary>
    ''' Each character of sColumnsOrder is one of the 22 codes 0-9 and A-L, and its position sets
    ''' which data column appears at that display index. For example, "1023456789ABCDEFGHIJKL" puts
    ''' 編集 in column 1 and 新着 in column 2. A string shorter than 22 characters makes Substring
    ''' throw, and a character outside the codes makes a dictionary lookup throw. Either error is
    ''' caught below and shown in a message box, leaving the grid partly configured.
    ''' </summary>
    Private Sub InitializeWelGrid(Optional sColumnsOrder As String = "0123456789ABCDEFGHIJKL")
        '新着リスト　グリッドの設定
        Try

            ' Holds one width per grid column, 27 in all, in the same index order as the two name
            ' arrays.
            Dim bColumnsWidth() As GridLength    '列幅バックアップ用

            '項目名の対応表
            Dim dicHeader As New Dictionary(Of String, String)
            ' Maps each single-character code to its display header, so the fixed code order is
            ' decoupled from the user's chosen display order.
            dicHeader.Add("0123456789ABCDEFGHIJKL".Substring(0, 1), "新着")
            dicHeader.Add("0123456789ABCDEFGHIJKL".Substring(1, 1), "編集")
            dicHeader.Add("0123456789ABCDEFGHIJKL".Substring(2, 1), "解答")
            dicHeader.Add("0123456789ABCDEFGHIJKL".Substring(3, 1), "年度")
            dicHeader.Add("0123456789ABCDEFGHIJKL".Substring(4, 1), "校種")
            dicHeader.Add("0123456789ABCDEFGHIJKL".Substring(5, 1), "県名")
            dicHeader.Add("0123456789ABCDEFGHIJKL".Substring(6, 1), "大学")
            dicHeader.Add("0123456789ABCDEFGHIJKL".Substring(7, 1), "学部学科")
            dicHeader.Add("0123456789ABCDEFGHIJKL".Substring(8, 1), "日程")
            dicHeader.Add("0123456789ABCDEFGHIJKL".Substring(9, 1), "大問")
            dicHeader.Add("0123456789ABCDEFGHIJKL".Substring(10, 1), "分類１")
            dicHeader.Add("0123456789ABCDEFGHIJKL".Substring(11, 1), "分類２")
            dicHeader.Add("0123456789ABCDEFGHIJKL".Substring(12, 1), "分類３")
            dicHeader.Add("0123456789ABCDEFGHIJKL".Substring(13, 1), "分類４")
            dicHeader.Add("0123456789ABCDEFGHIJKL".Substring(14, 1), "分類５")
            dicHeader.Add("0123456789ABCDEFGHIJKL".Substring(15, 1), "分類６")
            dicHeader.Add("0123456789ABCDEFGHIJKL".Substring(16, 1), "分類７")
            dicHeader.Add("0123456789ABCDEFGHIJKL".Substring(17, 1), "分類８")
            dicHeader.Add("0123456789ABCDEFGHIJKL".Substring(18, 1), "難易度")
            dicHeader.Add("0123456789ABCDEFGHIJKL".Substring(19, 1), "解答方式")
            dicHeader.Add("0123456789ABCDEFGHIJKL".Substring(20, 1), "メモ")
            dicHeader.Add("0123456789ABCDEFGHIJKL".Substring(21, 1), "問題ｺｰﾄﾞ")
            ' This has 27 entries: index 0 is the checkbox column, indexes 1 to 22 follow
            ' sColumnsOrder, and indexes 23 to 26 are the four "非_" columns. The loop below
            ' depends on this prefix to hide those four.
            pb_sMappingNameWel = New String() {"ﾁｪｯｸ",
                                                  dicHeader(sColumnsOrder.Substring(0, 1)),
                                                  dicHeader(sColumnsOrder.Substring(1, 1)),
                                                  dicHeader(sColumnsOrder.Substring(2, 1)),
                                                  dicHeader(sColumnsOrder.Substring(3, 1)),
                                                  dicHeader(sColumnsOrder.Substring(4, 1)),
                                                  dicHeader(sColumnsOrder.Substring(5, 1)),
                                                  dicHeader(sColumnsOrder.Substring(6, 1)),
                                                  dicHeader(sColumnsOrder.Substring(7, 1)),
                                                  dicHeader(sColumnsOrder.Substring(8, 1)),
                                                  dicHeader(sColumnsOrder.Substring(9, 1)),
                                                  dicHeader(sColumnsOrder.Substring(10, 1)),
                                                  dicHeader(sColumnsOrder.Substring(11, 1)),
                                                  dicHeader(sColumnsOrder.Substring(12, 1)),
                                                  dicHeader(sColumnsOrder.Substring(13, 1)),
                                                  dicHeader(sColumnsOrder.Substring(14, 1)),
                                                  dicHeader(sColumnsOrder.Substring(15, 1)),
                                                  dicHeader(sColumnsOrder.Substring(16, 1)),
                                                  dicHeader(sColumnsOrder.Substring(17, 1)),
                                                  dicHeader(sColumnsOrder.Substring(18, 1)),
                                                  dicHeader(sColumnsOrder.Substring(19, 1)),
                                                  dicHeader(sColumnsOrder.Substring(20, 1)),
                                                  dicHeader(sColumnsOrder.Substring(21, 1)),
                                                  "非_CommonNo",
                                                  "非_NyushiInfo",
                                                  "非_FileID",
                                                  "非_検索条件"}
            dicHeader = Nothing

            'フィールド名の対応表
            Dim dicFieldName As New Dictionary(Of String, String)
            dicFieldName.Add("0123456789ABCDEFGHIJKL".Substring(0, 1), "新着")
            dicFieldName.Add("0123456789ABCDEFGHIJKL".Substring(1, 1), "編集")
            dicFieldName.Add("0123456789ABCDEFGHIJKL".Substring(2, 1), "解答")
            dicFieldName.Add("0123456789ABCDEFGHIJKL".Substring(3, 1), "年度")
            dicFieldName.Add("0123456789ABCDEFGHIJKL".Substring(4, 1), "校種")
            dicFieldName.Add("0123456789ABCDEFGHIJKL".Substring(5, 1), "県名")
            dicFieldName.Add("0123456789ABCDEFGHIJKL".Substring(6, 1), "大学")
            dicFieldName.Add("0123456789ABCDEFGHIJKL".Substring(7, 1), "学部学科")
            dicFieldName.Add("0123456789ABCDEFGHIJKL".Substring(8, 1), "日程")
            dicFieldName.Add("0123456789ABCDEFGHIJKL".Substring(9, 1), "大問")
            dicFieldName.Add("0123456789ABCDEFGHIJKL".Substring(10, 1), "分類１")
            dicFieldName.Add("0123456789ABCDEFGHIJKL".Substring(11, 1), "分類２")
            dicFieldName.Add("0123456789ABCDEFGHIJKL".Substring(12, 1), "分類３")
            dicFieldName.Add("0123456789ABCDEFGHIJKL".Substring(13, 1), "分類４")
            dicFieldName.Add("0123456789ABCDEFGHIJKL".Substring(14, 1), "分類５")
            dicFieldName.Add("0123456789ABCDEFGHIJKL".Substring(15, 1), "分類６")
            dicFieldName.Add("0123456789ABCDEFGHIJKL".Substring(16, 1), "分類７")
            dicFieldName.Add("0123456789ABCDEFGHIJKL".Substring(17, 1), "分類８")
            dicFieldName.Add("0123456789ABCDEFGHIJKL".Substring(18, 1), "難易度")
            dicFieldName.Add("0123456789ABCDEFGHIJKL".Substring(19, 1), "解答方式")
            dicFieldName.Add("0123456789ABCDEFGHIJKL".Substring(20, 1), "メモ")
            dicFieldName.Add("0123456789ABCDEFGHIJKL".Substring(21, 1), "問題コード")

            ' This runs parallel to pb_sMappingNameWel, so the same index gives a column's header
            ' and its ColumnName. The later lookups of "チェック", "新着", "編集", "解答" and "年度" by name
            ' depend on these values.
            pb_sBindingNameWel = New String() {"チェック",
                                               dicFieldName(sColumnsOrder.Substring(0, 1)), dicFieldName(sColumnsOrder.Substring(1, 1)), dicFieldName(sColumnsOrder.Substring(2, 1)), dicFieldName(sColumnsOrder.Substring(3, 1)),
                                               dicFieldName(sColumnsOrder.Substring(4, 1)), dicFieldName(sColumnsOrder.Substring(5, 1)), dicFieldName(sColumnsOrder.Substring(6, 1)), dicFieldName(sColumnsOrder.Substring(7, 1)),
                                               dicFieldName(sColumnsOrder.Substring(8, 1)), dicFieldName(sColumnsOrder.Substring(9, 1)), dicFieldName(sColumnsOrder.Substring(10, 1)), dicFieldName(sColumnsOrder.Substring(11, 1)),
                                               dicFieldName(sColumnsOrder.Substring(12, 1)), dicFieldName(sColumnsOrder.Substring(13, 1)), dicFieldName(sColumnsOrder.Substring(14, 1)), dicFieldName(sColumnsOrder.Substring(15, 1)),
                                               dicFieldName(sColumnsOrder.Substring(16, 1)), dicFieldName(sColumnsOrder.Substring(17, 1)), dicFieldName(sColumnsOrder.Substring(18, 1)), dicFieldName(sColumnsOrder.Substring(19, 1)),
                                               dicFieldName(sColumnsOrder.Substring(20, 1)), dicFieldName(sColumnsOrder.Substring(21, 1)),
                                               "非_CommonNo", "非_NyushiInfo", "非_FileID", "非_検索条件"}

            dicFieldName = Nothing

            '列の幅の対応表,バックアップ
            Dim dicColWidth As New Dictionary(Of String, GridLength)
            ' Codes 0 to 8 get visible widths and codes 9 to L get zero. The loop treats zero
            ' width as hidden, so with the default order, column 10 (大問) is hidden and column 1
            ' (新着) is 35 wide.
            dicColWidth.Add("0123456789ABCDEFGHIJKL".Substring(0, 1), New GridLength(35))
            dicColWidth.Add("0123456789ABCDEFGHIJKL".Substring(1, 1), New GridLength(35))
            dicColWidth.Add("0123456789ABCDEFGHIJKL".Substring(2, 1), New GridLength(35))
            dicColWidth.Add("0123456789ABCDEFGHIJKL".Substring(3, 1), New GridLength(40))
            dicColWidth.Add("0123456789ABCDEFGHIJKL".Substring(4, 1), New GridLength(50))
            dicColWidth.Add("0123456789ABCDEFGHIJKL".Substring(5, 1), New GridLength(50))
            dicColWidth.Add("0123456789ABCDEFGHIJKL".Substring(6, 1), New GridLength(100))
            dicColWidth.Add("0123456789ABCDEFGHIJKL".Substring(7, 1), New GridLength(90))
            dicColWidth.Add("0123456789ABCDEFGHIJKL".Substring(8, 1), New GridLength(80))
            dicColWidth.Add("0123456789ABCDEFGHIJKL".Substring(9, 1), New GridLength(0))
            dicColWidth.Add("0123456789ABCDEFGHIJKL".Substring(10, 1), New GridLength(0))
            dicColWidth.Add("0123456789ABCDEFGHIJKL".Substring(11, 1), New GridLength(0))
            dicColWidth.Add("0123456789ABCDEFGHIJKL".Substring(12, 1), New GridLength(0))
            dicColWidth.Add("0123456789ABCDEFGHIJKL".Substring(13, 1), New GridLength(0))
            dicColWidth.Add("0123456789ABCDEFGHIJKL".Substring(14, 1), New GridLength(0))
            dicColWidth.Add("0123456789ABCDEFGHIJKL".Substring(15, 1), New GridLength(0))
            dicColWidth.Add("0123456789ABCDEFGHIJKL".Substring(16, 1), New GridLength(0))
            dicColWidth.Add("0123456789ABCDEFGHIJKL".Substring(17, 1), New GridLength(0))
            dicColWidth.Add("0123456789ABCDEFGHIJKL".Substring(18, 1), New GridLength(0))
            dicColWidth.Add("0123456789ABCDEFGHIJKL".Substring(19, 1), New GridLength(0))
            dicColWidth.Add("0123456789ABCDEFGHIJKL".Substring(20, 1), New GridLength(0))
            dicColWidth.Add("0123456789ABCDEFGHIJKL".Substring(21, 1), New GridLength(0))
            ' The leading 35 is for the checkbox column and the trailing four zeros are for the
            ' "非_" columns, giving 27 widths to match the name arrays.
            bColumnsWidth = New GridLength() {New GridLength(35),
                                               dicColWidth(sColumnsOrder.Substring(0, 1)), dicColWidth(sColumnsOrder.Substring(1, 1)), dicColWidth(sColumnsOrder.Substring(2, 1)), dicColWidth(sColumnsOrder.Substring(3, 1)),
                                               dicColWidth(sColumnsOrder.Substring(4, 1)), dicColWidth(sColumnsOrder.Substring(5, 1)), dicColWidth(sColumnsOrder.Substring(6, 1)), dicColWidth(sColumnsOrder.Substring(7, 1)),
                                               dicColWidth(sColumnsOrder.Substring(8, 1)), dicColWidth(sColumnsOrder.Substring(9, 1)), dicColWidth(sColumnsOrder.Substring(10, 1)), dicColWidth(sColumnsOrder.Substring(11, 1)),
                                               dicColWidth(sColumnsOrder.Substring(12, 1)), dicColWidth(sColumnsOrder.Substring(13, 1)), dicColWidth(sColumnsOrder.Substring(14, 1)), dicColWidth(sColumnsOrder.Substring(15, 1)),
                                               dicColWidth(sColumnsOrder.Substring(16, 1)), dicColWidth(sColumnsOrder.Substring(17, 1)), dicColWidth(sColumnsOrder.Substring(18, 1)), dicColWidth(sColumnsOrder.Substring(19, 1)),
                                               dicColWidth(sColumnsOrder.Substring(20, 1)), dicColWidth(sColumnsOrder.Substring(21, 1)),
                                               New GridLength(0), New GridLength(0), New GridLength(0), New GridLength(0)}
            dicColWidth = Nothing

            '列の表示
            For i As Integer = LBound(pb_sMappingNameWel) To UBound(pb_sMappingNameWel)
                With Me.fgWel.Columns
                    .Item(i).Header = pb_sMappingNameWel(i)
                    .Item(i).ColumnName = pb_sBindingNameWel(i)
                    .Item(i).Width = bColumnsWidth(i)
                    ' Every column is set to String first; the checkbox column is switched to
                    ' Boolean after the loop.
                    .Item(i).DataType = GetType(String)

                    ' Every header is at least two characters long, so Substring(0, 2) cannot run
                    ' past the end. "非_" columns are hidden, pinned against dragging and given the
                    ' "#" format.
                    If .Item(i).Header.Substring(0, 2) = "非_" Then
                        .Item(i).Format = "#"
                        .Item(i).Visible = False
                        .Item(i).AllowDragging = False
                    ' Zero-width data columns are hidden but, unlike the "非_" columns, can still
                    ' be dragged.
                    ElseIf .Item(i).Width = New GridLength(0) Then
                        .Item(i).Visible = False
                    End If
                End With
            Next i

            'チェック列の設定
            With Me.fgWel.Columns("チェック")
                ' This finds the column by the ColumnName set in the loop, which is always index 0
                ' whatever the order string says, and replaces the String type with Boolean.
                .DataType = GetType(Boolean)
                .HeaderHorizontalAlignment = HorizontalAlignment.Center
                .HorizontalAlignment = HorizontalAlignment.Center
                .AllowDragging = False      'ドラッグ禁止
                .AllowResizing = False      '幅変更禁止
                ' The checkbox column sits at index 0, so Frozen becomes 1 and that column stays
                ' in place during horizontal scrolling.
                Me.fgWel.Columns.Frozen = .Index + 1        'チェック列を固定
            End With

            '新着列の設定
            With Me.fgWel.Columns("新着")
                ' The three narrow flag columns keep the position chosen by sColumnsOrder but are
                ' centred and cannot be resized.
                .HeaderHorizontalAlignment = HorizontalAlignment.Center
                .HorizontalAlignment = HorizontalAlignment.Center
                .AllowResizing = False       '幅変更禁止
            End With

            '編集列の設定
            With Me.fgWel.Columns("編集")
                .HeaderHorizontalAlignment = HorizontalAlignment.Center
                .HorizontalAlignment = HorizontalAlignment.Center
                .AllowResizing = False       '幅変更禁止
            End With

            '解答列の設定
            With Me.fgWel.Columns("解答")
                .HeaderHorizontalAlignment = HorizontalAlignment.Center
                .HorizontalAlignment = HorizontalAlignment.Center
                .AllowResizing = False       '幅変更禁止
            End With

            '年度
            Me.fgWel.Columns("年度").Format = "#"

            '選択色
            With Me.fgWel
                ' With RowRange, a selection covers whole rows. ShowCurrentPreview is later told
                ' whether more than one item is selected.
                .SelectionMode = C1.WPF.FlexGrid.SelectionMode.RowRange

                .Foreground = New SolidColorBrush(Color.FromArgb(255, 0, 0, 0))                 '文字色 黒
                .Background = New SolidColorBrush(Color.FromArgb(255, 255, 255, 255))           '背景色 白
                .SelectionForeground = New SolidColorBrush(Color.FromArgb(255, 255, 255, 255)) '選択行文字色 白
                ' This dark blue (0,0,192) is the same colour EnableWelGrid gives the active grid,
                ' so fgWel starts out styled as active.
                .SelectionBackground = New SolidColorBrush(Color.FromArgb(255, 0, 0, 192))      '選択行背景色 濃青
                .CursorForeground = New SolidColorBrush(Color.FromArgb(255, 255, 255, 255))     '選択セル文字色 白
                .CursorBackground = New SolidColorBrush(Color.FromArgb(255, 0, 0, 192))         '選択セル背景色 濃青
                ' Setting -1 clears any selection, so no row is highlighted until the user picks
                ' one.
                .SelectedIndex = -1
            End With

        Catch ex As Exception
            ' Errors are shown, not rethrown, so callers keep running after a failed setup. The
            ' message gives the method name, Err.Number and the description.
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when this call actually switches the active grid from another value to 1;
    ''' it returns False when fgWel was already active or when an error is caught. For example, with
    ''' pv_nActiveGrid = 0, the first call sets it to 1 and returns True, and a second call returns
    ''' False.
    ''' </summary>
    Private Function EnableWelGrid() As Boolean
        'Result,新着リストのアクティブ状態を切り替える
        EnableWelGrid = False

        Try

            ' Colours are changed only on a real switch: fgResult's selection turns the lighter
            ' blue (128,128,247) that marks an inactive grid, and fgWel returns to the dark blue.
            If pv_nActiveGrid <> 1 Then
                pv_nActiveGrid = 1      '1:Grid1(新着リスト)
                With Me.fgResult
                    .SelectionForeground = New SolidColorBrush(Color.FromArgb(255, 255, 255, 255))
                    .SelectionBackground = New SolidColorBrush(Color.FromArgb(255, 128, 128, 247))
                    .CursorForeground = New SolidColorBrush(Color.FromArgb(255, 255, 255, 255))
                    .CursorBackground = New SolidColorBrush(Color.FromArgb(255, 128, 128, 247))
                End With
                With Me.fgWel
                    .SelectionForeground = New SolidColorBrush(Color.FromArgb(255, 255, 255, 255))
                    .SelectionBackground = New SolidColorBrush(Color.FromArgb(255, 0, 0, 192))
                    .CursorForeground = New SolidColorBrush(Color.FromArgb(255, 255, 255, 255))
                    .CursorBackground = New SolidColorBrush(Color.FromArgb(255, 0, 0, 192))
                End With

                EnableWelGrid = True
            End If

            ' The preview is refreshed on every call, even when no switch happened. The second
            ' argument is True only when two or more rows are selected in fgWel.
            ShowCurrentPreview(Me.fgWel, (1 < Me.fgWel.SelectedItems.Count))

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Function

    ''' <summary>
    ''' The button showing "1" marks the current size, so each handler clears the other two buttons.
    ''' </summary>
    Private Sub btnTextSizeS_Click(sender As Object, e As RoutedEventArgs) Handles btnTextSizeS.Click
        '解説プレビュー文字サイズ　小
        btnTextSizeS.Content = "1"
        btnTextSizeM.Content = ""
        btnTextSizeL.Content = ""
        Me.rtxtKaniHyouji.FontSize = pv_dTextSizeS
        ' The stored index is 0 for small, 1 for medium and 2 for large, and it is saved to the
        ' settings file straight away.
        LanrimexUserSettings.Instance.textSize = 0
        SaveLanrimexUserSetting()
    End Sub

    Private Sub btnTextSizeM_Click(sender As Object, e As RoutedEventArgs) Handles btnTextSizeM.Click
        '解説プレビュー文字サイズ　中
        btnTextSizeS.Content = ""
        btnTextSizeM.Content = "1"
        btnTextSizeL.Content = ""
        Me.rtxtKaniHyouji.FontSize = pv_dTextSizeM
        ' Medium is stored as index 1.
        LanrimexUserSettings.Instance.textSize = 1
        SaveLanrimexUserSetting()
    End Sub

    Private Sub btnTextSizeL_Click(sender As Object, e As RoutedEventArgs) Handles btnTextSizeL.Click
        '解説プレビュー文字サイズ　大
        btnTextSizeS.Content = ""
        btnTextSizeM.Content = ""
        btnTextSizeL.Content = "1"
        Me.rtxtKaniHyouji.FontSize = pv_dTextSizeL
        ' Large is stored as index 2.
        LanrimexUserSettings.Instance.textSize = 2
        SaveLanrimexUserSetting()
    End Sub

    '-----Splitterを移動してきたときの処理
    Private Sub AreaPrev_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles AreaPrev.SizeChanged
        ' A MinWidth of 0 is treated as the preview being switched off, so any resize snaps the
        ' column back to zero width instead of recording it.
        If AreaPrevWidth.MinWidth = 0 Then
            AreaPrevWidth.Width = New GridLength(0)
        Else
            ' The Integer setting is compared with the Double width, and the value is rewritten
            ' only when they differ. CInt rounds to even, so 312.5 is stored as 312 and 313.5 as
            ' 314.
            If LanrimexUserSettings.Instance.areaPreviewWidth <> AreaPrevWidth.Width.Value Then
                ' The width is only stored in memory here; unlike the text-size handlers, nothing
                ' calls SaveLanrimexUserSetting.
                LanrimexUserSettings.Instance.areaPreviewWidth = CInt(AreaPrevWidth.Width.Value)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The timer is one-shot: it stops and clears itself so the next MouseLeave builds a fresh one,
    ''' then hides the splitter button.
    ''' </summary>
    Private Sub TimerOfAreaPrevSplitter_Tick(sender As Object, e As EventArgs)
        pv_TimerOfAreaPrevSplitter.Stop()
        pv_TimerOfAreaPrevSplitter = Nothing
        btnAreaPrevSplitter.Visibility = Windows.Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' Entering the splitter cancels any pending hide and shows the button at once.
    ''' </summary>
    Private Sub AreaPrevSplitter_MouseEnter(sender As Object, e As Input.MouseEventArgs) Handles AreaPrevSplitter.MouseEnter
        If pv_TimerOfAreaPrevSplitter IsNot Nothing Then
            pv_TimerOfAreaPrevSplitter.Stop()
            pv_TimerOfAreaPrevSplitter = Nothing
        End If
        btnAreaPrevSplitter.Visibility = Windows.Visibility.Visible
    End Sub

    ''' <summary>
    ''' A timer is created only if none is pending, so repeated leave events cannot stack up timers
    ''' or handlers. TimeSpan(5000000) is 5,000,000 ticks of 100 ns, which is 0.5 seconds.
    ''' </summary>
    Private Sub AreaPrevSplitter_MouseLeave(sender As Object, e As Input.MouseEventArgs) Handles AreaPrevSplitter.MouseLeave
        If pv_TimerOfAreaPrevSplitter Is Nothing Then
            pv_TimerOfAreaPrevSplitter = New DispatcherTimer(DispatcherPriority.Normal)
            AddHandler pv_TimerOfAreaPrevSplitter.Tick, AddressOf TimerOfAreaPrevSplitter_Tick
            pv_TimerOfAreaPrevSplitter.Interval = New TimeSpan(5000000)
            pv_TimerOfAreaPrevSplitter.Start()
        End If
    End Sub

    ''' <summary>
    ''' Moving from the splitter onto the button cancels the hide started by the splitter's
    ''' MouseLeave, so the button stays visible while it is pointed at.
    ''' </summary>
    Private Sub btnAreaPrevSplitter_MouseEnter(sender As Object, e As Input.MouseEventArgs) Handles btnAreaPrevSplitter.MouseEnter
        If pv_TimerOfAreaPrevSplitter IsNot Nothing Then
            pv_TimerOfAreaPrevSplitter.Stop()
            pv_TimerOfAreaPrevSplitter = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Leaving the button starts the same half-second hide as leaving the splitter.
    ''' </summary>
    Private Sub btnAreaPrevSplitter_MouseLeave(sender As Object, e As Input.MouseEventArgs) Handles btnAreaPrevSplitter.MouseLeave
        If pv_TimerOfAreaPrevSplitter Is Nothing Then
            pv_TimerOfAreaPrevSplitter = New DispatcherTimer(DispatcherPriority.Normal)
            AddHandler pv_TimerOfAreaPrevSplitter.Tick, AddressOf TimerOfAreaPrevSplitter_Tick
            pv_TimerOfAreaPrevSplitter.Interval = New TimeSpan(5000000)
            pv_TimerOfAreaPrevSplitter.Start()
        End If
    End Sub

    ''' <summary>
    ''' The menu check state is flipped first so that MenuEPreviewArea_PerformClick acts on the new
    ''' state, just as a menu click would.
    ''' </summary>
    Private Sub btnAreaPrevSplitter_Click(sender As Object, e As RoutedEventArgs) Handles btnAreaPrevSplitter.Click
        '解説プレビュー表示切替
        MenuEPreviewArea.IsChecked = Not MenuEPreviewArea.IsChecked
        MenuEPreviewArea_PerformClick()
    End Sub

#Region "成果物を開く"

    ''' <summary>
    ''' Every open button follows the same pattern: take focus, play a sound, then act on the grid
    ''' chosen by pv_nActiveGrid. Any other value of pv_nActiveGrid, or an empty grid, does nothing.
    ''' </summary>
    Private Sub btnDispInfo_Click(sender As Object, e As RoutedEventArgs) Handles btnDispInfo.Click
        'DB情報の表示
        Try
            Me.Focus()
            PlaySoundFile("Type.wav")
            Select Case pv_nActiveGrid
                Case 0          'Grid0(検索結果)
                    If Me.fgResult.Rows.Count > 0 Then OpenFileInfo(Me.fgResult, False)
                Case 1          'Grid1(新着リスト)
                    If Me.fgWel.Rows.Count > 0 Then OpenFileInfo(Me.fgWel, False)
            End Select

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' This differs from btnDispWpApp only in the last OpenWpFile argument, which is True here.
    ''' </summary>
    Private Sub btnDispWpAppAns_Click(sender As Object, e As RoutedEventArgs) Handles btnDispWpAppAns.Click
        'WordSlide解答
        Try
            Me.Focus()
            PlaySoundFile("Type.wav")
            Select Case pv_nActiveGrid
                Case 0          'Grid0(検索結果)
                    If Me.fgResult.Rows.Count > 0 Then OpenWpFile(False, Me.fgResult, False, True)
                Case 1          'Grid1(新着リスト)
                    If Me.fgWel.Rows.Count > 0 Then OpenWpFile(False, Me.fgWel, False, True)
            End Select

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' All OpenWpFile flags are False here except the grid argument.
    ''' </summary>
    Private Sub btnDispWpApp_Click(sender As Object, e As RoutedEventArgs) Handles btnDispWpApp.Click
        'WordSlide
        Try
            Me.Focus()
            PlaySoundFile("Type.wav")
            Select Case pv_nActiveGrid
                Case 0          'Grid0(検索結果)
                    If Me.fgResult.Rows.Count > 0 Then OpenWpFile(False, Me.fgResult, False, False)
                Case 1          'Grid1(新着リスト)
                    If Me.fgWel.Rows.Count > 0 Then OpenWpFile(False, Me.fgWel, False, False)
            End Select

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' This differs from btnDispWpApp only in the first OpenWpFile argument, which is True here.
    ''' </summary>
    Private Sub btnDispWpAppAll_Click(sender As Object, e As RoutedEventArgs) Handles btnDispWpAppAll.Click
        'WordSlideすべて
        Try
            Me.Focus()
            PlaySoundFile("Type.wav")
            Select Case pv_nActiveGrid
                Case 0          'Grid0(検索結果)
                    If Me.fgResult.Rows.Count > 0 Then OpenWpFile(True, Me.fgResult, False, False)
                Case 1          'Grid1(新着リスト)
                    If Me.fgWel.Rows.Count > 0 Then OpenWpFile(True, Me.fgWel, False, False)
            End Select

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Text display goes through OpenTxtFile with the active grid; the False argument matches the
    ''' one passed to OpenFileInfo.
    ''' </summary>
    Private Sub btnDispText_Click(sender As Object, e As RoutedEventArgs) Handles btnDispText.Click
        'テキスト表示
        Try
            Me.Focus()
            PlaySoundFile("Type.wav")
            Select Case pv_nActiveGrid
                Case 0          'Grid0(検索結果)
                    If Me.fgResult.Rows.Count > 0 Then OpenTxtFile(Me.fgResult, False)
                Case 1          'Grid1(新着リスト)
                    If Me.fgWel.Rows.Count > 0 Then OpenTxtFile(Me.fgWel, False)
            End Select

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod.Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
#End Region

End Class
