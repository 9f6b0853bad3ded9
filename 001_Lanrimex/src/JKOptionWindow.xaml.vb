' Lets the user edit three search terms and one exclusion term, filled in first from the
' constructor's arguments, and combines them into one query string in sResult. On OK, ConvJK
' cleans the text boxes in place. Only if it succeeds are the boxes copied back to sJK1–sJK3 and
' sNOT, and the query built with AND or OR between terms and a leading minus on the exclusion.
' Cancel empties sResult, and the Closing handler blocks any close not started by OK or Cancel.
Imports System.Runtime.InteropServices
Imports System
Imports System.ComponentModel
Imports System.Windows
Imports System.Printing
Imports System.Windows.Controls
Imports System.Data.OleDb

Public Class JKOptionWindow
    ''' <summary>
    ''' Empty after Cancel; the caller reads this after the window closes.
    ''' </summary>
    Public sResult As String = ""

    Public sJK1 As String = ""
    Public sJK2 As String = ""
    Public sJK3 As String = ""
    Public sNOT As String = ""

    Dim pv_bWindowClose As Boolean = False

    Public Sub New(Optional sArgJK1 As String = "", Optional sArgJK2 As String = "", Optional sArgJK3 As String = "", Optional sArgNOT As String = "")

        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        sJK1 = sArgJK1
        sJK2 = sArgJK2
        sJK3 = sArgJK3
        sNOT = sArgNOT

    End Sub

    Private Sub JKOptionWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim WindowNotClose As New WindowNotClose
        WindowNotClose.DisabledCloseButton(Me)

        ' AND is selected on every load, whatever operator produced an earlier query.
        optAND.IsChecked = True

        txtJK1.Text = sJK1
        txtJK2.Text = sJK2
        txtJK3.Text = sJK3
        txtNOT.Text = sNOT

    End Sub

    Private Sub JKOptionWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        If pv_bWindowClose Then
            e.Cancel = False
        Else
            e.Cancel = True
        End If
    End Sub
    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click

        ' If cleaning fails, the fields keep their old values and the window stays open.
        If ConvJK() Then
            sJK1 = txtJK1.Text
            sJK2 = txtJK2.Text
            sJK3 = txtJK3.Text
            sNOT = txtNOT.Text

            ' A separator goes before a term only when an earlier term is non-empty, and the
            ' exclusion gets a space only when some term comes before it. Example with AND: terms
            ' "a", empty and "c" with exclusion x give "a" AND "c" -x. With every box empty the
            ' result is empty.
            sResult = sJK1 & IIf("" <> sJK2, IIf("" <> sJK1, IIf(optAND.IsChecked, " AND ", " OR "), "") & sJK2, "") _
                    & IIf("" <> sJK3, IIf("" <> sJK1 Or "" <> sJK2, IIf(optAND.IsChecked, " AND ", " OR "), "") & sJK3, "") _
                    & IIf("" <> sNOT, IIf("" <> sJK1 Or "" <> sJK2 Or "" <> sJK3, " ", "") & "-" & sNOT, "")

            pv_bWindowClose = True
            Me.Close()

        End If

    End Sub

    ''' <summary>
    ''' Only the boxes are cleared; the sJK fields and sResult change only on OK.
    ''' </summary>
    Private Sub btnClear_Click(sender As Object, e As RoutedEventArgs) Handles btnClear.Click
        txtJK1.Text = ""
        txtJK2.Text = ""
        txtJK3.Text = ""
        txtNOT.Text = ""
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As RoutedEventArgs) Handles btnCancel.Click
        sResult = ""

        pv_bWindowClose = True
        Me.Close()

    End Sub

    ''' <summary>
    ''' Cleans all four boxes in place and returns True, or shows the error and returns False if
    ''' anything throws.
    ''' </summary>
    Private Function ConvJK() As Boolean

        ConvJK = False

        Try

            txtJK1.Text = Trim(txtJK1.Text.Replace("　", " "))
            While 0 < InStr(txtJK1.Text, "  ", CompareMethod.Text)
                txtJK1.Text = txtJK1.Text.Replace("  ", " ")
            End While
            ' Typographic left and right double quotation marks become plain double quotes, so the
            ' wrapping check below sees them.
            txtJK1.Text = txtJK1.Text.Replace(ChrW(&H201C).ToString(), """")
            txtJK1.Text = txtJK1.Text.Replace(ChrW(&H201D).ToString(), """")

            txtJK2.Text = Trim(txtJK2.Text.Replace("　", " "))
            While 0 < InStr(txtJK2.Text, "  ", CompareMethod.Text)
                txtJK2.Text = txtJK2.Text.Replace("  ", " ")
            End While
            txtJK2.Text = txtJK2.Text.Replace(ChrW(&H201C).ToString(), """")
            txtJK2.Text = txtJK2.Text.Replace(ChrW(&H201D).ToString(), """")

            txtJK3.Text = Trim(txtJK3.Text.Replace("　", " "))
            While 0 < InStr(txtJK3.Text, "  ", CompareMethod.Text)
                txtJK3.Text = txtJK3.Text.Replace("  ", " ")
            End While
            txtJK3.Text = txtJK3.Text.Replace(ChrW(&H201C).ToString(), """")
            txtJK3.Text = txtJK3.Text.Replace(ChrW(&H201D).ToString(), """")

            txtNOT.Text = Trim(txtNOT.Text.Replace("　", " "))
            While 0 < InStr(txtNOT.Text, "  ", CompareMethod.Text)
                txtNOT.Text = txtNOT.Text.Replace("  ", " ")
            End While
            txtNOT.Text = txtNOT.Text.Replace(ChrW(&H201C).ToString(), """")
            txtNOT.Text = txtNOT.Text.Replace(ChrW(&H201D).ToString(), """")

            Dim sWork As String = ""

            ' A term that is only an apostrophe, one quote or two quotes is emptied. Any other
            ' non-empty term is wrapped in quotes, adding only the missing side, so abc and "abc
            ' both become "abc".
            sWork = txtJK1.Text
            If 0 < sWork.Length Then
                If sWork = "'" Then
                    sWork = ""
                ElseIf sWork = """" Then
                    sWork = ""
                ElseIf sWork = """""" Then
                    sWork = ""
                Else
                    If sWork.Substring(0, 1) <> """" Then
                        sWork = """" & sWork
                    End If
                    If sWork.Substring(sWork.Length - 1, 1) <> """" Then
                        sWork = sWork & """"
                    End If
                End If
            End If
            txtJK1.Text = sWork

            sWork = txtJK2.Text
            If 0 < sWork.Length Then
                If sWork = "'" Then
                    sWork = ""
                ElseIf sWork = """" Then
                    sWork = ""
                ElseIf sWork = """""" Then
                    sWork = ""
                Else
                    If sWork.Substring(0, 1) <> """" Then
                        sWork = """" & sWork
                    End If
                    If sWork.Substring(sWork.Length - 1, 1) <> """" Then
                        sWork = sWork & """"
                    End If
                End If
            End If
            txtJK2.Text = sWork

            sWork = txtJK3.Text
            If 0 < sWork.Length Then
                If sWork = "'" Then
                    sWork = ""
                ElseIf sWork = """" Then
                    sWork = ""
                ElseIf sWork = """""" Then
                    sWork = ""
                Else
                    If sWork.Substring(0, 1) <> """" Then
                        sWork = """" & sWork
                    End If
                    If sWork.Substring(sWork.Length - 1, 1) <> """" Then
                        sWork = sWork & """"
                    End If
                End If
            End If
            txtJK3.Text = sWork

            ' The exclusion term gets the same emptying of quote-only input but is not wrapped in
            ' quotes.
            sWork = txtNOT.Text
            If 0 < sWork.Length Then
                If sWork = "'" Then
                    sWork = ""
                ElseIf sWork = """" Then
                    sWork = ""
                ElseIf sWork = """""" Then
                    sWork = ""
                End If
            End If
            txtNOT.Text = sWork

            ConvJK = True

        Catch ex As Exception
            ' ConvJK is still False here, so btnOK leaves the window open.
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Function

End Class
