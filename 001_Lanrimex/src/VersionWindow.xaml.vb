''' <summary>
''' The version box (menu バージョン情報): the program's name and version.
''' </summary>
Public Class VersionWindow
    Public Sub New()
        InitializeComponent()
        lblVersion.Content = My.Application.Info.ProductName & " " & My.Application.Info.Version.ToString
    End Sub
End Class
