' Builds a test document from the rows ticked in a caller's grid: Loaded copies them into
' fgMakeTest, the user picks a template and one of four output orders, and btnMakeTest_Click
' drives Word or Ichitaro through late-bound automation. For each row it resolves the question or
' answer file, asks for confirmation unless the option is Auto, copies the text between bookmarks
' of that file and appends it under a heading and an info line. The grid's DataTable feeds path
' lookup, the info line and the optional history records, so Loaded and InitializeGrid must run
' before the button is used.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Imaging

Public Class MakeTestWizWindow
    Inherits Window

    ''' <summary>
    ''' File name of the preview image shown when a template has no preview bitmap of its own; it is
    ''' looked up directly in initTempDir, beside the per-template previews.
    ''' </summary>
    Const PAPERFORMAT_OTHER As String = "カスタム設定.bmp"

    Private pv_bWindowClose As Boolean = False
    Private pv_fgSourceResult As C1.WPF.FlexGrid.C1FlexGrid
    ''' <summary>
    ''' Caller's grid whose rows carry a チェック column; Loaded reads its DataView once and copies only
    ''' the ticked rows, so later changes to that grid do not reach this window.
    ''' </summary>
    Private pv_fgSourceWel As C1.WPF.FlexGrid.C1FlexGrid

    ''' <summary>
    ''' Only stores the caller's grids; nothing is read from them until the Loaded event, after
    ''' InitializeComponent has created the named controls.
    ''' </summary>
    Public Sub New(ByRef fgSourceResult As C1.WPF.FlexGrid.C1FlexGrid, ByRef fgSourceWel As C1.WPF.FlexGrid.C1FlexGrid)

        ' この呼び出しは、デザイナーによって必要です。
        InitializeComponent()
        ' InitializeComponent() 呼び出しの後で初期設定を追加します。
        pv_fgSourceResult = fgSourceResult
        pv_fgSourceWel = fgSourceWel
    End Sub

    ''' <summary>
    ''' Fills the grid with copies of the ticked source rows, then restores the saved choices for
    ''' template, output order and history. Any exception, including one from a source grid without
    ''' the expected columns, is reported in a message box naming this method, and the controls keep
    ''' whatever state was set before the failure.
    ''' </summary>
    Private Sub MakeTestWizWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            Dim dtTest As DataTable = New DataTable()
            Dim dtTestAdd As DataTable
            ' Maps each one-character key of the 22-character key string to a column name:
            ' character 0 gives 新着, character 9 gives 大問, character 21 (L) gives 問題コード.
            ' InitializeGrid builds the same map, so the two must stay in step.
            Dim dictaryColumnsOrder As Dictionary(Of String, String) = New Dictionary(Of String, String)

            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(0, 1), "新着")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(1, 1), "編集")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(2, 1), "解答")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(3, 1), "年度")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(4, 1), "校種")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(5, 1), "県名")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(6, 1), "大学")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(7, 1), "学部学科")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(8, 1), "日程")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(9, 1), "大問")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(10, 1), "分類１")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(11, 1), "分類２")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(12, 1), "分類３")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(13, 1), "分類４")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(14, 1), "分類５")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(15, 1), "分類６")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(16, 1), "分類７")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(17, 1), "分類８")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(18, 1), "難易度")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(19, 1), "解答方式")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(20, 1), "メモ")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(21, 1), "問題コード")

            ' The table's column order is チェック, the 22 mapped columns in key order, then the four
            ' 非_ columns, 27 in all; InitializeGrid styles grid columns by these positions, so
            ' adding or moving a column here means changing its arrays too. Every column, チェック
            ' included, is typed String.
            dtTest.Columns.Add("チェック", GetType(String))

            dtTest.Columns.Add(dictaryColumnsOrder("0123456789ABCDEFGHIJKL".Substring(0, 1)), GetType(String))
            dtTest.Columns.Add(dictaryColumnsOrder("0123456789ABCDEFGHIJKL".Substring(1, 1)), GetType(String))
            dtTest.Columns.Add(dictaryColumnsOrder("0123456789ABCDEFGHIJKL".Substring(2, 1)), GetType(String))
            dtTest.Columns.Add(dictaryColumnsOrder("0123456789ABCDEFGHIJKL".Substring(3, 1)), GetType(String))
            dtTest.Columns.Add(dictaryColumnsOrder("0123456789ABCDEFGHIJKL".Substring(4, 1)), GetType(String))
            dtTest.Columns.Add(dictaryColumnsOrder("0123456789ABCDEFGHIJKL".Substring(5, 1)), GetType(String))
            dtTest.Columns.Add(dictaryColumnsOrder("0123456789ABCDEFGHIJKL".Substring(6, 1)), GetType(String))
            dtTest.Columns.Add(dictaryColumnsOrder("0123456789ABCDEFGHIJKL".Substring(7, 1)), GetType(String))
            dtTest.Columns.Add(dictaryColumnsOrder("0123456789ABCDEFGHIJKL".Substring(8, 1)), GetType(String))
            dtTest.Columns.Add(dictaryColumnsOrder("0123456789ABCDEFGHIJKL".Substring(9, 1)), GetType(String))
            dtTest.Columns.Add(dictaryColumnsOrder("0123456789ABCDEFGHIJKL".Substring(10, 1)), GetType(String))
            dtTest.Columns.Add(dictaryColumnsOrder("0123456789ABCDEFGHIJKL".Substring(11, 1)), GetType(String))
            dtTest.Columns.Add(dictaryColumnsOrder("0123456789ABCDEFGHIJKL".Substring(12, 1)), GetType(String))
            dtTest.Columns.Add(dictaryColumnsOrder("0123456789ABCDEFGHIJKL".Substring(13, 1)), GetType(String))
            dtTest.Columns.Add(dictaryColumnsOrder("0123456789ABCDEFGHIJKL".Substring(14, 1)), GetType(String))
            dtTest.Columns.Add(dictaryColumnsOrder("0123456789ABCDEFGHIJKL".Substring(15, 1)), GetType(String))
            dtTest.Columns.Add(dictaryColumnsOrder("0123456789ABCDEFGHIJKL".Substring(16, 1)), GetType(String))
            dtTest.Columns.Add(dictaryColumnsOrder("0123456789ABCDEFGHIJKL".Substring(17, 1)), GetType(String))
            dtTest.Columns.Add(dictaryColumnsOrder("0123456789ABCDEFGHIJKL".Substring(18, 1)), GetType(String))
            dtTest.Columns.Add(dictaryColumnsOrder("0123456789ABCDEFGHIJKL".Substring(19, 1)), GetType(String))
            dtTest.Columns.Add(dictaryColumnsOrder("0123456789ABCDEFGHIJKL".Substring(20, 1)), GetType(String))
            dtTest.Columns.Add(dictaryColumnsOrder("0123456789ABCDEFGHIJKL".Substring(21, 1)), GetType(String))

            ' 非_CommonNo and 非_検索条件 are read later by GetFilePath, GetTestOutputInfo and
            ' AddHistoryTable; InitializeGrid hides all four 非_ columns because their headers
            ' start with that prefix.
            dtTest.Columns.Add("非_CommonNo", GetType(String))
            dtTest.Columns.Add("非_NyushiInfo", GetType(String))
            dtTest.Columns.Add("非_FileID", GetType(String))
            dtTest.Columns.Add("非_検索条件", GetType(String))

            dictaryColumnsOrder = Nothing
            ' dtTestAddの取得
            dtTestAdd = (CType(pv_fgSourceWel.ItemsSource, DataView)).Table.Select("チェック = True").CopyToDataTable

            ' dtTestAdd holds copies of the source rows whose チェック is True (Select followed by
            ' CopyToDataTable), so edits here never touch the caller's grid. Each copy's チェック is
            ' reset to False and the fields are carried across by name, so the source table must
            ' have every one of these columns or an exception ends the load at that row.
            For i As Integer = 0 To dtTestAdd.Rows.Count - 1
                Dim drRow As DataRow = dtTest.NewRow()

                drRow.Item("チェック") = False
                drRow.Item("新着") = dtTestAdd.Rows(i).Item("新着")
                drRow.Item("編集") = dtTestAdd.Rows(i).Item("編集")
                drRow.Item("解答") = dtTestAdd.Rows(i).Item("解答")
                drRow.Item("年度") = dtTestAdd.Rows(i).Item("年度")
                drRow.Item("校種") = dtTestAdd.Rows(i).Item("校種")
                drRow.Item("県名") = dtTestAdd.Rows(i).Item("県名")
                drRow.Item("大学") = dtTestAdd.Rows(i).Item("大学")
                drRow.Item("学部学科") = dtTestAdd.Rows(i).Item("学部学科")
                drRow.Item("日程") = dtTestAdd.Rows(i).Item("日程")
                drRow.Item("大問") = dtTestAdd.Rows(i).Item("大問")
                drRow.Item("分類１") = dtTestAdd.Rows(i).Item("分類１")
                drRow.Item("分類２") = dtTestAdd.Rows(i).Item("分類２")
                drRow.Item("分類３") = dtTestAdd.Rows(i).Item("分類３")
                drRow.Item("分類４") = dtTestAdd.Rows(i).Item("分類４")
                drRow.Item("分類５") = dtTestAdd.Rows(i).Item("分類５")
                drRow.Item("分類６") = dtTestAdd.Rows(i).Item("分類６")
                drRow.Item("分類７") = dtTestAdd.Rows(i).Item("分類７")
                drRow.Item("分類８") = dtTestAdd.Rows(i).Item("分類８")
                drRow.Item("難易度") = dtTestAdd.Rows(i).Item("難易度")
                drRow.Item("解答方式") = dtTestAdd.Rows(i).Item("解答方式")
                drRow.Item("メモ") = dtTestAdd.Rows(i).Item("メモ")
                drRow.Item("問題コード") = dtTestAdd.Rows(i).Item("問題コード")

                drRow.Item("非_CommonNo") = dtTestAdd.Rows(i).Item("非_CommonNo")
                drRow.Item("非_NyushiInfo") = dtTestAdd.Rows(i).Item("非_NyushiInfo")
                drRow.Item("非_FileID") = dtTestAdd.Rows(i).Item("非_FileID")
                drRow.Item("非_検索条件") = dtTestAdd.Rows(i).Item("非_検索条件")

                dtTest.Rows.Add(drRow)
            Next

            ' InitializeGrid runs after binding because it styles fgMakeTest.Columns by positions
            ' 0 to 26 and by name, matching the columns of dtTest.
            fgMakeTest.ItemsSource = dtTest.AsDataView

            InitializeGrid()

            ' Template file
            SetPaperSizeList(lboxPaperFormat, LanrimexUserSettings.Instance.initDocApp)
            ' SetPaperSizeList fills the list for the configured application; the loop then
            ' selects the item equal to defTemplate. It has no Exit For, so with duplicate names
            ' the last match wins, and with no match nothing is selected and no preview is loaded.
            For index As Integer = 0 To lboxPaperFormat.Items.Count - 1
                If lboxPaperFormat.Items.Item(index) = LanrimexUserSettings.Instance.defTemplate Then
                    lboxPaperFormat.SelectedIndex = index
                End If
            Next

            ' Setting a radio button raises its Checked handler, which draws the sample layout.
            ' Saved value 0 checks rdoKougo (layout 1), 1 checks rdoBetubetu (layout 2), 2 checks
            ' rdoMondaiOnly (layout 3); any other value, including out-of-range ones, falls to
            ' rdoKaitouOnly (layout 4).
            Select Case LanrimexUserSettings.Instance.testMakeOrder
                Case 0
                    rdoKougo.IsChecked = True
                Case 1
                    rdoBetubetu.IsChecked = True
                Case 2
                    rdoMondaiOnly.IsChecked = True
                Case Else
                    rdoKaitouOnly.IsChecked = True
            End Select

            ' The comparison goes through ToUpper, so yes, Yes and YES all tick the box; any other
            ' text leaves it unticked.
            chkHistory.IsChecked = LanrimexUserSettings.Instance.testMakeHistory.ToUpper = "YES"

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub MakeTestWizWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing

    End Sub

    ''' <summary>
    ''' Shows the preview bitmap of the chosen template: the template's file name with its extension
    ''' replaced by .BMP, looked up in initTempDir itself rather than in the per-application
    ''' subfolder that btnMakeTest_Click reads templates from. For a selection of Sample.dotx the
    ''' image is initTempDir\Sample.BMP; if that file is absent, PAPERFORMAT_OTHER is shown instead.
    ''' </summary>
    Private Sub lboxPaperFormat_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles lboxPaperFormat.SelectionChanged
        Try

            Dim selectedPaperFormat As String = lboxPaperFormat.SelectedItem
            Dim selectedBMP As String = IO.Path.Combine(LanrimexCommonSettings.Instance.initTempDir, IO.Path.GetFileNameWithoutExtension(selectedPaperFormat) & ".BMP")

            If IO.File.Exists(selectedBMP) = False Then
                selectedBMP = IO.Path.Combine(LanrimexCommonSettings.Instance.initTempDir, PAPERFORMAT_OTHER)
            End If
            Dim imgBitmap As New BitmapImage
            With imgBitmap
                .BeginInit()
                .CacheOption = BitmapCacheOption.OnLoad         ' Without OnLoad, Image file is locked until application is closed.
                .UriSource = New Uri(selectedBMP)
                .EndInit()
            End With

            imgPaperFormat.Source = imgBitmap

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Each order radio passes its layout number to ViewOutputLayout, which draws into
    ''' rchJunjoSample; the numbers 1 to 4 are one higher than the testMakeOrder values that Loaded
    ''' maps onto these buttons.
    ''' </summary>
    Private Sub rdoKougo_Checked(sender As Object, e As RoutedEventArgs) Handles rdoKougo.Checked
        ViewOutputLayout(1, rchJunjoSample)
    End Sub

    Private Sub rdoBetubetu_Checked(sender As Object, e As RoutedEventArgs) Handles rdoBetubetu.Checked
        ViewOutputLayout(2, rchJunjoSample)
    End Sub

    Private Sub rdoMondaiOnly_Checked(sender As Object, e As RoutedEventArgs) Handles rdoMondaiOnly.Checked
        ViewOutputLayout(3, rchJunjoSample)
    End Sub

    Private Sub rdoKaitouOnly_Checked(sender As Object, e As RoutedEventArgs) Handles rdoKaitouOnly.Checked
        ViewOutputLayout(4, rchJunjoSample)
    End Sub

    ''' <summary>
    ''' Clicking a sample image checks its radio button; the Checked handler then redraws the sample
    ''' only if that button was not already checked.
    ''' </summary>
    Private Sub imgKougo_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles imgKougo.MouseLeftButtonDown
        rdoKougo.IsChecked = True
    End Sub

    Private Sub imgBetubetu_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles imgBetubetu.MouseLeftButtonDown
        rdoBetubetu.IsChecked = True
    End Sub

    Private Sub imgMondaiOnly_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles imgMondaiOnly.MouseLeftButtonDown
        rdoMondaiOnly.IsChecked = True
    End Sub

    Private Sub imgKaitouOnly_MouseLeftButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles imgKaitouOnly.MouseLeftButtonDown
        rdoKaitouOnly.IsChecked = True
    End Sub

    ''' <summary>
    ''' Lays out fgMakeTest's 27 columns by position. sColumnsOrder picks, for each of the 22 data
    ''' positions, which key and so which column name goes there; it must be 22 characters drawn
    ''' from the key string, or a Substring or dictionary lookup throws and the catch shows a
    ''' message with the grid partly styled. This window passes only the default order.
    ''' </summary>
    Private Sub InitializeGrid(Optional sColumnsOrder As String = "0123456789ABCDEFGHIJKL")
        Try

            ''カラムの名前を指定
            Dim dictaryColumnsOrder As Dictionary(Of String, String) = New Dictionary(Of String, String)

            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(0, 1), "新着")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(1, 1), "編集")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(2, 1), "解答")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(3, 1), "年度")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(4, 1), "校種")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(5, 1), "県名")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(6, 1), "大学")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(7, 1), "学部学科")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(8, 1), "日程")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(9, 1), "大問")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(10, 1), "分類１")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(11, 1), "分類２")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(12, 1), "分類３")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(13, 1), "分類４")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(14, 1), "分類５")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(15, 1), "分類６")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(16, 1), "分類７")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(17, 1), "分類８")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(18, 1), "難易度")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(19, 1), "解答方式")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(20, 1), "メモ")
            dictaryColumnsOrder.Add("0123456789ABCDEFGHIJKL".Substring(21, 1), "問題コード")

            ' Header and binding names by position: チェック, the 22 names in sColumnsOrder order,
            ' then the four 非_ names. With order "1023456789ABCDEFGHIJKL" position 1 becomes 編集
            ' and position 2 becomes 新着.
            pb_sBindingNameTest = {"チェック", dictaryColumnsOrder(sColumnsOrder.Substring(0, 1)), dictaryColumnsOrder(sColumnsOrder.Substring(1, 1)), dictaryColumnsOrder(sColumnsOrder.Substring(2, 1)), dictaryColumnsOrder(sColumnsOrder.Substring(3, 1)),
                                   dictaryColumnsOrder(sColumnsOrder.Substring(4, 1)), dictaryColumnsOrder(sColumnsOrder.Substring(5, 1)), dictaryColumnsOrder(sColumnsOrder.Substring(6, 1)), dictaryColumnsOrder(sColumnsOrder.Substring(7, 1)),
                                   dictaryColumnsOrder(sColumnsOrder.Substring(8, 1)), dictaryColumnsOrder(sColumnsOrder.Substring(9, 1)), dictaryColumnsOrder(sColumnsOrder.Substring(10, 1)), dictaryColumnsOrder(sColumnsOrder.Substring(11, 1)),
                                   dictaryColumnsOrder(sColumnsOrder.Substring(12, 1)), dictaryColumnsOrder(sColumnsOrder.Substring(13, 1)), dictaryColumnsOrder(sColumnsOrder.Substring(14, 1)), dictaryColumnsOrder(sColumnsOrder.Substring(15, 1)),
                                   dictaryColumnsOrder(sColumnsOrder.Substring(16, 1)), dictaryColumnsOrder(sColumnsOrder.Substring(17, 1)), dictaryColumnsOrder(sColumnsOrder.Substring(18, 1)), dictaryColumnsOrder(sColumnsOrder.Substring(19, 1)),
                                   dictaryColumnsOrder(sColumnsOrder.Substring(20, 1)), dictaryColumnsOrder(sColumnsOrder.Substring(21, 1)), "非_CommonNo", "非_NyushiInfo", "非_FileID", "非_検索条件"}

            dictaryColumnsOrder = Nothing
            Dim dictaryColumnWidth As Dictionary(Of String, GridLength) = New Dictionary(Of String, GridLength)

            ' Widths in pixels per key; a width is used only when its key lands on one of the
            ' width-taking positions of ColWidth below.
            dictaryColumnWidth.Add("0123456789ABCDEFGHIJKL".Substring(0, 1), New GridLength(35))    ''新着
            dictaryColumnWidth.Add("0123456789ABCDEFGHIJKL".Substring(1, 1), New GridLength(35))    ''編集
            dictaryColumnWidth.Add("0123456789ABCDEFGHIJKL".Substring(2, 1), New GridLength(35))    ''解答
            dictaryColumnWidth.Add("0123456789ABCDEFGHIJKL".Substring(3, 1), New GridLength(40))    ''年度
            dictaryColumnWidth.Add("0123456789ABCDEFGHIJKL".Substring(4, 1), New GridLength(50))    ''校種
            dictaryColumnWidth.Add("0123456789ABCDEFGHIJKL".Substring(5, 1), New GridLength(50))    ''県名
            dictaryColumnWidth.Add("0123456789ABCDEFGHIJKL".Substring(6, 1), New GridLength(100))    ''大学
            dictaryColumnWidth.Add("0123456789ABCDEFGHIJKL".Substring(7, 1), New GridLength(90))    ''学部学科
            dictaryColumnWidth.Add("0123456789ABCDEFGHIJKL".Substring(8, 1), New GridLength(80))    ''日程
            dictaryColumnWidth.Add("0123456789ABCDEFGHIJKL".Substring(9, 1), New GridLength(35))    ''大問
            dictaryColumnWidth.Add("0123456789ABCDEFGHIJKL".Substring(10, 1), New GridLength(100))    ''分類１
            dictaryColumnWidth.Add("0123456789ABCDEFGHIJKL".Substring(11, 1), New GridLength(100))    ''分類２
            dictaryColumnWidth.Add("0123456789ABCDEFGHIJKL".Substring(12, 1), New GridLength(100))    ''分類３
            dictaryColumnWidth.Add("0123456789ABCDEFGHIJKL".Substring(13, 1), New GridLength(100))    ''分類４
            dictaryColumnWidth.Add("0123456789ABCDEFGHIJKL".Substring(14, 1), New GridLength(100))    ''分類５
            dictaryColumnWidth.Add("0123456789ABCDEFGHIJKL".Substring(15, 1), New GridLength(100))    ''分類６
            dictaryColumnWidth.Add("0123456789ABCDEFGHIJKL".Substring(16, 1), New GridLength(100))    ''分類７
            dictaryColumnWidth.Add("0123456789ABCDEFGHIJKL".Substring(17, 1), New GridLength(100))    ''分類８
            dictaryColumnWidth.Add("0123456789ABCDEFGHIJKL".Substring(18, 1), New GridLength(50))    ''難易度
            dictaryColumnWidth.Add("0123456789ABCDEFGHIJKL".Substring(19, 1), New GridLength(140))    ''解答方式
            dictaryColumnWidth.Add("0123456789ABCDEFGHIJKL".Substring(20, 1), New GridLength(100))    ''メモ
            dictaryColumnWidth.Add("0123456789ABCDEFGHIJKL".Substring(21, 1), New GridLength(60))    ''問題コード

            ' Positions 0, 2, 3 and 10 to 26 are fixed at zero width, while 1 and 4 to 9 take the
            ' width of whatever key sColumnsOrder places there. With the default order the visible
            ' columns are 新着 (35), 年度 (40), 校種 and 県名 (50 each), 大学 (100), 学部学科 (90) and 日程 (80).
            ' With order "1023..." position 1 shows 編集 at 35 and 新着 moves into a zero-width,
            ' hidden slot.
            Dim ColWidth() As GridLength = {New GridLength(0),
                                            dictaryColumnWidth(sColumnsOrder.Substring(0, 1)),
                                            New GridLength(0),
                                            New GridLength(0),
                                            dictaryColumnWidth(sColumnsOrder.Substring(3, 1)),
                                            dictaryColumnWidth(sColumnsOrder.Substring(4, 1)),
                                            dictaryColumnWidth(sColumnsOrder.Substring(5, 1)),
                                            dictaryColumnWidth(sColumnsOrder.Substring(6, 1)),
                                            dictaryColumnWidth(sColumnsOrder.Substring(7, 1)),
                                            dictaryColumnWidth(sColumnsOrder.Substring(8, 1)),
                                            New GridLength(0),
                                            New GridLength(0),
                                            New GridLength(0),
                                            New GridLength(0),
                                            New GridLength(0),
                                            New GridLength(0),
                                            New GridLength(0),
                                            New GridLength(0),
                                            New GridLength(0),
                                            New GridLength(0),
                                            New GridLength(0),
                                            New GridLength(0),
                                            New GridLength(0),
                                            New GridLength(0),
                                            New GridLength(0),
                                            New GridLength(0),
                                            New GridLength(0)
                                            }
            dictaryColumnWidth = Nothing

            ' Each grid column takes its header and binding name from the same array and is typed
            ' String. 非_ columns are always hidden and cannot be dragged; any other column given
            ' zero width is hidden too, which with the default order covers チェック, 編集, 解答 and every
            ' column from 大問 on.
            For i As Integer = LBound(pb_sBindingNameTest) To UBound(pb_sBindingNameTest)
                With fgMakeTest.Columns(i)
                    .Header = pb_sBindingNameTest(i)
                    .ColumnName = pb_sBindingNameTest(i)
                    .Width = ColWidth(i)
                    .DataType = GetType(String)
                    If .Header.Substring(0, 2) = "非_" Then
                        .Format = "#"
                        .Visible = False
                        .AllowDragging = False
                    ElseIf .Width.Equals(New GridLength(0)) Then
                        .Visible = False
                    End If
                End With
            Next

            ' チェック is retyped Boolean after the loop so the grid can show it as a check box even
            ' though dtTest stores it as String; these lookups are by name, so the settings follow
            ' the column wherever sColumnsOrder placed it.
            With fgMakeTest.Columns("チェック")
                .DataType = GetType(Boolean)
                .HeaderHorizontalAlignment = HorizontalAlignment.Center
                .HorizontalAlignment = HorizontalAlignment.Center
                .AllowDragging = False
                .AllowResizing = False
            End With

            With fgMakeTest.Columns("新着")
                .HeaderHorizontalAlignment = HorizontalAlignment.Center
                .HorizontalAlignment = HorizontalAlignment.Center
                .AllowResizing = False
            End With

            With fgMakeTest.Columns("編集")
                .HeaderHorizontalAlignment = HorizontalAlignment.Center
                .HorizontalAlignment = HorizontalAlignment.Center
                .AllowResizing = False
            End With

            With fgMakeTest.Columns("解答")
                .HeaderHorizontalAlignment = HorizontalAlignment.Center
                .HorizontalAlignment = HorizontalAlignment.Center
                .AllowResizing = False
            End With

            ' Format "#" shows 年度 as a plain number with no group separators. The colours give
            ' black text on white, with white on dark blue (0,0,192) for both selection and
            ' cursor, and SelectedIndex -1 leaves no row selected at start.
            fgMakeTest.Columns("年度").Format = "#"
            With fgMakeTest
                .SelectionMode = C1.WPF.FlexGrid.SelectionMode.CellRange
                .Foreground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(0, 0, 0))
                .Background = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 255, 255))
                .SelectionForeground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 255, 255))
                .SelectionBackground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(0, 0, 192))
                .CursorForeground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(255, 255, 255))
                .CursorBackground = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(0, 0, 192))
                .SelectedIndex = -1
            End With

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the document. oWordDoc holds the application object of Word or Ichitaro despite its
    ''' name; for Word it is created hidden, filled row by row in the chosen order, then shown.
    ''' Early exits inside the loops restore the button and cursor themselves, and Finally repeats
    ''' that restore, resets the progress bar and shows the completion dialog only when
    ''' bShowDialogOfDocOpened was reached.
    ''' </summary>
    Private Sub btnMakeTest_Click(sender As Object, e As RoutedEventArgs) Handles btnMakeTest.Click

        Dim sDocFilePath As String = ""
        Dim oWordDoc As Object = Nothing
        Dim nCol As Integer = 0
        Dim sDaimonID As String = ""
        Dim nDaimonID As Integer
        Dim bShowDialogOfDocOpened As Boolean = False

        Try
            Me.Focus()
            PlaySoundFile("Type.wav")

            ' sender is the button, used late-bound: its Cursor and IsEnabled are set through
            ' Object, so the handler must only be attached to controls that have those members.
            ' Disabling it blocks a second run while DoEvents lets other input through.
            sender.Cursor = Cursors.Wait
            sender.IsEnabled = False
            Me.Cursor = Cursors.Wait

            ' DoEvents lets the window repaint the wait cursor and the disabled button before the
            ' long automation work starts; the later calls keep the progress bar moving.
            Call DoEvents()

            ' Row count of this window's grid, taken once; every loop below walks rows 0 to
            ' nFgMakeTestMaxRow - 1 and the progress formulas divide by it, so an empty grid runs
            ' no loop and no division.
            Dim nFgMakeTestMaxRow As Integer = fgMakeTest.Rows.Count
            ''Template file
            sDocFilePath = IO.Path.Combine(LanrimexCommonSettings.Instance.initTempDir, LanrimexUserSettings.Instance.initDocApp, lboxPaperFormat.SelectedItem)
            ' The template path is initTempDir\<initDocApp>\<selected item>. Dir returns an empty
            ' string when the file is missing, which stops the build before any application is
            ' started.
            If Dir(sDocFilePath) = "" Then
                sender.Cursor = Nothing
                sender.IsEnabled = True
                Me.Cursor = Nothing
                MessageBox.Show("テンプレートファイルが存在しません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If

            ' For Word, CreateObjectWord's result decides only whether the application is hidden;
            ' Documents.Add then creates a new document from the template, leaving the template
            ' file itself unchanged. From Version 15 on, ReadingLayout is turned off. Ichitaro
            ' opens the template file itself instead.
            If LanrimexUserSettings.Instance.initDocApp.ToLower = "Word".ToLower Then
                If CreateObjectWord(oWordDoc) Then
                    oWordDoc.Visible = False
                End If
                oWordDoc.Documents.Add(sDocFilePath)
                If 15 <= oWordDoc.Version Then
                    oWordDoc.ActiveWindow.View.ReadingLayout = False
                End If
            Else
                Call CreateObjectTaro(oWordDoc)
                oWordDoc.Documents.Open(sDocFilePath)
            End If

            ' The four branches below differ only in order: rdoKougo writes every question and
            ' then every answer, rdoBetubetu writes each row's question followed by its answer,
            ' rdoMondaiOnly writes questions only and the last case answers only. nDaimonID is
            ' filled by GetFilePath through ByRef and then tells the copy routines which bookmark
            ' region to take.
            ProgressBar1.Value = 3

            Call DoEvents()

            ''  問題（１～nFgMakeTestMaxRow）
            ''　解答（gdRow+1～２*nFgMakeTestMaxRow）
            If rdoKougo.IsChecked Then
                ''　行並べ
                ''問題　（１～nFgMakeTestMaxRow）
                For nCol = 0 To nFgMakeTestMaxRow - 1
                    ''問題pdfの場所と名前
                    sDocFilePath = GetFilePath(nCol, nDaimonID, False)
                    ' A missing question file stops the whole build at this row, and rows already
                    ' pasted stay in the open document, which Finally shows.
                    If sDocFilePath = "" Then
                        sender.Cursor = Nothing
                        sender.IsEnabled = True
                        Me.Cursor = Nothing

                        MessageBox.Show("ドキュメントファイルが存在しません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                        Exit Sub
                    End If
                    ' GetFilePath builds a path without checking that the file exists; Dir checks
                    ' it here. A question file must exist, while a missing answer file is
                    ' tolerated below.
                    If Dir(sDocFilePath) = "" Then
                        sender.Cursor = Nothing
                        sender.IsEnabled = True
                        Me.Cursor = Nothing

                        MessageBox.Show("ドキュメントファイルが存在しません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                        Exit Sub
                    End If

                    ' IsConfirm may be answered Cancel, which skips only this row while the loop
                    ' goes on. Mode 0 tells the copy routine to take the question region and write
                    ' the question heading.
                    If LanrimexUserSettings.Instance.initDocApp.ToLower = "Word".ToLower Then
                        If IsConfirm(nFgMakeTestMaxRow, nCol, 0) = True Then CopyAndPaste_Word(sDocFilePath, oWordDoc, 0, nCol, nDaimonID)

                    Else
                        If IsConfirm(nFgMakeTestMaxRow, nCol, 0) = True Then CopyAndPaste_Ichitaro(sDocFilePath, oWordDoc, 0, nCol, nDaimonID)
                    End If

                    ' The question pass fills 0 to 50: with 4 rows the bar reads (1*100)/4/2 =
                    ' 12.5 after row 0 and 50 after row 3. The answer pass adds 50, reaching 62.5
                    ' after its first row.
                    ProgressBar1.Value = ((nCol + 1) * 100) / nFgMakeTestMaxRow / 2

                    Call DoEvents()
                Next

                ''解答　（nFgMakeTestMaxRow + 1 ～ 2 * nFgMakeTestMaxRow）
                For nCol = 0 To nFgMakeTestMaxRow - 1
                    ''問題pdfの場所と名前
                    sDocFilePath = GetFilePath(nCol, nDaimonID, True)

                    ' A missing answer file does not stop the build: boledit becomes False and the
                    ' copy routine writes 収録なし instead of pasting when the year read from the path
                    ' is 2010 or later. sDocID comes from the first 7 characters of the file name,
                    ' so a shorter name throws and the outer Catch closes the document
                    ' application.
                    Dim boledit As Boolean = True
                    Dim sDocID As String = ""
                    If sDocFilePath = "" Then
                        boledit = False
                    Else
                        sDocID = GetDaimonNo2Source(IO.Path.GetFileNameWithoutExtension(sDocFilePath).Substring(0, 7))

                        If Dir(sDocFilePath) = "" Then
                            boledit = False
                        End If
                    End If

                    If LanrimexUserSettings.Instance.initDocApp.ToLower = "Word".ToLower Then
                        If IsConfirm(nFgMakeTestMaxRow, nCol, 1) = True Then CopyAndPaste_Word(sDocFilePath, oWordDoc, 1, nCol, nDaimonID, boledit, sDocID)
                    Else
                        If IsConfirm(nFgMakeTestMaxRow, nCol, 1) = True Then CopyAndPaste_Ichitaro(sDocFilePath, oWordDoc, 1, nCol, nDaimonID, boledit, sDocID)
                    End If

                    ProgressBar1.Value = 50 + ((nCol + 1) * 100) / nFgMakeTestMaxRow / 2

                    Call DoEvents()
                Next

            ElseIf rdoBetubetu.IsChecked Then
                ' Each row writes its question and then its answer before the next row, so
                ' progress moves one step per row: with 4 rows it reads 25, 50, 75 and 100.
                For nCol = 0 To nFgMakeTestMaxRow - 1
                    '　　　問題pdf 1枚
                    '　　　解答pdf 1枚

                    ''問題pdfの場所と名前
                    sDocFilePath = GetFilePath(nCol, nDaimonID, False)
                    If sDocFilePath = "" Then
                        sender.Cursor = Nothing
                        sender.IsEnabled = True
                        Me.Cursor = Nothing
                        MessageBox.Show("ドキュメントファイルが存在しません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                        Exit Sub
                    End If
                    If Dir(sDocFilePath) = "" Then
                        sender.Cursor = Nothing
                        sender.IsEnabled = True
                        Me.Cursor = Nothing
                        MessageBox.Show("ドキュメントファイルが存在しません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                        Exit Sub
                    End If

                    If LanrimexUserSettings.Instance.initDocApp.ToLower = "Word".ToLower Then
                        If IsConfirm(nFgMakeTestMaxRow, nCol, 0) = True Then CopyAndPaste_Word(sDocFilePath, oWordDoc, 0, nCol, nDaimonID)
                    Else
                        If IsConfirm(nFgMakeTestMaxRow, nCol, 0) = True Then CopyAndPaste_Ichitaro(sDocFilePath, oWordDoc, 0, nCol, nDaimonID)
                    End If

                    ''解答pdfの場所と名前
                    sDocFilePath = GetFilePath(nCol, nDaimonID, True)
                    Dim bolEdit As Boolean = True
                    Dim sDocID As String = ""
                    If sDocFilePath = "" Then
                        bolEdit = False
                    Else
                        sDocID = GetDaimonNo2Source(IO.Path.GetFileNameWithoutExtension(sDocFilePath).Substring(0, 7))

                        If Dir(sDocFilePath) = "" Then
                            bolEdit = False
                        End If
                    End If

                    If LanrimexUserSettings.Instance.initDocApp.ToLower = "Word".ToLower Then
                        If IsConfirm(nFgMakeTestMaxRow, nCol, 1) = True Then CopyAndPaste_Word(sDocFilePath, oWordDoc, 1, nCol, nDaimonID, bolEdit, sDocID)
                    Else
                        If IsConfirm(nFgMakeTestMaxRow, nCol, 1) = True Then CopyAndPaste_Ichitaro(sDocFilePath, oWordDoc, 1, nCol, nDaimonID, bolEdit, sDocID)
                    End If

                    ProgressBar1.Value = ((nCol + 1) * 100) / nFgMakeTestMaxRow

                    Call DoEvents()
                Next

            ElseIf rdoMondaiOnly.IsChecked Then
                ' Questions only, with the same stop-on-missing-file rule as the other question
                ' passes.
                For nCol = 0 To nFgMakeTestMaxRow - 1
                    ''問題pdf
                    sDocFilePath = GetFilePath(nCol, nDaimonID, False)
                    If sDocFilePath = "" Then
                        sender.Cursor = Nothing
                        sender.IsEnabled = True
                        Me.Cursor = Nothing
                        MessageBox.Show("ドキュメントファイルが存在しません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                        Exit Sub
                    End If
                    If Dir(sDocFilePath) = "" Then
                        sender.Cursor = Nothing
                        sender.IsEnabled = True
                        Me.Cursor = Nothing
                        MessageBox.Show("ドキュメントファイルが存在しません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                        Exit Sub
                    End If

                    If LanrimexUserSettings.Instance.initDocApp.ToLower = "Word".ToLower Then
                        If IsConfirm(nFgMakeTestMaxRow, nCol, 0) = True Then CopyAndPaste_Word(sDocFilePath, oWordDoc, 0, nCol, nDaimonID)
                    Else
                        If IsConfirm(nFgMakeTestMaxRow, nCol, 0) = True Then CopyAndPaste_Ichitaro(sDocFilePath, oWordDoc, 0, nCol, nDaimonID)
                    End If

                    ProgressBar1.Value = ((nCol + 1) * 100) / nFgMakeTestMaxRow

                    Call DoEvents()
                Next

            Else
                ' Answers only; missing answer files are tolerated as in the answer pass of
                ' rdoKougo.
                For nCol = 0 To nFgMakeTestMaxRow - 1
                    ''解答pdfの場所と名前
                    sDocFilePath = GetFilePath(nCol, nDaimonID, True)
                    Dim bolEdit As Boolean = True
                    Dim sDocID As String = ""
                    If sDocFilePath = "" Then
                        bolEdit = False
                    Else
                        sDocID = GetDaimonNo2Source(IO.Path.GetFileNameWithoutExtension(sDocFilePath).Substring(0, 7))

                        If Dir(sDocFilePath) = "" Then
                            bolEdit = False
                        End If
                    End If
                    If LanrimexUserSettings.Instance.initDocApp.ToLower = "Word".ToLower Then
                        If IsConfirm(nFgMakeTestMaxRow, nCol, 1) = True Then CopyAndPaste_Word(sDocFilePath, oWordDoc, 1, nCol, nDaimonID, bolEdit, sDocID)
                    Else
                        If IsConfirm(nFgMakeTestMaxRow, nCol, 1) = True Then CopyAndPaste_Ichitaro(sDocFilePath, oWordDoc, 1, nCol, nDaimonID, bolEdit, sDocID)
                    End If

                    ProgressBar1.Value = ((nCol + 1) * 100) / nFgMakeTestMaxRow

                    Call DoEvents()
                Next
            End If

            ProgressBar1.Value = 100
            Call DoEvents()

            ' Word is moved to the document start with HomeKey(wdStory), made visible and
            ' released; clearing oWordDoc here keeps Finally from showing it again. Ichitaro jumps
            ' to the start of its document instead.
            If LanrimexUserSettings.Instance.initDocApp.ToLower = "Word".ToLower Then
                oWordDoc.Selection.HomeKey(wdStory)
                oWordDoc.Visible = True
                oWordDoc = Nothing
            Else
                oWordDoc.TaroLibrary.JumpStart()
            End If

            ''History
            If chkHistory.IsChecked Then
                ' History is written only after the document is complete and shown. A non-empty
                ' result is an error code from AddHistoryTable; it is shown with sSqlErrMsg and
                ' the handler exits, leaving bShowDialogOfDocOpened False so the completion dialog
                ' is skipped.
                Dim sSqlErrMsg As String = ""
                Dim sSqlResult As String = AddHistoryTable(sSqlErrMsg)
                If sSqlResult <> "" Then
                    sender.Cursor = Nothing
                    sender.IsEnabled = True
                    Me.Cursor = Nothing
                    MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & sSqlResult & vbCrLf & sSqlErrMsg, "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                    Exit Sub
                End If
            End If

            ' Reached only when every step above succeeded; Finally reads it to decide whether to
            ' show the completion dialog.
            bShowDialogOfDocOpened = True

        Catch ex As Exception
            ' On an exception the application's documents are closed and the application quits,
            ' discarding the partial document; Word's reference is cleared so Finally does not try
            ' to show it. When oWordDoc is Nothing no application had been started, so nothing is
            ' closed.
            If oWordDoc Is Nothing Then
            ElseIf LanrimexUserSettings.Instance.initDocApp.ToLower = "Word".ToLower Then
                oWordDoc.Documents.Close()
                oWordDoc.Application.Quit()
                oWordDoc = Nothing
            Else
                oWordDoc.Documents.Close()
                oWordDoc.Application.Quit()
            End If

            sender.Cursor = Nothing
            sender.IsEnabled = True
            Me.Cursor = Nothing
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            ' Finally runs on every exit, including the Exit Sub paths inside the loops, so the
            ' progress reset and the button and cursor restore happen once more even where they
            ' were done just before the exit.
            ProgressBar1.Value = 0

            Call DoEvents()

            sender.Cursor = Nothing
            sender.IsEnabled = True
            Me.Cursor = Nothing

            ' Word still held here means the build stopped at a missing question file; the Word
            ' started hidden is shown with the rows already pasted.
            If oWordDoc IsNot Nothing AndAlso LanrimexUserSettings.Instance.initDocApp.ToLower = "Word".ToLower Then oWordDoc.Visible = True

            If bShowDialogOfDocOpened Then ShowDialogDocOpened()

        End Try
    End Sub

    ''' <summary>
    ''' Resolves the source file for row nRow and sets nDaimonID through GetFileNo. It first tries
    ''' the row's 非_CommonNo; if GetFileNo accepts it and the built file exists, that path is
    ''' returned. Otherwise it rebuilds the path from 問題コード without checking existence, leaving that
    ''' to the caller. Finally assigns sWordPdfDir as it stands, so an exception yields the last
    ''' path built, or an empty string if none was built.
    ''' </summary>
    Private Function GetFilePath(ByVal nRow As Integer, ByRef nDaimonID As Integer, Optional ByVal bAnsFile As Boolean = False) As String
        Dim sCommonNo As String = "", sFileNo As String, sFileNoSimple As String = ""
        Dim sDataDir As String = "", sCategoryID As String = "", sWordPdfDir As String = "", sErr As String = ""

        Try
            With CType(fgMakeTest.ItemsSource, DataView).Table
                sCommonNo = .Rows(nRow).Item("非_CommonNo").ToString
                If sCommonNo <> "" Then
                    If GetFileNo(sCommonNo, sFileNoSimple, nDaimonID) = "" Then
                        ' The category folder is the first four characters of the number, and the
                        ' data root is taken from dataDir at index year minus 2000, so a 2015 file
                        ' uses dataDir(15).
                        sCategoryID = Strings.Left(sCommonNo, 4)
                        sDataDir = LanrimexCommonSettings.Instance.dataDir(GetYearFromFileName(sFileNoSimple) - 2000)
                        If LanrimexUserSettings.Instance.initDocApp.ToLower = "Word".ToLower Then
                            ' Answer files get an "a" suffix only from 2010 on: for simple number
                            ' N of 2012 the answer path is dataDir(12)\Word\<category>\Na.doc,
                            ' while a 2008 answer resolves to N.doc, the question file itself,
                            ' whose answer region is found by bookmark. The Ichitaro case uses the
                            ' Ichitaro folder and .jtd.
                            sWordPdfDir = IO.Path.Combine(sDataDir, "Word", sCategoryID, sFileNoSimple & IIf(bAnsFile And 2010 <= GetYearFromFileName(sFileNoSimple), "a", "") & ".doc")
                        Else
                            sWordPdfDir = IO.Path.Combine(sDataDir, "Ichitaro", sCategoryID, sFileNoSimple & IIf(bAnsFile And 2010 <= GetYearFromFileName(sFileNoSimple), "a", "") & ".jtd")
                        End If
                        If Dir(sWordPdfDir) <> "" Then
                            Exit Function
                        End If
                    End If
                End If

                sFileNo = .Rows(nRow).Item("問題コード").ToString
                sErr = GetFileNo(sFileNo, sFileNoSimple, nDaimonID)
                ' An error from GetFileNo on 問題コード is shown here and the function ends; the
                ' question passes treat an empty result as a missing file and stop.
                If sErr <> "" Then
                    MessageBox.Show(sErr, "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                    Exit Function
                End If
                sCategoryID = Strings.Left(sFileNo, 4)
                sDataDir = LanrimexCommonSettings.Instance.dataDir(GetYearFromFileName(sFileNoSimple) - 2000)

                If LanrimexUserSettings.Instance.initDocApp.ToLower = "Word".ToLower Then
                    sWordPdfDir = IO.Path.Combine(sDataDir, "Word", sCategoryID, sFileNoSimple & IIf(bAnsFile And 2010 <= GetYearFromFileName(sFileNoSimple), "a", "") & ".doc")
                Else
                    sWordPdfDir = IO.Path.Combine(sDataDir, "Ichitaro", sCategoryID, sFileNoSimple & IIf(bAnsFile And 2010 <= GetYearFromFileName(sFileNoSimple), "a", "") & ".jtd")
                End If

            End With

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            GetFilePath = sWordPdfDir
        End Try

    End Function

    ''' <summary>
    ''' Builds the info line written under each heading. testOutPutInfo is read as six flag
    ''' characters, "1" meaning on: position 0 adds 問題コード in angle brackets, 1 adds 年度, 2 adds 大学,
    ''' 日程 and 学部学科, 3 adds メモ, 4 adds 非_検索条件 and 5 the classifications. For flags "110000", code X
    ''' and year 2015 the result is "&lt;X&gt; 2015 ". A setting shorter than six characters throws
    ''' at the first missing position and returns the text built so far.
    ''' </summary>
    Private Function GetTestOutputInfo(ByVal nRow As Integer) As String
        Dim sTestOutputInfo As String
        Dim Result As String = ""

        Try
            sTestOutputInfo = LanrimexUserSettings.Instance.testOutPutInfo
            If sTestOutputInfo.Substring(0, 1) = "1" Then Result &= "<" & fgMakeTest(nRow, "問題コード").ToString & "> "
            If sTestOutputInfo.Substring(1, 1) = "1" Then Result &= fgMakeTest(nRow, "年度").ToString & " "
            If sTestOutputInfo.Substring(2, 1) = "1" Then Result &= fgMakeTest(nRow, "大学").ToString & " " &
                                                                    fgMakeTest(nRow, "日程").ToString & " " &
                                                                    fgMakeTest(nRow, "学部学科").ToString & " "
            If sTestOutputInfo.Substring(3, 1) = "1" Then
                Result &= "[メモ]"
                ' A blank or whitespace-only メモ is written as なし, so the [メモ] label is always
                ' followed by text.
                If Trim(fgMakeTest(nRow, "メモ").ToString) <> "" Then
                    Result &= fgMakeTest(nRow, "メモ").ToString & " "
                Else
                    Result &= "なし" & " "
                End If
            End If

            If sTestOutputInfo.Substring(4, 1) = "1" Then
                Result &= "[検索条件]"
                Result &= fgMakeTest(nRow, "非_検索条件").ToString & " "
            End If

            ' Non-blank classifications 分類１ to 分類８ are joined with "/", each one after 分類１
            ' prefixed by "/"; so if 分類１ is blank and 分類２ is P, the text after [分類] is "/P".
            If sTestOutputInfo.Substring(5, 1) = "1" Then
                Result &= "[分類]"
                If Not fgMakeTest(nRow, "分類１") Is Nothing Then
                    If Trim(fgMakeTest(nRow, "分類１").ToString) <> "" Then
                        Result &= fgMakeTest(nRow, "分類１").ToString
                    End If
                End If
                If Not fgMakeTest(nRow, "分類２") Is Nothing Then
                    If Trim(fgMakeTest(nRow, "分類２").ToString) <> "" Then
                        Result &= "/" & fgMakeTest(nRow, "分類２").ToString
                    End If
                End If
                If Not fgMakeTest(nRow, "分類３") Is Nothing Then
                    If Trim(fgMakeTest(nRow, "分類３").ToString) <> "" Then
                        Result &= "/" & fgMakeTest(nRow, "分類３").ToString
                    End If
                End If
                If Not fgMakeTest(nRow, "分類４") Is Nothing Then
                    If Trim(fgMakeTest(nRow, "分類４").ToString) <> "" Then
                        Result &= "/" & fgMakeTest(nRow, "分類４").ToString
                    End If
                End If
                If Not fgMakeTest(nRow, "分類５") Is Nothing Then
                    If Trim(fgMakeTest(nRow, "分類５").ToString) <> "" Then
                        Result &= "/" & fgMakeTest(nRow, "分類５").ToString
                    End If
                End If
                If Not fgMakeTest(nRow, "分類６") Is Nothing Then
                    If Trim(fgMakeTest(nRow, "分類６").ToString) <> "" Then
                        Result &= "/" & fgMakeTest(nRow, "分類６").ToString
                    End If
                End If
                If Not fgMakeTest(nRow, "分類７") Is Nothing Then
                    If Trim(fgMakeTest(nRow, "分類７").ToString) <> "" Then
                        Result &= "/" & fgMakeTest(nRow, "分類７").ToString
                    End If
                End If
                If Not fgMakeTest(nRow, "分類８") Is Nothing Then
                    If Trim(fgMakeTest(nRow, "分類８").ToString) <> "" Then
                        Result &= "/" & fgMakeTest(nRow, "分類８").ToString
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            GetTestOutputInfo = Result
        End Try

    End Function

    ''' <summary>
    ''' Returns True at once when testMakeOption is Auto in any letter case; Exit Function still
    ''' passes through Finally, which returns Result. Otherwise it asks, naming the row by
    ''' BOOKMARK_DOC(nRow) for questions (nFlg 0) or BOOKMARK_ANS(nRow) for answers; OK proceeds,
    ''' while Cancel or closing the box returns False so only this row is skipped. An exception also
    ''' yields False.
    ''' </summary>
    Private Function IsConfirm(nRowMax As Integer, nRow As Integer, nFlg As Integer) As Boolean
        Dim sTitle As String = ""
        Dim Result As Boolean = False

        Try
            If LanrimexUserSettings.Instance.testMakeOption.ToLower = "Auto".ToLower Then
                Result = True
                Exit Function
            End If

            If nFlg = 0 Then
                sTitle = BOOKMARK_DOC(nRow)
            Else
                sTitle = BOOKMARK_ANS(nRow)
            End If

            Select Case System.Windows.MessageBox.Show("全" & nRowMax & "問中、" & sTitle & "を処理します", "確認", MessageBoxButton.OKCancel)
                Case MessageBoxResult.OK
                    Result = True
                Case MessageBoxResult.Cancel
                    Result = False
            End Select

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            IsConfirm = Result
        End Try

    End Function

    ''' <summary>
    ''' Appends one block to the output document held by oWordDoc: a heading for entry nCount, the
    ''' info line from GetTestOutputInfo, then the region copied from the source file, or the text
    ''' 収録なし when an answer of 2010 or later is missing. For answers with a non-empty sSourceText a
    ''' 《出典》 line in the 箇条 style follows. The region passes between the two documents through the
    ''' clipboard.
    ''' </summary>
    Private Sub CopyAndPaste_Word(ByVal sDocFilePath As String, ByRef oWordDoc As Object, ByVal nFlg As Integer, ByVal nCount As Integer, ByVal nDaimonID As Integer, Optional ByVal bAnsExist As Boolean = True, Optional ByVal sSourceText As String = "")
        Dim bIsOpen As Boolean = False

        Try
            ' The year read from the source path drives every branch: the bookmark choice in the
            ' jump helpers, the missing-answer placeholder and the extra line break after
            ' questions of 2010 or later.
            Dim nYear As Integer = GetYearFromFileName(sDocFilePath)
            Dim nEnd As Integer = 0
            Dim nStart As Integer = 0

            With oWordDoc
                ''ページはそのまま
                If Not (2010 <= nYear And nFlg = 1 And Not bAnsExist) Then
                    ''出力時に解説があればコピーする
                    .Documents.Open(sDocFilePath)
                    If 15 <= oWordDoc.Version Then
                        oWordDoc.ActiveWindow.View.ReadingLayout = False
                    End If
                    bIsOpen = True

                    ''JumpBookmarkStart ''Sourcefile
                    JumpRegionStart_Word(nFlg, nDaimonID, oWordDoc, nYear)
                    ' After the start jump the selection moves to the bookmark named End, and its
                    ' end position becomes the copy start; the end helper then places the
                    ' selection and its start closes the range, so the copied text runs from
                    ' nStart up to the end point.
                    .Selection.Goto(wdGoToBookmark, , , "End")
                    nStart = .Selection.End
                    ''JumpBookmarkEnd   ''Sourcefile
                    JumpRegionEnd_Word(nFlg, nDaimonID, oWordDoc, nYear)

                    nEnd = .Selection.Start
                    .Selection.SetRange(nStart, nEnd)
                    .Selection.Copy()

                    ' Closing the source window makes the output document active again, and the
                    ' Selection calls below write into it; bIsOpen is cleared after this so the
                    ' Catch closes only a source window.
                    .ActiveWindow.Close() ''Open file close

                End If
                bIsOpen = False

                ''document file 
                ''Cursor Jump Bookmark End of file
                .Selection.EndKey(Unit:=wdStory)

                ' Each piece is inserted with InsertAfter, which leaves the new text selected so
                ' the font settings apply to it alone, and the selection is collapsed before the
                ' next piece.
                .Selection.Collapse(Direction:=wdCollapseStart)
                ''出力時に解説があればコピーする
                If nFlg = 0 Then
                    ' Subject code J selects the BOOKMARK_JDOC or BOOKMARK_JANS heading text; any
                    ' other code uses the BOOKMARK_DOC or BOOKMARK_ANS entry at nCount.
                    If mdlSubject_E.MY_SUBJECT_CODE = "J" Then
                        .Selection.InsertAfter(BOOKMARK_JDOC(nCount))
                    Else
                        .Selection.InsertAfter(BOOKMARK_DOC(nCount))
                    End If
                Else
                    If mdlSubject_E.MY_SUBJECT_CODE = "J" Then
                        .Selection.InsertAfter(BOOKMARK_JANS(nCount))
                    Else
                        .Selection.InsertAfter(BOOKMARK_ANS(nCount))
                    End If
                End If

                .Selection.Font.Name = "ＭＳ ゴシック"
                .Selection.Font.Bold = True
                .Selection.Font.Size = 14

                .Selection.Collapse(Direction:=wdCollapseStart)
                .Selection.InsertAfter(GetTestOutputInfo(nCount))

                .Selection.Font.Name = "ＭＳ ゴシック"
                .Selection.Font.Bold = True
                .Selection.Font.Size = 11

                .Selection.InsertAfter(vbCrLf)

                .Selection.Collapse(Direction:=wdCollapseStart)
                ' The placeholder case is the same one that skipped opening a source file, so
                ' nothing was copied for it; every other case pastes the region copied above.
                If 2010 <= nYear And nFlg = 1 And Not bAnsExist Then
                    .Selection.InsertAfter("　　収録なし" & vbCrLf)

                    .Selection.Font.Name = "ＭＳ 明朝"
                    .Selection.Font.Bold = False
                    .Selection.Font.Size = 10.5

                    .Selection.Collapse(Direction:=wdCollapseStart)
                Else
                    .Selection.Paste()
                    If 2010 <= nYear And nFlg = 0 Then .Selection.InsertAfter(vbCrLf) ''2010年の問題下に改行を入れる
                End If
                ' Font.Reset returns the insertion point to the style's font, so the 出典 line and
                ' the next block do not inherit the 14, 11 or 10.5 point settings.
                .Selection.Font.Reset()

                If nFlg = 1 Then
                    .Selection.TypeParagraph()
                    ' Only answers carry the 《出典》 line, and only when GetDaimonNo2Source produced
                    ' text for them.
                    If "" <> sSourceText Then
                        .Selection.InsertAfter("《出典》" & sSourceText & vbCrLf & vbCrLf)

                        .Selection.Style = "箇条"
                        .Selection.Font.Name = "ＭＳ 明朝"
                        .Selection.Font.Bold = False
                        .Selection.Font.Size = 9
                        .Selection.Collapse(Direction:=wdCollapseStart)
                        .Selection.Font.Reset()

                    End If
                End If

            End With

        Catch ex As Exception
            ' If the failure came while a source file was open, its window is closed so later rows
            ' write into the output document; the error is shown and the caller goes on with the
            ' next row.
            If bIsOpen Then oWordDoc.ActiveWindow.Close()
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Moves the selection to the start bookmark of the wanted region. From 2004 a file has one
    ''' fixed pair, BOOKMARK_2004(0) for questions and BOOKMARK_2004(1) for answers. Earlier files
    ''' are indexed by nDaimonID - 1, so 大問 3 uses BOOKMARK_DOC(2) or BOOKMARK_ANS(2). A failed jump
    ''' is only reported, and the copy then works from wherever the selection stands.
    ''' </summary>
    Private Sub JumpRegionStart_Word(ByVal nFlg As Integer, ByVal nDaimonID As Integer, ByRef oWordDoc As Object, nYear As Integer)
        Try
            ''JumpBookmarkStart ''Sourcefile
            If 2004 <= nYear Then
                If nFlg = 0 Then
                    oWordDoc.Selection.Goto(wdGoToBookmark, , , BOOKMARK_2004(0))
                Else
                    oWordDoc.Selection.Goto(wdGoToBookmark, , , BOOKMARK_2004(1))
                End If
            Else
                If nFlg = 0 Then
                    oWordDoc.Selection.Goto(wdGoToBookmark, , , BOOKMARK_DOC(nDaimonID - 1))

                Else
                    oWordDoc.Selection.Goto(wdGoToBookmark, , , BOOKMARK_ANS(nDaimonID - 1))

                End If
            End If

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Places the selection where the region ends. From 2010 the region runs to the end of the
    ''' document. For 2004 to 2009 a question ends at the answer bookmark BOOKMARK_2004(1) and an
    ''' answer at the end of the document. Before 2004 the region ends at the next bookmark,
    ''' BOOKMARK_DOC(nDaimonID) or BOOKMARK_ANS(nDaimonID), so 大問 3 runs from index 2 to index 3.
    ''' </summary>
    Private Sub JumpRegionEnd_Word(ByVal nFlg As Integer, ByVal nDaimonID As Integer, ByRef oWordDoc As Object, nYear As Integer)
        Try
            If 2010 <= nYear Then
                Call oWordDoc.Selection.EndKey(Unit:=wdStory)
            Else
                If 2004 <= nYear Then
                    If nFlg = 0 Then
                        ''解答をジャンプする
                        oWordDoc.Selection.Goto(wdGoToBookmark, , , BOOKMARK_2004(1))
                    Else
                        oWordDoc.Selection.EndKey(Unit:=wdStory)
                    End If
                Else
                    Try
                        If nFlg = 0 Then
                            ''解答をジャンプする
                            oWordDoc.Selection.Goto(wdGoToBookmark, , , BOOKMARK_DOC(nDaimonID))
                        Else
                            ''解答をジャンプする
                            oWordDoc.Selection.Goto(wdGoToBookmark, , , BOOKMARK_ANS(nDaimonID))
                        End If
                    Catch
                        ' The inner Catch handles a next-bookmark jump that throws, such as for
                        ' the last 大問: a question then ends at BOOKMARK_ANS(0), reached after
                        ' going to the document start, and an answer ends at a Goto named 【解答】 or,
                        ' if that throws too, at the end of the document.
                        If nFlg = 0 Then
                            ''解答をジャンプする
                            oWordDoc.Selection.Goto(What:=wdGoToStartOfDocument)
                            oWordDoc.Selection.Goto(wdGoToBookmark, , , BOOKMARK_ANS(0))
                        Else
                            Try
                                ''jump to the word 【解答】
                                oWordDoc.Selection.Goto(What:=wdGoToStartOfDocument, Name:="【解答】")
                            Catch
                                oWordDoc.Selection.EndKey(Unit:=wdStory)
                            End Try
                        End If
                    End Try
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Ichitaro counterpart of CopyAndPaste_Word, driven through oTaro.TaroLibrary with cursor
    ''' commands instead of ranges: the region is marked, copied with Clip, and the library's Quit
    ''' is called before writing to the output. Fonts are set with Input calls before each Insert,
    ''' so they apply to the text inserted next.
    ''' </summary>
    Private Sub CopyAndPaste_Ichitaro(sDocFilePath As String, ByRef oTaro As Object, nFlg As Integer, ByVal nCount As Integer, ByVal nDaimonID As Integer, Optional ByVal bAnsExist As Boolean = True, Optional ByVal sSourceText As String = "")
        Dim bIsOpen As Boolean = False

        Try
            Dim nYear As Integer = GetYearFromFileName(sDocFilePath)
            Dim oTaroLib As Object = oTaro.TaroLibrary

            bIsOpen = False
            If Not (2010 <= nYear And nFlg = 1 And Not bAnsExist) Then
                ''出力時に解説があればコピーする
                oTaro.Documents.Open(sDocFilePath, , , , , , , 3)
                bIsOpen = True

                ''JumpBookmarkStart ''ソースファイル
                JumpRegionStart_Ichitaro(nFlg, nDaimonID, oTaro, nYear)
                ' NextLine starts the range one line below the start bookmark, and after the end
                ' jump CursorUp with StartOfLine(1) ends it at the start of the line above, so
                ' neither marker line is included.
                oTaroLib.NextLine()
                oTaroLib.RangeMode = 2

                oTaroLib.RangeStart()
                ''JumpBookmarkEnd  ''ソースファイル
                JumpRegionEnd_Ichitaro(nFlg, nDaimonID, oTaro, nYear)
                ''１行上でカーソルを左端へ
                oTaroLib.CursorUp()
                oTaroLib.StartOfLine(1)
                oTaroLib.RangeEnd()

                oTaroLib.Clip()
                ' Errors from Quit are ignored, so a failure there does not abandon writing this
                ' row's block.
                Try
                    oTaroLib.Quit()
                Catch ex As Exception
                End Try
            End If

            ' bIsOpen is cleared before writing so the Catch calls Quit only while a source is
            ' open; JumpEnd then moves to the end of the document being built.
            bIsOpen = False
            oTaroLib.JumpEnd()

            With oTaroLib
                ''Cursor Jump Bookmark End of file
                .InputFont("ＭＳ ゴシック")
                .InputSizePoint(14)
                .InputBold()

                ''出力時に解説があればコピーする
                If nFlg = 0 Then
                    If mdlSubject_E.MY_SUBJECT_CODE = "J" Then
                        .Insert(BOOKMARK_JDOC(nCount), 0)
                    Else
                        .Insert(BOOKMARK_DOC(nCount), 0)
                    End If
                Else
                    If mdlSubject_E.MY_SUBJECT_CODE = "J" Then
                        .Insert(BOOKMARK_JANS(nCount), 0)
                    Else
                        .Insert(BOOKMARK_ANS(nCount), 0)
                    End If
                End If

                .InputFont("ＭＳ ゴシック")
                .InputSizePoint(11)
                .InputBold()
                .Insert(GetTestOutputInfo(nCount), 0)
                .InputCharacter()
                .InsertReturn()

                ''貼り付けの前に、ページの確認をする
                If 2010 <= nYear And nFlg = 1 And Not bAnsExist Then
                    .InputFont("ＭＳ 明朝")
                    .InputSizePoint(10.5)
                    .InputBold(False)
                    .Insert("　　収録なし" & vbCrLf & vbCrLf)
                Else
                    .Paste()
                End If

                If nFlg = 1 And nYear < 2010 Then
                    .InsertReturn() ''２００９までは改行コード「＋」が必要
                End If

                ' For answers with non-empty sSourceText the 《出典》 line is wrapped by
                ' SetParagraphStyle with 1 before the insert and 0 after it, both naming the 箇条
                ' style.
                If nFlg = 1 And "" <> sSourceText Then
                    .SetParagraphStyle(1, "箇条")

                    .InputFont("ＭＳ 明朝")
                    .InputSizePoint(9)
                    .InputBold(False)
                    .Insert("《出典》" & sSourceText & vbCrLf & vbCrLf, 0)

                    .SetParagraphStyle(0, "箇条")
                End If
            End With

            oTaroLib = Nothing

        Catch ex As Exception
            ' Quit is called only while the source was open; Ichitaro's internal-error text gets
            ' its own plain message, and every other error shows the method name, number and
            ' description.
            If bIsOpen Then oTaro.TaroLibrary.Quit()
            If Err.Description = "内部エラーが発生しました。" Then
                MessageBox.Show("一太郎の内部エラーが発生しました。", "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
            Else
                MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Same bookmark choice as JumpRegionStart_Word, made with JumpBookmark: the 2004 pair from
    ''' 2004 on, otherwise index nDaimonID - 1.
    ''' </summary>
    Private Sub JumpRegionStart_Ichitaro(ByVal nFlg As Integer, ByVal nDaimonID As Integer, ByRef oTaro As Object, nYear As Integer)
        Try
            ''JumpBookmarkStart ''Sourcefile
            If 2004 <= nYear Then
                If nFlg = 0 Then
                    oTaro.TaroLibrary.JumpBookmark(BOOKMARK_2004(0)) ''Jump Bookmark
                Else
                    oTaro.TaroLibrary.JumpBookmark(BOOKMARK_2004(1)) ''Jump Bookmark
                End If
            Else
                If nFlg = 0 Then
                    oTaro.TaroLibrary.JumpBookmark(BOOKMARK_DOC(nDaimonID - 1)) ''Jump Bookmark

                Else
                    oTaro.TaroLibrary.JumpBookmark(BOOKMARK_ANS(nDaimonID - 1)) ''Jump Bookmark

                End If
            End If

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Same end rules as JumpRegionEnd_Word. In the pre-2004 fallback a question jumps straight to
    ''' BOOKMARK_ANS(0) without first going to the document start, and an answer tries a bookmark
    ''' named 【解答】 before falling back to the end of the document.
    ''' </summary>
    Private Sub JumpRegionEnd_Ichitaro(ByVal nFlg As Integer, ByVal nDaimonID As Integer, ByRef oTaro As Object, nYear As Integer)
        Try
            If 2010 <= nYear Then
                oTaro.TaroLibrary.JumpEnd() ''end Bookmark
            Else
                If 2004 <= nYear Then
                    If nFlg = 0 Then
                        ''解答をジャンプする
                        oTaro.TaroLibrary.JumpBookmark(BOOKMARK_2004(1)) ''Jump Bookmark
                    Else
                        oTaro.TaroLibrary.JumpEnd() ''end Bookmark

                    End If
                Else
                    Try
                        If nFlg = 0 Then
                            ''解答をジャンプする
                            oTaro.TaroLibrary.JumpBookmark(BOOKMARK_DOC(nDaimonID)) ''Jump Bookmark
                        Else
                            ''解答をジャンプする
                            oTaro.TaroLibrary.JumpBookmark(BOOKMARK_ANS(nDaimonID)) ''Jump Bookmark

                        End If
                    Catch
                        If nFlg = 0 Then
                            ''解答をジャンプする
                            oTaro.TaroLibrary.JumpBookmark(BOOKMARK_ANS(0)) ''Jump Bookmark

                        Else
                            Try
                                ''jump to the word 【解答】
                                oTaro.TaroLibrary.JumpBookmark("【解答】") ''jump Bookmark

                            Catch
                                oTaro.TaroLibrary.JumpEnd() ''end Bookmark

                            End Try
                        End If
                    End Try
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Writes one history record per row of this window's grid and returns an empty string on
    ''' success, or the first error code from GetMaxTestRenban, GetMaxTestID or AddTestLogIndex with
    ''' the detail in sErrMsg. Records already added stay when a later one fails.
    ''' </summary>
    Private Function AddHistoryTable(ByRef sErrMsg As String) As String
        Dim sResult As String = ""
        Try
            Dim dtTestAdd As DataTable
            ' dtTestAddの取得：Shallow copy
            sErrMsg = ""
            ' Because this is the grid's own table, the single spaces written into empty メモ and
            ' 非_検索条件 below also change what the grid holds.
            dtTestAdd = (CType(fgMakeTest.ItemsSource, DataView)).Table
            Dim nowDate As DateTime = Now
            Dim nTestKey As Integer = 0
            Dim nTestID As Integer = 0
            ' One HISTORY instance is reused; every field is overwritten for each row before
            ' AddTestLogIndex is called with it.
            Dim History As New HISTORY
            ' Keys continue from the stored maxima: with a maximum key of 120 and a maximum ID of
            ' 7, the rows get keys 121, 122 and so on, and all share test ID 8, which is also
            ' written as sSetName.
            sResult = GetMaxTestRenban(nTestKey, sErrMsg)

            If "" <> sResult Then
                Exit Function
            Else
                sResult = GetMaxTestID(nTestID, sErrMsg)
                If "" <> sResult Then
                    Exit Function
                Else
                    ''カウントアップ
                    nTestKey += 1
                    nTestID += 1

                    For k As Integer = 0 To dtTestAdd.Rows.Count - 1
                        Dim dr As DataRow = dtTestAdd.Rows(k)

                        With History
                            .nTestKey = nTestKey
                            .nTestID = nTestID
                            .dtDate = nowDate
                            .sFileNo = dr("問題コード").ToString

                            .sNendoCode = dr("年度").ToString
                            .sDaigakumei = dr("大学").ToString
                            .sNitteiHoushiki = dr("日程").ToString
                            .sGakubuGakka = dr("学部学科").ToString
                            ' The problem number is the last character of 問題コード read as
                            ' hexadecimal: a code ending in B gives 11, one ending in 3 gives 3,
                            ' and a non-hex character gives 0.
                            .nMondaiNo = CInt(Val("&H" & Right(CStr(dr("問題コード")), 1)))
                            ' Empty メモ and 非_検索条件 are stored as a single space, so the record
                            ' never holds an empty string for either.
                            If dr("メモ").ToString.Length = 0 Then
                                dr("メモ") = " "
                            End If
                            .sMemo = CStr(dr("メモ") & "")

                            If dr("非_検索条件").ToString.Length = 0 Then
                                dr("非_検索条件") = " "
                            End If
                            .sFindItems = CStr(dr("非_検索条件"))

                            .sDaimonNo = dr("問題コード").ToString
                            .sKousyuName = dr("校種").ToString
                            .sPrefName = dr("県名").ToString

                            .sCommonNo = dr("非_CommonNo").ToString
                            .sSetName = nTestID.ToString
                        End With
                        dr = Nothing
                        ''カウントアップ
                        nTestKey += 1
                        sResult = AddTestLogIndex(History, sErrMsg)
                        If "" <> sResult Then Exit Function
                    Next
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            AddHistoryTable = sResult
        End Try

    End Function

    ''' <summary>
    ''' Shows the notice modally, owned by this window, while showDialogDocOpened is True. If
    ''' IsDontCare is True after it closes, the flag is turned off for this session and saved
    ''' through SetRegValue as False, so later builds skip the notice.
    ''' </summary>
    Private Sub ShowDialogDocOpened()
        If LanrimexUserSettings.Instance.showDialogDocOpened Then
            Dim wdw As New AlertDocOpenedWindow
            wdw.SetModeMakeTest(True)
            wdw.Owner = Me
            wdw.ShowDialog()
            If wdw.IsDontCare Then
                Try
                    LanrimexUserSettings.Instance.showDialogDocOpened = False
                    SetRegValue("ShowDialogDocOpened", LanrimexUserSettings.Instance.showDialogDocOpened.ToString)
                Catch ex As Exception
                    MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies dropped templates into the template folder of the configured application and reloads
    ''' the list. A path that does not exist or an unsupported extension ends the handler at once,
    ''' so files copied earlier in the same drop stay copied but the list is not refreshed.
    ''' Extension checks are case-sensitive, so .DOTX is refused; a template of the other
    ''' application is neither copied nor refused.
    ''' </summary>
    Private Sub lboxPaperFormat_Drop(sender As Object, e As DragEventArgs) Handles lboxPaperFormat.Drop
        Try
            Dim droppedFilePaths() As String = e.Data.GetData(DataFormats.FileDrop)
            If Not droppedFilePaths Is Nothing Then
                For Each droppedFilePath In droppedFilePaths
                    If Not IO.File.Exists(droppedFilePath) Then Exit Sub
                    Dim ext As String = IO.Path.GetExtension(droppedFilePath)
                    If ext = ".dot" Or ext = ".dotx" Then
                        If LanrimexUserSettings.Instance.initDocApp.ToLower = "Word".ToLower Then
                            Try
                                ' AllDialogs shows the system copy progress and overwrite prompts;
                                ' a cancel does nothing and any copy error is ignored, so the loop
                                ' goes on with the next file.
                                My.Computer.FileSystem.CopyFile(droppedFilePath, IO.Path.Combine(LanrimexCommonSettings.Instance.initTempDir, "Word", IO.Path.GetFileName(droppedFilePath)), Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                            Catch ex2 As Exception
                            End Try
                        End If
                    ElseIf ext = ".jtt" Or ext = ".jttc" Then
                        If LanrimexUserSettings.Instance.initDocApp.ToLower = "Ichitaro".ToLower Then
                            Try
                                My.Computer.FileSystem.CopyFile(droppedFilePath, IO.Path.Combine(LanrimexCommonSettings.Instance.initTempDir, "Ichitaro", IO.Path.GetFileName(droppedFilePath)), Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                            Catch ex2 As Exception
                            End Try
                        End If

                    Else
                        Exit Sub
                    End If
                Next
                If LanrimexUserSettings.Instance.initDocApp.ToLower = "Word".ToLower Then
                    SetPaperSizeList(lboxPaperFormat, "Word")
                End If
                If LanrimexUserSettings.Instance.initDocApp.ToLower = "Ichitaro".ToLower Then
                    SetPaperSizeList(lboxPaperFormat, "Ichitaro")
                End If
                ' After reloading, the first item is selected and then the one equal to
                ' defTemplate if present; here the first match wins, and each selection change
                ' redraws the preview.
                With lboxPaperFormat
                    .SelectedIndex = 0
                    If Not IsNothing(LanrimexUserSettings.Instance.defTemplate) Then
                        For index As Integer = 0 To .Items.Count - 1
                            If LanrimexUserSettings.Instance.defTemplate = .Items.Item(index) Then
                                .SelectedIndex = index
                                Exit For
                            End If
                        Next
                    End If
                End With
            End If
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the drag effect: Copy only when every dropped path exists and has an extension for the
    ''' configured application (.dot or .dotx for Word, .jtt or .jttc for Ichitaro), None as soon as
    ''' one fails. Handled is set in every case so the list box's own drag handling does not
    ''' override the effect; data that is not a file drop leaves Effects unchanged.
    ''' </summary>
    Private Sub lboxPaperFormat_PreviewDragOver(sender As Object, e As DragEventArgs) Handles lboxPaperFormat.PreviewDragOver
        Try
            If e.Data.GetDataPresent(DataFormats.FileDrop) Then
                Dim droppedFilePaths() As String = e.Data.GetData(DataFormats.FileDrop)
                For Each droppedFilePath In droppedFilePaths
                    If Not IO.File.Exists(droppedFilePath) Then
                        e.Effects = DragDropEffects.None
                        GoTo Exit_PreviewDragOver
                    End If
                    Dim ext As String = IO.Path.GetExtension(droppedFilePath)
                    If ext = ".dot" Or ext = ".dotx" Then
                        If LanrimexUserSettings.Instance.initDocApp.ToLower <> "Word".ToLower Then
                            e.Effects = DragDropEffects.None
                            GoTo Exit_PreviewDragOver
                        End If
                    ElseIf ext = ".jtt" Or ext = ".jttc" Then
                        If LanrimexUserSettings.Instance.initDocApp.ToLower <> "Ichitaro".ToLower Then
                            e.Effects = DragDropEffects.None
                            GoTo Exit_PreviewDragOver
                        End If
                    Else
                        e.Effects = DragDropEffects.None
                        GoTo Exit_PreviewDragOver
                    End If
                Next
                e.Effects = DragDropEffects.Copy
            End If
Exit_PreviewDragOver:
            e.Handled = True
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
End Class
