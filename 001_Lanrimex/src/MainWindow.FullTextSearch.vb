' Runs a free-word search from the text in cboFreeWord against one of four targets, chosen by the
' rdoMemo, rdoDaigaku, rdoMondai and rdoBunrui radio buttons. The input is normalised first. For
' the rdoMondai target it is then parsed into either a plain keyword string or up to three quoted
' phrases joined by AND/OR, plus an optional exclusion word before the phrases (strFlMinus) or
' after them (strBuMinus). A display name built from the parse result is used to skip a search
' that already exists; otherwise InsertKeyword, DelKeyIndex and SetKeyword run before JKFreeWord
' searches. On success the name goes to AddSearchTree, and on failure RollbackSQLHistory is
' called.
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Windows

Partial Public Class MainWindow
    Inherits Window

    ''' <summary>
    ''' 全文検索
    ''' </summary>
    Private Function ZenbunKensaku() As Boolean
        ' The result stays False on every early exit (empty input, rejected syntax, an existing
        ' search tree with the same name) and when an exception is caught. It becomes True only
        ' after a JKFreeWord call has been made, whatever that call returned.
        ZenbunKensaku = False
        Try
            ' Nothing in this method assigns it again, so DelKeyIndex below always receives an
            ' empty string.
            Dim strNowSearchKey As String = ""  '現在の検索キー

            ' Exclusion word typed before the phrases, as in -xxx "aaa": holds the text after the
            ' leading minus, or stays empty when there is none.
            Dim strFlMinus As String = ""
            ' Exclusion word typed after the last phrase, as in "aaa" -xxx; filled only by the
            ' trailing-minus branches.
            Dim strBuMinus As String = ""

            ' Focus and the click sound come before any validation, so they happen even when the
            ' input is then rejected.
            Me.Focus()
            PlaySoundFile("Click4.wav")

            Dim strKeyword As String = Trim(cboFreeWord.Text.Replace("　", " "))
            Do While InStr(strKeyword, "  ", CompareMethod.Text) > 0
                strKeyword = strKeyword.Replace("  ", " ")
            Loop
            ' Typographic left and right double quotes become plain quotes, so phrases typed with
            ' either style match the patterns below.
            strKeyword = strKeyword.Replace(ChrW(&H201C), """")
            strKeyword = strKeyword.Replace(ChrW(&H201D), """")
            ' The normalised text is written back to the combo box before validation, so the user
            ' sees the cleaned form even when it is rejected.
            cboFreeWord.Text = strKeyword

            ' An empty entry or a bare pair of quotes is ignored; the function returns False
            ' without searching.
            If strKeyword = "" Or strKeyword = """""" Then
                Exit Function
            End If

            ' Display name for the search tree. It starts with ">", then gets the target's caption
            ' constant, the query as parsed and a closing "]".
            Dim NewDispName As String = ">"

            ' For phrase searches strTerm holds each phrase with its surrounding quotes, and
            ' strOperator holds the n-1 operators between n phrases in typed order. Both stay
            ' Nothing for every other kind of search; the display-name code below relies on this
            ' to tell the cases apart.
            Dim strTerm() As String = Nothing
            Dim strOperator() As String = Nothing

            strTerm = Nothing
            strOperator = Nothing
            Dim nCountQuart As Integer
            Dim nCountQuarts As Integer
            Dim nCountSingle As Integer
            Dim i As Integer
            Dim n As Integer
            ' Only rdoMondai input is parsed. The other three targets pass the normalised text on
            ' unchanged as a plain keyword.
            If rdoDaigaku.IsChecked Then
                NewDispName &= STR_TREEFREEDAIGAKU

            ElseIf rdoMondai.IsChecked Then

                ' Word list used only by the single-phrase branches, which rebuild strKeyword from
                ' it.
                Dim strKeywordArray() As String = Split(strKeyword, " ", , CompareMethod.Text)
                ' First case: the input both starts and ends with a quote, so it must be one to
                ' three quoted phrases and nothing else. Each pattern below anchors the whole
                ' string and matches OR and AND in any letter case. Phrases separated only by
                ' spaces count as AND. Three-phrase patterns are tried before two-phrase ones, and
                ' a string matching none is rejected.
                If ("""" = Strings.Left(strKeyword, 1)) And ("""" = Right(strKeyword, 1)) Then
                    'フレーズ（ダブルクォーテーションで前後に検索文字列がある場合
                    '検索ワード・条件の整理
                    'キーワード例
                    '"aaa bbb" or "ccc ddd" or "eee fff"
                    'A or BやA or B and CやA and B and CやA and B or CやA or B or C
                    'などを処理
                    If Regex.IsMatch(strKeyword, "^""[^""]+"" *[Oo][Rr] *""[^""]+"" *[Oo][Rr] *""[^""]+""$") Then
                        'OR or OR検索
                        nCountQuart = 0
                        ' Walks the quotes in pairs. nCountQuart finds an opening quote at or
                        ' after the previous end, nCountQuarts finds its closing quote, and the
                        ' substring keeps both quotes. Example "ab cd" or "ef" or "g": quotes at 0
                        ' and 6 give "ab cd", the search resumes at 7, quotes at 11 and 14 give
                        ' "ef", then 19 and 21 give "g".
                        nCountQuarts = 0
                        strTerm = New String(2) {}
                        For i = LBound(strTerm) To UBound(strTerm)
                            nCountQuart = strKeyword.IndexOf("""", nCountQuart)
                            nCountQuarts = strKeyword.IndexOf("""", nCountQuart + 1)
                            strTerm(i) = strKeyword.Substring(nCountQuart, nCountQuarts - nCountQuart + 1)
                            nCountQuart = nCountQuarts + 1
                        Next
                        ' Two operators for three phrases, stored upper-case in the order they
                        ' appear, whatever case the user typed.
                        ReDim strOperator(UBound(strTerm) - 1)
                        strOperator(0) = "OR"
                        strOperator(1) = "OR"
                        ' An empty strKeyword marks a multi-phrase search from here on: trimming,
                        ' validation, the display name and the JKFreeWord call all branch on it.
                        strKeyword = ""
                    ElseIf Regex.IsMatch(strKeyword, "^""[^""]+"" *[Aa][Nn][Dd] *""[^""]+"" *[Aa][Nn][Dd] *""[^""]+""$") Or _
                        Regex.IsMatch(strKeyword, "^""[^""]+"" +""[^""]+"" *[Aa][Nn][Dd] *""[^""]+""$") Or _
                        Regex.IsMatch(strKeyword, "^""[^""]+"" *[Aa][Nn][Dd] *""[^""]+"" +""[^""]+""$") Or _
                        Regex.IsMatch(strKeyword, "^""[^""]+"" +""[^""]+"" +""[^""]+""$") Then
                        'AND and AND検索
                        nCountQuart = 0
                        ' Three phrases joined by AND; the patterns also accept plain spaces in
                        ' place of either AND, so "a" "b" and "c" lands here. Extraction is the
                        ' same pair-of-quotes walk.
                        nCountQuarts = 0
                        strTerm = New String(2) {}
                        For i = LBound(strTerm) To UBound(strTerm)
                            nCountQuart = strKeyword.IndexOf("""", nCountQuart)
                            nCountQuarts = strKeyword.IndexOf("""", nCountQuart + 1)
                            strTerm(i) = strKeyword.Substring(nCountQuart, nCountQuarts - nCountQuart + 1)
                            nCountQuart = nCountQuarts + 1
                        Next
                        ReDim strOperator(UBound(strTerm) - 1)
                        strOperator(0) = "AND"
                        strOperator(1) = "AND"
                        strKeyword = ""
                    ElseIf Regex.IsMatch(strKeyword, "^""[^""]+"" *[Aa][Nn][Dd] *""[^""]+"" *[Oo][Rr] *""[^""]+""$") Or _
                         Regex.IsMatch(strKeyword, "^""[^""]+"" +""[^""]+"" *[Oo][Rr] *""[^""]+""$") Then
                        'AND or OR検索
                        nCountQuart = 0
                        ' Mixed case with AND first, such as "a" and "b" or "c" or "a" "b" or "c".
                        ' The operators are recorded as AND, OR, and how they group is left to
                        ' JKFreeWord.
                        nCountQuarts = 0
                        strTerm = New String(2) {}
                        For i = LBound(strTerm) To UBound(strTerm)
                            nCountQuart = strKeyword.IndexOf("""", nCountQuart)
                            nCountQuarts = strKeyword.IndexOf("""", nCountQuart + 1)
                            strTerm(i) = strKeyword.Substring(nCountQuart, nCountQuarts - nCountQuart + 1)
                            nCountQuart = nCountQuarts + 1
                        Next
                        ReDim strOperator(UBound(strTerm) - 1)
                        strOperator(0) = "AND"
                        strOperator(1) = "OR"
                        strKeyword = ""
                    ElseIf Regex.IsMatch(strKeyword, "^""[^""]+"" *[Oo][Rr] *""[^""]+"" *[Aa][Nn][Dd] *""[^""]+""$") Or _
                        Regex.IsMatch(strKeyword, "^""[^""]+"" *[Oo][Rr] *""[^""]+"" +""[^""]+""$") Then
                        'OR and AND検索
                        nCountQuart = 0
                        ' Mixed case with OR first; strOperator becomes OR, AND in typed order.
                        nCountQuarts = 0
                        strTerm = New String(2) {}
                        For i = LBound(strTerm) To UBound(strTerm)
                            nCountQuart = strKeyword.IndexOf("""", nCountQuart)
                            nCountQuarts = strKeyword.IndexOf("""", nCountQuart + 1)
                            strTerm(i) = strKeyword.Substring(nCountQuart, nCountQuarts - nCountQuart + 1)
                            nCountQuart = nCountQuarts + 1
                        Next
                        ReDim strOperator(UBound(strTerm) - 1)
                        strOperator(0) = "OR"
                        strOperator(1) = "AND"
                        strKeyword = ""
                    ElseIf Regex.IsMatch(strKeyword, "^""[^""]+"" *[Oo][Rr] *""[^""]+""$") Then
                        'OR検索
                        nCountQuart = 0
                        ' Two phrases need a two-element strTerm and a single operator.
                        nCountQuarts = 0
                        strTerm = New String(1) {}
                        For i = LBound(strTerm) To UBound(strTerm)
                            nCountQuart = strKeyword.IndexOf("""", nCountQuart)
                            nCountQuarts = strKeyword.IndexOf("""", nCountQuart + 1)
                            strTerm(i) = strKeyword.Substring(nCountQuart, nCountQuarts - nCountQuart + 1)
                            nCountQuart = nCountQuarts + 1
                        Next
                        ReDim strOperator(UBound(strTerm) - 1)
                        strOperator(0) = "OR"
                        strKeyword = ""
                    ElseIf Regex.IsMatch(strKeyword, "^""[^""]+"" *[Aa][Nn][Dd] *""[^""]+""$") Or _
                        Regex.IsMatch(strKeyword, "^""[^""]+"" +""[^""]+""$") Then
                        'AND検索
                        nCountQuart = 0
                        ' Two phrases joined by AND or by spaces alone.
                        nCountQuarts = 0
                        strTerm = New String(1) {}
                        For i = LBound(strTerm) To UBound(strTerm)
                            nCountQuart = strKeyword.IndexOf("""", nCountQuart)
                            nCountQuarts = strKeyword.IndexOf("""", nCountQuart + 1)
                            strTerm(i) = strKeyword.Substring(nCountQuart, nCountQuarts - nCountQuart + 1)
                            nCountQuart = nCountQuarts + 1
                        Next
                        ReDim strOperator(UBound(strTerm) - 1)
                        strOperator(0) = "AND"
                        strKeyword = ""
                    ElseIf Regex.IsMatch(strKeyword, "^""[^""]+""$") Then
                        '単一フレーズ検索
                        strKeyword = ""
                        ' A single phrase stays a plain keyword. strKeyword is rebuilt from the
                        ' split words, each followed by a space that the Trim below removes, so
                        ' the result is the normalised input with its quotes, e.g. "ab cd".
                        For ki As Integer = LBound(strKeywordArray) To UBound(strKeywordArray)
                            strKeyword &= strKeywordArray(ki) & " "
                        Next
                    Else
                        ' Removing the quotes shortens the string by their number, so more than 6
                        ' quotes means more than three phrases and gets its own message. Any other
                        ' unmatched form gets the general message.
                        If strKeyword.Length - strKeyword.Replace("""", "").Length > 3 * 2 Then
                            MessageBox.Show("フレーズは3個以下で指定してください。", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
                        Else
                            MessageBox.Show("検索文字列を確認してください。", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
                        End If
                        Exit Function
                    End If

                    If strKeyword <> "" Then
                        ' The single phrase is trimmed as a whole. For multi-phrase searches each
                        ' term is trimmed instead, and since every extracted term starts and ends
                        ' with a quote, it keeps its value.
                        strKeyword = Trim(strKeyword)
                    Else
                        For n = LBound(strTerm) To UBound(strTerm)
                            strTerm(n) = Trim(strTerm(n))
                        Next
                    End If
                    '入力チェック
                    If MY_SUBJECT_CODE = "E" Then            '英語の時
                        ' For the English subject, text inside quotes may contain only printable
                        ' ASCII, the full-width space and the listed full-width punctuation,
                        ' digits and letters. Substring(1, Length - 2) strips the outer quotes
                        ' first. The character class is negated, so a match means some other
                        ' character is present and the search is refused.
                        If strKeyword <> "" Then
                            If Regex.IsMatch(strKeyword.Substring(1, strKeyword.Length - 2), "[^ -~　＿，．：；？！’" & ChrW(&H201D) & "－＄％＆＊＠０-９Ａ-Ｚａ-ｚ]") Then
                                MessageBox.Show("二重引用符（""）で囲った検索は英数字および記号のみ有効です。" & vbCrLf & "英数字および記号以外の全角文字を検索する場合は二重引用符（""）を除いて検索してください。", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
                                Exit Function
                            End If
                        Else
                            ' Each phrase is checked the same way, and the first failing phrase
                            ' ends the function.
                            For i = LBound(strTerm) To UBound(strTerm)
                                If Regex.IsMatch(strTerm(i).Substring(1, strTerm(i).Length - 2), "[^ -~　＿，．：；？！’" & ChrW(&H201D) & "－＄％＆＊＠０-９Ａ-Ｚａ-ｚ]") Then
                                    MessageBox.Show("二重引用符（""）で囲った検索は英数字および記号のみ有効です。" & vbCrLf & "英数字および記号以外の全角文字を検索する場合は二重引用符（""）を除いて検索してください。", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
                                    Exit Function
                                End If
                            Next
                        End If
                    End If

                ElseIf ("""" = Right(strKeyword, 1)) And ("-" = Strings.Left(strKeyword, 1)) Or _
                    ("""" = Strings.Left(strKeyword, 1)) And ("""" <> Right(strKeyword, 1)) Then
                    'フレーズ（ダブルクォーテーションで前後に検索文字列がある場合
                    '検索ワード・条件の整理
                    'キーワード例
                    '"aaa bbb" or "ccc ddd" or "eee fff" -xxx
                    'A or BやA or B and CやA and B and CやA and B or CやA or B or C
                    'などを処理
                    If Regex.IsMatch(strKeyword, "^""[^""]+"" *[Oo][Rr] *""[^""]+"" *[Oo][Rr] *""[^""]+"" *-[^ ""]+$") Then
                        'OR or OR検索
                        nCountQuart = 0
                        ' Second case, entered when the text starts with "-" and ends with a
                        ' quote, or starts with a quote and does not end with one (And binds
                        ' tighter than Or in that condition). Every pattern here allows exactly
                        ' one exclusion word, a "-" followed by characters that are neither space
                        ' nor quote, placed after the last phrase or before the first. This branch
                        ' takes three OR-joined phrases followed by the exclusion word.
                        nCountQuarts = 0
                        strTerm = New String(2) {}
                        For i = LBound(strTerm) To UBound(strTerm)
                            nCountQuart = strKeyword.IndexOf("""", nCountQuart)
                            nCountQuarts = strKeyword.IndexOf("""", nCountQuart + 1)
                            strTerm(i) = strKeyword.Substring(nCountQuart, nCountQuarts - nCountQuart + 1)
                            nCountQuart = nCountQuarts + 1
                        Next
                        ' After the loop nCountQuart points just past the last closing quote, so
                        ' the first "-" from there starts the exclusion word and a hyphen inside a
                        ' phrase is never picked up. Example "a" or "b" or "c" -old gives
                        ' strBuMinus "old".
                        strBuMinus = strKeyword.Substring(strKeyword.IndexOf("-", nCountQuart) + 1)
                        ReDim strOperator(UBound(strTerm) - 1)
                        strOperator(0) = "OR"
                        strOperator(1) = "OR"
                        strKeyword = ""
                    ElseIf Regex.IsMatch(strKeyword, "^""[^""]+"" *[Aa][Nn][Dd] *""[^""]+"" *[Aa][Nn][Dd] *""[^""]+"" *-[^ ""]+$") Or _
                        Regex.IsMatch(strKeyword, "^""[^""]+"" +""[^""]+"" *[Aa][Nn][Dd] *""[^""]+"" *-[^ ""]+$") Or _
                        Regex.IsMatch(strKeyword, "^""[^""]+"" *[Aa][Nn][Dd] *""[^""]+"" +""[^""]+"" *-[^ ""]+$") Or _
                        Regex.IsMatch(strKeyword, "^""[^""]+"" +""[^""]+"" +""[^""]+"" *-[^ ""]+$") Then
                        'AND and AND検索
                        nCountQuart = 0
                        ' Three AND- or space-joined phrases, then the trailing exclusion word.
                        nCountQuarts = 0
                        strTerm = New String(2) {}
                        For i = LBound(strTerm) To UBound(strTerm)
                            nCountQuart = strKeyword.IndexOf("""", nCountQuart)
                            nCountQuarts = strKeyword.IndexOf("""", nCountQuart + 1)
                            strTerm(i) = strKeyword.Substring(nCountQuart, nCountQuarts - nCountQuart + 1)
                            nCountQuart = nCountQuarts + 1
                        Next
                        strBuMinus = strKeyword.Substring(strKeyword.IndexOf("-", nCountQuart) + 1)
                        ReDim strOperator(UBound(strTerm) - 1)
                        strOperator(0) = "AND"
                        strOperator(1) = "AND"
                        strKeyword = ""
                    ElseIf Regex.IsMatch(strKeyword, "^""[^""]+"" *[Aa][Nn][Dd] *""[^""]+"" *[Oo][Rr] *""[^""]+"" *-[^ ""]+$") Or _
                         Regex.IsMatch(strKeyword, "^""[^""]+"" +""[^""]+"" *[Oo][Rr] *""[^""]+"" *-[^ ""]+$") Then
                        'AND or OR検索
                        nCountQuart = 0
                        ' AND-then-OR phrases with a trailing exclusion word; extraction matches
                        ' the first case.
                        nCountQuarts = 0
                        strTerm = New String(2) {}
                        For i = LBound(strTerm) To UBound(strTerm)
                            nCountQuart = strKeyword.IndexOf("""", nCountQuart)
                            nCountQuarts = strKeyword.IndexOf("""", nCountQuart + 1)
                            strTerm(i) = strKeyword.Substring(nCountQuart, nCountQuarts - nCountQuart + 1)
                            nCountQuart = nCountQuarts + 1
                        Next
                        strBuMinus = strKeyword.Substring(strKeyword.IndexOf("-", nCountQuart) + 1)
                        ReDim strOperator(UBound(strTerm) - 1)
                        strOperator(0) = "AND"
                        strOperator(1) = "OR"
                        strKeyword = ""
                    ElseIf Regex.IsMatch(strKeyword, "^""[^""]+"" *[Oo][Rr] *""[^""]+"" *[Aa][Nn][Dd] *""[^""]+"" *-[^ ""]+$") Or _
                        Regex.IsMatch(strKeyword, "^""[^""]+"" *[Oo][Rr] *""[^""]+"" +""[^""]+"" *-[^ ""]+$") Then
                        'OR and AND検索
                        nCountQuart = 0
                        ' OR-then-AND phrases with a trailing exclusion word.
                        nCountQuarts = 0
                        strTerm = New String(2) {}
                        For i = LBound(strTerm) To UBound(strTerm)
                            nCountQuart = strKeyword.IndexOf("""", nCountQuart)
                            nCountQuarts = strKeyword.IndexOf("""", nCountQuart + 1)
                            strTerm(i) = strKeyword.Substring(nCountQuart, nCountQuarts - nCountQuart + 1)
                            nCountQuart = nCountQuarts + 1
                        Next
                        strBuMinus = strKeyword.Substring(strKeyword.IndexOf("-", nCountQuart) + 1)
                        ReDim strOperator(UBound(strTerm) - 1)
                        strOperator(0) = "OR"
                        strOperator(1) = "AND"
                        strKeyword = ""
                    ElseIf Regex.IsMatch(strKeyword, "^""[^""]+"" *[Oo][Rr] *""[^""]+"" *-[^ ""]+$") Then
                        'OR検索
                        nCountQuart = 0
                        ' Two OR-joined phrases with a trailing exclusion word.
                        nCountQuarts = 0
                        strTerm = New String(1) {}
                        For i = LBound(strTerm) To UBound(strTerm)
                            nCountQuart = strKeyword.IndexOf("""", nCountQuart)
                            nCountQuarts = strKeyword.IndexOf("""", nCountQuart + 1)
                            strTerm(i) = strKeyword.Substring(nCountQuart, nCountQuarts - nCountQuart + 1)
                            nCountQuart = nCountQuarts + 1
                        Next
                        strBuMinus = strKeyword.Substring(strKeyword.IndexOf("-", nCountQuart) + 1)
                        ReDim strOperator(UBound(strTerm) - 1)
                        strOperator(0) = "OR"
                        strKeyword = ""
                    ElseIf Regex.IsMatch(strKeyword, "^""[^""]+"" *[Aa][Nn][Dd] *""[^""]+"" *-[^ ""]+$") Or _
                        Regex.IsMatch(strKeyword, "^""[^""]+"" +""[^""]+"" *-[^ ""]+$") Then
                        'AND検索
                        nCountQuart = 0
                        ' Two AND- or space-joined phrases with a trailing exclusion word.
                        nCountQuarts = 0
                        strTerm = New String(1) {}
                        For i = LBound(strTerm) To UBound(strTerm)
                            nCountQuart = strKeyword.IndexOf("""", nCountQuart)
                            nCountQuarts = strKeyword.IndexOf("""", nCountQuart + 1)
                            strTerm(i) = strKeyword.Substring(nCountQuart, nCountQuarts - nCountQuart + 1)
                            nCountQuart = nCountQuarts + 1
                        Next
                        strBuMinus = strKeyword.Substring(strKeyword.IndexOf("-", nCountQuart) + 1)
                        ReDim strOperator(UBound(strTerm) - 1)
                        strOperator(0) = "AND"
                        strKeyword = ""
                    ElseIf Regex.IsMatch(strKeyword, "^""[^""]+"" *-[^ ""]+$") Then
                        '単一フレーズ検索
                        nCountSingle = 0
                        ' Single phrase plus a trailing exclusion word. nCountSingle ends one past
                        ' the closing quote: for "ab cd" -x the quotes sit at 0 and 6, giving 7,
                        ' and the exclusion word is "x".
                        nCountSingle = strKeyword.IndexOf("""", nCountSingle)
                        nCountSingle = strKeyword.IndexOf("""", nCountSingle + 1) + 1
                        strBuMinus = strKeyword.Substring(strKeyword.IndexOf("-", nCountSingle) + 1)
                        strKeyword = ""
                        For ki As Integer = LBound(strKeywordArray) To UBound(strKeywordArray)
                            strKeyword &= strKeywordArray(ki) & " "
                        Next
                        ' The rebuilt text has the same character positions as the input because
                        ' spaces were collapsed, so cutting at nCountSingle keeps only the quoted
                        ' phrase. In the example, "ab cd" -x plus a trailing space is cut to its
                        ' first 7 characters, "ab cd" with quotes.
                        strKeyword = strKeyword.Substring(0, nCountSingle)
                    ElseIf Regex.IsMatch(strKeyword, "^-[^ ""]+ *""[^""]+"" *[Oo][Rr] *""[^""]+"" *[Oo][Rr] *""[^""]+""$") Then
                        'OR or OR検索
                        nCountQuarts = 0
                        ' Exclusion word first. The quote walk starts at 0, but the exclusion word
                        ' cannot contain quotes, so the first quote found opens the first phrase.
                        ' The two index variables swap roles compared with the branches above,
                        ' with the same results.
                        nCountQuart = 0
                        strTerm = New String(2) {}
                        ' IndexOf(" ") - 1 is the length from index 1 to the first space, so -old
                        ' "a" or "b" or "c" yields strFlMinus "old".
                        strFlMinus = strKeyword.Substring(1, strKeyword.IndexOf(" ") - 1)
                        For i = LBound(strTerm) To UBound(strTerm)
                            nCountQuarts = strKeyword.IndexOf("""", nCountQuarts)
                            nCountQuart = strKeyword.IndexOf("""", nCountQuarts + 1)
                            strTerm(i) = strKeyword.Substring(nCountQuarts, nCountQuart - nCountQuarts + 1)
                            nCountQuarts = nCountQuart + 1
                        Next
                        ReDim strOperator(UBound(strTerm) - 1)
                        strOperator(0) = "OR"
                        strOperator(1) = "OR"
                        strKeyword = ""
                    ElseIf Regex.IsMatch(strKeyword, "^-[^ ""]+ *""[^""]+"" *[Aa][Nn][Dd] *""[^""]+"" *[Aa][Nn][Dd] *""[^""]+""$") Or _
                        Regex.IsMatch(strKeyword, "^-[^ ""]+ *""[^""]+"" +""[^""]+"" *[Aa][Nn][Dd] *""[^""]+""$") Or _
                        Regex.IsMatch(strKeyword, "^-[^ ""]+ *""[^""]+"" *[Aa][Nn][Dd] *""[^""]+"" +""[^""]+""$") Or _
                        Regex.IsMatch(strKeyword, "^-[^ ""]+ *""[^""]+"" +""[^""]+"" +""[^""]+""$") Then
                        'AND and AND検索
                        nCountQuarts = 0
                        ' Leading exclusion word, then three AND- or space-joined phrases.
                        nCountQuart = 0
                        strTerm = New String(2) {}
                        strFlMinus = strKeyword.Substring(1, strKeyword.IndexOf(" ") - 1)
                        For i = LBound(strTerm) To UBound(strTerm)
                            nCountQuarts = strKeyword.IndexOf("""", nCountQuarts)
                            nCountQuart = strKeyword.IndexOf("""", nCountQuarts + 1)
                            strTerm(i) = strKeyword.Substring(nCountQuarts, nCountQuart - nCountQuarts + 1)
                            nCountQuarts = nCountQuart + 1
                        Next
                        ReDim strOperator(UBound(strTerm) - 1)
                        strOperator(0) = "AND"
                        strOperator(1) = "AND"
                        strKeyword = ""
                    ElseIf Regex.IsMatch(strKeyword, "^-[^ ""]+ *""[^""]+"" *[Aa][Nn][Dd] *""[^""]+"" *[Oo][Rr] *""[^""]+""$") Or _
                         Regex.IsMatch(strKeyword, "^-[^ ""]+ *""[^""]+"" +""[^""]+"" *[Oo][Rr] *""[^""]+""$") Then
                        'AND or OR検索
                        nCountQuarts = 0
                        ' Leading exclusion word, then AND-then-OR phrases.
                        nCountQuart = 0
                        strTerm = New String(2) {}
                        strFlMinus = strKeyword.Substring(1, strKeyword.IndexOf(" ") - 1)
                        For i = LBound(strTerm) To UBound(strTerm)
                            nCountQuarts = strKeyword.IndexOf("""", nCountQuarts)
                            nCountQuart = strKeyword.IndexOf("""", nCountQuarts + 1)
                            strTerm(i) = strKeyword.Substring(nCountQuarts, nCountQuart - nCountQuarts + 1)
                            nCountQuarts = nCountQuart + 1
                        Next
                        ReDim strOperator(UBound(strTerm) - 1)
                        strOperator(0) = "AND"
                        strOperator(1) = "OR"
                        strKeyword = ""
                    ElseIf Regex.IsMatch(strKeyword, "^-[^ ""]+ *""[^""]+"" *[Oo][Rr] *""[^""]+"" *[Aa][Nn][Dd] *""[^""]+""$") Or _
                        Regex.IsMatch(strKeyword, "^-[^ ""]+ *""[^""]+"" *[Oo][Rr] *""[^""]+"" +""[^""]+""$") Then
                        'OR and AND検索
                        nCountQuarts = 0
                        ' Leading exclusion word, then OR-then-AND phrases.
                        nCountQuart = 0
                        strTerm = New String(2) {}
                        strFlMinus = strKeyword.Substring(1, strKeyword.IndexOf(" ") - 1)
                        For i = LBound(strTerm) To UBound(strTerm)
                            nCountQuarts = strKeyword.IndexOf("""", nCountQuarts)
                            nCountQuart = strKeyword.IndexOf("""", nCountQuarts + 1)
                            strTerm(i) = strKeyword.Substring(nCountQuarts, nCountQuart - nCountQuarts + 1)
                            nCountQuarts = nCountQuart + 1
                        Next
                        ReDim strOperator(UBound(strTerm) - 1)
                        strOperator(0) = "OR"
                        strOperator(1) = "AND"
                        strKeyword = ""
                    ElseIf Regex.IsMatch(strKeyword, "^-[^ ""]+ *""[^""]+"" *[Oo][Rr] *""[^""]+""$") Then
                        'OR検索
                        nCountQuarts = 0
                        nCountQuart = 0
                        ' Leading exclusion word, then two OR-joined phrases.
                        strTerm = New String(1) {}
                        strFlMinus = strKeyword.Substring(1, strKeyword.IndexOf(" ") - 1)
                        For i = LBound(strTerm) To UBound(strTerm)
                            nCountQuarts = strKeyword.IndexOf("""", nCountQuarts)
                            nCountQuart = strKeyword.IndexOf("""", nCountQuarts + 1)
                            strTerm(i) = strKeyword.Substring(nCountQuarts, nCountQuart - nCountQuarts + 1)
                            nCountQuarts = nCountQuart + 1
                        Next
                        ReDim strOperator(UBound(strTerm) - 1)
                        strOperator(0) = "OR"
                        strKeyword = ""
                    ElseIf Regex.IsMatch(strKeyword, "^-[^ ""]+ *""[^""]+"" *[Aa][Nn][Dd] *""[^""]+""$") Or _
                        Regex.IsMatch(strKeyword, "^-[^ ""]+ *""[^""]+"" +""[^""]+""$") Then
                        'AND検索
                        nCountQuarts = 0
                        nCountQuart = 0
                        ' Leading exclusion word, then two AND- or space-joined phrases.
                        strTerm = New String(1) {}
                        strFlMinus = strKeyword.Substring(1, strKeyword.IndexOf(" ") - 1)
                        For i = LBound(strTerm) To UBound(strTerm)
                            nCountQuarts = strKeyword.IndexOf("""", nCountQuarts)
                            nCountQuart = strKeyword.IndexOf("""", nCountQuarts + 1)
                            strTerm(i) = strKeyword.Substring(nCountQuarts, nCountQuart - nCountQuarts + 1)
                            nCountQuarts = nCountQuart + 1
                        Next
                        ReDim strOperator(UBound(strTerm) - 1)
                        strOperator(0) = "AND"
                        strKeyword = ""
                    ElseIf Regex.IsMatch(strKeyword, "^-[^ ""]+ *""[^""]+""$") Then
                        '単一フレーズ検索
                        strFlMinus = strKeyword.Substring(1, strKeyword.IndexOf(" ") - 1)
                        strKeyword = ""
                        ' The first split element is the -word itself, so the rebuild starts at
                        ' the second element; -x "ab cd" leaves "ab cd" with quotes as the
                        ' keyword.
                        For ki As Integer = LBound(strKeywordArray) + 1 To UBound(strKeywordArray)
                            strKeyword &= strKeywordArray(ki) & " "
                        Next
                    Else
                        ' Same quote-count rule and messages as in the first case.
                        If strKeyword.Length - strKeyword.Replace("""", "").Length > 3 * 2 Then
                            MessageBox.Show("フレーズは3個以下で指定してください。", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
                        Else
                            MessageBox.Show("検索文字列を確認してください。", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
                        End If
                        Exit Function
                    End If
                    ' Same trimming and English-subject character check as in the first case,
                    ' applied to this case's keyword or phrases.
                    If strKeyword <> "" Then
                        strKeyword = Trim(strKeyword)
                    Else
                        For n = LBound(strTerm) To UBound(strTerm)
                            strTerm(n) = Trim(strTerm(n))
                        Next
                    End If
                    '入力チェック
                    If MY_SUBJECT_CODE = "E" Then            '英語の時
                        If strKeyword <> "" Then
                            If Regex.IsMatch(strKeyword.Substring(1, strKeyword.Length - 2), "[^ -~　＿，．：；？！’" & ChrW(&H201D) & "－＄％＆＊＠０-９Ａ-Ｚａ-ｚ]") Then
                                MessageBox.Show("二重引用符（""）で囲った検索は英数字および記号のみ有効です。" & vbCrLf & "英数字および記号以外の全角文字を検索する場合は二重引用符（""）を除いて検索してください。", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
                                Exit Function
                            End If
                        Else
                            For i = LBound(strTerm) To UBound(strTerm)
                                If Regex.IsMatch(strTerm(i).Substring(1, strTerm(i).Length - 2), "[^ -~　＿，．：；？！’" & ChrW(&H201D) & "－＄％＆＊＠０-９Ａ-Ｚａ-ｚ]") Then
                                    MessageBox.Show("二重引用符（""）で囲った検索は英数字および記号のみ有効です。" & vbCrLf & "英数字および記号以外の全角文字を検索する場合は二重引用符（""）を除いて検索してください。", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
                                    Exit Function
                                End If
                            Next
                        End If
                    End If
                Else
                    ' Third case. A leading "-" here is accepted only as a lone exclusion word,
                    ' e.g. -old. It becomes strFlMinus with an empty keyword, and the jump skips
                    ' the quote and word-count checks and goes straight to the caption.
                    If "-" = Strings.Left(strKeyword, 1) And """" <> Right(strKeyword, 1) Then
                        'フレーズ以外（ダブルクォーテーションで前後に検索文字列がない場合
                        '除外検索（-xxx検索）
                        If Regex.IsMatch(strKeyword, "^-[^ ""]+$") Then
                            strFlMinus = strKeyword.Substring(1)
                            strKeyword = ""
                            GoTo skip_key
                        Else
                            MessageBox.Show("検索文字列を確認してください。", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
                            Exit Function
                        End If
                    End If
                    ' A quote at only one end of the text is rejected; quotes elsewhere in the
                    ' text are not checked here.
                    If ("""" = Strings.Left(strKeyword, 1) And """" <> Right(strKeyword, 1)) Or
                       ("""" <> Strings.Left(strKeyword, 1) And """" = Right(strKeyword, 1)) Then
                        MessageBox.Show("検索文字列を確認してください。", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
                        Exit Function
                    End If
                    'フレーズ以外（ダブルクォーテーションで前後に検索文字列がない場合
                    If MAX_JK_FREEWORD < strKeywordArray.Length Then
                        ' Plain keywords are limited to MAX_JK_FREEWORD words, counted as elements
                        ' of the single-space split.
                        MessageBox.Show("キーワードは" & CStr(MAX_JK_FREEWORD) & "個以下で指定してください。", "エラー", MessageBoxButton.OK, MessageBoxImage.Warning)
                        Exit Function
                    End If
                End If
' Every rdoMondai path that is not rejected ends here, including the exclusion-only jump, and
' appends the target caption.
skip_key:
                NewDispName &= STR_TREEFREEMONDAI

            ElseIf rdoMemo.IsChecked Then
                NewDispName &= STR_TREEFREEMEMO

            ElseIf rdoBunrui.IsChecked Then
                NewDispName &= STR_TREEFREEBUNRUI

            End If

            If strKeyword <> "" Then
                ' Plain-keyword display name, with exclusion words placed where they were typed:
                ' strFlMinus "x" and keyword "ab" append -x ab]. Other targets never set exclusion
                ' words, so they get only the keyword and "]".
                NewDispName &= IIf("" <> strFlMinus, "-" & strFlMinus & " ", "") & strKeyword & IIf("" <> strBuMinus, " -" & strBuMinus, "") & "]"
            Else
                ' No keyword and no terms is reached only by the exclusion-only search. strBuMinus
                ' is empty on that path, so the name ends in -old].
                If strTerm Is Nothing Then
                    '単一フレーズ
                    NewDispName &= IIf("" <> strFlMinus, "-" & strFlMinus, "")
                    NewDispName &= IIf("" <> strBuMinus, "-" & strBuMinus, "")
                    NewDispName &= "]"
                Else
                    'フレーズが2つ以上
                    NewDispName &= IIf("" <> strFlMinus, "-" & strFlMinus & " ", "")
                    ' Phrases are joined with their operators, quotes included. Terms "a", "b",
                    ' "c" with OR, AND and strBuMinus "x" append "a" OR "b" AND "c" -x].
                    For n = LBound(strTerm) To UBound(strTerm) - 1
                        NewDispName &= strTerm(n) & " " & strOperator(n) & " "
                    Next
                    NewDispName &= strTerm(UBound(strTerm)) & IIf("" <> strBuMinus, " -" & strBuMinus, "") & "]"
                End If
            End If

            ' An existing tree with the same display name stops here with False, so repeating an
            ' identical query runs no new search.
            If IsExistSearchTree(NewDispName) = True Then
                Exit Function
            End If
            ' InsertKeyword, DelKeyIndex and SetKeyword run in this order, and only for input that
            ' passed validation and is not a duplicate.
            Call InsertKeyword()
            Call DelKeyIndex(strNowSearchKey)

            Call SetKeyword()

            '検索を実施
            If rdoMemo.IsChecked Then
                '設問メモ
                If JKFreeWord(1, strKeyword) Then
                    ' The number given to JKFreeWord selects the target: 1 memo, 2 daigaku, 3
                    ' mondai, 4 bunrui. A call reporting success adds the tree under NewDispName,
                    ' and a failing one calls RollbackSQLHistory instead.
                    Call AddSearchTree(NewDispName)
                Else
                    Call RollbackSQLHistory()
                End If
            ElseIf rdoDaigaku.IsChecked Then
                If JKFreeWord(2, strKeyword) Then
                    Call AddSearchTree(NewDispName)
                Else
                    Call RollbackSQLHistory()
                End If
            ElseIf rdoMondai.IsChecked Then
                ' Only this call receives the parsed parts. For a phrase search strKeyword is
                ' empty and strTerm/strOperator carry the query; for a plain keyword strTerm is
                ' Nothing. Exclusion words travel in strFlMinus and strBuMinus.
                If JKFreeWord(3, strKeyword, strTerm, strOperator, strFlMinus, strBuMinus) Then
                    Call AddSearchTree(NewDispName)
                Else
                    Call RollbackSQLHistory()
                End If
            ElseIf rdoBunrui.IsChecked Then
                If JKFreeWord(4, strKeyword) Then
                    Call AddSearchTree(NewDispName)
                Else
                    Call RollbackSQLHistory()
                End If
            End If

            ' Reached whether JKFreeWord succeeded or not.
            ZenbunKensaku = True
        Catch ex As Exception
            ' Any exception is shown with the method name and error number, and the function
            ' returns False. The catch only shows the message, so steps already run, such as
            ' InsertKeyword, stay as they are.
            MessageBox.Show(MethodBase.GetCurrentMethod().Name & "#" & Err.Number & vbCrLf & Err.Description, "エラー", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Function
End Class
