' Handles the question-list grid fgResult: its right-click menu commands, its column layout, its
' activation against fgWel, its record-count label and its bulk check toggling. Each menu handler
' plays a sound, skips work when the grid has no rows, and passes fgResult to a shared opener
' helper, with flags that pick the variant. InitializeResultGrid sets the column names, such as
' "チェック" and "年度", that the later by-name lookups depend on. It also stores the header and binding
' layout in mdlCommon. EnableResultGrid uses pv_nActiveGrid as the shared record of which grid is
' active and swaps the highlight colours between fgResult and fgWel.
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports C1.WPF.FlexGrid
Imports C1.WPF.RichTextBox
Imports C1.WPF.RichTextBox.SpellCheck
Imports System.Windows.Markup
Imports C1.WPF


Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' 問題一覧右クリックメニュー(問題)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ContextMenuResult_Mondai_Click(sender As Object, e As RoutedEventArgs) Handles ContextMenuResult_Mondai.Click

        ' Every handler here follows one pattern: play the sound, act only when fgResult has at
        ' least one row, and turn any exception into an error box. GetCurrentMethod inside the
        ' Catch names this handler, and Err.Number and Err.Description are read from the exception
        ' that was caught, so the exception never escapes the event.
        Try
            mdlCommon2.PlaySoundFile("Type.wav")
            If (0 < fgResult.Rows.Count) Then
                ' The 解答 handler below makes this same call with True as the second argument; that
                ' flag is the only difference between the two menu items, and the third argument
                ' stays False in both.
                OpenDocFile(fgResult, False, False)
            End If

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' 問題一覧右クリックメニュー(解答)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ContextMenuResult_Kaitou_Click(sender As Object, e As RoutedEventArgs) Handles ContextMenuResult_Kaitou.Click

        Try
            mdlCommon2.PlaySoundFile("Type.wav")
            If (0 < fgResult.Rows.Count) Then
                OpenDocFile(fgResult, True, False)
            End If

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' 問題一覧右クリックメニュー(PDF)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ContextMenuResult_PDF_Click(sender As Object, e As RoutedEventArgs) Handles ContextMenuResult_PDF.Click

        Try
            mdlCommon2.PlaySoundFile("Type.wav")
            If (0 < fgResult.Rows.Count) Then
                ' The PDF item goes through OpenFile and passes the file kind as the string "PDF",
                ' while the other items call their own dedicated opener.
                OpenFile("PDF", fgResult, False)
            End If

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' 問題一覧右クリックメニュー(TXT)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ContextMenuResult_TXT_Click(sender As Object, e As RoutedEventArgs) Handles ContextMenuResult_TXT.Click

        Try
            mdlCommon2.PlaySoundFile("Type.wav")
            If (0 < fgResult.Rows.Count) Then
                OpenTxtFile(fgResult, False)
            End If

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' 問題一覧右クリックメニュー(WL)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ContextMenuResult_WpApp_Click(sender As Object, e As RoutedEventArgs) Handles ContextMenuResult_WpApp.Click

        Try
            mdlCommon2.PlaySoundFile("Type.wav")
            If (0 < fgResult.Rows.Count) Then
                ' The first argument is False for this single-item WL entry and True in the 一括
                ' handler below; the other two flags stay False in both.
                OpenWpFile(False, fgResult, False, False)
            End If

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' 問題一覧右クリックメニュー(WL＜一括＞)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ContextMenuResult_WpAppAll_Click(sender As Object, e As RoutedEventArgs) Handles ContextMenuResult_WpAppAll.Click

        Try
            mdlCommon2.PlaySoundFile("Type.wav")
            If (0 < fgResult.Rows.Count) Then
                ' This is the same call as the single WL item, with only the first argument
                ' changed to True.
                OpenWpFile(True, fgResult, False, False)
            End If

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' 問題一覧右クリックメニュー(全件チェックON)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ContextMenuResult_AllCheckOn_Click(sender As Object, e As RoutedEventArgs) Handles ContextMenuResult_AllCheckOn.Click

        ' Unlike the open commands, the check toggles play no sound and skip the row-count test;
        ' with no rows, the loop in AllRowsCheckControl simply runs zero times. The third argument
        ' True limits the change to the selected rows, so only highlighted rows are affected
        ' despite the 全件 label.
        Try
            AllRowsCheckControl(fgResult, True, True)

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' 問題一覧右クリックメニュー(全件チェックOFF)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ContextMenuResult_AllCheckOff_Click(sender As Object, e As RoutedEventArgs) Handles ContextMenuResult_AllCheckOff.Click

        Try
            ' This matches the ON handler with bFlg False, so only selected rows that pass
            ' IsDataSetup are cleared.
            AllRowsCheckControl(fgResult, False, True)

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' 文字列から列名に変換
    ''' </summary>
    ''' <param name="sColumnsOrder">文字列</param>
    ''' <remarks></remarks>
    Private Sub InitializeResultGrid(Optional ByVal sColumnsOrder As String = "0123456789ABCDEFGHIJKL")

        ' sColumnsOrder is read one character per display position: position p (0 to 21) shows the
        ' column whose key is the character at p. The string therefore needs at least 22
        ' characters drawn from 0-9 and A-L, and any characters beyond the 22nd are ignored. A
        ' shorter string or an unknown character throws while the arrays are built, before any
        ' grid column is touched, and the call ends in the error box.
        Dim dicMappingName As Dictionary(Of String, String)
        Dim dicBindingName As Dictionary(Of String, String)
        Dim dicHeaderWidth As Dictionary(Of String, System.Windows.GridLength)
        Dim GridLengthHeader() As System.Windows.GridLength

        ' Worked example: with sColumnsOrder "3012456789ABCDEFGHIJKL", 年度 moves to grid position 1
        ' with width 40, and 新着, 編集 and 解答 shift to positions 2 to 4. Whatever the order, the
        ' check column stays at 0 and the four 非_ columns stay at 23 to 26.
        Try
            '問題一覧グリッド列の初期化
            dicMappingName = New Dictionary(Of String, String) From {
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
                {"0123456789ABCDEFGHIJKL".Substring(21, 1), "問題ｺｰﾄﾞ"}
            }

            ' Header texts in display order, 27 entries: the fixed check header, the 22 reordered
            ' headers, then four names prefixed 非_ that the loop below hides. The array is stored
            ' in mdlCommon rather than a local, so the layout outlives this call.
            mdlCommon.pb_sMappingNameResult = New String() {
                "ﾁｪｯｸ",
                dicMappingName(sColumnsOrder.Substring(0, 1)),
                dicMappingName(sColumnsOrder.Substring(1, 1)),
                dicMappingName(sColumnsOrder.Substring(2, 1)),
                dicMappingName(sColumnsOrder.Substring(3, 1)),
                dicMappingName(sColumnsOrder.Substring(4, 1)),
                dicMappingName(sColumnsOrder.Substring(5, 1)),
                dicMappingName(sColumnsOrder.Substring(6, 1)),
                dicMappingName(sColumnsOrder.Substring(7, 1)),
                dicMappingName(sColumnsOrder.Substring(8, 1)),
                dicMappingName(sColumnsOrder.Substring(9, 1)),
                dicMappingName(sColumnsOrder.Substring(10, 1)),
                dicMappingName(sColumnsOrder.Substring(11, 1)),
                dicMappingName(sColumnsOrder.Substring(12, 1)),
                dicMappingName(sColumnsOrder.Substring(13, 1)),
                dicMappingName(sColumnsOrder.Substring(14, 1)),
                dicMappingName(sColumnsOrder.Substring(15, 1)),
                dicMappingName(sColumnsOrder.Substring(16, 1)),
                dicMappingName(sColumnsOrder.Substring(17, 1)),
                dicMappingName(sColumnsOrder.Substring(18, 1)),
                dicMappingName(sColumnsOrder.Substring(19, 1)),
                dicMappingName(sColumnsOrder.Substring(20, 1)),
                dicMappingName(sColumnsOrder.Substring(21, 1)),
                "非_CommonNo",
                "非_NyushiInfo",
                "非_FileID",
                "非_検索条件"
            }
            dicMappingName = Nothing

            ' This map uses the same keys as the header map, but its values become ColumnName.
            ' They differ from the headers only for the check column (チェック vs ﾁｪｯｸ) and the code
            ' column (問題コード vs 問題ｺｰﾄﾞ). By-name lookups such as Columns("チェック") must therefore use
            ' these spellings, not the header ones.
            dicBindingName = New Dictionary(Of String, String) From {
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

            mdlCommon.pb_sBindingNameResult = New String() {
                "チェック",
                dicBindingName(sColumnsOrder.Substring(0, 1)),
                dicBindingName(sColumnsOrder.Substring(1, 1)),
                dicBindingName(sColumnsOrder.Substring(2, 1)),
                dicBindingName(sColumnsOrder.Substring(3, 1)),
                dicBindingName(sColumnsOrder.Substring(4, 1)),
                dicBindingName(sColumnsOrder.Substring(5, 1)),
                dicBindingName(sColumnsOrder.Substring(6, 1)),
                dicBindingName(sColumnsOrder.Substring(7, 1)),
                dicBindingName(sColumnsOrder.Substring(8, 1)),
                dicBindingName(sColumnsOrder.Substring(9, 1)),
                dicBindingName(sColumnsOrder.Substring(10, 1)),
                dicBindingName(sColumnsOrder.Substring(11, 1)),
                dicBindingName(sColumnsOrder.Substring(12, 1)),
                dicBindingName(sColumnsOrder.Substring(13, 1)),
                dicBindingName(sColumnsOrder.Substring(14, 1)),
                dicBindingName(sColumnsOrder.Substring(15, 1)),
                dicBindingName(sColumnsOrder.Substring(16, 1)),
                dicBindingName(sColumnsOrder.Substring(17, 1)),
                dicBindingName(sColumnsOrder.Substring(18, 1)),
                dicBindingName(sColumnsOrder.Substring(19, 1)),
                dicBindingName(sColumnsOrder.Substring(20, 1)),
                dicBindingName(sColumnsOrder.Substring(21, 1)),
                "非_CommonNo",
                "非_NyushiInfo",
                "非_FileID",
                "非_検索条件"
            }
            dicBindingName = Nothing

            ' Widths are given per key, for example 大学 100 and 解答方式 140, so a width follows its
            ' column when the order changes.
            dicHeaderWidth = New Dictionary(Of String, System.Windows.GridLength) From {
                {"0123456789ABCDEFGHIJKL".Substring(0, 1), New System.Windows.GridLength(35)},
                {"0123456789ABCDEFGHIJKL".Substring(1, 1), New System.Windows.GridLength(35)},
                {"0123456789ABCDEFGHIJKL".Substring(2, 1), New System.Windows.GridLength(35)},
                {"0123456789ABCDEFGHIJKL".Substring(3, 1), New System.Windows.GridLength(40)},
                {"0123456789ABCDEFGHIJKL".Substring(4, 1), New System.Windows.GridLength(50)},
                {"0123456789ABCDEFGHIJKL".Substring(5, 1), New System.Windows.GridLength(50)},
                {"0123456789ABCDEFGHIJKL".Substring(6, 1), New System.Windows.GridLength(100)},
                {"0123456789ABCDEFGHIJKL".Substring(7, 1), New System.Windows.GridLength(90)},
                {"0123456789ABCDEFGHIJKL".Substring(8, 1), New System.Windows.GridLength(80)},
                {"0123456789ABCDEFGHIJKL".Substring(9, 1), New System.Windows.GridLength(35)},
                {"0123456789ABCDEFGHIJKL".Substring(10, 1), New System.Windows.GridLength(100)},
                {"0123456789ABCDEFGHIJKL".Substring(11, 1), New System.Windows.GridLength(100)},
                {"0123456789ABCDEFGHIJKL".Substring(12, 1), New System.Windows.GridLength(100)},
                {"0123456789ABCDEFGHIJKL".Substring(13, 1), New System.Windows.GridLength(100)},
                {"0123456789ABCDEFGHIJKL".Substring(14, 1), New System.Windows.GridLength(100)},
                {"0123456789ABCDEFGHIJKL".Substring(15, 1), New System.Windows.GridLength(100)},
                {"0123456789ABCDEFGHIJKL".Substring(16, 1), New System.Windows.GridLength(100)},
                {"0123456789ABCDEFGHIJKL".Substring(17, 1), New System.Windows.GridLength(100)},
                {"0123456789ABCDEFGHIJKL".Substring(18, 1), New System.Windows.GridLength(50)},
                {"0123456789ABCDEFGHIJKL".Substring(19, 1), New System.Windows.GridLength(140)},
                {"0123456789ABCDEFGHIJKL".Substring(20, 1), New System.Windows.GridLength(100)},
                {"0123456789ABCDEFGHIJKL".Substring(21, 1), New System.Windows.GridLength(60)}
            }

            ' This width array is aligned with the two name arrays: 35 for the check column, then
            ' the reordered widths, then 0 for the four hidden columns. Index i of all three
            ' arrays therefore describes grid column i.
            GridLengthHeader = New System.Windows.GridLength() {
                New System.Windows.GridLength(35),
                dicHeaderWidth(sColumnsOrder.Substring(0, 1)),
                dicHeaderWidth(sColumnsOrder.Substring(1, 1)),
                dicHeaderWidth(sColumnsOrder.Substring(2, 1)),
                dicHeaderWidth(sColumnsOrder.Substring(3, 1)),
                dicHeaderWidth(sColumnsOrder.Substring(4, 1)),
                dicHeaderWidth(sColumnsOrder.Substring(5, 1)),
                dicHeaderWidth(sColumnsOrder.Substring(6, 1)),
                dicHeaderWidth(sColumnsOrder.Substring(7, 1)),
                dicHeaderWidth(sColumnsOrder.Substring(8, 1)),
                dicHeaderWidth(sColumnsOrder.Substring(9, 1)),
                dicHeaderWidth(sColumnsOrder.Substring(10, 1)),
                dicHeaderWidth(sColumnsOrder.Substring(11, 1)),
                dicHeaderWidth(sColumnsOrder.Substring(12, 1)),
                dicHeaderWidth(sColumnsOrder.Substring(13, 1)),
                dicHeaderWidth(sColumnsOrder.Substring(14, 1)),
                dicHeaderWidth(sColumnsOrder.Substring(15, 1)),
                dicHeaderWidth(sColumnsOrder.Substring(16, 1)),
                dicHeaderWidth(sColumnsOrder.Substring(17, 1)),
                dicHeaderWidth(sColumnsOrder.Substring(18, 1)),
                dicHeaderWidth(sColumnsOrder.Substring(19, 1)),
                dicHeaderWidth(sColumnsOrder.Substring(20, 1)),
                dicHeaderWidth(sColumnsOrder.Substring(21, 1)),
                New System.Windows.GridLength(0),
                New System.Windows.GridLength(0),
                New System.Windows.GridLength(0),
                New System.Windows.GridLength(0)
            }
            dicHeaderWidth = Nothing

            ' The loop writes into columns that already exist: Columns.Item(i) is indexed from 0
            ' to 26, so fgResult must hold at least 27 columns before this runs, and any extra
            ' columns are left untouched. Every column is typed as String here; the check column
            ' is retyped below.
            For i As Integer = LBound(mdlCommon.pb_sMappingNameResult) To UBound(mdlCommon.pb_sMappingNameResult)
                With fgResult.Columns
                    .Item(i).Header = mdlCommon.pb_sMappingNameResult(i)
                    .Item(i).ColumnName = mdlCommon.pb_sBindingNameResult(i)
                    .Item(i).Width = GridLengthHeader(i)
                    .Item(i).DataType = GetType(String)

                    ' The hidden test reads the header, not the ColumnName, and takes its first
                    ' two characters, so every header must be at least two characters long. Only
                    ' the last four entries carry the 非_ prefix, since no value in the header map
                    ' starts with it.
                    If (.Item(i).Header.Substring(0, 2) = "非_") Then
                        .Item(i).Format = "#"
                        .Item(i).Visible = False
                        .Item(i).AllowDragging = False
                    End If
                End With
            Next

            ' Frozen counts columns from the left, so Index 0 + 1 = 1 keeps only the check column
            ' fixed while the rest scroll horizontally. Dragging and resizing are locked so the
            ' column cannot leave that slot.
            With fgResult.Columns("チェック")
                .DataType = GetType(Boolean)
                .HeaderHorizontalAlignment = HorizontalAlignment.Center
                .HorizontalAlignment = HorizontalAlignment.Center
                .AllowDragging = False
                .AllowResizing = False
                fgResult.Columns.Frozen = .Index + 1
            End With

            ' 新着, 編集 and 解答 get centred cells and a fixed width wherever sColumnsOrder placed
            ' them, because these lookups go by name rather than by position.
            With fgResult.Columns("新着")
                .HeaderHorizontalAlignment = HorizontalAlignment.Center
                .HorizontalAlignment = HorizontalAlignment.Center
                .AllowResizing = False
            End With

            With fgResult.Columns("編集")
                .HeaderHorizontalAlignment = HorizontalAlignment.Center
                .HorizontalAlignment = HorizontalAlignment.Center
                .AllowResizing = False
            End With

            With fgResult.Columns("解答")
                .HeaderHorizontalAlignment = HorizontalAlignment.Center
                .HorizontalAlignment = HorizontalAlignment.Center
                .AllowResizing = False
            End With

            ' 年度 keeps the String data type set in the loop; only its display format changes here.
            fgResult.Columns("年度").Format = "#"

            ' These selection colours are the same ones EnableResultGrid reapplies when fgResult
            ' becomes active. SelectedIndex -1 leaves no row selected after setup.
            With fgResult
                .SelectionMode = C1.WPF.FlexGrid.SelectionMode.RowRange
                .Foreground = New SolidColorBrush(Color.FromRgb(0, 0, 0))
                .Background = New SolidColorBrush(Color.FromRgb(255, 255, 255))
                .SelectionForeground = New SolidColorBrush(Color.FromRgb(255, 255, 255))
                .SelectionBackground = New SolidColorBrush(Color.FromRgb(0, 0, 192))
                .CursorForeground = New SolidColorBrush(Color.FromRgb(255, 255, 255))
                .CursorBackground = New SolidColorBrush(Color.FromRgb(0, 0, 192))
                .SelectedIndex = -1
            End With

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' 問題一覧グリッドを有効化
    ''' </summary>
    ''' <remarks></remarks>
    Private Function EnableResultGrid() As Boolean

        ' Returns True only when this call actually switched from another grid. When fgResult was
        ' already active (pv_nActiveGrid = 0), the colours are left alone and the result stays
        ' False. The preview call after the If runs in both cases, with its second argument True
        ' only when more than one row is selected.
        EnableResultGrid = False

        Try
            If (pv_nActiveGrid <> 0) Then

                ' Zero marks fgResult as the active grid; any other value means another grid was
                ' recorded as active.
                pv_nActiveGrid = 0

                With fgResult
                    ' The brushes are set inside a DeferRefresh block on the grid's collection
                    ' view, which holds off view refreshes until the Using block ends.
                    Using .CollectionView.DeferRefresh()
                        .SelectionForeground = New SolidColorBrush(Color.FromRgb(255, 255, 255))
                        .SelectionBackground = New SolidColorBrush(Color.FromRgb(0, 0, 192))
                        .CursorForeground = New SolidColorBrush(Color.FromRgb(255, 255, 255))
                        .CursorBackground = New SolidColorBrush(Color.FromRgb(0, 0, 192))
                    End Using
                End With

                ' fgWel gets the lighter selection blue (128,128,247) while fgResult gets the
                ' darker (0,0,192), so the darker highlight sits on the grid just activated.
                With fgWel
                    Using .CollectionView.DeferRefresh()
                        .SelectionForeground = New SolidColorBrush(Color.FromRgb(255, 255, 255))
                        .SelectionBackground = New SolidColorBrush(Color.FromRgb(128, 128, 247))
                        .CursorForeground = New SolidColorBrush(Color.FromRgb(255, 255, 255))
                        .CursorBackground = New SolidColorBrush(Color.FromRgb(128, 128, 247))
                    End Using
                End With

                EnableResultGrid = True
            End If

            'ショートカットキー利用対応でプレビュー表示関数の第2引数追加
            ShowCurrentPreview(fgResult, (1 < fgResult.SelectedItems.Count))

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Function

    ''' <summary>
    ''' 問題一覧のレコード件数表示
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ShowRecCount()

        Try
            ' Shows the total as "/ N"; for example, 120 rows gives "/ 120". Any exception while
            ' reading the count falls back to "/ 0" instead of showing an error box.
            lblMaxRecCount.Content = "/ " & fgResult.Rows.Count.ToString()
        Catch ex As Exception
            lblMaxRecCount.Content = "/ 0"
        End Try
    End Sub
    ''' <summary> 全行のチェック有無切り替え </summary>
    ''' <param name="fg">対象グリッド</param>
    ''' <param name="bFlg">チェック値</param>
    ''' <param name="bOnlySelectedRows">選択行のみ</param>
    ''' <remarks></remarks>
    Private Sub AllRowsCheckControl(ByVal fg As C1FlexGrid, ByVal bFlg As Boolean, Optional bOnlySelectedRows As Boolean = False)
        Try
            ' The window takes focus and shows the wait cursor for the length of the loop. Finally
            ' restores the default cursor on both the normal and error paths, and the Catch clears
            ' it first so the error box does not open under a wait cursor.
            Me.Focus()
            Me.Cursor = Cursors.Wait
            mdlCommon.DoEvents()
            With fg
                Using .CollectionView.DeferRefresh()
                    ' IIf evaluates both branches but returns the selected-row collection when
                    ' bOnlySelectedRows is True, otherwise every row. Each item is cast to
                    ' BoundRow, so the rows must be bound rows. The pass runs inside DeferRefresh,
                    ' which holds off view refreshes until every row has been set.
                    For Each Row As BoundRow In CType(IIf(bOnlySelectedRows, .Rows.Selected, .Rows), System.Collections.IEnumerable)
                        With Row
                            'WLコード(圧)が諸元未対応年度の場合、チェックが入らないようにする
                            If IsDataSetup(.Item("年度")) = True Then
                                ' Rows whose 年度 fails IsDataSetup keep their current check value.
                                ' For example, turning all checks OFF leaves such a row checked if
                                ' it already was.
                                .Item("チェック") = bFlg
                            End If
                        End With
                    Next
                End Using
            End With
        Catch ex As Exception
            Me.Cursor = Nothing
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

End Class
