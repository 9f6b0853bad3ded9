' Stand-in for ComponentOne's WPF rich text box, on the WPF RichTextBox; text offsets count each paragraph break as one character (vbLf in Text).
Namespace C1.WPF.RichTextBox

    Public Class C1RichTextBox
        Inherits System.Windows.Controls.RichTextBox

        Public Property Text As String
            Get
                Return String.Concat(Segments().Select(Function(s) s.Value))
            End Get
            Set(value As String)
                IsUndoEnabled = False
                Document.Blocks.Clear()
                For Each sLine As String In If(value, "").Split({vbCrLf, vbCr, vbLf}, StringSplitOptions.None)
                    Document.Blocks.Add(New Paragraph(New Run(sLine)) With {.Margin = New Thickness(0)})
                Next
                IsUndoEnabled = True
            End Set
        End Property

        Public Function GetTextRange(start As Integer, length As Integer) As C1TextRange
            Return New C1TextRange(Position(start), Position(start + length))
        End Function

        Public Overloads Sub [Select](start As Integer, length As Integer)
            MyBase.Selection.Select(Position(start), Position(start + length))
        End Sub

        Public Shadows ReadOnly Property Selection As C1TextRange
            Get
                Return New C1TextRange(MyBase.Selection.Start, MyBase.Selection.End)
            End Get
        End Property

        Public ReadOnly Property SelectionLength As Integer
            Get
                Return Offset(MyBase.Selection.End) - Offset(MyBase.Selection.Start)
            End Get
        End Property

        ' The brush of the selection highlight; the text's own background is C1TextRange.InlineBackground.
        Public WriteOnly Property SelectionBackground As Brush
            Set(value As Brush)
                SelectionBrush = value
            End Set
        End Property

        Public Property SelectedText As String
            Get
                Return MyBase.Selection.Text
            End Get
            Set(value As String)
                MyBase.Selection.Text = value
            End Set
        End Property

        Public Property HideSelection As Boolean
            Get
                Return Not IsInactiveSelectionHighlightEnabled
            End Get
            Set(value As Boolean)
                IsInactiveSelectionHighlightEnabled = Not value
            End Set
        End Property

        Public ReadOnly Property DocumentHistory As Primitives.TextBoxBase
            Get
                Return Me
            End Get
        End Property

        Public Sub ClipboardCopy()
            Copy()
        End Sub

        Public Sub ClipboardCut()
            Cut()
        End Sub

        Public Sub ClipboardPaste()
            Paste()
        End Sub

        Public Sub ScrollIntoView(position As TextPointer)
            UpdateLayout()
            Dim r As Rect = position.GetCharacterRect(LogicalDirection.Forward)
            If Not r.IsEmpty AndAlso (r.Top < 0 OrElse r.Bottom > ViewportHeight) Then ScrollToVerticalOffset(VerticalOffset + r.Top)
        End Sub

        ' The text in document order: each run's text, and a vbLf before every paragraph but the first.
        Private Iterator Function Segments() As IEnumerable(Of KeyValuePair(Of TextPointer, String))
            Dim p As TextPointer = Document.ContentStart
            Dim bFirst As Boolean = True
            Do While p IsNot Nothing
                Select Case p.GetPointerContext(LogicalDirection.Forward)
                    Case TextPointerContext.Text
                        Yield New KeyValuePair(Of TextPointer, String)(p, p.GetTextInRun(LogicalDirection.Forward))
                    Case TextPointerContext.ElementStart
                        If TypeOf p.GetAdjacentElement(LogicalDirection.Forward) Is Paragraph Then
                            If Not bFirst Then Yield New KeyValuePair(Of TextPointer, String)(p, vbLf)
                            bFirst = False
                        End If
                End Select
                p = p.GetNextContextPosition(LogicalDirection.Forward)
            Loop
        End Function

        Private Function Position(n As Integer) As TextPointer
            For Each s In Segments()
                If n <= s.Value.Length Then Return s.Key.GetPositionAtOffset(n)
                n -= s.Value.Length
            Next
            Return Document.ContentEnd
        End Function

        Private Function Offset(p As TextPointer) As Integer
            Dim n As Integer = 0
            For Each s In Segments()
                If s.Key.CompareTo(p) >= 0 Then Exit For
                n += Math.Min(s.Value.Length, s.Key.GetOffsetToPosition(p))
            Next
            Return n
        End Function

    End Class

    Public Class C1TextRange
        Inherits TextRange

        Public Sub New(start As TextPointer, [end] As TextPointer)
            MyBase.New(start, [end])
        End Sub

        Public WriteOnly Property FontFamily As FontFamily
            Set(value As FontFamily)
                ApplyPropertyValue(TextElement.FontFamilyProperty, value)
            End Set
        End Property

        Public WriteOnly Property FontSize As Double
            Set(value As Double)
                ApplyPropertyValue(TextElement.FontSizeProperty, value)
            End Set
        End Property

        Public WriteOnly Property FontStyle As FontStyle
            Set(value As FontStyle)
                ApplyPropertyValue(TextElement.FontStyleProperty, value)
            End Set
        End Property

        Public WriteOnly Property FontWeight As FontWeight
            Set(value As FontWeight)
                ApplyPropertyValue(TextElement.FontWeightProperty, value)
            End Set
        End Property

        Public WriteOnly Property Foreground As Brush
            Set(value As Brush)
                ApplyPropertyValue(TextElement.ForegroundProperty, value)
            End Set
        End Property

        Public WriteOnly Property InlineBackground As Brush
            Set(value As Brush)
                ApplyPropertyValue(TextElement.BackgroundProperty, value)
            End Set
        End Property

    End Class

End Namespace
