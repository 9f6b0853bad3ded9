Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media   '  必要（FontSizeプロパティーのため）
Imports System.Windows.Threading   'タイマー使用のため

Partial Public Class MainWindow
    Inherits System.Windows.Window

End Class
