' Lets the user register a product key against a serial number and closes only by its own buttons.
' On load it clears the eight four-part boxes, refills them from the hyphenated strings in
' LanrimexCommonSettings.Instance, and locks the key boxes and OK button when CheckKey already
' passes. CheckKey compares mdlKeygen.Generate on the joined serial with the joined key and is
' used both at load and on OK. The pv_bWindowClose flag is shared by the button handlers and
' Closing, so only OK after a valid key or Cancel lets the window close.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class UsrRegistWindow

    ''' <summary>
    ''' Set to True only just before Me.Close() in btnOK_Click and btnCancel_Click; while False,
    ''' Closing cancels every close request.
    ''' </summary>
    Dim pv_bWindowClose As Boolean = False


    Private Sub UsrRegistWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim objWNClose As New WindowNotClose()

        objWNClose.DisabledCloseButton(Me)

        ' Runs before the stored values are copied in, so any box whose stored string is not 19
        ' characters stays empty.
        Call ClearScreen()

        Dim strWork As String = LanrimexCommonSettings.Instance.serialKey
        ' A 19-character value is taken as four 4-character groups split by hyphens:
        ' "ABCD-EFGH-IJKL-MNOP" yields ABCD, EFGH, IJKL and MNOP from offsets 0, 5, 10 and 15.
        ' Other lengths leave the boxes empty and editable.
        If LanrimexCommonSettings.Instance.serialKey.Length = 19 Then
            txtSerial_1.Text = strWork.Substring(0, 4)
            txtSerial_2.Text = strWork.Substring(5, 4)
            txtSerial_3.Text = strWork.Substring(10, 4)
            txtSerial_4.Text = strWork.Substring(15, 4)
            ' The serial boxes are locked whenever a stored serial is found, even if the stored
            ' key does not match it.
            txtSerial_1.IsEnabled = False
            txtSerial_2.IsEnabled = False
            txtSerial_3.IsEnabled = False
            txtSerial_4.IsEnabled = False
        End If
        strWork = Nothing

        strWork = LanrimexCommonSettings.Instance.regKey
        If strWork.Length = 19 Then
            txtKey_1.Text = strWork.Substring(0, 4)
            txtKey_2.Text = strWork.Substring(5, 4)
            txtKey_3.Text = strWork.Substring(10, 4)
            txtKey_4.Text = strWork.Substring(15, 4)
        End If
        strWork = Nothing

        ' CheckKey reads the boxes just filled, so a stored key that no longer matches the serial
        ' leaves the key boxes and OK enabled for re-entry.
        If CheckKey() = True Then
            txtKey_1.IsEnabled = False
            txtKey_2.IsEnabled = False
            txtKey_3.IsEnabled = False
            txtKey_4.IsEnabled = False
            btnOK.IsEnabled = False
            lblMessage.Foreground = Brushes.Gray
            lblStatus.Content = "登録済"
        Else
            lblStatus.Content = "未登録"
        End If
    End Sub

    Private Sub UsrRegistWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Cancels every close not preceded by setting pv_bWindowClose, so the title bar and system
        ' close paths do nothing.
        If pv_bWindowClose = True Then
            e.Cancel = False
        Else
            e.Cancel = True
        End If
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        Try

            ' Only the serial boxes are checked for blanks here; empty key boxes fall through to
            ' CheckKey and are reported as an invalid key.
            If txtSerial_1.Text.Trim() = "" Or txtSerial_2.Text.Trim() = "" Or txtSerial_3.Text.Trim() = "" Or txtSerial_4.Text.Trim() = "" Then
                MessageBox.Show("シリアルNo.が入力されていません", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If

            If CheckKey() = True Then
                ' Saved in the same hyphenated 19-character layout that the Loaded handler splits,
                ' as long as each box holds four characters.
                LanrimexCommonSettings.Instance.serialKey = txtSerial_1.Text.Trim() + "-" + txtSerial_2.Text.Trim() + "-" + txtSerial_3.Text.Trim() + "-" + txtSerial_4.Text.Trim()
                LanrimexCommonSettings.Instance.regKey = txtKey_1.Text.Trim() + "-" + txtKey_2.Text.Trim() + "-" + txtKey_3.Text.Trim() + "-" + txtKey_4.Text.Trim()

                ' The key is written to settings first, so WriteRegistInfo receives the hyphenated
                ' string just built.
                Call WriteRegistInfo(LanrimexCommonSettings.Instance.regKey)

                MessageBox.Show("キー登録が完了しました。", "メッセージ", MessageBoxButton.OK, MessageBoxImage.Information)

                pv_bWindowClose = True
                Me.Close()
            Else
                MessageBox.Show("シリアルNo.に対するキーが不正です。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Exit Sub
            End If
        Catch ex As Exception
            ' Reports the handler name with the VB Err number and description; the window stays
            ' open because the flag is not set.
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" + CStr(Err.Number) + vbCrLf + Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        pv_bWindowClose = True
        Me.Close()
    End Sub

    Private Sub txtSerial_1_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtSerial_1.TextChanged
        Try
            ' Moves focus to the next box once this one reaches MaxLength. If MaxLength were 0,
            ' clearing the box would also move focus. Errors are ignored.
            If txtSerial_1.Text.Length = txtSerial_1.MaxLength Then
                txtSerial_2.Focus()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub txtSerial_2_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtSerial_2.TextChanged
        Try
            If txtSerial_2.Text.Length = txtSerial_2.MaxLength Then
                txtSerial_3.Focus()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub txtSerial_3_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtSerial_3.TextChanged
        Try
            If txtSerial_3.Text.Length = txtSerial_3.MaxLength Then
                txtSerial_4.Focus()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub txtSerial_4_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtSerial_4.TextChanged
        Try
            If txtSerial_4.Text.Length = txtSerial_4.MaxLength Then
                txtKey_1.Focus()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub txtKey_1_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtKey_1.TextChanged
        Try
            If txtKey_1.Text.Length = txtKey_1.MaxLength Then
                txtKey_2.Focus()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub txtKey_2_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtKey_2.TextChanged
        Try
            If txtKey_2.Text.Length = txtKey_2.MaxLength Then
                txtKey_3.Focus()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub txtKey_3_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtKey_3.TextChanged
        Try
            If txtKey_3.Text.Length = txtKey_3.MaxLength Then
                txtKey_4.Focus()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub txtKey_4_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtKey_4.TextChanged
        Try
            If txtKey_4.Text.Length = txtKey_4.MaxLength Then
                btnOK.Focus()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns False by default, and also when Generate throws (after showing the error). The
    ''' serial parts are joined without separators but the key parts with hyphens, so a match needs
    ''' Generate to return the hyphenated form, e.g. Generate("ABCDEFGHIJKLMNOP") equal to
    ''' "WXYZ-...".
    ''' </summary>
    Private Function CheckKey() As Boolean
        CheckKey = False

        Try
            If mdlKeygen.Generate(txtSerial_1.Text.Trim() + txtSerial_2.Text.Trim() + txtSerial_3.Text.Trim() + txtSerial_4.Text.Trim()) = txtKey_1.Text.Trim() + "-" + txtKey_2.Text.Trim() + "-" + txtKey_3.Text.Trim() + "-" + txtKey_4.Text.Trim() Then
                CheckKey = True
            End If
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" + CStr(Err.Number) + vbCrLf + Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Setting each Text fires that box's TextChanged handler, which can shift focus while the
    ''' boxes are being reset.
    ''' </summary>
    Private Sub ClearScreen()

        Try
            txtSerial_1.Text = ""
            txtSerial_2.Text = ""
            txtSerial_3.Text = ""
            txtSerial_4.Text = ""
            txtKey_1.Text = ""
            txtKey_2.Text = ""
            txtKey_3.Text = ""
            txtKey_4.Text = ""
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name + "#" + CStr(Err.Number) + vbCrLf + Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally

        End Try

    End Sub

End Class
