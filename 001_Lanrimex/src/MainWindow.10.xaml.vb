Imports CommonModule.StockFunctions
Imports C1.WPF
Imports C1.WPF.FlexGrid
Imports System.ComponentModel
Imports System.Windows.Threading
Imports CommonModule

Partial Public Class a
    Inherits System.Windows.Window
    Implements System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' These fields are declared WithEvents so Handles clauses can bind to them. Assigning a new
    ''' control to one of them moves those handlers to the new control.
    ''' </summary>
    Friend WithEvents lblNittei As System.Windows.Controls.Label

    Friend WithEvents lblGakka As System.Windows.Controls.Label

    Friend WithEvents lblMdsiNanido As System.Windows.Controls.Label

    Friend WithEvents lblMdsiKaitou As System.Windows.Controls.Label

    Friend WithEvents lblMdsiBunrui1 As System.Windows.Controls.Label

    Friend WithEvents lblMdsiBunrui2 As System.Windows.Controls.Label

    Friend WithEvents lblMdsiBunrui3 As System.Windows.Controls.Label

    Friend WithEvents lblMdsiBunrui4 As System.Windows.Controls.Label

    Friend WithEvents lblMdsiBunrui5 As System.Windows.Controls.Label

    Friend WithEvents lblMdsiBunrui6 As System.Windows.Controls.Label

    Friend WithEvents lblMdsiBunrui7 As System.Windows.Controls.Label

    Friend WithEvents lblMdsiBunrui8 As System.Windows.Controls.Label

    Friend WithEvents lblSourceText As System.Windows.Controls.Label

    Friend WithEvents lblBikou As System.Windows.Controls.Label

    Friend WithEvents lblMemo As System.Windows.Controls.Label

    ''' <summary>
    ''' Set before LoadComponent runs and never reset, so any later InitializeComponent call returns
    ''' at once and the markup loads at most once per window. If LoadComponent throws, the flag
    ''' stays True and a retry does nothing.
    ''' </summary>
    Private _contentLoaded As Boolean

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/Lanrimex19P_S;component/mainwindow.xaml", System.UriKind.Relative)

        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
End Class
