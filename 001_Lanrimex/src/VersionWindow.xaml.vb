''' <summary>
''' The version box (menu バージョン情報): the program's name and version.
''' </summary>
Public Class VersionWindow
    Public Sub New()
        InitializeComponent()
        lblVersion.Content = My.Application.Info.ProductName & " " & LanrimexSettings.Instance.subjectNameJP & " Ver " & My.Application.Info.Version.ToString(2)
    End Sub
End Class
