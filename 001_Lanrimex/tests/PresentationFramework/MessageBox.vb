' Test helper standing in for WPF's PresentationFramework (see PresentationFramework.vbproj):
' only the types the tested methods name. A message box in a test means the tested code took
' an error path, so Show throws with the message instead of showing it.
Namespace System.Windows
    Public Enum MessageBoxButton
        OK = 0
    End Enum

    Public Enum MessageBoxImage
        None = 0
        [Error] = 16
    End Enum

    Public Enum MessageBoxResult
        None = 0
    End Enum

    Public NotInheritable Class MessageBox
        Public Shared Function Show(messageBoxText As String, caption As String, button As MessageBoxButton, icon As MessageBoxImage) As MessageBoxResult
            Throw New InvalidOperationException(caption & ": " & messageBoxText)
        End Function
    End Class
End Namespace
