Namespace Global.LinqToXaml
    Public Module LinqToXamlExtensions
        ' ==============================================
        '	$Function 	: DescendantsAndSelf
        '	$Description: 要素とその子孫すべて（論理ツリー。表示前のタブの中身もたどれる）
        ' ----------------------------------------------
        <System.Runtime.CompilerServices.Extension>
        Public Iterator Function DescendantsAndSelf(ByVal item As DependencyObject) As IEnumerable(Of DependencyObject)
            Yield item
            For Each child In LogicalTreeHelper.GetChildren(item).OfType(Of DependencyObject)()
                For Each d In child.DescendantsAndSelf()
                    Yield d
                Next
            Next
        End Function
    End Module
End Namespace
