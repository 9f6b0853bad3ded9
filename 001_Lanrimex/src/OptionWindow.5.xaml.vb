Partial Public Class OptionWindow
    Inherits System.Windows.Window

End Class
