' Shows a dialog that asks how data should be referenced, with its label naming the disk passed to
' the constructor. Each of the three buttons stores a code in pb_nResult (1, 2 or 3) and then
' closes the window. The Closing handler cancels any close that a button did not start.
Imports System
Imports System.ComponentModel
Imports System.Windows
Imports System.Printing
Imports System.Windows.Controls
Imports System.Data.OleDb

Public Class DataRefWindow
    Dim pv_bWindowClose As Boolean = False

    Dim pv_sCDROM As String = ""
    ''' <summary>
    ''' The caller reads this after the window closes; it stays 0 if no button was pressed.
    ''' </summary>
    Public pb_nResult As Integer = 0

    Public Sub New(sDisk As String)

        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        pv_sCDROM = sDisk

    End Sub

    Private Sub DataRefWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim WindowNotClose As New WindowNotClose
        WindowNotClose.DisabledCloseButton(Me)

        lblInsert.Content = "CD-ROMから参照する場合は「" & pv_sCDROM & "」ディスクをセットして"

    End Sub

    Private Sub DataRefWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        If pv_bWindowClose Then
            e.Cancel = False
        Else
            e.Cancel = True
        End If
    End Sub

    Private Sub btnCDROM_Click(sender As Object, e As RoutedEventArgs) Handles btnCDROM.Click
        pb_nResult = 1

        pv_bWindowClose = True
        Me.Close()
    End Sub

    Private Sub btnContinue_Click(sender As Object, e As RoutedEventArgs) Handles btnContinue.Click
        pb_nResult = 2

        pv_bWindowClose = True
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        pb_nResult = 3

        pv_bWindowClose = True
        Me.Close()
    End Sub

End Class
