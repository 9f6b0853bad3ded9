Partial Public Class a
    Inherits System.Windows.Window

    ''' <summary>
    ''' Despite its name, this field is typed as a C1DockPanel, so code using it gets dock-panel
    ''' members, not text-box ones. Because it is declared WithEvents, any Handles clause on its
    ''' events follows whatever object is assigned here, and reassigning it detaches those handlers
    ''' from the previous object.
    ''' </summary>
    Friend WithEvents TextBox As C1.WPF.C1DockPanel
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
    ''' Both of these fields are RowDefinitions, not panels. Showing, hiding or resizing these areas
    ''' therefore goes through each row's Height rather than through panel properties.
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
End Class
