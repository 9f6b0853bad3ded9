Imports CommonModule.StockFunctions
Imports C1.WPF
Imports C1.WPF.FlexGrid
Imports System.ComponentModel
Imports System.Windows.Threading
Imports CommonModule

Partial Public Class MainWindow
    Inherits System.Windows.Window
End Class
