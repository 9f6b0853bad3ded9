' Stand-in for the Windows API Code Pack's CommonOpenFileDialog: shows the Windows Forms folder or file dialog.
Namespace Microsoft.WindowsAPICodePack.Dialogs

    Public Enum CommonFileDialogResult
        None
        Ok
        Cancel
    End Enum

    Public Class CommonOpenFileDialog
        Implements IDisposable

        Public Sub New(title As String)
            Me.Title = title
        End Sub

        Public Property Title As String
        Public Property IsFolderPicker As Boolean
        Public Property InitialDirectory As String
        Public Property DefaultDirectory As String
        Public Property AddToMostRecentlyUsedList As Boolean = True
        Public Property AllowNonFileSystemItems As Boolean
        Public Property EnsureFileExists As Boolean
        Public Property EnsurePathExists As Boolean
        Public Property EnsureReadOnly As Boolean
        Public Property EnsureValidNames As Boolean
        Public Property ShowPlacesList As Boolean = True
        Public Property ShowHiddenItems As Boolean
        Public Property Multiselect As Boolean
        Public Property FileName As String

        Public Function ShowDialog() As CommonFileDialogResult
            Dim sDir As String = If(String.IsNullOrEmpty(InitialDirectory), DefaultDirectory, InitialDirectory)
            If IsFolderPicker Then
                Using dlg As New FolderBrowserDialog With {.Description = Title, .SelectedPath = sDir}
                    If dlg.ShowDialog() <> DialogResult.OK Then Return CommonFileDialogResult.Cancel
                    FileName = dlg.SelectedPath
                End Using
            Else
                Using dlg As New OpenFileDialog With {.Title = Title, .InitialDirectory = sDir, .Multiselect = Multiselect, .CheckFileExists = EnsureFileExists,
                                                      .CheckPathExists = EnsurePathExists, .ReadOnlyChecked = EnsureReadOnly, .ValidateNames = EnsureValidNames}
                    If dlg.ShowDialog() <> DialogResult.OK Then Return CommonFileDialogResult.Cancel
                    FileName = dlg.FileName
                End Using
            End If
            Return CommonFileDialogResult.Ok
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace
