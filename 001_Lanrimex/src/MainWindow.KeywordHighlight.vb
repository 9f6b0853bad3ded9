' Highlights search keywords in the rtxtKaniHyouji rich text box, saves its edited text to two
' databases, and handles a few search-panel buttons. KaniHyouji_HilightKeyword reads the current
' search-tree column string and strips its wrapper and any exclusion term. It then calls
' KaniHyouji_SetKeyword to parse the text into the shared pv_sKeyword array, and
' KaniHyouji_ShowKeyword to paint the matches. ShowKeyword builds each pattern with
' KaniHyouji_HanZenEscape, so a keyword matches regardless of letter case or half/full width, and
' colors each slot with the COLOR_KEYWORD entry of the same index. SetKeyword must run before
' ShowKeyword, because ShowKeyword reads the slots and strips their quotes in place.
Option Strict Off

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Data
Imports C1.WPF
Imports C1.WPF.FlexGrid
Imports LinqToXaml

Partial Public Class MainWindow
	Inherits System.Windows.Window

#Region " 変数 "

#End Region

#Region " イベントプロシージャ "

#Region " 共通 "

#Region " その他(ファイル名：MainWindow.xaml.vb) "

#Region " 文字の色 "

	''' <summary>
	''' Fills pv_sKeyword from a search string. Quoted input yields up to three phrases, each kept
	''' with its quotes. Unquoted input is split on spaces into at most five words. Empty input
	''' clears the keywords and resets the text box styling. Only the phrases are stored: AND/OR
	''' connectives are checked by the patterns but not recorded.
	''' </summary>
	Private Sub KaniHyouji_SetKeyword(Optional value As String = "")	'修正2021.05.25

		Try
			' Resizes the array to five slots (0 to 4) and blanks them, so slots a shorter parse
			' leaves unused read as empty, which ShowKeyword treats as the end of the list.
			ReDim Preserve pv_sKeyword(4)
			For i As Integer = LBound(pv_sKeyword) To UBound(pv_sKeyword)
				pv_sKeyword(i) = ""
			Next
			value = Trim(value.Replace("　", " "))
			Do While InStr(value, "  ", CompareMethod.Text) > 0
				value = value.Replace("  ", " ")
			Loop
			If value = "" Then
				With rtxtKaniHyouji
					If 0 < .Text.Length Then
						' With no keywords, the whole text is selected, given the box's own font
						' family, size and style, then deselected; HideSelection keeps this
						' temporary selection from showing.
						.HideSelection = True
						.Select(0, .Text.Length)
						.SelectionBackground = .Foreground
						.Selection.FontFamily = .FontFamily
						.Selection.FontSize = .FontSize
						.Selection.FontStyle = .FontStyle
						.Select(0, 0)
					End If
				End With
				Exit Sub
			Else
				' A value is parsed as phrases only if it both starts and ends with a double
				' quote; the branches below differ only in which connective forms they accept, and
				' each extracts phrases the same way.
				If Chr(&H22) = Strings.Left(value, 1) And Chr(&H22) = Right(value, 1) Then
					If System.Text.RegularExpressions.Regex.IsMatch(value, "^""[^""]+"" *[Oo][Rr] *""[^""]+"" *[Oo][Rr] *""[^""]+""$") Then
						'フレーズ OR フレーズ OR フレーズ
						Dim nStart As Integer = 0
						Dim nEnd As Integer = 0
						' Three phrases go into slots 0 to 2; the matched pattern guarantees three
						' quoted pairs, so each IndexOf finds a quote.
						For i As Integer = LBound(pv_sKeyword) To LBound(pv_sKeyword) + 2
							nStart = value.IndexOf("""", nStart)
							nEnd = value.IndexOf("""", nStart + 1)
							pv_sKeyword(i) = value.Substring(nStart, nEnd - nStart + 1)
							nStart = nEnd + 1
						Next
					ElseIf System.Text.RegularExpressions.Regex.IsMatch(value, "^""[^""]+"" *[Aa][Nn][Dd] *""[^""]+"" *[Aa][Nn][Dd] *""[^""]+""$") Or System.Text.RegularExpressions.Regex.IsMatch(value, "^""[^""]+"" +""[^""]+"" *[Aa][Nn][Dd] *""[^""]+""$") Or System.Text.RegularExpressions.Regex.IsMatch(value, "^""[^""]+"" *[Aa][Nn][Dd] *""[^""]+"" +""[^""]+""$") Or System.Text.RegularExpressions.Regex.IsMatch(value, "^""[^""]+"" +""[^""]+"" +""[^""]+""$") Then
						'フレーズ[ AND]フレーズ[ AND]フレーズ										AND表示を省略する場合がある(4つのいずれかの形式)
						Dim nStart As Integer = 0
						Dim nEnd As Integer = 0
						For i As Integer = LBound(pv_sKeyword) To LBound(pv_sKeyword) + 2
							nStart = value.IndexOf("""", nStart)
							nEnd = value.IndexOf("""", nStart + 1)
							pv_sKeyword(i) = value.Substring(nStart, nEnd - nStart + 1)
							nStart = nEnd + 1
						Next
					ElseIf System.Text.RegularExpressions.Regex.IsMatch(value, "^""[^""]+"" *[Aa][Nn][Dd] *""[^""]+"" *[Oo][Rr] *""[^""]+""$") Or System.Text.RegularExpressions.Regex.IsMatch(value, "^""[^""]+"" +""[^""]+"" *[Oo][Rr] *""[^""]+""$") Then
						'フレーズ[ AND]フレーズ[ OR]フレーズ										AND表示を省略する場合がある(2つのいずれかの形式)
						Dim nStart As Integer = 0
						Dim nEnd As Integer = 0
						For i As Integer = LBound(pv_sKeyword) To LBound(pv_sKeyword) + 2
							nStart = value.IndexOf("""", nStart)
							nEnd = value.IndexOf("""", nStart + 1)
							pv_sKeyword(i) = value.Substring(nStart, nEnd - nStart + 1)
							nStart = nEnd + 1
						Next
					ElseIf System.Text.RegularExpressions.Regex.IsMatch(value, "^""[^""]+"" *[Oo][Rr] *""[^""]+"" *[Aa][Nn][Dd] *""[^""]+""$") Or System.Text.RegularExpressions.Regex.IsMatch(value, "^""[^""]+"" *[Oo][Rr] *""[^""]+"" +""[^""]+""$") Then
						'フレーズ OR フレーズ[ AND]フレーズ										AND表示を省略する場合がある(2つのいずれかの形式)
						Dim nStart As Integer = 0
						Dim nEnd As Integer = 0
						For i As Integer = LBound(pv_sKeyword) To LBound(pv_sKeyword) + 2
							nStart = value.IndexOf("""", nStart)
							nEnd = value.IndexOf("""", nStart + 1)
							pv_sKeyword(i) = value.Substring(nStart, nEnd - nStart + 1)
							nStart = nEnd + 1
						Next
					ElseIf System.Text.RegularExpressions.Regex.IsMatch(value, "^""[^""]+"" *[Oo][Rr] *""[^""]+""$") Then
						'フレーズ OR フレーズ														絞り込み中に入力した文字を含むキーワード(2つ)
						Dim nStart As Integer = 0
						Dim nEnd As Integer = 0
						' Trace for "ab" OR "cd": the first quote is at 0 and its partner at 3,
						' giving "ab" with its quotes; the search resumes at 4 and finds 8 and 11,
						' giving "cd". The quotes are kept so ShowKeyword can recognise phrase
						' mode.
						For i As Integer = LBound(pv_sKeyword) To LBound(pv_sKeyword) + 1
							nStart = value.IndexOf("""", nStart)
							nEnd = value.IndexOf("""", nStart + 1)
							pv_sKeyword(i) = value.Substring(nStart, nEnd - nStart + 1)
							nStart = nEnd + 1
						Next
					ElseIf System.Text.RegularExpressions.Regex.IsMatch(value, "^""[^""]+"" *[Aa][Nn][Dd] *""[^""]+""$") Or System.Text.RegularExpressions.Regex.IsMatch(value, "^""[^""]+"" +""[^""]+""$") Then
						'フレーズ[ AND]フレーズ													絞り込み中に入力した文字を含むキーワード(2つ)、AND表示を省略する場合がある(2つのいずれかの形式)
						Dim nStart As Integer = 0
						Dim nEnd As Integer = 0
						For i As Integer = LBound(pv_sKeyword) To LBound(pv_sKeyword) + 1
							nStart = value.IndexOf("""", nStart)
							nEnd = value.IndexOf("""", nStart + 1)
							pv_sKeyword(i) = value.Substring(nStart, nEnd - nStart + 1)
							nStart = nEnd + 1
						Next
					ElseIf System.Text.RegularExpressions.Regex.IsMatch(value, "^""[^""]+""$") Then
						'フレーズ																	絞り込み中に入力した文字を含むキーワード(1つ)
						pv_sKeyword(LBound(pv_sKeyword)) = value
					Else
						' A quoted value that fits none of the accepted forms, such as four
						' phrases or a stray quote inside a phrase, leaves all slots empty after
						' this message.
						MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & "文字列の解析に不具合がありました。「" & value & "」", "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
					End If
				Else
					' Split with a limit of 5 replaces the array itself, so it may have fewer than
					' five slots; words after the fourth stay joined in the last slot, e.g. "a b c
					' d e f" gives a, b, c, d and "e f".
					pv_sKeyword = Split(value, " ", 5, CompareMethod.Text)
				End If
			End If
		Catch ex As Exception
			MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
	End Sub

	''' <summary>
	''' Repaints rtxtKaniHyouji: clears earlier highlighting, then makes every match of each keyword
	''' slot bold with that slot's background color, stopping at the first empty slot.
	''' </summary>
	Sub KaniHyouji_ShowKeyword()

		Try
			Dim bPhrase As Boolean						'修正2021.03.18
			' Phrase mode is chosen only when slot 0 is longer than one character and quoted at
			' both ends; the quotes of every non-empty slot are then removed in place, so
			' pv_sKeyword holds bare phrases afterwards.
			If 1 < pv_sKeyword(LBound(pv_sKeyword)).Length Then
				If Chr(&H22) = Strings.Left(pv_sKeyword(LBound(pv_sKeyword)), 1) And Chr(&H22) = Right(pv_sKeyword(LBound(pv_sKeyword)), 1) Then
					bPhrase = True
					For i As Integer = LBound(pv_sKeyword) To UBound(pv_sKeyword)
						If pv_sKeyword(i) <> "" Then
							pv_sKeyword(i) = pv_sKeyword(i).Substring(1, pv_sKeyword(i).Length - 2)
						End If
					Next
				Else
					bPhrase = False
				End If
			Else
				bPhrase = False
			End If

			Dim sKeyword As String
			With rtxtKaniHyouji
				If 0 < .Text.Length Then
					' Resets the whole text to the box's own background and font first, so
					' highlights from a previous keyword set do not remain.
					With .GetTextRange(0, .Text.Length)
						.InlineBackground = rtxtKaniHyouji.Background
						.FontFamily = rtxtKaniHyouji.FontFamily
						.FontSize = rtxtKaniHyouji.FontSize
						.FontStyle = rtxtKaniHyouji.FontStyle
						.FontWeight = rtxtKaniHyouji.FontWeight
					End With
					.Select(0, 0)

					If bPhrase Then
						For i As Integer = LBound(pv_sKeyword) To UBound(pv_sKeyword)
							If pv_sKeyword(i) <> "" Then
								sKeyword = KaniHyouji_HanZenEscape(pv_sKeyword(i), bPhrase)
								' With pv_bHilightAgreementWord set, the pattern may include one
								' non-alphanumeric character on either side of the phrase, so each
								' match is trimmed back to the phrase before coloring.
								If pv_bHilightAgreementWord Then
									Dim sText As String = .Text
									Dim nMax As Integer = .Text.Length
									Dim nIndexStart As Integer = 0
									Do While nIndexStart < nMax
										Dim nLength As Integer
										' Matching on the remaining substring makes ^ anchor at
										' nIndexStart, and oMatch.Index is relative to
										' nIndexStart.
										Dim oMatch As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(sText.Substring(nIndexStart), sKeyword, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
										If Not oMatch.Success Then
											Exit Do
										End If
										' Lengths are compared with the bare phrase because
										' HanZenEscape emits one character class per character:
										' equal length means no neighbour was consumed, two extra
										' means one on each side. Example: phrase ab in "x ab y"
										' matches " ab " at index 1 with length 4, so the range
										' starts at 2 with length 2.
										If oMatch.Length = pv_sKeyword(i).Length Then
											nIndexStart += oMatch.Index
											nLength = oMatch.Length
										ElseIf oMatch.Length = pv_sKeyword(i).Length + 2 Then
											nIndexStart += oMatch.Index + 1
											nLength = oMatch.Length - 2
										Else
											' One extra character means a neighbour on only one
											' side, so the phrase is found inside the match with
											' the plain per-character pattern and its offset is
											' added.
											If oMatch.Length = pv_sKeyword(i).Length + 1 Then
												Dim oMatch2 As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(sText.Substring(nIndexStart + oMatch.Index, oMatch.Length), KaniHyouji_HanZenEscape(pv_sKeyword(i), False), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
												If oMatch2.Success Then
													nIndexStart += oMatch.Index + oMatch2.Index
													nLength = oMatch2.Length
												Else
													MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & "文字列の解析に不具合がありました。(1)「" & oMatch.Value & "」", "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
													Exit Do
												End If
											Else
												MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & vbCrLf & "文字列の解析に不具合がありました。(2)「" & oMatch.Value & "」", "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
												Exit Do
											End If
										End If
										With .GetTextRange(nIndexStart, nLength)
											.InlineBackground = COLOR_KEYWORD(i)
											.FontWeight = FontWeights.Bold
										End With
										' Resumes one character past the highlighted range,
										' skipping the phrase and the character after it.
										nIndexStart += nLength + 1
									Loop
								Else
									' Without whole-word matching, every occurrence in the whole
									' text is highlighted, including ones inside longer words.
									Dim matches As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(.Text, sKeyword, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
									.HideSelection = True
									For Each match As System.Text.RegularExpressions.Match In matches
										With .GetTextRange(match.Index, match.Length)
											.InlineBackground = COLOR_KEYWORD(i)
											.FontWeight = FontWeights.Bold
										End With
									Next
								End If
							Else
								Exit For
							End If
						Next
					Else
						' Unquoted keywords take the same direct path; their pattern has no
						' boundary alternatives because bPhrase is False.
						For i As Integer = LBound(pv_sKeyword) To UBound(pv_sKeyword)
							If pv_sKeyword(i) <> "" Then
								sKeyword = KaniHyouji_HanZenEscape(pv_sKeyword(i), bPhrase)
								Dim matches As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(.Text, sKeyword, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
								.HideSelection = True
								For Each match As System.Text.RegularExpressions.Match In matches
									With .GetTextRange(match.Index, match.Length)
										.InlineBackground = COLOR_KEYWORD(i)
										.FontWeight = FontWeights.Bold
									End With
								Next
							Else
								Exit For
							End If
						Next
					End If
				End If
			End With
		Catch ex As Exception
			MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try

	End Sub

	''' <summary>
	''' Builds a case- and width-insensitive regex for sStr. Each character is narrowed and
	''' lower-cased, then becomes a class of its narrow lower, narrow upper, wide lower and wide
	''' upper forms; e.g. "a" gives [aAａＡ]. On an exception, Finally returns the pattern built so
	''' far.
	''' </summary>
	Private Function KaniHyouji_HanZenEscape(sStr As String, bPhrase As Boolean) As String

		Dim sKeyword As String = ""
		Dim sKana0 As String = ""
		Dim i As Integer = 0

		Try
			For i = 0 To sStr.Length - 1
				sKana0 = StrConv(sStr.Substring(i, 1), VbStrConv.Narrow).ToLower
				sKeyword &= "[" & System.Text.RegularExpressions.Regex.Escape(sKana0 & sKana0.ToUpper & StrConv(sKana0, VbStrConv.Wide) & StrConv(sKana0.ToUpper, VbStrConv.Wide)) & "]"
			Next
			' Several generated symbol classes are rewritten to fixed pairs by exact text. A
			' space, escaped to "\ ", turns into a class of ASCII and full-width space. The
			' apostrophe and double-quote classes pair the ASCII mark with the typographic closing
			' mark.
			sKeyword = Replace(sKeyword, "[--－－]", "[-－]", , , CompareMethod.Text)
			sKeyword = Replace(sKeyword, "[**＊＊]", "[*＊]", , , CompareMethod.Text)
			sKeyword = Replace(sKeyword, "[++＋＋]", "[-＋]", , , CompareMethod.Text)
			sKeyword = Replace(sKeyword, "[..．．]", "[.．]", , , CompareMethod.Text)
			sKeyword = Replace(sKeyword, "[\ \ 　　]", "[\ 　]", , , CompareMethod.Text)		'修正2021.04.14
			sKeyword = Replace(sKeyword, "[''＇＇]", "['’]", , , CompareMethod.Text)			'修正2021.01.12
			sKeyword = Replace(sKeyword, "[""""" & ChrW(&HFF02) & ChrW(&HFF02) & "]", "[""" & ChrW(&H201D) & "]", , , CompareMethod.Text)		'修正2021.02.08
			' For phrases under pv_bHilightAgreementWord, the pattern becomes five alternatives: a
			' word boundary on both sides, the whole string, or the phrase at the start, end or
			' middle next to a non-alphanumeric character (ASCII or full-width letters, digits and
			' underscore count as alphanumeric). The last three include those neighbours in the
			' match, which ShowKeyword trims off.
			If bPhrase And pv_bHilightAgreementWord Then			'修正2021.03.18
				sKeyword = "(\b" & sKeyword & "\b)|(^" & sKeyword & "$)|(^" & sKeyword & "[^0-9A-Za-z０-９Ａ-Ｚａ-ｚ_＿])|([^0-9A-Za-z０-９Ａ-Ｚａ-ｚ_＿]" & sKeyword & "$)|([^0-9A-Za-z０-９Ａ-Ｚａ-ｚ_＿]" & sKeyword & "[^0-9A-Za-z０-９Ａ-Ｚａ-ｚ_＿])"
			End If
		Catch ex As Exception
			MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
		Finally
			KaniHyouji_HanZenEscape = sKeyword
		End Try

	End Function

	''' <summary>
	''' Derives keywords from the selected column pv_sSTColumn(pb_nSearchTreeIndex), of the form
	''' "&gt;" + prefix + search text + "]", and highlights them. Only the STR_TREEFREEMONDAI and
	''' STR_TREESAKUIN prefixes produce highlighting. A column no longer than either wrapper leaves
	''' highlighting unchanged; any other column clears the keywords.
	''' </summary>
	Private Sub KaniHyouji_HilightKeyword()

		Try
			If pv_sSTColumn Is Nothing Then
				Exit Sub
			End If

			Dim sColumn As String = pv_sSTColumn(pb_nSearchTreeIndex)

			With rtxtKaniHyouji
				If ">".Length + STR_TREEFREEMONDAI.Length + "]".Length < sColumn.Length Or 		'修正2021.02.05
				   ">".Length + STR_TREESAKUIN.Length + "]".Length < sColumn.Length Then		'修正2021.02.05
					If Strings.Left(sColumn, ">".Length + STR_TREEFREEMONDAI.Length) = ">" & STR_TREEFREEMONDAI And							'修正2021.02.05
					   Right(sColumn, "]".Length) = "]" Then																				'修正2021.02.05
						' Mid takes the text between the prefix and the closing bracket.
						Dim s As String = Mid(sColumn, ">".Length + STR_TREEFREEMONDAI.Length + 1, sColumn.Length - (">".Length + STR_TREEFREEMONDAI.Length + "]".Length))	'修正2021.02.05
						' One exclusion term (a hyphen followed by a word with no space or quote)
						' is removed, whether it trails or leads the phrase text; e.g. "tax" -law
						' becomes "tax". A search that is only an exclusion has nothing to
						' highlight, so the keywords are cleared instead.
						If System.Text.RegularExpressions.Regex.IsMatch(s, "^""[^""]+.*"" *-[^ ""]+$") Then
							'フレーズ[その他のキーワード] -除外するキーワード(スペースは除外できない)
							s = System.Text.RegularExpressions.Regex.Replace(s, " *-[^ ""]+$", "")			   	'修正2021.03.22
						ElseIf System.Text.RegularExpressions.Regex.IsMatch(s, "^-[^ ""]+ .+""$") Then
							'-除外するキーワード(スペースは除外できない) フレーズ
							s = System.Text.RegularExpressions.Regex.Replace(s, "^-[^ ""]+ ", "")				'修正2021.04.14
						ElseIf System.Text.RegularExpressions.Regex.IsMatch(s, "^-[^ ""]+$") Then
							'-除外するキーワード(スペースは除外できない)
							KaniHyouji_SetKeyword()
							Exit Sub
						End If
						KaniHyouji_SetKeyword(s)
						KaniHyouji_ShowKeyword()														'修正2021.03.14
					ElseIf Strings.Left(sColumn, ">".Length + STR_TREESAKUIN.Length) = ">" & STR_TREESAKUIN And						'修正2021.02.05
						   Right(sColumn, "]".Length) = "]" Then																'修正2021.02.05
						' Searches under the STR_TREESAKUIN prefix are passed on without exclusion
						' handling.
						Dim s As String = Mid(sColumn, ">".Length + STR_TREESAKUIN.Length + 1, sColumn.Length - (">".Length + STR_TREESAKUIN.Length + "]".Length))			'修正2021.02.05
						KaniHyouji_SetKeyword(s)
						KaniHyouji_ShowKeyword()														'修正2021.03.14
					Else
						KaniHyouji_SetKeyword()
					End If
				End If
			End With

		Catch ex As Exception
			MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try

	End Sub

	''' <summary>
	''' Saves the trimmed text of rtxtKaniHyouji as ExamText for the problem code selected in the
	''' active grid, first in the local database and then in the shared one; nothing is saved while
	''' the box is read-only.
	''' </summary>
	Private Sub UpdateKaniHyouji()

		Dim sExamText As String = ""
		Dim sDaimonNo As String = ""		'修正2021.01.14
		Dim sSQL As String = ""

		Try

			If rtxtKaniHyouji.IsReadOnly Then
				Exit Sub
			End If

			sExamText = Trim(rtxtKaniHyouji.Text)

			' pv_nActiveGrid 0 reads fgResult and 1 reads fgWel; any other value leaves the code
			' empty, and the UPDATE then uses that empty code as its key.
			Select Case pv_nActiveGrid
				Case 0
					sDaimonNo = GetStringFromGrid(fgResult, fgResult.SelectedIndex, "問題コード")
				Case 1
					sDaimonNo = GetStringFromGrid(fgWel, fgWel.SelectedIndex, "問題コード")
			End Select

			' OleDb binds ? placeholders by position, so the parameters must be added in ExamText,
			' DaimonNo order; their names play no part in binding.
			sSQL = "UPDATE MainIndex SET ExamText=? WHERE DaimonNo=?"

			'更新		**************************************************
			'　ローカルのデータベースを更新
			Using DB As New System.Data.OleDb.OleDbConnection
				DB.ConnectionString = CreateDBConnStr()
				DB.Open()
				Using cmd As New System.Data.OleDb.OleDbCommand(sSQL, DB)
					' Empty text is stored as a single space, and a Nothing code as an empty
					' string.
					cmd.Parameters.AddWithValue("@ExamText", IIf(sExamText <> "", sExamText, " "))
					cmd.Parameters.AddWithValue("@DaimonNo", If(sDaimonNo, ""))
					cmd.ExecuteNonQuery()
				End Using
				DB.Close()
			End Using

			'　共有のデータベースを更新
			Using DB As New System.Data.OleDb.OleDbConnection
				' Both updates share one Try, so if the local update throws, the shared database
				' is not updated.
				DB.ConnectionString = CreateMasterDBConnStr()
				DB.Open()
				Using cmd As New System.Data.OleDb.OleDbCommand(sSQL, DB)
					cmd.Parameters.AddWithValue("@ExamText", IIf(sExamText <> "", sExamText, " "))
					cmd.Parameters.AddWithValue("@DaimonNo", If(sDaimonNo, ""))
					cmd.ExecuteNonQuery()
				End Using
				DB.Close()
			End Using

		Catch ex As Exception
			MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try

	End Sub

#End Region

#Region " 検索(ファイル名：MainWindow_ClickMain.vb) "

	Private Sub btnJKBack2_Click(sender As Object, e As RoutedEventArgs) Handles btnJKBack2.Click
		Try
			BackJK()											'修正2020.09.04
		Catch ex As Exception
			MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
	End Sub

	Private Sub btnClearJoken2_Click(sender As Object, e As RoutedEventArgs) Handles btnClearJoken2.Click
		Try
			PlaySoundFile("Click4.wav")							'修正2020.09.03
			ClearJoken()
		Catch ex As Exception
			MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
	End Sub

	''' <summary>
	''' Closes, hides and empties the shared pv_tooltipItemHint; because item is ByRef, the caller's
	''' own variable is set to Nothing.
	''' </summary>
	Private Sub RemoveToolTip(ByRef item As Object)

		Try
			With pv_tooltipItemHint
				.IsOpen = False
				.Visibility = Visibility.Hidden
				.Content = Nothing
			End With
			item = Nothing
		Catch ex As Exception
			MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try

	End Sub

	''' <summary>
	''' Unchecks every CheckBox under modeKihon.Content whose name starts with chkJKNendo, including
	''' nested ones, since DescendantsAndSelf walks the whole tree.
	''' </summary>
	Private Sub btnJKNendoAllOff_Click(sender As Object, e As RoutedEventArgs) Handles btnJKNendoAllOff.Click
		Me.Focus()
		PlaySoundFile("Type.wav")																	'修正2021.03.12
		Me.Cursor = Cursors.Wait																	'修正2020.10.29
		' DoEvents lets the wait cursor appear before the loop runs.
		DoEvents()
		For Each ctrl In CType(modeKihon.Content, DependencyObject).DescendantsAndSelf().OfType(Of CheckBox)()				'修正2020.10.23
			If ctrl.Name.StartsWith("chkJKNendo", StringComparison.Ordinal) Then									'修正2020.10.08
				ctrl.IsChecked = False																'修正2020.10.08
			End If																					'修正2020.10.08
		Next																						'修正2020.10.08
		' Setting Cursor to Nothing returns the window to its default cursor.
		Me.Cursor = Nothing																			'修正2020.10.29
	End Sub

#End Region

#End Region

#End Region

#End Region

End Class
