Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Markup
Imports System.Windows.Media.Animation
Imports C1.WPF
Imports Microsoft.WindowsAPICodePack

Partial Public Class MainWindow
    Inherits Window

End Class
