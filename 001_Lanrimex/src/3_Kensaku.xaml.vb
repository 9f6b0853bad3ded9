Imports System.Windows.Controls

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "フィールド"
#End Region

End Class
