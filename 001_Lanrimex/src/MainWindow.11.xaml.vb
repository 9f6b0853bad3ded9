Imports System
Imports System.Data.OleDb
Imports C1.WPF.FlexGrid
Imports System.Windows.Threading
Imports Microsoft.Win32
Imports System.Drawing.Printing
Imports System.Windows.Xps
Imports System.Printing
Imports System.Windows.Controls.PrintDialog
Imports System.Windows.Markup
Imports System.Windows.Xps.Packaging
Imports Lanrimex.Func.xFunc
Imports System.Windows
Imports System.Windows.Controls
Imports Lanrimex.Func.xBtn
Imports Lanrimex.Func.xHistory

Partial Public Class a
    Inherits Window

    Friend WithEvents MenuFOpenPDF As MenuItem
    Friend WithEvents MenuFOpenWord As MenuItem
    Friend WithEvents MenuFOpenIchitaro As MenuItem
    Friend WithEvents MenuFOpenText As MenuItem
    Friend WithEvents MenuFOpenLib As MenuItem
    Friend WithEvents MenuExit As MenuItem
    Friend WithEvents MenuEOpenSound As MenuItem
    Friend WithEvents MenuEEditPDF As MenuItem
    Friend WithEvents MenuEEditText As MenuItem
    Friend WithEvents MenuEEditDoc As MenuItem
    Friend WithEvents MenuTMakeTest As MenuItem
    Friend WithEvents MenuTAddTest As MenuItem
    Friend WithEvents MenuTInstData As MenuItem
    Friend WithEvents MenuTWebUpdate As MenuItem
    Friend WithEvents MenuTRebuildDB As MenuItem
    Friend WithEvents MenuTChmod As MenuItem
    Friend WithEvents MenuTOption As MenuItem
    Friend WithEvents MenuHAtFirst As MenuItem
    Friend WithEvents MenuHTutorial As MenuItem
    Friend WithEvents MenuHPDFManual As MenuItem
    Friend WithEvents MenuHSupport As MenuItem
    Friend WithEvents MenuHSystemInfo As MenuItem
    Friend WithEvents MenuHUserRegist As MenuItem
    Friend WithEvents MenuHSoftwareRegist As MenuItem
    Friend WithEvents MenuHUserKey As MenuItem
    Friend WithEvents MenuHVersion As MenuItem
    Friend WithEvents sbarWindowBottom As TextBlock
    ''' <summary>
    ''' These are second copies of the clear and back buttons; btnClearJoken and btnJKBack are
    ''' declared further down. Each action therefore has two separate controls. A Handles clause
    ''' that names only one of a pair leaves the other button with no handler.
    ''' </summary>
    Friend WithEvents btnClearJoken2 As Button
    Friend WithEvents btnJKBack2 As Button
    Friend WithEvents TabCtrKensakuJoken As TabControl
    ''' <summary>
    ''' There are twenty year check boxes, one for each year from 2019 down to 2000, declared newest
    ''' first. Each year is a separately named member, not an item in a collection. Adding a year
    ''' means adding another field in this pattern, and code that lists the boxes by name must be
    ''' extended to match.
    ''' </summary>
    Friend WithEvents chkJKNendo2019 As CheckBox
    Friend WithEvents chkJKNendo2018 As CheckBox
    Friend WithEvents chkJKNendo2017 As CheckBox
    Friend WithEvents chkJKNendo2016 As CheckBox
    Friend WithEvents chkJKNendo2015 As CheckBox
    Friend WithEvents chkJKNendo2014 As CheckBox
    Friend WithEvents chkJKNendo2013 As CheckBox
    Friend WithEvents chkJKNendo2012 As CheckBox
    Friend WithEvents chkJKNendo2011 As CheckBox
    Friend WithEvents chkJKNendo2010 As CheckBox
    Friend WithEvents chkJKNendo2009 As CheckBox
    Friend WithEvents chkJKNendo2008 As CheckBox
    Friend WithEvents chkJKNendo2007 As CheckBox
    Friend WithEvents chkJKNendo2006 As CheckBox
    Friend WithEvents chkJKNendo2005 As CheckBox
    Friend WithEvents chkJKNendo2004 As CheckBox
    Friend WithEvents chkJKNendo2003 As CheckBox
    Friend WithEvents chkJKNendo2002 As CheckBox
    Friend WithEvents chkJKNendo2001 As CheckBox
    Friend WithEvents chkJKNendo2000 As CheckBox
    Friend WithEvents btnJKNendoAllOff As Button
    Friend WithEvents btnJKNendoExec As Button
    Friend WithEvents chkJKKousyuSiritu As CheckBox
    Friend WithEvents chkJKKousyuCenter As CheckBox
    Friend WithEvents chkJKKousyuKokuritu As CheckBox
    Friend WithEvents chkJKKousyuKouritu As CheckBox
    Friend WithEvents btnJKKousyuAllOff As Button
    Friend WithEvents btnJKKousyuExec As Button
    Friend WithEvents btnJKHensyuAri As Button
    Friend WithEvents btnJKHensyuNasi As Button
    Friend WithEvents btnJKKaitouAri As Button
    Friend WithEvents btnJKKaitouNasi As Button
    Friend WithEvents btnJKMemoAri As Button
    Friend WithEvents btnJKMemoNasi As Button
    Friend WithEvents modeOldKatei As TabItem
    Friend WithEvents rowSelectKamoku As RowDefinition
    Friend WithEvents gboxSelectKamoku As GroupBox
    Friend WithEvents grdSelectKamoku As Grid
    ''' <summary>
    ''' This set of seven subject radio buttons is numbered 1 to 7 with an underscore before the
    ''' digit. The set that starts at rdoJKKamoku1 has no underscore. Code that builds a control
    ''' name from a number must use the pattern of the set it targets.
    ''' </summary>
    Friend WithEvents rdoKamoku_1 As RadioButton
    Friend WithEvents rdoKamoku_2 As RadioButton
    Friend WithEvents rdoKamoku_3 As RadioButton
    Friend WithEvents rdoKamoku_4 As RadioButton
    Friend WithEvents rdoKamoku_5 As RadioButton
    Friend WithEvents rdoKamoku_6 As RadioButton
    Friend WithEvents rdoKamoku_7 As RadioButton
    Friend WithEvents lblJKMondaiNaiyouTips As Label
    Friend WithEvents lblJKDaibunrui As Label
    Friend WithEvents lblJKCyubunrui As Label
    Friend WithEvents lblJKSyoubunrui As Label
    Friend WithEvents lboxJKDaibunrui As ListBox
    Friend WithEvents lboxJKCyubunrui As ListBox
    Friend WithEvents lboxJKSyoubunrui As ListBox
    Friend WithEvents chkJKMondaiNaiyouNot As CheckBox
    Friend WithEvents btnJKMondaiNaiyou As Button
    Friend WithEvents modeNewKatei As TabItem
    Friend WithEvents rowKamoku As RowDefinition
    Friend WithEvents gboxKamoku As GroupBox
    Friend WithEvents grdKamoku As Grid
    Friend WithEvents widthNewKateiCol0 As ColumnDefinition
    Friend WithEvents widthNewKateiCol1 As ColumnDefinition
    Friend WithEvents widthNewKateiCol2 As ColumnDefinition
    Friend WithEvents widthNewKateiCol3 As ColumnDefinition
    ''' <summary>
    ''' This is the second set of seven subject radio buttons, named without an underscore, unlike
    ''' rdoKamoku_1 to rdoKamoku_7.
    ''' </summary>
    Friend WithEvents rdoJKKamoku1 As RadioButton
    Friend WithEvents rdoJKKamoku2 As RadioButton
    Friend WithEvents rdoJKKamoku3 As RadioButton
    Friend WithEvents rdoJKKamoku4 As RadioButton
    Friend WithEvents rdoJKKamoku5 As RadioButton
    Friend WithEvents rdoJKKamoku6 As RadioButton
    Friend WithEvents rdoJKKamoku7 As RadioButton
    Friend WithEvents lblNewMondaiNaiyouTips As Label
    Friend WithEvents lboxJKNewMondai As ListBox
    Friend WithEvents chkJKNewMondaiNaiyouNot As CheckBox
    Friend WithEvents btnJKNewMondaiNaiyo As Button
    Friend WithEvents modeNanido As TabItem
    Friend WithEvents lboxJKNanido As ListBox
    Friend WithEvents chkJKNanidoNot As CheckBox
    Friend WithEvents btnJKNanido As Button
    Friend WithEvents modeDaigaku As TabItem
    Friend WithEvents btnJKDaigaku As Button
    ''' <summary>
    ''' There are forty-six kana buttons here in gojuon order, from A to Wn. The btnSakuin set uses
    ''' the same suffixes in the same order. Keeping the two lists identical lets a kana suffix be
    ''' matched across both pickers.
    ''' </summary>
    Friend WithEvents btnDaigakuA As Button
    Friend WithEvents btnDaigakuI As Button
    Friend WithEvents btnDaigakuU As Button
    Friend WithEvents btnDaigakuE As Button
    Friend WithEvents btnDaigakuO As Button
    Friend WithEvents btnDaigakuKa As Button
    Friend WithEvents btnDaigakuKi As Button
    Friend WithEvents btnDaigakuKu As Button
    Friend WithEvents btnDaigakuKe As Button
    Friend WithEvents btnDaigakuKo As Button
    Friend WithEvents btnDaigakuSa As Button
    Friend WithEvents btnDaigakuSi As Button
    Friend WithEvents btnDaigakuSu As Button
    Friend WithEvents btnDaigakuSe As Button
    Friend WithEvents btnDaigakuSo As Button

End Class
