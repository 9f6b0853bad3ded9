' Opens, or only checks for, the per-question files (sound, PDF, text, document and Wp files)
' behind the selected row of the fgResult or fgWel grid, and turns their existence into the
' enabled and visible state of the preview controls, buttons and context menus. ShowCurrentPreview
' is the entry point. It calls the Open* functions in probe mode (bExistCheck True), so each one
' only reports whether its file exists and opens nothing. The same functions open the file when
' called with probe mode off. DisabledPreview is the reverse path, used for multi-selection or no
' selection. The two fields pv_fgBeforePreviewGrid and pv_nBeforePreviewRow remember the last
' previewed grid and row, so reselecting the same row does no work.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Imports C1.WPF.FlexGrid

Partial Public Class MainWindow
    Inherits Window


    ''' <summary>
    ''' Refreshes the preview area for the grid's current row. It probes every file type first, then
    ''' calls ShowPreview with the row's IDs, then enables each button and menu item only if its
    ''' file was found. With bMultiSelect True, the whole preview is shut down instead.
    ''' </summary>
    Private Sub ShowCurrentPreview(ByVal fgGrid As C1FlexGrid, Optional ByVal bMultiSelect As Boolean = False)
        Try
            ' Exit Try jumps past every later step, so a multi-selection never reaches the row
            ' cache or the file probes.
            If bMultiSelect = True Then
                DisabledPreview(fgGrid)
                Exit Try
            End If

            Dim nSelectRow As Integer
            Dim nFileID As Integer, nDaimonID As Integer

            ' The second = is a comparison in VB, so the text box becomes read-only exactly when
            ' the lock button's tooltip currently equals TIPS_BTNLOCK; the lock state is carried
            ' by the tooltip text.
            rtxtKaniHyouji.IsReadOnly = btnLockKaniHyouji.ToolTip = TIPS_BTNLOCK
            btnTextSizeS.IsEnabled = True
            btnTextSizeM.IsEnabled = True
            btnTextSizeL.IsEnabled = True
            btnLockKaniHyouji.IsEnabled = True
            btnSizeKaniHyouji.IsEnabled = True
            txtBikou.IsEnabled = True
            btnLockBikou.IsEnabled = True
            txtMemo.IsEnabled = True
            btnLockMemo.IsEnabled = True
            txtSourceText.IsEnabled = True
            MenuEEditPDF.IsEnabled = True
            MenuEEditText.IsEnabled = True
            MenuEEditDoc.IsEnabled = True

            ' Shows the per-row context menu items and hides the "all check" items;
            ' DisabledPreview does the opposite, so the two must stay in step.
            If fgGrid Is fgResult Then
                ContextMenuResult_TrayIn.Visibility = Visibility.Visible
                ContextMenuResult_CheckOn.Visibility = Visibility.Visible
                ContextMenuResult_CheckOff.Visibility = Visibility.Visible
                ContextMenuResult_Separator.Visibility = Visibility.Visible
                ContextMenuResult_Mondai.Visibility = Visibility.Visible
                ContextMenuResult_Kaitou.Visibility = Visibility.Visible
                ContextMenuResult_PDF.Visibility = Visibility.Visible
                ContextMenuResult_TXT.Visibility = Visibility.Visible
                ContextMenuResult_WpApp.Visibility = Visibility.Visible
                ContextMenuResult_WpAppAll.Visibility = Visibility.Visible
                ContextMenuResult_AllCheckOn.Visibility = Visibility.Collapsed
                ContextMenuResult_AllCheckOff.Visibility = Visibility.Collapsed
            ElseIf fgGrid Is fgWel Then
                ContextMenuWel_PDF.Visibility = Visibility.Visible
                ContextMenuWel_TXT.Visibility = Visibility.Visible
                ContextMenuWel_WpApp.Visibility = Visibility.Visible
                ContextMenuWel_WpAppAll.Visibility = Visibility.Visible
                ContextMenuWel_AllCheckOn.Visibility = Visibility.Collapsed
                ContextMenuWel_AllCheckOff.Visibility = Visibility.Collapsed
            End If

            '表示している内容と一緒なら何もしない
            nSelectRow = fgGrid.SelectedIndex

            ' Same grid and same row as the last preview means nothing to redo. The controls above
            ' have already been enabled by this point, before the early return.
            If pv_fgBeforePreviewGrid IsNot Nothing AndAlso fgGrid Is pv_fgBeforePreviewGrid AndAlso nSelectRow = pv_nBeforePreviewRow Then
                Return
            End If

            ' The cache is updated before the row is validated, so a negative row is remembered
            ' too; DisabledPreview later resets the row to -1.
            pv_fgBeforePreviewGrid = fgGrid
            pv_nBeforePreviewRow = nSelectRow

            If 0 <= nSelectRow Then
                '問題ファイルの存在チェック
                GetFileID(fgGrid, nSelectRow, nFileID, nDaimonID)

                ' The preview is cleared only when both IDs are negative; one valid ID is enough
                ' to show it.
                If nFileID < 0 AndAlso nDaimonID < 0 Then
                    'プレビュー表示をクリアする
                    ClearPreview()
                    Exit Try
                End If

                ' This method only ever disables the sound menu; it never re-enables it for
                ' subject "E".
                If MY_SUBJECT_CODE <> "E" Then
                    '「E」以外は音声メニューを使用不可にする
                    MenuEOpenSound.IsEnabled = False
                End If

                ' Each call runs in probe mode and returns True only if its file exists. The two
                ' OpenDocFile calls differ only in their first flag; their results drive btnMondai
                ' and btnKaitou respectively.
                Dim bExist_DOCM = OpenDocFile(fgGrid, False, True)
                Dim bExist_DOCT = OpenDocFile(fgGrid, True, True)
                Dim bExist_PDF = OpenFile("PDF", fgGrid, True)
                Dim bExist_TXT = OpenTxtFile(fgGrid, True)

                Dim bExist_WpAppAll = OpenWpFile(True, fgGrid, True, False)
                Dim bExist_WpApp = OpenWpFile(False, fgGrid, True, False)
                ' The answer button needs both the Wp answer file and the grid's 解答 cell equal to
                ' pv_sKaitouExist. AndAlso skips reading the cell when the file is missing.
                Dim bExist_WpAnsApp = OpenWpFile(False, fgGrid, True, True) AndAlso GetStringFromGrid(fgGrid, nSelectRow, "解答") = pv_sKaitouExist
                Dim bExist_InfoApp = OpenFileInfo(fgGrid, True)

                ' ShowPreview runs before the year is parsed, so the preview still appears even if
                ' the CInt below throws into the Catch.
                ShowPreview(nFileID, nDaimonID)

                ' A non-numeric 年度 cell makes CInt throw, which lands in the Catch and its error
                ' box, leaving the buttons in whatever state they had.
                Dim nYear As Integer = CInt(GetStringFromGrid(fgGrid, nSelectRow, "年度"))

                Dim bDataSetup As Boolean = IsDataSetup(nYear)
                ' When the year's data is not set up, every open button and edit menu is disabled
                ' regardless of the probe results.
                If bDataSetup = False Then
                    btnMondai.IsEnabled = False
                    btnKaitou.IsEnabled = False
                    btnDispPDF.IsEnabled = False
                    btnDispText.IsEnabled = False
                    btnDispWpAppAll.IsEnabled = False
                    btnDispWpApp.IsEnabled = False
                    btnDispWpAppAns.IsEnabled = False
                    btnDispInfo.IsEnabled = False
                    MenuEEditPDF.IsEnabled = False
                    MenuEEditText.IsEnabled = False
                    MenuEEditDoc.IsEnabled = False

                    If fgGrid Is fgResult Then
                        ' Tray and check operations do not depend on files, so they stay usable
                        ' even without data set up.
                        ContextMenuResult_TrayIn.IsEnabled = True
                        ContextMenuResult_CheckOn.IsEnabled = True
                        ContextMenuResult_CheckOff.IsEnabled = True
                        ContextMenuResult_Separator.IsEnabled = True
                        ContextMenuResult_Mondai.IsEnabled = False
                        ContextMenuResult_Kaitou.IsEnabled = False
                        ContextMenuResult_PDF.IsEnabled = False
                        ContextMenuResult_TXT.IsEnabled = False
                        ContextMenuResult_WpApp.IsEnabled = False
                        ContextMenuResult_WpAppAll.IsEnabled = False
                    ElseIf fgGrid Is fgWel Then
                        ContextMenuWel_PDF.IsEnabled = False
                        ContextMenuWel_TXT.IsEnabled = False
                        ContextMenuWel_WpApp.IsEnabled = False
                        ContextMenuWel_WpAppAll.IsEnabled = False
                    End If
                Else
                    btnMondai.IsEnabled = bExist_DOCM
                    btnKaitou.IsEnabled = bExist_DOCT

                    btnDispPDF.IsEnabled = bExist_PDF

                    ' For year 2000 the text button and text edit menu stay disabled even when a
                    ' text file exists.
                    If nYear = 2000 Then
                        '2000年はテキストファイルは使わない
                        btnDispText.IsEnabled = False
                        MenuEEditText.IsEnabled = False
                    Else
                        btnDispText.IsEnabled = bExist_TXT
                        MenuEEditText.IsEnabled = bExist_TXT
                    End If

                    btnDispWpAppAll.IsEnabled = bExist_WpAppAll
                    btnDispWpApp.IsEnabled = bExist_WpApp
                    btnDispWpAppAns.IsEnabled = bExist_WpAnsApp
                    btnDispInfo.IsEnabled = bExist_InfoApp

                    MenuEEditPDF.IsEnabled = bExist_PDF
                    MenuEEditDoc.IsEnabled = bExist_WpAppAll
                End If

                ' This block runs only when the year's data is set up.
                If bDataSetup = False Then
                    ' The items were already set above.
                ElseIf fgGrid Is fgResult Then
                    ContextMenuResult_TrayIn.IsEnabled = True
                    ContextMenuResult_CheckOn.IsEnabled = True
                    ContextMenuResult_CheckOff.IsEnabled = True
                    ContextMenuResult_Separator.IsEnabled = True
                    ContextMenuResult_Mondai.IsEnabled = bExist_DOCM
                    ContextMenuResult_Kaitou.IsEnabled = bExist_DOCT
                    ContextMenuResult_PDF.IsEnabled = bExist_PDF
                    ' Repeats the year-2000 rule for the context menu, so the button and the menu
                    ' item agree.
                    ContextMenuResult_TXT.IsEnabled = IIf(nYear = 2000, False, bExist_TXT)
                    ContextMenuResult_WpApp.IsEnabled = bExist_WpApp
                    ContextMenuResult_WpAppAll.IsEnabled = bExist_WpAppAll

                ElseIf fgGrid Is fgWel Then
                    ContextMenuWel_PDF.IsEnabled = bExist_PDF
                    ContextMenuWel_TXT.IsEnabled = IIf(nYear = 2000, False, bExist_TXT)
                    ContextMenuWel_WpApp.IsEnabled = bExist_WpApp
                    ContextMenuWel_WpAppAll.IsEnabled = bExist_WpAppAll

                End If
            Else
                'プレビュー表示をクリアする
                DisabledPreview(fgGrid)
            End If

        Catch ex As Exception
            ' Reports the method name plus the VB Err number and description; the exception is not
            ' rethrown, so callers continue as if the call returned normally.
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" & Err.Number & Chr(13) & Chr(10) & Err.Description,
                            "エラー", MessageBoxButton.OK, MessageBoxImage.Error)

        End Try
    End Sub

    ''' <summary>
    ''' Puts the preview into its "nothing to show" state: it clears the content, disables every
    ''' preview control, and swaps the per-row context menu items for the "all check" items.
    ''' </summary>
    Private Sub DisabledPreview(ByVal fgGrid As C1FlexGrid)

        Try
            'プレビュー表示をクリアする
            ClearPreview()

            rtxtKaniHyouji.IsReadOnly = True
            btnTextSizeS.IsEnabled = False
            btnTextSizeM.IsEnabled = False
            btnTextSizeL.IsEnabled = False
            btnLockKaniHyouji.IsEnabled = False
            btnSizeKaniHyouji.IsEnabled = False
            txtBikou.IsEnabled = False
            btnLockBikou.IsEnabled = False
            txtMemo.IsEnabled = False
            btnLockMemo.IsEnabled = False
            txtSourceText.IsEnabled = False
            btnMondai.IsEnabled = False
            btnKaitou.IsEnabled = False
            btnDispPDF.IsEnabled = False
            btnDispText.IsEnabled = False
            btnDispWpAppAll.IsEnabled = False
            btnDispWpApp.IsEnabled = False
            btnDispWpAppAns.IsEnabled = False
            btnDispInfo.IsEnabled = False
            MenuEEditPDF.IsEnabled = False
            MenuEEditText.IsEnabled = False
            MenuEEditDoc.IsEnabled = False

            ' Forces the next ShowCurrentPreview on any non-negative row to pass the cache check
            ' and rebuild the preview.
            pv_nBeforePreviewRow = -1

            If fgGrid Is fgResult Then
                ContextMenuResult_TrayIn.Visibility = Visibility.Collapsed
                ContextMenuResult_CheckOn.Visibility = Visibility.Collapsed
                ContextMenuResult_CheckOff.Visibility = Visibility.Collapsed
                ContextMenuResult_Separator.Visibility = Visibility.Collapsed
                ContextMenuResult_Mondai.Visibility = Visibility.Collapsed
                ContextMenuResult_Kaitou.Visibility = Visibility.Collapsed
                ContextMenuResult_PDF.Visibility = Visibility.Collapsed
                ContextMenuResult_TXT.Visibility = Visibility.Collapsed
                ContextMenuResult_WpApp.Visibility = Visibility.Collapsed
                ContextMenuResult_WpAppAll.Visibility = Visibility.Collapsed
                ContextMenuResult_AllCheckOn.Visibility = Visibility.Visible
                ContextMenuResult_AllCheckOff.Visibility = Visibility.Visible
            ElseIf fgGrid Is fgWel Then
                ContextMenuWel_PDF.Visibility = Visibility.Collapsed
                ContextMenuWel_TXT.Visibility = Visibility.Collapsed
                ContextMenuWel_WpApp.Visibility = Visibility.Collapsed
                ContextMenuWel_WpAppAll.Visibility = Visibility.Collapsed
                ContextMenuWel_AllCheckOn.Visibility = Visibility.Visible
                ContextMenuWel_AllCheckOff.Visibility = Visibility.Visible

                ' On fgWel the "all check" items are enabled only when the grid has rows;
                ' fgResult's IsEnabled is left as it was.
                If 0 < fgGrid.Rows.Count Then
                    ContextMenuWel_AllCheckOn.IsEnabled = True
                    ContextMenuWel_AllCheckOff.IsEnabled = True

                Else
                    ContextMenuWel_AllCheckOn.IsEnabled = False
                    ContextMenuWel_AllCheckOff.IsEnabled = False

                End If

            End If
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" & Err.Number & Chr(13) & Chr(10) & Err.Description,
                            "エラー", MessageBoxButton.OK, MessageBoxImage.Error)

        End Try
    End Sub

    ''' <summary>
    ''' Plays the mp3 for the selected question through Process.Start. With bFileOpen False it opens
    ''' nothing and shows no message.
    ''' </summary>
    Private Function OpenFileSound(ByVal fgGrid As C1FlexGrid, Optional ByVal bFileOpen As Boolean = True) As Boolean
        Dim retValue As Boolean = False

        Try
            ' DoEvents lets the wait cursor paint before the file system work starts.
            Me.Cursor = Cursors.Wait
            DoEvents()

            Dim sMondaiCode As String = GetStringFromGrid(fgGrid, fgGrid.SelectedIndex, "問題コード")
            ' The path is dataDir indexed by year minus 2000, then "voice", then the first four
            ' code characters, then the full code plus ".mp3"; for example, a code for year 2005
            ' reads from dataDir(5). A code shorter than four characters throws into the outer
            ' Catch.
            Dim sSoundFileName As String = System.IO.Path.Combine(LanrimexCommonSettings.Instance.dataDir(GetYearFromFileName(sMondaiCode) - 2000), "voice", sMondaiCode.Substring(0, 4), sMondaiCode & ".mp3")

            If File.Exists(sSoundFileName) = False Then
                If bFileOpen = True Then
                    ' The cursor is reset before each message box so the dialog is not shown under
                    ' the wait cursor; Finally resets it again in every case.
                    Me.Cursor = Nothing
                    MessageBox.Show("指定されたファイルが存在しません。" & Chr(13) & Chr(10) & "ファイル名： " & sSoundFileName, "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                End If
            Else
                If bFileOpen = True Then
                    Try
                        System.Diagnostics.Process.Start(sSoundFileName)

                    Catch ex As Exception
                        Me.Cursor = Nothing
                        MessageBox.Show("mp3ファイルを再生できるプレーヤーがインストールされていません", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)

                    End Try
                End If
            End If
            ' Reached whether or not the file existed, so the result is True unless an exception
            ' escapes to the outer Catch; it does not report existence.
            retValue = True

        Catch ex As Exception
            Me.Cursor = Nothing
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" & Err.Number & Chr(13) & Chr(10) & Err.Description,
                            "エラー", MessageBoxButton.OK, MessageBoxImage.Error)

        Finally
            ' Restores the cursor on every exit path, including after the error box.
            Me.Cursor = Nothing

        End Try

        OpenFileSound = retValue

    End Function

    ''' <summary>
    ''' Opens, or with bExistCheck True only checks, a file whose location is set by sFileType. It
    ''' returns True exactly when the file exists, even if launching it then fails.
    ''' </summary>
    Private Function OpenFile(ByVal sFileType As String, ByVal fgGrid As C1FlexGrid, Optional ByVal bExistCheck As Boolean = False) As Boolean
        Dim retValue As Boolean = False

        Try
            Me.Cursor = Cursors.Wait
            DoEvents()

            Dim sTypeCaption As String
            Dim sExtName As String

            ' Matching uses ToUpper, so "pdf" and "PDF" both select the PDF branch. An unknown
            ' type gives an empty folder and suffix.
            Select Case sFileType.ToUpper
                Case "PDF"
                    sTypeCaption = "PDF"
                    sExtName = "0.PDF"

                Case "TXT"
                    sTypeCaption = "TXT0"
                    sExtName = "0.TXT"

                Case "WORD"
                    sTypeCaption = "Word"
                    sExtName = "0.DOC"

                Case "ICHITARO"
                    sTypeCaption = "Ichitaro"
                    sExtName = "0.jtd"

                Case Else
                    sTypeCaption = ""
                    sExtName = ""
            End Select

            Dim sMondaiCode As String = GetStringFromGrid(fgGrid, fgGrid.SelectedIndex, "問題コード")
            ' Only the first six code characters are used for both the year and the file name. For
            ' "PDF", the path is dataDir(year-2000)\PDF\first four characters\first six characters
            ' + "0.PDF". "TXT" here reads from the TXT0 folder, unlike OpenTxtFile.
            Dim sFileName As String = System.IO.Path.Combine(LanrimexCommonSettings.Instance.dataDir(GetYearFromFileName(sMondaiCode.Substring(0, 6)) - 2000), sTypeCaption, sMondaiCode.Substring(0, 4), sMondaiCode.Substring(0, 6) & sExtName)

            If File.Exists(sFileName) = False Then
                If bExistCheck = False Then
                    Me.Cursor = Nothing
                    MessageBox.Show("指定されたファイルが存在しません。" & Chr(13) & Chr(10) & "ファイル名：" & sFileName, "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                End If
            Else
                If bExistCheck = False Then
                    Try
                        System.Diagnostics.Process.Start(sFileName)

                    Catch ex As Exception
                        ' This test is case-sensitive, unlike the Select, so the reader message
                        ' appears only when the caller passed exactly "PDF"; launch failures for
                        ' other types are silent.
                        If sFileType = "PDF" Then
                            Me.Cursor = Nothing
                            MessageBox.Show("Acrobat Readerがインストールされていません。", "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                        End If

                    End Try
                End If
                ' Set for an existing file in both modes; this is what ShowCurrentPreview reads as
                ' bExist_PDF.
                retValue = True
            End If

        Catch ex As Exception
            Me.Cursor = Nothing
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" & Err.Number & Chr(13) & Chr(10) & Err.Description,
                            "エラー", MessageBoxButton.OK, MessageBoxImage.Error)

        Finally
            Me.Cursor = Nothing

        End Try

        OpenFile = retValue

    End Function

    ''' <summary>
    ''' Like OpenFile, but for the per-question text file, named from the full code rather than its
    ''' first six characters. Returns True exactly when the file exists.
    ''' </summary>
    Private Function OpenTxtFile(ByVal fgGrid As C1FlexGrid, Optional ByVal bExistCheck As Boolean = False) As Boolean
        Dim retValue As Boolean = False

        Try
            Me.Cursor = Cursors.Wait
            DoEvents()

            Dim sTypeCaption As String = "TXT"
            Dim sExtName As String = ".TXT"

            Dim sMondaiCode As String = GetStringFromGrid(fgGrid, fgGrid.SelectedIndex, "問題コード")
            ' The path is dataDir(year-2000)\TXT\first four code characters\full code + ".TXT".
            Dim sFileName As String = System.IO.Path.Combine(LanrimexCommonSettings.Instance.dataDir(GetYearFromFileName(sMondaiCode) - 2000), sTypeCaption, sMondaiCode.Substring(0, 4), sMondaiCode & sExtName)

            If File.Exists(sFileName) = False Then
                If bExistCheck = False Then
                    Me.Cursor = Nothing
                    MessageBox.Show("指定されたファイルが存在しません。" & Chr(13) & Chr(10) & "ファイル名：" & sFileName, "エラー", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                End If
            Else
                If bExistCheck = False Then
                    Try
                        System.Diagnostics.Process.Start(sFileName)

                    Catch ex As Exception

                    End Try
                End If
                retValue = True
            End If

        Catch ex As Exception
            Me.Cursor = Nothing
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" & Err.Number & Chr(13) & Chr(10) & Err.Description,
                            "エラー", MessageBoxButton.OK, MessageBoxImage.Error)

        Finally
            Me.Cursor = Nothing

        End Try

        OpenTxtFile = retValue

    End Function

    ''' <summary>
    ''' Chooses among OpenWpFile_A, _A2004, _B and _C by the question's year and bZenmon, building a
    ''' heading string for the variants that take one. On a successful real open, it then shows the
    ''' document-opened dialog.
    ''' </summary>
    Private Function OpenWpFile(ByVal bZenmon As Boolean, ByVal fgGrid As C1FlexGrid,
                                ByVal bExistCheck As Boolean, Optional ByVal bJumpAns As Boolean = False) As Boolean

        Dim bAns As Boolean = False
        Dim retValue As Boolean = False
        Dim nSelectRow As Integer
        Dim sMondaiCode As String
        Dim nDaimon As Integer
        Dim nYear As Integer
        Dim sDispString As String


        Try
            Me.Cursor = Cursors.Wait
            DoEvents()

            '表示している
            nSelectRow = fgGrid.SelectedIndex
            sMondaiCode = GetStringFromGrid(fgGrid, nSelectRow, "問題コード")
            ' Val turns a blank or non-numeric 大問 cell into 0 instead of throwing.
            nDaimon = Val(GetStringFromGrid(fgGrid, nSelectRow, "大問"))
            nYear = GetYearFromFileName(sMondaiCode)

            '問題番号をチェック
            If nYear >= 2004 Then  'A区分
                If bZenmon Then
                    ' The heading is the code with its last character replaced by "0", a line
                    ' break, then the year with 年, subject name and 非_NyushiInfo, then a blank
                    ' line. For example, a code ending in "3" is shown ending in "0".
                    sDispString = Strings.Left(sMondaiCode, sMondaiCode.Length - 1) & "0" & Chr(13) & Chr(10) & nYear.ToString & "年　" _
                                     & LanrimexSettings.Instance.subjectNameJP & "　" & GetStringFromGrid(fgGrid, nSelectRow, "非_NyushiInfo") _
                                     & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                    bAns = OpenWpFile_C(sMondaiCode, nYear, sDispString, bExistCheck)
                Else
                    ' For 2004 and later single items, probing uses OpenWpFile_A, but a real open
                    ' uses OpenWpFile_A2004 with the row's 非_CommonNo, so the probe and the open
                    ' go through different routines.
                    If bExistCheck Then
                        bAns = OpenWpFile_A(sMondaiCode, nYear, True, bJumpAns)
                    Else
                        bAns = OpenWpFile_A2004(sMondaiCode, nYear, bJumpAns, GetStringFromGrid(fgGrid, nSelectRow, "非_CommonNo"))
                    End If
                End If
            Else
                ' Before 2004, the whole question goes through OpenWpFile_A with no heading, while
                ' a single item goes to OpenWpFile_B with its 大問 number and a heading that keeps
                ' the full code.
                If bZenmon Then
                    bAns = OpenWpFile_A(sMondaiCode, nYear, bExistCheck, bJumpAns)

                Else
                    sDispString = sMondaiCode & Chr(13) & Chr(10) & nYear.ToString & "年　" _
                            & LanrimexSettings.Instance.subjectNameJP & "　" & GetStringFromGrid(fgGrid, nSelectRow, "非_NyushiInfo") _
                            & Chr(13) & Chr(10) & Chr(13) & Chr(10)

                    bAns = OpenWpFile_B(sMondaiCode, nYear, nDaimon, sDispString, bExistCheck, bJumpAns)
                End If
            End If

            retValue = bAns

        Catch ex As Exception
            Me.Cursor = Nothing
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" & Err.Number & Chr(13) & Chr(10) & Err.Description,
                            "エラー", MessageBoxButton.OK, MessageBoxImage.Error)

        Finally
            Me.Cursor = Nothing

        End Try

        ' Placed after Finally so the dialog appears with the normal cursor, and only when a file
        ' was actually opened, not during a probe.
        If retValue AndAlso bExistCheck = False Then
            ShowDialogDocOpened()
        End If

        OpenWpFile = retValue

    End Function

    ''' <summary>
    ''' Same routing as OpenWpFile, but for an explicit row instead of the selection. It never jumps
    ''' to the answer, uses OpenWpFile_A for all 2004-and-later single items, and shows no dialog
    ''' after opening.
    ''' </summary>
    Private Function OpenWpFileWithRow(ByVal bZenmon As Boolean, ByVal fgGrid As C1FlexGrid,
                                       ByVal nRow As Integer, Optional ByVal bExistCheck As Boolean = False) As Boolean

        Dim bAns As Boolean = False
        Dim retValue As Boolean = False
        Dim nSelectRow As Integer
        Dim sMondaiCode As String
        Dim nDaimon As Integer
        Dim nYear As Integer
        Dim sDispString As String


        Try
            Me.Cursor = Cursors.Wait
            DoEvents()

            nSelectRow = nRow

            sMondaiCode = GetStringFromGrid(fgGrid, nSelectRow, "問題コード")
            nDaimon = Val(GetStringFromGrid(fgGrid, nSelectRow, "大問"))
            nYear = GetYearFromFileName(sMondaiCode)

            '問題番号をチェック
            If nYear >= 2004 Then  'A区分
                If bZenmon Then
                    sDispString = Strings.Left(sMondaiCode, sMondaiCode.Length - 1) & "0" & Chr(13) & Chr(10) & nYear.ToString & "年　" _
                                     & LanrimexSettings.Instance.subjectNameJP & "　" & GetStringFromGrid(fgGrid, nSelectRow, "非_NyushiInfo") _
                                     & Chr(13) & Chr(10) & Chr(13) & Chr(10)
                    bAns = OpenWpFile_C(sMondaiCode, nYear, sDispString, bExistCheck)
                Else
                    ' Unlike OpenWpFile's open path, there is no OpenWpFile_A2004 call here, so
                    ' 非_CommonNo is not read for rows opened this way.
                    bAns = OpenWpFile_A(sMondaiCode, nYear, bExistCheck, False)

                End If
            Else
                If bZenmon Then
                    bAns = OpenWpFile_A(sMondaiCode, nYear, bExistCheck, False)

                Else
                    sDispString = sMondaiCode & Chr(13) & Chr(10) & nYear.ToString & "年　" _
                            & LanrimexSettings.Instance.subjectNameJP & "　" & GetStringFromGrid(fgGrid, nSelectRow, "非_NyushiInfo") _
                            & Chr(13) & Chr(10) & Chr(13) & Chr(10)

                    bAns = OpenWpFile_B(sMondaiCode, nYear, nDaimon, sDispString, bExistCheck, False)

                End If
            End If

            retValue = bAns

        Catch ex As Exception
            Me.Cursor = Nothing
            MessageBox.Show(System.Reflection.MethodInfo.GetCurrentMethod.Name & "#" & Err.Number & Chr(13) & Chr(10) & Err.Description,
                            "エラー", MessageBoxButton.OK, MessageBoxImage.Error)

        Finally
            Me.Cursor = Nothing

        End Try

        OpenWpFileWithRow = retValue

    End Function

End Class
