Option Explicit On

Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF
Imports C1.WPF.FlexGrid


Partial Public Class a
    Inherits Window

    ''' <summary>
    ''' WithEvents lets handlers in other parts of this partial class attach with Handles
    ''' clauses; assigning a new control to one of these fields moves its handlers to that
    ''' control.
    ''' </summary>
    Friend WithEvents ContextMenuHistory_Delete As MenuItem
    Friend WithEvents ContextMenuHistory_Rename As MenuItem
    Friend WithEvents AreaCenter As Border
    Friend WithEvents btnClearJoken As Button
    Friend WithEvents btnJKForward As Button
    Friend WithEvents btnJKBack As Button
    Friend WithEvents btnAllUnChecked As Button
    Friend WithEvents btnAllChecked As Button
    Friend WithEvents btnPutTray As Button
    Friend WithEvents btnExpResult As Button
    Friend WithEvents ContextMenuResult As ContextMenu
    Friend WithEvents ContextMenuResult_TrayIn As MenuItem
    Friend WithEvents ContextMenuResult_CheckOn As MenuItem
    Friend WithEvents ContextMenuResult_CheckOff As MenuItem
    Friend WithEvents ContextMenuResult_Separator As Separator
    Friend WithEvents ContextMenuResult_Mondai As MenuItem
    Friend WithEvents ContextMenuResult_Kaitou As MenuItem
    Friend WithEvents ContextMenuResult_PDF As MenuItem
    Friend WithEvents ContextMenuResult_TXT As MenuItem
    Friend WithEvents ContextMenuResult_WpApp As MenuItem
    Friend WithEvents ContextMenuResult_WpAppAll As MenuItem
    Friend WithEvents ContextMenuResult_AllCheckOn As MenuItem
    Friend WithEvents ContextMenuResult_AllCheckOff As MenuItem
    Friend WithEvents btnRecFirst As Button
    Friend WithEvents btnRecPrev As Button
    ''' <summary>
    ''' Fully qualified because a bare TextBox here would bind to the field above, not the
    ''' control type.
    ''' </summary>
    Friend WithEvents txtRecCount As System.Windows.Controls.TextBox
    Friend WithEvents btnRecNext As Button
    Friend WithEvents btnRecLast As Button
    Friend WithEvents lblMaxRecCount As Label
    Friend WithEvents btnClearAll As Button
    Friend WithEvents btnPrintTest As Button
    Friend WithEvents btnDown As Button
    Friend WithEvents btnUp As Button

End Class
