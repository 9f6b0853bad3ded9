Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF


Partial Public Class OptionWindow
    Inherits Window


    Private pv_bWindowClose As Boolean = False

    ''' <summary>
    ''' InitializeComponent builds the XAML tree and must run before any control is touched.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
