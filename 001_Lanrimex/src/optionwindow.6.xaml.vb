Imports System.Windows
Imports Microsoft.WindowsAPICodePack.Dialogs
Imports System.Runtime.InteropServices.Marshal
Imports Lanrimex.Core.Config


Partial Public Class OptionWindow
    Inherits Window

End Class
