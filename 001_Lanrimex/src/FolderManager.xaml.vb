Option Explicit On

Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF
Imports C1.WPF.FlexGrid


Partial Public Class MainWindow
    Inherits Window

End Class
