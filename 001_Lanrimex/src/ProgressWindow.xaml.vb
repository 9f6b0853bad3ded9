''' <summary>
''' Advances a progress bar by its LargeChange amount per step, or fills it, after the caller sets
''' its maximum.
''' </summary>
Public Class ProgressWindow
    Public Sub PerformStep()
        ProgressBar1.Value += ProgressBar1.LargeChange
    End Sub
    Public Sub Complete()
        ProgressBar1.Value = ProgressBar1.Maximum
    End Sub
    Public WriteOnly Property SetMaximum As Integer
        Set(value As Integer)
            ProgressBar1.Maximum = value
        End Set
    End Property
End Class
