' Shows, for each fiscal year from the current one back to 2000, whether question data is set up
' and whether it is supported, and offers two ways out. The window can close only through its two
' buttons, since each sets the close flag before calling Close. After closing, the caller reads
' IsConfigNow to learn whether the user asked to configure now.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Class SearchNendoWindow
    ''' <summary>
    ''' Closing cancels every close attempt while this is False, so the title bar cannot dismiss the
    ''' window.
    ''' </summary>
    Private pv_bWindowClose As Boolean = False
    Private pv_bConfigNow As Boolean = False

    Private Sub SearchNendoWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim clswnc As New WindowNotClose
        clswnc.DisabledCloseButton(Me)

        Dim strData1 As String = ""
        Dim strData2 As String = ""
        Dim strData3 As String = ""

        ' Years run from newest to oldest, and i - 2000 indexes the settings arrays: for 2019 the
        ' index is 19 and the Heisei number is 2019 - 1988 = 31.
        For i As Integer = CInt(NENDO_NOW) To 2000 Step -1
            strData1 = strData1 & i.ToString("D4") & "年度（平成" & (i - 1988).ToString("D2") & "年度）" & vbCrLf
            strData2 &= IIf(IsExistDataDir(i, LanrimexCommonSettings.Instance.dataDir(i - 2000)), "○", "×") & vbCrLf
            strData3 &= IIf(LanrimexUserSettings.Instance.support(i - 2000), "○", "×") & vbCrLf
        Next
        ' Each built string ends with vbCrLf, so its last two characters are cut to avoid an empty
        ' final row in the label.
        CType(Me.FindName("RefA"), Label).Content = strData1.Substring(0, strData1.Length - 2)
        CType(Me.FindName("RefB"), Label).Content = strData2.Substring(0, strData2.Length - 2)
        CType(Me.FindName("RefC"), Label).Content = strData3.Substring(0, strData3.Length - 2)

        ' The year range starts one below NENDO_NOW, so a NENDO_NOW of 2019 shows 2018～2000.
        lblHint.Content = "・Lanrimex2019では2019年度の問題データの参照が可能です" & vbCrLf &
                          "・Lanrimex" & (CInt(NENDO_NOW) - 1).ToString("D4") & "～2000をお持ちの場合、その問題データをセットアップ" & vbCrLf &
                          "　することで、その年度の問題データの参照も可能になります"
    End Sub

    Private Sub SearchNendoWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        If pv_bWindowClose Then
            e.Cancel = False
        Else
            e.Cancel = True
        End If
    End Sub

    Private Sub btnConfigNow_Click(sender As Object, e As RoutedEventArgs) Handles btnConfigNow.Click
        Try
            LanrimexUserSettings.Instance.enableNendoDialog = True
            SetRegValue("EnableNendoDialog", LanrimexUserSettings.Instance.enableNendoDialog.ToString)
        Catch ex As Exception
            ' A failed save is only reported, and the window still closes with IsConfigNow
            ' returning True.
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        pv_bConfigNow = True
        pv_bWindowClose = True

        Me.Close()
    End Sub

    Private Sub btnOK_Click(sender As Object, e As RoutedEventArgs) Handles btnOK.Click
        ' Only a ticked box turns the dialog off in both the settings object and the registry;
        ' otherwise nothing is saved.
        If chkDontCare.IsChecked Then
            Try
                LanrimexUserSettings.Instance.enableNendoDialog = False
                SetRegValue("EnableNendoDialog", LanrimexUserSettings.Instance.enableNendoDialog.ToString)
            Catch ex As Exception
                MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
            End Try
        End If

        pv_bWindowClose = True

        Me.Close()
    End Sub

    Public Function IsConfigNow() As Boolean
        Return pv_bConfigNow
    End Function

    Public Sub New()

        ' この呼び出しは、デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub
End Class
