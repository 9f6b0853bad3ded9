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

        ' The point is in the coordinates of the window that holds the tree, as its callers pass it.
        Public Function GetNode(point As Point) As C1TreeViewItem
            Dim w As Window = Window.GetWindow(Me)
            Dim hit As HitTestResult = VisualTreeHelper.HitTest(Me, If(w Is Nothing, point, w.TranslatePoint(point, Me)))
            Dim d As DependencyObject = If(hit Is Nothing, Nothing, hit.VisualHit)
            Do While d IsNot Nothing AndAlso TypeOf d IsNot C1TreeViewItem
                d = VisualTreeHelper.GetParent(d)
            Loop
            Return TryCast(d, C1TreeViewItem)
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
