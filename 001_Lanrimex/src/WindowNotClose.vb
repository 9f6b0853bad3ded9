' Greys out the Close item in the system menu of the window that hosts a given visual, by calling
' user32 through P/Invoke.
Imports System
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Interop

Public Class WindowNotClose
    <DllImport("user32.dll")> _
    Public Shared Function GetSystemMenu(ByVal hWnd As IntPtr, ByVal bRevert As Boolean) As IntPtr
    End Function

    <DllImport("user32.dll")> _
    Public Shared Function EnableMenuItem(ByVal hWnd As IntPtr, ByVal uIDEnableItem As UInt32, ByVal uEnable As UInt32) As Boolean
    End Function

    Private Const MF_BYCOMMAND As UInt32 = &H0
    Private Const MF_GRAYED As UInt32 = &H1
    Private Const SC_CLOSE As UInt32 = &HF060

    Private hwndSource As HwndSource = Nothing

    Public Sub DisabledCloseButton(ByVal winHndl As Object)
        ' The visual must already sit in a window with an HwndSource, or FromVisual returns
        ' Nothing and Handle fails. Because MF_BYCOMMAND is zero, passing MF_GRAYED alone still
        ' treats SC_CLOSE as a command ID.
        Dim systemMenuHandle As IntPtr = GetSystemMenu(DirectCast(PresentationSource.FromVisual(winHndl), HwndSource).Handle, False)
        If (systemMenuHandle <> IntPtr.Zero) Then
            EnableMenuItem(systemMenuHandle, SC_CLOSE, MF_GRAYED)
        End If
    End Sub

End Class
