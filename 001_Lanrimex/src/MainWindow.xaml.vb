Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading
Imports C1.WPF.FlexGrid
Imports System.Security.Cryptography

Partial Public Class MainWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' STR_TREENOT and STR_TREENOTEND form one pair. Each label ending in " [" pairs with a closing
    ''' "]" constant. Editing one side alone leaves unbalanced brackets in any text built from them.
    ''' With these values, STR_TREEFREEMONDAI &amp; "x" &amp; STR_TREEFREEEND reads "問題文 [x]".
    ''' </summary>
    Private Const STR_TREEPAUSE As String = ">"
    Private Const STR_TREENOT As String = "NOT("
    Private Const STR_TREENOTEND As String = ")"
    Private Const STR_TREEORSEP As String = " + "
    Private Const STR_TREEFREEDAIGAKU As String = "大学・学部 ["
    Private Const STR_TREEFREEMONDAI As String = "問題文 ["
    Private Const STR_TREEFREEMEMO As String = "メモ・備考・出典情報 ["
    Private Const STR_TREEFREEBUNRUI As String = "検索分類名 ["
    Private Const STR_TREEFREEEND As String = "]"
    ''' <summary>
    ''' This label's close is STR_TREESAKUINEND, not STR_TREEFREEEND. Both hold "]" now, but each
    ''' can be changed without the other.
    ''' </summary>
    Private Const STR_TREESAKUIN As String = "索引 ["
    Private Const STR_TREESAKUINEND As String = "]"
    Private Const STR_ALLRECORDS As String = "全レコード"
    Private Const STR_ALLRECORDSJK As String = ""

    Private Const APPEND_ITEMWIDTH As Integer = 5
    Private Const TMPL_PREVWP As String = "B5縦-無地."

    Private Const URL_INFO As String = "https://www.publisher.example/user/lanrimex2019/info.php"

    ''' <summary>
    ''' These equal the field names fgResult and tvHistory declared below. The compiler does not tie
    ''' a string to a field, so renaming either control leaves its string stale without any error.
    ''' </summary>
    Private Const STR_DDRESULT As String = "fgResult"
    Private Const STR_DDHISTORY As String = "tvHistory"

    Private Const ITEM_ACTIVENODE As String = "nodeItem"

    ''' <summary>
    ''' Each constant name gives the area's current state, and each text gives the action a click
    ''' would take. While the search area is shown, its tip offers to close it; while hidden, to
    ''' open it. The preview, simple-display size and lock pairs follow the same inversion, so
    ''' swapping a pair's texts makes both tips describe the wrong action.
    ''' </summary>
    Private Const TIPS_SRCHSHOW As String = "検索エリアを閉じます"
    Private Const TIPS_SRCHHIDE As String = "検索エリアを開きます"
    Private Const TIPS_PREVSHOW As String = "プレビューエリアを閉じます"
    Private Const TIPS_PREVHIDE As String = "プレビューエリアを開きます"
    Private Const TIPS_KANIMAX As String = "問題簡易表示を戻します"
    Private Const TIPS_KANIMIN As String = "問題簡易表示を広げます"
    Private Const TIPS_BTNLOCK As String = "書き込み可能にします"
    Private Const TIPS_BTNUNLOCK As String = "書き込み不可にします"

    ''' <summary>
    ''' Same text as the name at index 14 of HEADER_HISTORY. Change both together so they stay
    ''' equal.
    ''' </summary>
    Private Const ITEM_EXPORT_S1 As String = "共通問題情報"

    ''' <summary>
    ''' Splitting this on commas gives 16 names, from ﾃｽﾄｷｰ at index 0 to 問題作成時名称 at index 15, so no
    ''' name may contain a comma. Several names use half-width katakana. Retyping them in full width
    ''' gives different strings that no longer compare equal.
    ''' </summary>
    Private Const HEADER_HISTORY As String = "ﾃｽﾄｷｰ,ﾃｽﾄID,作成日時,FileNo,年度,大学,日程・方式,学部・学科,問,検索条件,メモ,DaimonNo,校種,県,共通問題情報,問題作成時名称"

    ''' <summary>
    ''' Declared without bounds, this array is Nothing until it is assigned or ReDim'd. Length or
    ''' UBound on it before then throws a NullReferenceException.
    ''' </summary>
    Private pv_sSTColumn() As String

    Private pv_sNowJK As String

    Private pv_fgBeforePreviewGrid As C1FlexGrid
    Private pv_sHensyuExist As String
    Private pv_sKaitouExist As String
    ''' <summary>
    ''' System.Windows.Point, measured in device-independent units of 1/96 inch rather than screen
    ''' pixels.
    ''' </summary>
    Private pv_pointDropDownInitial As Point
    Private pv_objDragDropData As Object

    ''' <summary>
    ''' Both start at 0, which is also a valid grid row and column index. Before any press, the
    ''' unset values cannot be told apart from a press on the first cell.
    ''' </summary>
    Private pv_nMouseDownRow As Integer
    Private pv_nMouseDownCol As Integer

    ''' <summary>
    ''' A DispatcherTimer raises Tick on the dispatcher of the thread that created it, so its
    ''' handler can touch controls directly. A tick is delayed while that thread is busy, so the
    ''' interval is a minimum, not an exact period.
    ''' </summary>
    Private pv_TimerOfAreaHistorySplitter As DispatcherTimer

    ''' <summary>
    ''' Same dispatcher rules as pv_TimerOfAreaHistorySplitter. A tick waits while the UI thread is
    ''' busy.
    ''' </summary>
    Private pv_TimerOfAreaPrevSplitter As DispatcherTimer

    Private Const MAX_JK_FREEWORD As Integer = 5 '簡易検索(自由)

    ''' <summary>
    ''' Regex character class that matches one character outside the word set. The word set is ASCII
    ''' digits and letters, their full-width forms, and the ASCII and full-width underscore. Kana,
    ''' kanji, spaces and punctuation all match. In "数学ａｂ_1x" only the two kanji match, and "ａｂ_1x"
    ''' has no match. The full-width ranges work because those code points are contiguous, as the
    ''' ASCII ones are.
    ''' </summary>
    Private Const TOKEN_CHAR As String = "[^0-9A-Za-z０-９Ａ-Ｚａ-ｚ_＿]"

    ''' <summary>
    ''' These bunrui arrays and the tiiki, daigaku50 and sakuin arrays below are all declared
    ''' without bounds. Each is Nothing until assigned.
    ''' </summary>
    Private nJKNewBunruiListLevel() As Integer

    Private nJKNewBunruiListCode() As Integer
    Private nJKNewBunruiListName() As String

    Private sJKTiikiListUnivCode() As String
    Private sJKTiikiListPref As String
    Private sJKDaigaku50ListUnivCode() As String
    Private sJKDaigaku50ListMoji As String

    Private Const SAKUIN_TOP_BOLD As Integer = 3

    Private sJKSakuinListSearchName1() As String
    Private sJKSakuinListSearchName2() As String
    Private sJKSakuinListSearchName3() As String

    Friend WithEvents modeKihon As System.Windows.Controls.TabItem
    ''' <summary>
    ''' One fixed check box per year, from 2019 down to 2000. Covering another year needs another
    ''' field, not a new item in a list.
    ''' </summary>
    Friend WithEvents chkJKNendo2019 As System.Windows.Controls.CheckBox
    Friend WithEvents chkJKNendo2018 As System.Windows.Controls.CheckBox
    Friend WithEvents chkJKNendo2017 As System.Windows.Controls.CheckBox
    Friend WithEvents chkJKNendo2016 As System.Windows.Controls.CheckBox
    Friend WithEvents chkJKNendo2015 As System.Windows.Controls.CheckBox
    Friend WithEvents chkJKNendo2014 As System.Windows.Controls.CheckBox
    Friend WithEvents chkJKNendo2013 As System.Windows.Controls.CheckBox
    Friend WithEvents chkJKNendo2012 As System.Windows.Controls.CheckBox
    Friend WithEvents chkJKNendo2011 As System.Windows.Controls.CheckBox
    Friend WithEvents chkJKNendo2010 As System.Windows.Controls.CheckBox
    Friend WithEvents chkJKNendo2009 As System.Windows.Controls.CheckBox
    Friend WithEvents chkJKNendo2008 As System.Windows.Controls.CheckBox
    Friend WithEvents chkJKNendo2007 As System.Windows.Controls.CheckBox
    Friend WithEvents chkJKNendo2006 As System.Windows.Controls.CheckBox
    Friend WithEvents chkJKNendo2005 As System.Windows.Controls.CheckBox
    Friend WithEvents chkJKNendo2004 As System.Windows.Controls.CheckBox
    Friend WithEvents chkJKNendo2003 As System.Windows.Controls.CheckBox
    Friend WithEvents chkJKNendo2002 As System.Windows.Controls.CheckBox
    Friend WithEvents chkJKNendo2001 As System.Windows.Controls.CheckBox
    Friend WithEvents chkJKNendo2000 As System.Windows.Controls.CheckBox
    Friend WithEvents btnJKNendoAllOff As System.Windows.Controls.Button
    Friend WithEvents btnJKNendoExec As System.Windows.Controls.Button
    Friend WithEvents chkJKKousyuSiritu As System.Windows.Controls.CheckBox
    Friend WithEvents chkJKKousyuCenter As System.Windows.Controls.CheckBox
    Friend WithEvents chkJKKousyuKokuritu As System.Windows.Controls.CheckBox
    Friend WithEvents chkJKKousyuKouritu As System.Windows.Controls.CheckBox
    Friend WithEvents btnJKKousyuAllOff As System.Windows.Controls.Button
    Friend WithEvents btnJKKousyuExec As System.Windows.Controls.Button
    Friend WithEvents btnJKHensyuAri As System.Windows.Controls.Button
    Friend WithEvents btnJKHensyuNasi As System.Windows.Controls.Button
    Friend WithEvents btnJKKaitouAri As System.Windows.Controls.Button
    Friend WithEvents btnJKKaitouNasi As System.Windows.Controls.Button
    Friend WithEvents btnJKMemoAri As System.Windows.Controls.Button
    Friend WithEvents btnJKMemoNasi As System.Windows.Controls.Button
    Friend WithEvents modeOldKatei As System.Windows.Controls.TabItem
    Friend WithEvents rowSelectKamoku As System.Windows.Controls.RowDefinition
    Friend WithEvents gboxSelectKamoku As System.Windows.Controls.GroupBox
    Friend WithEvents grdSelectKamoku As System.Windows.Controls.Grid
    ''' <summary>
    ''' These seven and rdoJKKamoku1 to rdoJKKamoku7 further down are separate controls. Checking
    ''' one does not check its counterpart in the other set.
    ''' </summary>
    Friend WithEvents rdoKamoku_1 As System.Windows.Controls.RadioButton
    Friend WithEvents rdoKamoku_2 As System.Windows.Controls.RadioButton
    Friend WithEvents rdoKamoku_3 As System.Windows.Controls.RadioButton
    Friend WithEvents rdoKamoku_4 As System.Windows.Controls.RadioButton
    Friend WithEvents rdoKamoku_5 As System.Windows.Controls.RadioButton
    Friend WithEvents rdoKamoku_6 As System.Windows.Controls.RadioButton
    Friend WithEvents rdoKamoku_7 As System.Windows.Controls.RadioButton
    Friend WithEvents lblJKMondaiNaiyouTips As System.Windows.Controls.Label
    Friend WithEvents lblJKDaibunrui As System.Windows.Controls.Label
    Friend WithEvents lblJKCyubunrui As System.Windows.Controls.Label
    Friend WithEvents lblJKSyoubunrui As System.Windows.Controls.Label
    Friend WithEvents lboxJKDaibunrui As System.Windows.Controls.ListBox
    Friend WithEvents lboxJKCyubunrui As System.Windows.Controls.ListBox
    Friend WithEvents lboxJKSyoubunrui As System.Windows.Controls.ListBox
    Friend WithEvents chkJKMondaiNaiyouNot As System.Windows.Controls.CheckBox
    Friend WithEvents btnJKMondaiNaiyou As System.Windows.Controls.Button
    Friend WithEvents modeNewKatei As System.Windows.Controls.TabItem
    Friend WithEvents rowKamoku As System.Windows.Controls.RowDefinition
    Friend WithEvents gboxKamoku As System.Windows.Controls.GroupBox
    Friend WithEvents grdKamoku As System.Windows.Controls.Grid
    Friend WithEvents widthNewKateiCol0 As System.Windows.Controls.ColumnDefinition
    Friend WithEvents widthNewKateiCol1 As System.Windows.Controls.ColumnDefinition
    Friend WithEvents widthNewKateiCol2 As System.Windows.Controls.ColumnDefinition
    Friend WithEvents widthNewKateiCol3 As System.Windows.Controls.ColumnDefinition
    Friend WithEvents rdoJKKamoku1 As System.Windows.Controls.RadioButton
    Friend WithEvents rdoJKKamoku2 As System.Windows.Controls.RadioButton
    Friend WithEvents rdoJKKamoku3 As System.Windows.Controls.RadioButton
    Friend WithEvents rdoJKKamoku4 As System.Windows.Controls.RadioButton
    Friend WithEvents rdoJKKamoku5 As System.Windows.Controls.RadioButton
    Friend WithEvents rdoJKKamoku6 As System.Windows.Controls.RadioButton
    Friend WithEvents rdoJKKamoku7 As System.Windows.Controls.RadioButton
    Friend WithEvents lblNewMondaiNaiyouTips As System.Windows.Controls.Label
    Friend WithEvents lboxJKNewMondai As System.Windows.Controls.ListBox
    Friend WithEvents chkJKNewMondaiNaiyouNot As System.Windows.Controls.CheckBox
    Friend WithEvents btnJKNewMondaiNaiyo As System.Windows.Controls.Button
    Friend WithEvents modeNanido As System.Windows.Controls.TabItem
    Friend WithEvents lboxJKNanido As System.Windows.Controls.ListBox
    Friend WithEvents chkJKNanidoNot As System.Windows.Controls.CheckBox
    Friend WithEvents btnJKNanido As System.Windows.Controls.Button
    Friend WithEvents modeDaigaku As System.Windows.Controls.TabItem
    Friend WithEvents lboxJKDaigaku50 As System.Windows.Controls.ListBox
    Friend WithEvents cboJKKanaGyou As System.Windows.Controls.ComboBox
    Friend WithEvents cboJKKana As System.Windows.Controls.ComboBox
    Friend WithEvents btnJKDaigaku As System.Windows.Controls.Button
    ''' <summary>
    ''' Forty-six buttons, one per kana row head from A to Wn. The btnSakuin fields below form a
    ''' second set with the same heads, and each set is wired separately.
    ''' </summary>
    Friend WithEvents btnDaigakuA As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuI As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuU As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuE As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuO As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuKa As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuKi As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuKu As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuKe As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuKo As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuSa As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuSi As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuSu As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuSe As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuSo As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuTa As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuTi As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuTu As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuTe As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuTo As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuNa As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuNi As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuNu As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuNe As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuNo As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuHa As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuHi As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuHu As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuHe As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuHo As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuMa As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuMi As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuMu As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuMe As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuMo As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuYa As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuYu As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuYo As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuRa As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuRi As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuRu As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuRe As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuRo As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuWa As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuWo As System.Windows.Controls.Button
    Friend WithEvents btnDaigakuWn As System.Windows.Controls.Button
    Friend WithEvents modeFreeWord As System.Windows.Controls.TabItem
    Friend WithEvents cboFreeWord As System.Windows.Controls.ComboBox
    Friend WithEvents btnGo As System.Windows.Controls.Button
    Friend WithEvents btnGoHelp As System.Windows.Controls.Button
    Friend WithEvents btnJKOption As System.Windows.Controls.Button
    Friend WithEvents gboxKensakuTaisyou As System.Windows.Controls.GroupBox
    Friend WithEvents rdoDaigaku As System.Windows.Controls.RadioButton
    Friend WithEvents rdoMondai As System.Windows.Controls.RadioButton
    Friend WithEvents rdoMemo As System.Windows.Controls.RadioButton
    Friend WithEvents rdoBunrui As System.Windows.Controls.RadioButton
    Friend WithEvents gboxListJunjo As System.Windows.Controls.GroupBox
    Friend WithEvents rdoHidukeJun As System.Windows.Controls.RadioButton
    Friend WithEvents rdo50OnJun As System.Windows.Controls.RadioButton
    Friend WithEvents modeSakuin As System.Windows.Controls.TabItem
    Friend WithEvents lboxJKSakuin As System.Windows.Controls.ListBox
    Friend WithEvents btnJKSakuin As System.Windows.Controls.Button
    ''' <summary>
    ''' Same forty-six heads as the btnDaigaku set. They are distinct controls with their own
    ''' handlers.
    ''' </summary>
    Friend WithEvents btnSakuinA As System.Windows.Controls.Button
    Friend WithEvents btnSakuinI As System.Windows.Controls.Button
    Friend WithEvents btnSakuinU As System.Windows.Controls.Button
    Friend WithEvents btnSakuinE As System.Windows.Controls.Button
    Friend WithEvents btnSakuinO As System.Windows.Controls.Button
    Friend WithEvents btnSakuinKa As System.Windows.Controls.Button
    Friend WithEvents btnSakuinKi As System.Windows.Controls.Button
    Friend WithEvents btnSakuinKu As System.Windows.Controls.Button
    Friend WithEvents btnSakuinKe As System.Windows.Controls.Button
    Friend WithEvents btnSakuinKo As System.Windows.Controls.Button
    Friend WithEvents btnSakuinSa As System.Windows.Controls.Button
    Friend WithEvents btnSakuinSi As System.Windows.Controls.Button
    Friend WithEvents btnSakuinSu As System.Windows.Controls.Button
    Friend WithEvents btnSakuinSe As System.Windows.Controls.Button
    Friend WithEvents btnSakuinSo As System.Windows.Controls.Button
    Friend WithEvents btnSakuinTa As System.Windows.Controls.Button
    Friend WithEvents btnSakuinTi As System.Windows.Controls.Button
    Friend WithEvents btnSakuinTu As System.Windows.Controls.Button
    Friend WithEvents btnSakuinTe As System.Windows.Controls.Button
    Friend WithEvents btnSakuinTo As System.Windows.Controls.Button
    Friend WithEvents btnSakuinNa As System.Windows.Controls.Button
    Friend WithEvents btnSakuinNi As System.Windows.Controls.Button
    Friend WithEvents btnSakuinNu As System.Windows.Controls.Button
    Friend WithEvents btnSakuinNe As System.Windows.Controls.Button
    Friend WithEvents btnSakuinNo As System.Windows.Controls.Button
    Friend WithEvents btnSakuinHa As System.Windows.Controls.Button
    Friend WithEvents btnSakuinHi As System.Windows.Controls.Button
    Friend WithEvents btnSakuinHu As System.Windows.Controls.Button
    Friend WithEvents btnSakuinHe As System.Windows.Controls.Button
    Friend WithEvents btnSakuinHo As System.Windows.Controls.Button
    Friend WithEvents btnSakuinMa As System.Windows.Controls.Button
    Friend WithEvents btnSakuinMi As System.Windows.Controls.Button
    Friend WithEvents btnSakuinMu As System.Windows.Controls.Button
    Friend WithEvents btnSakuinMe As System.Windows.Controls.Button
    Friend WithEvents btnSakuinMo As System.Windows.Controls.Button
    Friend WithEvents btnSakuinYa As System.Windows.Controls.Button
    Friend WithEvents btnSakuinYu As System.Windows.Controls.Button
    Friend WithEvents btnSakuinYo As System.Windows.Controls.Button
    Friend WithEvents btnSakuinRa As System.Windows.Controls.Button
    Friend WithEvents btnSakuinRi As System.Windows.Controls.Button
    Friend WithEvents btnSakuinRu As System.Windows.Controls.Button
    Friend WithEvents btnSakuinRe As System.Windows.Controls.Button
    Friend WithEvents btnSakuinRo As System.Windows.Controls.Button
    Friend WithEvents btnSakuinWa As System.Windows.Controls.Button
    Friend WithEvents btnSakuinWo As System.Windows.Controls.Button
    Friend WithEvents btnSakuinWn As System.Windows.Controls.Button
    Friend WithEvents modeKaitou As System.Windows.Controls.TabItem
    Friend WithEvents lboxJKKaitou As System.Windows.Controls.ListBox
    Friend WithEvents chkJKKaitouNot As System.Windows.Controls.CheckBox
    Friend WithEvents btnJKKaitou As System.Windows.Controls.Button
    Friend WithEvents modeGakubu As System.Windows.Controls.TabItem
    Friend WithEvents cboJKKeitou As System.Windows.Controls.ComboBox
    Friend WithEvents cboJKBunya As System.Windows.Controls.ComboBox
    Friend WithEvents btnJKGakubu As System.Windows.Controls.Button
    Friend WithEvents modeNittei As System.Windows.Controls.TabItem
    ''' <summary>
    ''' The month, letter and 前期/後期 buttons are separate controls with no shared group.
    ''' </summary>
    Friend WithEvents btnJKJan As System.Windows.Controls.Button
    Friend WithEvents btnJKFeb As System.Windows.Controls.Button
    Friend WithEvents btnJKMar As System.Windows.Controls.Button
    Friend WithEvents btnJK_A As System.Windows.Controls.Button
    Friend WithEvents btnJK_B As System.Windows.Controls.Button
    Friend WithEvents btnJK_C As System.Windows.Controls.Button
    Friend WithEvents btnJKZenki As System.Windows.Controls.Button
    Friend WithEvents btnJKKouki As System.Windows.Controls.Button
    Friend WithEvents modePref As System.Windows.Controls.TabItem
    Friend WithEvents lboxJKTiiki As System.Windows.Controls.ListBox
    Friend WithEvents cboJKchiiki As System.Windows.Controls.ComboBox
    Friend WithEvents cboJKTodoufuken As System.Windows.Controls.ComboBox
    Friend WithEvents btnJKTiiki As System.Windows.Controls.Button
    ''' <summary>
    ''' Forty-seven buttons, one per prefecture, named with kanji identifiers, which Visual Basic
    ''' accepts. Code naming them must use exactly the same characters.
    ''' </summary>
    Friend WithEvents btnTiiki北海道 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki青森 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki秋田 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki岩手 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki宮城 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki福島 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki山形 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki茨城 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki栃木 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki群馬 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki埼玉 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki千葉 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki東京 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki神奈川 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki新潟 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki富山 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki石川 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki福井 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki山梨 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki長野 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki岐阜 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki静岡 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki愛知 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki三重 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki滋賀 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki京都 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki大阪 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki兵庫 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki奈良 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki和歌山 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki鳥取 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki島根 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki岡山 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki広島 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki山口 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki徳島 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki香川 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki愛媛 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki高知 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki福岡 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki佐賀 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki長崎 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki熊本 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki大分 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki宮崎 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki鹿児島 As System.Windows.Controls.Button
    Friend WithEvents btnTiiki沖縄 As System.Windows.Controls.Button
    ''' <summary>
    ''' A Border, unlike AreaPrevSplitter, which is a GridSplitter. A Border does not resize
    ''' neighbouring rows or columns on drag by itself.
    ''' </summary>
    Friend WithEvents AreaHistorySplitter As System.Windows.Controls.Border
    Friend WithEvents btnExpHistory As System.Windows.Controls.Button
    Friend WithEvents btnInpHistory As System.Windows.Controls.Button
    Friend WithEvents btnAreaHistorySplitter As System.Windows.Controls.Button
    Friend WithEvents tvHistory As C1.WPF.C1TreeView
    Friend WithEvents ContextMenuHistory As System.Windows.Controls.ContextMenu
    Friend WithEvents ContextMenuHistory_IntoWel As System.Windows.Controls.MenuItem
    Friend WithEvents ContextMenuHistory_Delete As System.Windows.Controls.MenuItem
    Friend WithEvents ContextMenuHistory_Rename As System.Windows.Controls.MenuItem
    Friend WithEvents AreaCenter As System.Windows.Controls.Border
    ''' <summary>
    ''' A ColumnDefinition. Width is a GridLength, so a pixel width and a star width behave
    ''' differently when the window resizes.
    ''' </summary>
    Friend WithEvents AreaPrevWidth As System.Windows.Controls.ColumnDefinition
    Friend WithEvents SearchTreeHeight As System.Windows.Controls.RowDefinition
    Friend WithEvents btnClearJoken As System.Windows.Controls.Button
    Friend WithEvents btnJKForward As System.Windows.Controls.Button
    Friend WithEvents btnJKBack As System.Windows.Controls.Button
    Friend WithEvents fgSearchTree As C1.WPF.FlexGrid.C1FlexGrid
    Friend WithEvents btnAllUnChecked As System.Windows.Controls.Button
    Friend WithEvents btnAllChecked As System.Windows.Controls.Button
    Friend WithEvents btnPutTray As System.Windows.Controls.Button
    Friend WithEvents btnExpResult As System.Windows.Controls.Button
    Friend WithEvents fgResult As C1.WPF.FlexGrid.C1FlexGrid
    Friend WithEvents ContextMenuResult As System.Windows.Controls.ContextMenu
    Friend WithEvents ContextMenuResult_TrayIn As System.Windows.Controls.MenuItem
    Friend WithEvents ContextMenuResult_CheckOn As System.Windows.Controls.MenuItem
    Friend WithEvents ContextMenuResult_CheckOff As System.Windows.Controls.MenuItem
    Friend WithEvents ContextMenuResult_Separator As System.Windows.Controls.Separator
    Friend WithEvents ContextMenuResult_Mondai As System.Windows.Controls.MenuItem
    Friend WithEvents ContextMenuResult_Kaitou As System.Windows.Controls.MenuItem
    Friend WithEvents ContextMenuResult_PDF As System.Windows.Controls.MenuItem
    Friend WithEvents ContextMenuResult_TXT As System.Windows.Controls.MenuItem
    Friend WithEvents ContextMenuResult_WpApp As System.Windows.Controls.MenuItem
    Friend WithEvents ContextMenuResult_WpAppAll As System.Windows.Controls.MenuItem
    Friend WithEvents ContextMenuResult_AllCheckOn As System.Windows.Controls.MenuItem
    Friend WithEvents ContextMenuResult_AllCheckOff As System.Windows.Controls.MenuItem
    ''' <summary>
    ''' This field holds a C1DockPanel despite its name. In expressions within this class the simple
    ''' name TextBox binds to this field. Shared members of the WPF TextBox type therefore need the
    ''' full System.Windows.Controls name here.
    ''' </summary>
    Friend WithEvents TextBox As C1.WPF.C1DockPanel
    Friend WithEvents btnRecFirst As System.Windows.Controls.Button
    Friend WithEvents btnRecPrev As System.Windows.Controls.Button
    Friend WithEvents txtRecCount As System.Windows.Controls.TextBox
    Friend WithEvents btnRecNext As System.Windows.Controls.Button
    Friend WithEvents btnRecLast As System.Windows.Controls.Button
    Friend WithEvents lblMaxRecCount As System.Windows.Controls.Label
    Friend WithEvents btnClearAll As System.Windows.Controls.Button
    Friend WithEvents btnPrintTest As System.Windows.Controls.Button
    Friend WithEvents btnDown As System.Windows.Controls.Button
    Friend WithEvents btnUp As System.Windows.Controls.Button
    Friend WithEvents fgWel As C1.WPF.FlexGrid.C1FlexGrid
    Friend WithEvents ContextMenuWel As System.Windows.Controls.ContextMenu
    Friend WithEvents ContextMenuWel_TrayOut As System.Windows.Controls.MenuItem
    Friend WithEvents ContextMenuWel_PDF As System.Windows.Controls.MenuItem
    Friend WithEvents ContextMenuWel_TXT As System.Windows.Controls.MenuItem
    Friend WithEvents ContextMenuWel_WpApp As System.Windows.Controls.MenuItem
    Friend WithEvents ContextMenuWel_WpAppAll As System.Windows.Controls.MenuItem
    Friend WithEvents ContextMenuWel_AllCheckOn As System.Windows.Controls.MenuItem
    Friend WithEvents ContextMenuWel_AllCheckOff As System.Windows.Controls.MenuItem
    Friend WithEvents btnAreaPrevSplitter As System.Windows.Controls.Button
    Friend WithEvents AreaPrevSplitter As System.Windows.Controls.GridSplitter
    Friend WithEvents AreaPrev As System.Windows.Controls.Border
    Friend WithEvents btnDispInfo As System.Windows.Controls.Button
    Friend WithEvents btnDispWpAppAns As System.Windows.Controls.Button
    Friend WithEvents btnDispWpApp As System.Windows.Controls.Button
    Friend WithEvents btnDispWpAppAll As System.Windows.Controls.Button
    Friend WithEvents btnDispText As System.Windows.Controls.Button
    Friend WithEvents btnDispPDF As System.Windows.Controls.Button
    Friend WithEvents btnKaitou As System.Windows.Controls.Button
    Friend WithEvents btnMondai As System.Windows.Controls.Button
    Friend WithEvents txtPreTitle As System.Windows.Controls.TextBox
    Friend WithEvents lblTitleKanihyouji As System.Windows.Controls.Label
    Friend WithEvents lblTitleTextSize As System.Windows.Controls.Label
    Friend WithEvents btnTextSizeS As System.Windows.Controls.Button
    Friend WithEvents btnTextSizeM As System.Windows.Controls.Button
    Friend WithEvents btnTextSizeL As System.Windows.Controls.Button
    Friend WithEvents btnSizeKaniHyouji As System.Windows.Controls.Button
    Friend WithEvents btnLockKaniHyouji As System.Windows.Controls.Button
    ''' <summary>
    ''' Both are RowDefinitions, so their sizes are GridLength Height values that share one Grid.
    ''' </summary>
    Friend WithEvents pnlKaniHyouji As System.Windows.Controls.RowDefinition
    Friend WithEvents pnlTabCtrPreview As System.Windows.Controls.RowDefinition
    Friend WithEvents rtxtKaniHyouji As C1.WPF.RichTextBox.C1RichTextBox
    Friend WithEvents ContextMenuKaniHyouji As System.Windows.Controls.ContextMenu
    Friend WithEvents ContextMenuKaniHyouji_Undo As System.Windows.Controls.MenuItem
    Friend WithEvents ContextMenuKaniHyouji_Cut As System.Windows.Controls.MenuItem
    Friend WithEvents ContextMenuKaniHyouji_Copy As System.Windows.Controls.MenuItem
    Friend WithEvents ContextMenuKaniHyouji_Paste As System.Windows.Controls.MenuItem
    Friend WithEvents ContextMenuKaniHyouji_Delete As System.Windows.Controls.MenuItem
    Friend WithEvents ContextMenuKaniHyouji_SelectAll As System.Windows.Controls.MenuItem
    Friend WithEvents TabCtrPreview As System.Windows.Controls.TabControl
    Friend WithEvents lblNittei As System.Windows.Controls.Label
    Friend WithEvents txtNittei As System.Windows.Controls.TextBox
    Friend WithEvents lblGakka As System.Windows.Controls.Label
    Friend WithEvents txtGakubu As System.Windows.Controls.TextBox
    Friend WithEvents lblMdsiNanido As System.Windows.Controls.Label
    Friend WithEvents lblMdsiKaitou As System.Windows.Controls.Label
    Friend WithEvents txtNanido As System.Windows.Controls.TextBox
    Friend WithEvents txtKaitoHousiki As System.Windows.Controls.TextBox
    ''' <summary>
    ''' Eight heading labels and eight text boxes with matching numbers from 1 to 8. Adding a ninth
    ''' means declaring both a label and a text box.
    ''' </summary>
    Friend WithEvents lblMdsiBunrui1 As System.Windows.Controls.Label
    Friend WithEvents lblMdsiBunrui2 As System.Windows.Controls.Label
    Friend WithEvents lblMdsiBunrui3 As System.Windows.Controls.Label
    Friend WithEvents lblMdsiBunrui4 As System.Windows.Controls.Label
    Friend WithEvents lblMdsiBunrui5 As System.Windows.Controls.Label
    Friend WithEvents lblMdsiBunrui6 As System.Windows.Controls.Label
    Friend WithEvents lblMdsiBunrui7 As System.Windows.Controls.Label
    Friend WithEvents lblMdsiBunrui8 As System.Windows.Controls.Label
    Friend WithEvents txtBunrui1 As System.Windows.Controls.TextBox
    Friend WithEvents txtBunrui2 As System.Windows.Controls.TextBox
    Friend WithEvents txtBunrui3 As System.Windows.Controls.TextBox
    Friend WithEvents txtBunrui4 As System.Windows.Controls.TextBox
    Friend WithEvents txtBunrui5 As System.Windows.Controls.TextBox
    Friend WithEvents txtBunrui6 As System.Windows.Controls.TextBox
    Friend WithEvents txtBunrui7 As System.Windows.Controls.TextBox
    Friend WithEvents txtBunrui8 As System.Windows.Controls.TextBox
    Friend WithEvents lblSourceText As System.Windows.Controls.Label
    Friend WithEvents txtSourceText As System.Windows.Controls.TextBox
    Friend WithEvents lblBikou As System.Windows.Controls.Label
    Friend WithEvents txtBikou As System.Windows.Controls.TextBox
    Friend WithEvents btnLockBikou As System.Windows.Controls.Button
    Friend WithEvents lblMemo As System.Windows.Controls.Label
    Friend WithEvents btnLockMemo As System.Windows.Controls.Button
    Friend WithEvents txtMemo As System.Windows.Controls.TextBox

End Class
