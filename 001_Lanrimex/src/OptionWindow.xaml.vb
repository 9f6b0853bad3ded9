Imports System.Windows
Imports System.Windows.Controls
Imports C1.WPF


Partial Public Class OptionWindow
    Inherits Window


    Private pv_bWindowClose As Boolean = False
    ' Base names of the system's own templates (the blank B5 that previews use); the list won't delete them.
    Private pv_csSystemTemplate() As String = {"B5縦-無地"}

    ''' <summary>
    ''' InitializeComponent builds the XAML tree and must run before any control is touched.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
