Imports System.Windows.Controls

Partial Public Class a
    Inherits System.Windows.Window

#Region "フィールド"
    ''' <summary>
    ''' WithEvents lets any Handles clause on these fields attach to whatever control the field
    ''' holds. Assigning another control moves those handlers to it, and assigning Nothing detaches
    ''' them. Friend makes the fields reachable from the whole assembly, so renaming one also means
    ''' updating every Handles clause and every outside reference to it.
    ''' </summary>
    Friend WithEvents btnDaigakuTa As Button
    Friend WithEvents btnDaigakuTi As Button
    Friend WithEvents btnDaigakuTu As Button
    Friend WithEvents btnDaigakuTe As Button
    Friend WithEvents btnDaigakuTo As Button
    Friend WithEvents btnDaigakuNa As Button
    Friend WithEvents btnDaigakuNi As Button
    Friend WithEvents btnDaigakuNu As Button
    Friend WithEvents btnDaigakuNe As Button
    Friend WithEvents btnDaigakuNo As Button
    Friend WithEvents btnDaigakuHa As Button
    Friend WithEvents btnDaigakuHi As Button
    Friend WithEvents btnDaigakuHu As Button
    Friend WithEvents btnDaigakuHe As Button
    Friend WithEvents btnDaigakuHo As Button
    Friend WithEvents btnDaigakuMa As Button
    Friend WithEvents btnDaigakuMi As Button
    Friend WithEvents btnDaigakuMu As Button
    Friend WithEvents btnDaigakuMe As Button
    Friend WithEvents btnDaigakuMo As Button
    Friend WithEvents btnDaigakuYa As Button
    Friend WithEvents btnDaigakuYu As Button
    Friend WithEvents btnDaigakuYo As Button
    Friend WithEvents btnDaigakuRa As Button
    Friend WithEvents btnDaigakuRi As Button
    Friend WithEvents btnDaigakuRu As Button
    Friend WithEvents btnDaigakuRe As Button
    Friend WithEvents btnDaigakuRo As Button
    Friend WithEvents btnDaigakuWa As Button
    Friend WithEvents btnDaigakuWo As Button
    Friend WithEvents btnDaigakuWn As Button
    Friend WithEvents modeFreeWord As TabItem
    Friend WithEvents btnGo As Button
    Friend WithEvents btnGoHelp As Button
    Friend WithEvents btnJKOption As Button
    Friend WithEvents gboxKensakuTaisyou As GroupBox
    Friend WithEvents rdoDaigaku As RadioButton
    Friend WithEvents rdoMondai As RadioButton
    Friend WithEvents rdoMemo As RadioButton
    Friend WithEvents rdoBunrui As RadioButton
    Friend WithEvents gboxListJunjo As GroupBox
    Friend WithEvents rdo50OnJun As RadioButton
#End Region

End Class
