' Stand-in for ComponentOne's WPF FlexGrid, on the WPF DataGrid: bound to an ItemsSource or holding its own rows; column indexes are display positions.
Namespace C1.WPF.FlexGrid

    Public Enum SelectionMode
        CellRange
        RowRange
    End Enum

    Public Enum CellType
        None
        Cell
        ColumnHeader
        RowHeader
    End Enum

    Public Class C1FlexGrid
        Inherits DataGrid

        Public Shared ReadOnly SelectionBackgroundProperty As DependencyProperty = DependencyProperty.Register("SelectionBackground", GetType(Brush), GetType(C1FlexGrid), New PropertyMetadata(SystemColors.HighlightBrush))
        Public Shared ReadOnly SelectionForegroundProperty As DependencyProperty = DependencyProperty.Register("SelectionForeground", GetType(Brush), GetType(C1FlexGrid), New PropertyMetadata(SystemColors.HighlightTextBrush))
        Public Shared ReadOnly CursorBackgroundProperty As DependencyProperty = DependencyProperty.Register("CursorBackground", GetType(Brush), GetType(C1FlexGrid), New PropertyMetadata(SystemColors.HighlightBrush))
        Public Shared ReadOnly CursorForegroundProperty As DependencyProperty = DependencyProperty.Register("CursorForeground", GetType(Brush), GetType(C1FlexGrid), New PropertyMetadata(SystemColors.HighlightTextBrush))

        Public Event DoubleClick As MouseButtonEventHandler
        Public Event DraggingColumn As EventHandler(Of CellRangeEventArgs)
        Public Event DraggedColumn As EventHandler(Of CellRangeEventArgs)
        Public Event SortedColumn As EventHandler(Of CellRangeEventArgs)
        Public Shadows Event SelectionChanged As EventHandler(Of CellRangeEventArgs)

        Public Sub New()
            Rows = New RowCollection(Me)
            Columns = New ColumnCollection(Me)
            CanUserAddRows = False
            CanUserDeleteRows = False
            RowHeaderWidth = 20
            ' Selected cells take the Selection brushes, the cell with the keyboard focus the Cursor brushes.
            Dim oCellStyle As New Style(GetType(DataGridCell))
            Dim triggerProperties() As DependencyProperty = {DataGridCell.IsSelectedProperty, IsKeyboardFocusWithinProperty}
            Dim brushNames() As String = {"Selection", "Cursor"}
            For i As Integer = 0 To 1
                Dim t As New Trigger With {.Property = triggerProperties(i), .Value = True}
                For Each p As DependencyProperty In {BackgroundProperty, ForegroundProperty}
                    t.Setters.Add(New Setter(p, New Binding(brushNames(i) & p.Name) With {.RelativeSource = New RelativeSource(RelativeSourceMode.FindAncestor, GetType(C1FlexGrid), 1)}))
                Next
                oCellStyle.Triggers.Add(t)
            Next
            CellStyle = oCellStyle
        End Sub

        Public ReadOnly Property Rows As RowCollection
        Public Shadows ReadOnly Property Columns As ColumnCollection

        Friend ReadOnly Property GridColumns As ObjectModel.ObservableCollection(Of DataGridColumn)
            Get
                Return MyBase.Columns
            End Get
        End Property

        Public ReadOnly Property CollectionView As ICollectionView
            Get
                Return Items
            End Get
        End Property

        Default Public Property Item(row As Integer, col As Integer) As Object
            Get
                Return Rows(row)(Columns(col).Key)
            End Get
            Set(value As Object)
                Rows(row)(Columns(col).Key) = value
            End Set
        End Property

        Default Public Property Item(row As Integer, colName As String) As Object
            Get
                Return Rows(row)(colName)
            End Get
            Set(value As Object)
                Rows(row)(colName) = value
            End Set
        End Property

        Public Shadows Property SelectionMode As SelectionMode
            Get
                Return If(SelectionUnit = DataGridSelectionUnit.FullRow, SelectionMode.RowRange, SelectionMode.CellRange)
            End Get
            Set(value As SelectionMode)
                MyBase.SelectionMode = DataGridSelectionMode.Extended
                SelectionUnit = If(value = SelectionMode.RowRange, DataGridSelectionUnit.FullRow, DataGridSelectionUnit.CellOrRowHeader)
            End Set
        End Property

        Public Property SelectionBackground As Brush
            Get
                Return GetValue(SelectionBackgroundProperty)
            End Get
            Set(value As Brush)
                SetValue(SelectionBackgroundProperty, value)
            End Set
        End Property

        Public Property SelectionForeground As Brush
            Get
                Return GetValue(SelectionForegroundProperty)
            End Get
            Set(value As Brush)
                SetValue(SelectionForegroundProperty, value)
            End Set
        End Property

        Public Property CursorBackground As Brush
            Get
                Return GetValue(CursorBackgroundProperty)
            End Get
            Set(value As Brush)
                SetValue(CursorBackgroundProperty, value)
            End Set
        End Property

        Public Property CursorForeground As Brush
            Get
                Return GetValue(CursorForegroundProperty)
            End Get
            Set(value As Brush)
                SetValue(CursorForegroundProperty, value)
            End Set
        End Property

        Public ReadOnly Property Selection As CellRange
            Get
                Return New CellRange(If(CurrentColumn Is Nothing, -1, CurrentColumn.DisplayIndex))
            End Get
        End Property

        Public Overloads Sub [Select](row As Integer, col As Integer, Optional scrollIntoView As Boolean = True)
            SelectedIndex = row
            If 0 <= col AndAlso col < Columns.Count Then CurrentCell = New DataGridCellInfo(Items(row), Columns(col))
            If scrollIntoView Then Me.ScrollIntoView(Items(row))
        End Sub

        Public Function HitTest(e As MouseEventArgs) As HitTestInfo
            Dim hit As HitTestResult = VisualTreeHelper.HitTest(Me, e.GetPosition(Me))
            Dim d As DependencyObject = If(hit Is Nothing, Nothing, hit.VisualHit)
            Do While d IsNot Nothing AndAlso d IsNot Me
                If TypeOf d Is DataGridCell Then
                    Dim cell As DataGridCell = d
                    Return New HitTestInfo(CellType.Cell, Items.IndexOf(cell.DataContext), cell.Column.DisplayIndex)
                ElseIf TypeOf d Is Primitives.DataGridRowHeader Then
                    Return New HitTestInfo(CellType.RowHeader, Items.IndexOf(CType(d, FrameworkElement).DataContext), -1)
                ElseIf TypeOf d Is Primitives.DataGridColumnHeader Then
                    Dim header As Primitives.DataGridColumnHeader = d
                    Return New HitTestInfo(CellType.ColumnHeader, -1, If(header.Column Is Nothing, -1, header.Column.DisplayIndex))
                End If
                d = VisualTreeHelper.GetParent(d)
            Loop
            Return New HitTestInfo(CellType.None, -1, -1)
        End Function

        Public Sub AutoSizeColumn(col As Integer, extraSpace As Double)
            Dim dWidth As Double = 0
            For nRow As Integer = 0 To Rows.Count - 1
                Dim t As New TextBlock With {.Text = Convert.ToString(Me(nRow, col)), .FontFamily = FontFamily, .FontSize = FontSize, .FontWeight = FontWeight}
                t.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
                dWidth = Math.Max(dWidth, t.DesiredSize.Width)
            Next
            Columns(col).Width = New GridLength(dWidth + extraSpace + 6)
        End Sub

        ' The columns are made as soon as ItemsSource is set (DataGrid would wait for its first layout).
        Protected Overrides Sub OnAutoGeneratingColumn(e As DataGridAutoGeneratingColumnEventArgs)
            e.Cancel = True
        End Sub

        Protected Overrides Sub OnItemsSourceChanged(oldValue As IEnumerable, newValue As IEnumerable)
            MyBase.OnItemsSourceChanged(oldValue, newValue)
            If Not AutoGenerateColumns Then Return
            For Each col As Column In GridColumns.OfType(Of Column).Where(Function(c) c.IsGenerated).ToList()
                GridColumns.Remove(col)
            Next
            If newValue Is Nothing OrElse CType(Items, IItemProperties).ItemProperties Is Nothing Then Return
            For Each p As ItemPropertyInfo In CType(Items, IItemProperties).ItemProperties
                GridColumns.Add(New Column With {.ColumnName = p.Name, .Header = p.Name, .DataType = p.PropertyType, .IsGenerated = True})
            Next
        End Sub

        ' A click on a check box cell toggles its value.
        Protected Overrides Sub OnPreviewMouseLeftButtonDown(e As MouseButtonEventArgs)
            MyBase.OnPreviewMouseLeftButtonDown(e)
            Dim hti As HitTestInfo = HitTest(e)
            If IsReadOnly OrElse hti.CellType <> CellType.Cell OrElse Columns(hti.Column).DataType IsNot GetType(Boolean) Then Return
            Dim bChecked As Boolean
            Boolean.TryParse(Convert.ToString(Me(hti.Row, hti.Column)), bChecked)
            Me(hti.Row, hti.Column) = Not bChecked
        End Sub

        Protected Overrides Sub OnMouseDoubleClick(e As MouseButtonEventArgs)
            MyBase.OnMouseDoubleClick(e)
            RaiseEvent DoubleClick(Me, e)
        End Sub

        Protected Overrides Sub OnColumnReordering(e As DataGridColumnReorderingEventArgs)
            MyBase.OnColumnReordering(e)
            RaiseEvent DraggingColumn(Me, New CellRangeEventArgs(-1, e.Column.DisplayIndex))
        End Sub

        Protected Overrides Sub OnColumnReordered(e As DataGridColumnEventArgs)
            MyBase.OnColumnReordered(e)
            RaiseEvent DraggedColumn(Me, New CellRangeEventArgs(-1, e.Column.DisplayIndex))
        End Sub

        Protected Overrides Sub OnSorting(e As DataGridSortingEventArgs)
            MyBase.OnSorting(e)
            RaiseEvent SortedColumn(Me, New CellRangeEventArgs(-1, e.Column.DisplayIndex))
        End Sub

        Protected Overrides Sub OnSelectedCellsChanged(e As SelectedCellsChangedEventArgs)
            MyBase.OnSelectedCellsChanged(e)
            Dim nRow As Integer = SelectedIndex
            If nRow < 0 AndAlso 0 < SelectedCells.Count Then nRow = Items.IndexOf(SelectedCells(0).Item)
            RaiseEvent SelectionChanged(Me, New CellRangeEventArgs(nRow, Selection.Column))
        End Sub

    End Class

    Public Class Column
        Inherits DataGridColumn

        Friend IsGenerated As Boolean
        Private ReadOnly sId As String = Guid.NewGuid().ToString("N")
        Private sColumnName As String
        Private tDataType As Type
        Private sFormat As String
        Private eHorizontalAlignment As HorizontalAlignment
        Private eVerticalAlignment As VerticalAlignment
        Private bForeground As Brush
        Private eHeaderHorizontalAlignment As HorizontalAlignment

        ' The program edits no cell by typing, so no edit is ever left open; a check box cell is toggled by the grid's click.
        Public Sub New()
            MinWidth = 0
            IsReadOnly = True
            CellStyle = New CellStyle(Me)
        End Sub

        Public Shadows ReadOnly Property CellStyle As CellStyle

        Friend ReadOnly Property Key As String
            Get
                Return If(String.IsNullOrEmpty(sColumnName), sId, sColumnName)
            End Get
        End Property

        Public Property ColumnName As String
            Get
                Return sColumnName
            End Get
            Set(value As String)
                sColumnName = value
                SortMemberPath = value
                Refresh()
            End Set
        End Property

        Public Property DataType As Type
            Get
                Return tDataType
            End Get
            Set(value As Type)
                tDataType = value
                Refresh()
            End Set
        End Property

        Public Property Format As String
            Get
                Return sFormat
            End Get
            Set(value As String)
                sFormat = value
                Refresh()
            End Set
        End Property

        Public Property HorizontalAlignment As HorizontalAlignment
            Get
                Return eHorizontalAlignment
            End Get
            Set(value As HorizontalAlignment)
                eHorizontalAlignment = value
                Refresh()
            End Set
        End Property

        Public Property VerticalAlignment As VerticalAlignment
            Get
                Return eVerticalAlignment
            End Get
            Set(value As VerticalAlignment)
                eVerticalAlignment = value
                Refresh()
            End Set
        End Property

        Public Property Foreground As Brush
            Get
                Return bForeground
            End Get
            Set(value As Brush)
                bForeground = value
                Refresh()
            End Set
        End Property

        ' The caption is text, as the code reads it (Header.Substring under Option Strict On).
        Public Shadows Property Header As String
            Get
                Return Convert.ToString(MyBase.Header)
            End Get
            Set(value As String)
                MyBase.Header = value
            End Set
        End Property

        Public Property HeaderHorizontalAlignment As HorizontalAlignment
            Get
                Return eHeaderHorizontalAlignment
            End Get
            Set(value As HorizontalAlignment)
                eHeaderHorizontalAlignment = value
                HeaderStyle = New Style(GetType(Primitives.DataGridColumnHeader))
                HeaderStyle.Setters.Add(New Setter(Control.HorizontalContentAlignmentProperty, value))
            End Set
        End Property

        Public Shadows Property Width As GridLength
            Get
                Dim w As DataGridLength = MyBase.Width
                Return If(w.IsStar, New GridLength(w.Value, GridUnitType.Star), If(w.IsAbsolute, New GridLength(w.Value), GridLength.Auto))
            End Get
            Set(value As GridLength)
                MyBase.Width = If(value.IsStar, New DataGridLength(value.Value, DataGridLengthUnitType.Star), If(value.IsAuto, DataGridLength.Auto, New DataGridLength(value.Value)))
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return Visibility = Visibility.Visible
            End Get
            Set(value As Boolean)
                Visibility = If(value, Visibility.Visible, Visibility.Collapsed)
            End Set
        End Property

        Public Property AllowDragging As Boolean
            Get
                Return CanUserReorder
            End Get
            Set(value As Boolean)
                CanUserReorder = value
            End Set
        End Property

        Public Property AllowResizing As Boolean
            Get
                Return CanUserResize
            End Get
            Set(value As Boolean)
                CanUserResize = value
            End Set
        End Property

        Public ReadOnly Property Index As Integer
            Get
                Return DisplayIndex
            End Get
        End Property

        Friend Sub Refresh()
            NotifyPropertyChanged("Content")
        End Sub

        Protected Overrides Sub RefreshCellContent(element As FrameworkElement, propertyName As String)
            Dim cell As DataGridCell = TryCast(element, DataGridCell)
            If cell IsNot Nothing AndAlso propertyName = "Content" Then
                cell.Content = CellElement(cell.DataContext)
            Else
                MyBase.RefreshCellContent(element, propertyName)
            End If
        End Sub

        Protected Overrides Function GenerateElement(cell As DataGridCell, dataItem As Object) As FrameworkElement
            Return CellElement(dataItem)
        End Function

        Protected Overrides Function GenerateEditingElement(cell As DataGridCell, dataItem As Object) As FrameworkElement
            Return CellElement(dataItem)
        End Function

        Private Function CellElement(dataItem As Object) As FrameworkElement
            Dim b As New Binding(If(TypeOf dataItem Is Row, "[" & Key & "]", Key)) With {.StringFormat = sFormat}
            Dim element As FrameworkElement
            If tDataType Is GetType(Boolean) Then
                element = New CheckBox With {.IsHitTestVisible = False}
                element.SetBinding(CheckBox.IsCheckedProperty, b)
            Else
                element = New TextBlock With {.TextDecorations = CellStyle.TextDecorations}
                If bForeground IsNot Nothing Then CType(element, TextBlock).Foreground = bForeground
                element.SetBinding(TextBlock.TextProperty, b)
            End If
            element.HorizontalAlignment = eHorizontalAlignment
            element.VerticalAlignment = eVerticalAlignment
            Return element
        End Function

    End Class

    Public Class CellStyle
        Private ReadOnly oColumn As Column
        Private oTextDecorations As TextDecorationCollection

        Friend Sub New(col As Column)
            oColumn = col
        End Sub

        Public Property TextDecorations As TextDecorationCollection
            Get
                Return oTextDecorations
            End Get
            Set(value As TextDecorationCollection)
                oTextDecorations = value
                oColumn.Refresh()
            End Set
        End Property
    End Class

    Public Class ColumnCollection
        Implements IEnumerable

        Private ReadOnly oGrid As C1FlexGrid

        Friend Sub New(grid As C1FlexGrid)
            oGrid = grid
        End Sub

        Private ReadOnly Property Ordered As List(Of Column)
            Get
                Return oGrid.GridColumns.OfType(Of Column).OrderBy(Function(c) c.DisplayIndex).ToList()
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Column
            Get
                Return Ordered(index)
            End Get
        End Property

        Default Public ReadOnly Property Item(name As String) As Column
            Get
                Return Ordered.FirstOrDefault(Function(c) c.ColumnName = name)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return oGrid.GridColumns.Count
            End Get
        End Property

        Public Property Frozen As Integer
            Get
                Return oGrid.FrozenColumnCount
            End Get
            Set(value As Integer)
                oGrid.FrozenColumnCount = value
            End Set
        End Property

        Public Sub Add(col As Column)
            oGrid.GridColumns.Add(col)
        End Sub

        Public Sub RemoveAt(index As Integer)
            oGrid.GridColumns.Remove(Item(index))
        End Sub

        Public Sub Clear()
            oGrid.GridColumns.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Ordered.GetEnumerator()
        End Function
    End Class

    Public Class RowCollection
        Implements IEnumerable

        Private ReadOnly oGrid As C1FlexGrid

        Friend Sub New(grid As C1FlexGrid)
            oGrid = grid
        End Sub

        Private Function RowOf(item As Object) As Row
            Return If(TryCast(item, Row), New BoundRow(oGrid, item))
        End Function

        Default Public ReadOnly Property Item(index As Integer) As Row
            Get
                Return RowOf(oGrid.Items(index))
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return oGrid.Items.Count
            End Get
        End Property

        Public ReadOnly Property Selected As List(Of Row)
            Get
                Return oGrid.SelectedItems.Cast(Of Object).Select(AddressOf RowOf).ToList()
            End Get
        End Property

        Public Sub Add(r As Row)
            r.Grid = oGrid
            oGrid.Items.Add(r)
        End Sub

        Public Sub Clear()
            oGrid.Items.Clear()
        End Sub

        ' A bound grid's rows are read from its DataView, which holds the view's sort and filter and, unlike the view, may be read while its refresh is deferred.
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return If(oGrid.ItemsSource, oGrid.Items).Cast(Of Object).Select(AddressOf RowOf).ToList().GetEnumerator()
        End Function
    End Class

    ' Unbound rows keep their cells by column key; a BoundRow reads and writes its data item.
    Public Class Row
        Implements INotifyPropertyChanged

        Friend Grid As C1FlexGrid
        Friend DataItem As Object
        Private ReadOnly oCells As New Dictionary(Of String, Object)

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public ReadOnly Property Index As Integer
            Get
                Return Grid.Items.IndexOf(If(DataItem, Me))
            End Get
        End Property

        Default Public Property Item(name As String) As Object
            Get
                If DataItem IsNot Nothing Then Return TypeDescriptor.GetProperties(DataItem)(name).GetValue(DataItem)
                Dim value As Object = Nothing
                oCells.TryGetValue(name, value)
                Return value
            End Get
            Set(value As Object)
                If DataItem IsNot Nothing Then
                    TypeDescriptor.GetProperties(DataItem)(name).SetValue(DataItem, value)
                Else
                    oCells(name) = value
                    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Binding.IndexerName))
                End If
            End Set
        End Property
    End Class

    Public Class BoundRow
        Inherits Row

        Friend Sub New(grid As C1FlexGrid, item As Object)
            Me.Grid = grid
            DataItem = item
        End Sub
    End Class

    Public Structure CellRange
        Public Sub New(column As Integer)
            Me.Column = column
        End Sub

        Public ReadOnly Property Column As Integer
    End Structure

    Public Class CellRangeEventArgs
        Inherits EventArgs

        Public Sub New(row As Integer, column As Integer)
            Me.Row = row
            Me.Column = column
        End Sub

        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer
    End Class

    Public Class HitTestInfo
        Friend Sub New(type As CellType, row As Integer, column As Integer)
            CellType = type
            Me.Row = row
            Me.Column = column
        End Sub

        Public ReadOnly Property CellType As CellType
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer
    End Class

End Namespace
