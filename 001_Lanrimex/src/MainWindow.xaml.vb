' Holds the main window's shared constants and state fields: tree-node label fragments, tooltip
' and header texts, a token-splitting pattern, drag-and-drop and mouse-down positions, and two
' dispatcher timers for the history and preview splitters.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading
Imports C1.WPF.FlexGrid
Imports System.Security.Cryptography

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "フィールド"
    Private Const STR_TREEPAUSE As String = ">"
    Private Const STR_TREENOTEND As String = ")"
    ''' <summary>
    ''' Each of these label prefixes ends in " [" and pairs with a closing "]" constant below.
    ''' </summary>
    Private Const STR_TREEFREEDAIGAKU As String = "大学・学部 ["
    Private Const STR_TREEFREEMONDAI As String = "問題文 ["
    Private Const STR_TREEFREEMEMO As String = "メモ・備考・出典情報 ["
    Private Const STR_TREEFREEBUNRUI As String = "検索分類名 ["
    Private Const STR_TREEFREEEND As String = "]"
    Private Const STR_TREESAKUIN As String = "索引 ["
    Private Const STR_TREESAKUINEND As String = "]"
    Private Const STR_ALLRECORDS As String = "全レコード"
    Private Const STR_ALLRECORDSJK As String = ""

    Private Const APPEND_ITEMWIDTH As Integer = 5
    Private Const TMPL_PREVWP As String = "B5縦-無地."

    Private Const URL_INFO As String = "https://www.publisher.example/user/lanrimex2019/info.php"

    Private Const ITEM_ACTIVENODE As String = "nodeItem"

    Private Const TIPS_KANIMAX As String = "問題簡易表示を戻します"
    Private Const TIPS_KANIMIN As String = "問題簡易表示を広げます"

    ''' <summary>
    ''' Matches the fifteenth column name in HEADER_HISTORY.
    ''' </summary>
    Private Const ITEM_EXPORT_S1 As String = "共通問題情報"

    ''' <summary>
    ''' Comma-separated header of sixteen column names.
    ''' </summary>
    Private Const HEADER_HISTORY As String = "ﾃｽﾄｷｰ,ﾃｽﾄID,作成日時,FileNo,年度,大学,日程・方式,学部・学科,問,検索条件,メモ,DaimonNo,校種,県,共通問題情報,問題作成時名称"

    Private pv_sSTColumn() As String

    Private pv_sNowJK As String

    Private pv_fgBeforePreviewGrid As C1FlexGrid
    Private pv_sHensyuExist As String
    Private pv_sKaitouExist As String
    Private pv_pointDropDownInitial As Point
    Private pv_objDragDropData As Object

    ''' <summary>
    ''' Holds the grid row at mouse-down, paired with the column below.
    ''' </summary>
    Private pv_nMouseDownRow As Integer
    Private pv_nMouseDownCol As Integer

    Private pv_TimerOfAreaHistorySplitter As DispatcherTimer

    Private pv_TimerOfAreaPrevSplitter As DispatcherTimer

    Private Const MAX_JK_FREEWORD As Integer = 5 '簡易検索(自由)

    ''' <summary>
    ''' Regex class matching one character that is not a half- or full-width digit, Latin letter or
    ''' underscore, so "ab-1" splits at "-".
    ''' </summary>
    Private Const TOKEN_CHAR As String = "[^0-9A-Za-z０-９Ａ-Ｚａ-ｚ_＿]"

    Private Const SAKUIN_TOP_BOLD As Integer = 3

#End Region

End Class
