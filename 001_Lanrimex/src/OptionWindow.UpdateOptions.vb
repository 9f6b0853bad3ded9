' Radio-button handlers in the forced-update section of the option window enable or disable
' dependent panels. Target-scope buttons toggle the update-contents group box, but only when the
' Windows user level is not "normal". File-update-mode buttons enable the parts panel only for
' Parts. UI-update-mode buttons enable the auto panel only for Auto. Each assignment sits in a Try
' whose exceptions are ignored.
Imports Microsoft.Win32
Imports C1.WPF
Imports System.Windows
Imports System.Windows.Controls


Partial Public Class OptionWindow
    Inherits System.Windows.Window

#Region "強制アップデート"

    'ターゲット日付一括変更　All選択時イベント
    Private Sub rdoTargetAll_Checked(sender As Object, e As RoutedEventArgs) Handles rdoTargetAll.Checked
        ' Both sides are lowercased, so "Normal" or "NORMAL" also skip the change, leaving the
        ' group box state untouched for normal users.
        If LanrimexSettings.Instance.userLevelWindows.ToLower <> "normal".ToLower Then
            Try
                gboxUpdateContents.IsEnabled = True
            Catch ex As Exception

            End Try
        End If
    End Sub

    'ターゲット個別指定　NotAll選択時イベント
    Private Sub rdoTargetNotAll_Checked(sender As Object, e As RoutedEventArgs) Handles rdoTargetNotAll.Checked
        ' Same user-level rule as the All handler; choosing NotAll disables the contents.
        If LanrimexSettings.Instance.userLevelWindows.ToLower <> "normal".ToLower Then
            Try
                gboxUpdateContents.IsEnabled = False
            Catch ex As Exception

            End Try
        End If
    End Sub

    'ファイル更新方式指定　All択時イベント
    Private Sub rdoUpdateFileAll_Checked(sender As Object, e As RoutedEventArgs) Handles rdoUpdateFileAll.Checked
        Try
            ' All and Manual both disable the parts panel.
            spnlUpdateFileParts.IsEnabled = False
        Catch ex As Exception

        End Try
    End Sub

    'ファイル更新方式指定　Parts択時イベント
    Private Sub rdoUpdateFileParts_Checked(sender As Object, e As RoutedEventArgs) Handles rdoUpdateFileParts.Checked
        Try
            spnlUpdateFileParts.IsEnabled = True
        Catch ex As Exception

        End Try
    End Sub

    'ファイル更新方式指定　Manual択時イベント
    Private Sub rdoUpdateFileManual_Checked(sender As Object, e As RoutedEventArgs) Handles rdoUpdateFileManual.Checked
        Try
            spnlUpdateFileParts.IsEnabled = False
        Catch ex As Exception

        End Try
    End Sub

    'UI更新方式指定　Auto択時イベント
    Private Sub rdoUpdateAuto_Checked(sender As Object, e As RoutedEventArgs) Handles rdoUpdateAuto.Checked
        Try
            spnlUpdateAutoParts.IsEnabled = True
        Catch ex As Exception

        End Try
    End Sub

    'UI更新方式指定　Manual択時イベント
    Private Sub rdoUpdateManual_Checked(sender As Object, e As RoutedEventArgs) Handles rdoUpdateManual.Checked
        Try
            ' Manual disables the auto options.
            spnlUpdateAutoParts.IsEnabled = False
        Catch ex As Exception

        End Try
    End Sub

#End Region
End Class
