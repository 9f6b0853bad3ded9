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

Partial Public Class MainWindow
    Inherits Window

End Class
