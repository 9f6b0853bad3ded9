Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Markup
Imports System.Windows.Media.Animation
Imports C1.WPF
Imports Microsoft.WindowsAPICodePack

Partial Public Class a
    Inherits Window

    ''' <summary>
    ''' WithEvents lets Handles clauses bind through these fields. Assigning another Button detaches
    ''' the handlers from the old one and attaches them to the new one, and Nothing leaves the
    ''' buttons unhandled.
    ''' </summary>
    Friend WithEvents btnTiiki石川 As Button
    Friend WithEvents btnTiiki福井 As Button
    Friend WithEvents btnTiiki山梨 As Button
    Friend WithEvents btnTiiki長野 As Button
    Friend WithEvents btnTiiki岐阜 As Button
    Friend WithEvents btnTiiki静岡 As Button
    Friend WithEvents btnTiiki愛知 As Button
    Friend WithEvents btnTiiki三重 As Button
    Friend WithEvents btnTiiki滋賀 As Button
    Friend WithEvents btnTiiki京都 As Button
    Friend WithEvents btnTiiki大阪 As Button
    Friend WithEvents btnTiiki兵庫 As Button
    Friend WithEvents btnTiiki奈良 As Button
    Friend WithEvents btnTiiki和歌山 As Button
    Friend WithEvents btnTiiki鳥取 As Button
    Friend WithEvents btnTiiki島根 As Button
    Friend WithEvents btnTiiki岡山 As Button
    Friend WithEvents btnTiiki広島 As Button
    Friend WithEvents btnTiiki山口 As Button
    Friend WithEvents btnTiiki徳島 As Button
    Friend WithEvents btnTiiki香川 As Button
    Friend WithEvents btnTiiki愛媛 As Button
    Friend WithEvents btnTiiki高知 As Button
    Friend WithEvents btnTiiki福岡 As Button
    Friend WithEvents btnTiiki佐賀 As Button
    Friend WithEvents btnTiiki長崎 As Button
    Friend WithEvents btnTiiki熊本 As Button
    Friend WithEvents btnTiiki大分 As Button
    Friend WithEvents btnTiiki宮崎 As Button
    Friend WithEvents btnTiiki鹿児島 As Button
    Friend WithEvents btnTiiki沖縄 As Button
    Friend WithEvents AreaHistorySplitter As Border
    Friend WithEvents btnExpHistory As Button
    Friend WithEvents btnInpHistory As Button
    ''' <summary>
    ''' This is the C1.WPF tree view, so its items and events follow C1TreeView rather than the WPF
    ''' TreeView.
    ''' </summary>
    Friend WithEvents tvHistory As C1TreeView
    Friend WithEvents ContextMenuHistory As ContextMenu
    ''' <summary>
    ''' The menu item has its own WithEvents field, so its Click can be handled directly instead of
    ''' through the ContextMenu.
    ''' </summary>
    Friend WithEvents ContextMenuHistory_IntoWel As MenuItem

End Class
