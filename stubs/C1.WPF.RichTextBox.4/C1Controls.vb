' Stand-ins for ComponentOne's WPF tree view, dock panel, progress bar and tab control, each on the WPF control that does the work.
<Assembly: Markup.XmlnsDefinition("http://schemas.componentone.com/winfx/2006/xaml", "C1.WPF")>
<Assembly: Markup.XmlnsDefinition("http://schemas.componentone.com/winfx/2006/xaml", "C1.WPF.FlexGrid")>
<Assembly: Markup.XmlnsDefinition("http://schemas.componentone.com/winfx/2006/xaml", "C1.WPF.RichTextBox")>

Namespace C1.WPF

    Public Class C1DockPanel
        Inherits DockPanel
    End Class

    Public Class C1ProgressBar
        Inherits ProgressBar
    End Class

    Public Class C1TabControl
        Inherits TabControl
    End Class

    Public Class C1TabItem
        Inherits TabItem

        Public Property AllowDragTabs As Boolean
        Public Property AllowDragOut As Boolean
    End Class

    Public Class C1TreeView
        Inherits TreeView

        ' Every item, text included, is shown in a C1TreeViewItem, and SelectedItem is that C1TreeViewItem, as its callers cast it.
        Public Shadows ReadOnly Property SelectedItem As C1TreeViewItem
            Get
                Return If(TryCast(MyBase.SelectedItem, C1TreeViewItem), TryCast(ItemContainerGenerator.ContainerFromItem(MyBase.SelectedItem), C1TreeViewItem))
            End Get
        End Property

        Protected Overrides Function GetContainerForItemOverride() As DependencyObject
            Return New C1TreeViewItem
        End Function

        ' Off every shown node's row the control's own Border is hit, as its callers test for empty space; on a row, what WPF hits there.
        Public Shadows Function InputHitTest(point As Point) As IInputElement
            Dim dDistance As Double
            If NearestNode(point.Y, dDistance) Is Nothing OrElse 0 < dDistance Then Return TryCast(VisualTreeHelper.GetChild(Me, 0), IInputElement)
            Return MyBase.InputHitTest(point)
        End Function

        ' The point is in the coordinates of the window that holds the tree, as its callers pass it; the shown node whose row is nearest to it is returned.
        Public Function GetNode(point As Point) As C1TreeViewItem
            Dim w As Window = Window.GetWindow(Me)
            Return NearestNode(If(w Is Nothing, point, w.TranslatePoint(point, Me)).Y, Nothing)
        End Function

        Private Function NearestNode(y As Double, ByRef dNearest As Double) As C1TreeViewItem
            Dim nearest As C1TreeViewItem = Nothing
            dNearest = Double.MaxValue
            For Each node As C1TreeViewItem In RealizedNodes(Me)
                If Not node.IsVisible Then Continue For
                ' A node's own row runs from its top to its shown child nodes, or to its bottom.
                Dim top As Double = node.TranslatePoint(New Point(), Me).Y
                Dim items As FrameworkElement = TryCast(node.Template?.FindName("ItemsHost", node), FrameworkElement)
                Dim bottom As Double = top + If(items IsNot Nothing AndAlso items.IsVisible, items.TranslatePoint(New Point(), node).Y, node.ActualHeight)
                Dim d As Double = Math.Max(0, Math.Max(top - y, y - bottom))
                If d < dNearest Then
                    nearest = node
                    dNearest = d
                End If
            Next
            Return nearest
        End Function

        Private Shared Iterator Function RealizedNodes(parent As ItemsControl) As IEnumerable(Of C1TreeViewItem)
            For i As Integer = 0 To parent.Items.Count - 1
                Dim node As C1TreeViewItem = TryCast(parent.ItemContainerGenerator.ContainerFromIndex(i), C1TreeViewItem)
                If node Is Nothing Then Continue For
                Yield node
                For Each child As C1TreeViewItem In RealizedNodes(node)
                    Yield child
                Next
            Next
        End Function
    End Class

    Public Class C1TreeViewItem
        Inherits TreeViewItem

        Public ReadOnly Property ParentItem As C1TreeViewItem
            Get
                Return TryCast(ItemsControl.ItemsControlFromItemContainer(Me), C1TreeViewItem)
            End Get
        End Property

        Public ReadOnly Property ParentCollection As ItemCollection
            Get
                Return ItemsControl.ItemsControlFromItemContainer(Me).Items
            End Get
        End Property
    End Class

End Namespace
