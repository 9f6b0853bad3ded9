Imports System.Windows.Controls
Imports C1.WPF
Imports Microsoft.WindowsAPICodePack.Dialogs
Imports System.Management

Partial Public Class MainWindow
    Inherits System.Windows.Window


#Region "#Ph3 ボタン、コンボボックスコントロール 変更"

#End Region

End Class
