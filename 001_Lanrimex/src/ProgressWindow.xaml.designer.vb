Partial Public Class ProgressWindow
    Inherits System.Windows.Window

    '''<summary>
    '''Label1 auto generated control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents Label1 As System.Windows.Controls.Label

    '''<summary>
    '''ProgressBar1 auto generated control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents ProgressBar1 As C1.WPF.C1ProgressBar
End Class
