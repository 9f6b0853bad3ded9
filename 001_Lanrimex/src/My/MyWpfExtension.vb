' Supplies the My namespace helpers for a WPF project whenever _MyType is not "Empty".
' My.Application casts the current WPF application object. My.Computer, My.User, My.Log and
' My.Windows are each lazily created per thread by a ThreadSafeObjectProvider field. MyWindows
' holds one cached instance per window type: it builds the instance on the first read of its
' property and forgets it when the property is set to Nothing. Creation is tracked per thread, so
' a window whose constructor reads its own My.Windows property gets an InvalidOperationException
' instead of recursing without end. The partial Application class adds an Info property that
' describes the executing assembly.
#If _MyType <> "Empty" Then

Namespace My
    ''' <summary>
    ''' 型<see cref="Global.System.Windows.Application"/>とMy.Applicationを関連付けます。
    ''' </summary>
    ''' <remarks></remarks>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyWpfExtension
        ''' <summary>
        ''' These providers create nothing until the matching property is first read, and then they
        ''' hand each thread its own object.
        ''' </summary>
        Private s_Computer As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)
        Private s_User As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
        Private s_Windows As New ThreadSafeObjectProvider(Of MyWindows)
        Private s_Log As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)
        ''' <summary>
        ''' 現在のアプリケーション オブジェクトを返します。
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Application() As Application
            Get
                ' Application.Current is Nothing until clsBoot.main has constructed the
                ' application, so this returns Nothing before that point. If the current
                ' application were of another type, CType would throw InvalidCastException.
                Return CType(Global.System.Windows.Application.Current, Application)
            End Get
        End Property
        ''' <summary>
        ''' コンピューター情報を返します。
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                Return s_Computer.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' 現在の Web ユーザーに関する情報を返します。
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                Return s_User.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' アプリケーションのログ オブジェクトを返します。
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                Return s_Log.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' アプリケーションの Windows オブジェクトを返します。
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Windows() As MyWindows
            <Global.System.Diagnostics.DebuggerHidden()> _
            Get
                ' My.Windows itself is per thread too, so window instances cached on one thread
                ' are not seen from another.
                Return s_Windows.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Windows オブジェクトのスレッドセーフなプロパティを提供します。
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        <Global.System.Runtime.CompilerServices.CompilerGenerated()> _
        Friend NotInheritable Class MyWindows
            ''' <summary>
            ''' ThreadStatic gives each thread its own table of window types under construction. The
            ''' table stays Nothing until the first creation on that thread.
            ''' </summary>
            <Global.System.ThreadStatic()> Private Shared s_WindowBeingCreated As Global.System.Collections.Hashtable
            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(ByVal instance As T) As T
                ' A non-Nothing field is returned unchanged, so repeated reads of a property yield
                ' the same window until it is cleared.
                If instance Is Nothing Then
                    If s_WindowBeingCreated IsNot Nothing Then
                        ' This is the re-entrancy check. For example, if MainWindow's constructor
                        ' reads My.Windows.MainWindow, m_MainWindow is still Nothing, because the
                        ' caller assigns only after New T() returns. That read comes back here,
                        ' finds the type in the table and throws.
                        If s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                            Throw New Global.System.InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                        End If
                    Else
                        s_WindowBeingCreated = New Global.System.Collections.Hashtable
                    End If
                    ' Registering the type before the constructor runs is what lets a nested read
                    ' for the same type be detected. Different window types may still be created
                    ' inside one another.
                    s_WindowBeingCreated.Add(GetType(T), Nothing)
                    Try
                        Return New T()
                    Finally
                        ' Removal sits in Finally so that a constructor which throws does not
                        ' leave its type in the table; otherwise every later read of that property
                        ' would wrongly report re-entrancy.
                        s_WindowBeingCreated.Remove(GetType(T))
                    End Try
                Else
                    Return instance
                End If
            End Function

            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
                ' Only the caller's field is cleared, through ByRef; the window is not closed
                ' here. The next read of the property builds a fresh instance.
                instance = Nothing
            End Sub

            <Global.System.Diagnostics.DebuggerHidden()> _
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Sub New()
                MyBase.New()
            End Sub

            ''' <summary>
            ''' These overrides only defer to Object and are hidden from the editor so they do not
            ''' clutter the list of window properties.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function Equals(ByVal o As Object) As Boolean
                Return MyBase.Equals(o)
            End Function

            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode
            End Function

            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Friend Overloads Function [GetType]() As Global.System.Type
                ' This shadows Object.GetType for callers of the Friend member; since MyWindows is
                ' NotInheritable, it names the same type the runtime would report.
                Return GetType(MyWindows)
            End Function

            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function ToString() As String
                Return MyBase.ToString
            End Function

            ''' <summary>
            ''' The backing field is public, so reading it directly returns the cached window or
            ''' Nothing without triggering creation.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_AlertDocOpenedWindow As AlertDocOpenedWindow
            Public Property AlertDocOpenedWindow() As AlertDocOpenedWindow
                Get
                    ' The result is written back to the field. Without that write-back, every read
                    ' would construct a new window.
                    m_AlertDocOpenedWindow = Create__Instance__(m_AlertDocOpenedWindow)
                    Return m_AlertDocOpenedWindow
                End Get
                Set(ByVal value As AlertDocOpenedWindow)
                    ' Assigning the instance already held, or Nothing when nothing is held, is a
                    ' no-op. Any other non-Nothing value throws below, so a caller cannot swap in
                    ' a window it built itself.
                    If value IsNot m_AlertDocOpenedWindow Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        ' After this, the next read of AlertDocOpenedWindow constructs a new
                        ' AlertDocOpenedWindow through Create__Instance__.
                        Me.Dispose__Instance__(m_AlertDocOpenedWindow)
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Like every window property here, this one reaches New T() only through the
            ''' parameterless-constructor constraint on Create__Instance__; a window type without
            ''' one would not compile here.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_AlertMakeTestWindow As AlertMakeTestWindow
            Public Property AlertMakeTestWindow() As AlertMakeTestWindow
                Get
                    m_AlertMakeTestWindow = Create__Instance__(m_AlertMakeTestWindow)
                    Return m_AlertMakeTestWindow
                End Get
                Set(ByVal value As AlertMakeTestWindow)
                    If value IsNot m_AlertMakeTestWindow Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(m_AlertMakeTestWindow)
                    End If
                End Set
            End Property
            ''' <summary>
            ''' After an AlertTrayClearWindow has been closed, setting this property to Nothing
            ''' makes the next read build a fresh window rather than returning the closed one.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_AlertTrayClearWindow As AlertTrayClearWindow
            Public Property AlertTrayClearWindow() As AlertTrayClearWindow
                Get
                    m_AlertTrayClearWindow = Create__Instance__(m_AlertTrayClearWindow)
                    Return m_AlertTrayClearWindow
                End Get
                Set(ByVal value As AlertTrayClearWindow)
                    If value IsNot m_AlertTrayClearWindow Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(m_AlertTrayClearWindow)
                    End If
                End Set
            End Property
            ''' <summary>
            ''' AlertWebUpdate2Window and AlertWebUpdateWindow below are separate types with
            ''' separate caches; clearing one leaves the other intact.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_AlertWebUpdate2Window As AlertWebUpdate2Window
            Public Property AlertWebUpdate2Window() As AlertWebUpdate2Window
                Get
                    m_AlertWebUpdate2Window = Create__Instance__(m_AlertWebUpdate2Window)
                    Return m_AlertWebUpdate2Window
                End Get
                Set(ByVal value As AlertWebUpdate2Window)
                    If value IsNot m_AlertWebUpdate2Window Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(m_AlertWebUpdate2Window)
                    End If
                End Set
            End Property
            ''' <summary>
            ''' The getter and setter follow the same rules as AlertDocOpenedWindow: lazy creation
            ''' on read, and only Nothing accepted on write.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_AlertWebUpdateWindow As AlertWebUpdateWindow
            Public Property AlertWebUpdateWindow() As AlertWebUpdateWindow
                Get
                    m_AlertWebUpdateWindow = Create__Instance__(m_AlertWebUpdateWindow)
                    Return m_AlertWebUpdateWindow
                End Get
                Set(ByVal value As AlertWebUpdateWindow)
                    If value IsNot m_AlertWebUpdateWindow Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(m_AlertWebUpdateWindow)
                    End If
                End Set
            End Property
            ''' <summary>
            ''' This cache is separate from Application.MainWindow in WPF; reading it here does not
            ''' change which window WPF treats as the main one.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_MainWindow As MainWindow
            Public Property MainWindow() As MainWindow
                Get
                    m_MainWindow = Create__Instance__(m_MainWindow)
                    Return m_MainWindow
                End Get
                Set(ByVal value As MainWindow)
                    If value IsNot m_MainWindow Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(m_MainWindow)
                    End If
                End Set
            End Property
            ''' <summary>
            ''' The setter's error is an ArgumentException raised before anything is cleared, so a
            ''' rejected assignment leaves the cached OptionWindow in place.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_OptionWindow As OptionWindow
            Public Property OptionWindow() As OptionWindow
                Get
                    m_OptionWindow = Create__Instance__(m_OptionWindow)
                    Return m_OptionWindow
                End Get
                Set(ByVal value As OptionWindow)
                    If value IsNot m_OptionWindow Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(m_OptionWindow)
                    End If
                End Set
            End Property
            ''' <summary>
            ''' A ProgressWindow read from a worker thread is built in that thread's own My.Windows,
            ''' because MyWindows instances are provided per thread.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_ProgressWindow As ProgressWindow
            Public Property ProgressWindow() As ProgressWindow
                Get
                    m_ProgressWindow = Create__Instance__(m_ProgressWindow)
                    Return m_ProgressWindow
                End Get
                Set(ByVal value As ProgressWindow)
                    If value IsNot m_ProgressWindow Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(m_ProgressWindow)
                    End If
                End Set
            End Property
            ''' <summary>
            ''' First access both constructs and caches the window; the getter does not show it, so
            ''' callers still decide when to open it.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_SearchNendoWindow As SearchNendoWindow
            Public Property SearchNendoWindow() As SearchNendoWindow
                Get
                    m_SearchNendoWindow = Create__Instance__(m_SearchNendoWindow)
                    Return m_SearchNendoWindow
                End Get
                Set(ByVal value As SearchNendoWindow)
                    If value IsNot m_SearchNendoWindow Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(m_SearchNendoWindow)
                    End If
                End Set
            End Property
            ''' <summary>
            ''' clsBoot opens StartUpWindow through StartupUri, which lets WPF load it directly.
            ''' That window is therefore not stored here, and m_StartUpWindow stays Nothing unless
            ''' this property is read.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_StartUpWindow As StartUpWindow
            Public Property StartUpWindow() As StartUpWindow
                Get
                    m_StartUpWindow = Create__Instance__(m_StartUpWindow)
                    Return m_StartUpWindow
                End Get
                Set(ByVal value As StartUpWindow)
                    If value IsNot m_StartUpWindow Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(m_StartUpWindow)
                    End If
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_ToDoRegistWindow As ToDoRegistWindow
            Public Property ToDoRegistWindow() As ToDoRegistWindow
                Get
                    m_ToDoRegistWindow = Create__Instance__(m_ToDoRegistWindow)
                    Return m_ToDoRegistWindow
                End Get
                Set(ByVal value As ToDoRegistWindow)
                    If value IsNot m_ToDoRegistWindow Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(m_ToDoRegistWindow)
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Setting this property to Nothing while it is already Nothing passes the identity
            ''' check as equal and does nothing.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_UsrRegistWindow As UsrRegistWindow
            Public Property UsrRegistWindow() As UsrRegistWindow
                Get
                    m_UsrRegistWindow = Create__Instance__(m_UsrRegistWindow)
                    Return m_UsrRegistWindow
                End Get
                Set(ByVal value As UsrRegistWindow)
                    If value IsNot m_UsrRegistWindow Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(m_UsrRegistWindow)
                    End If
                End Set
            End Property
            ''' <summary>
            ''' This is the last window entry; adding a window type means repeating this field and
            ''' property pair with the same getter and setter shape.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_VersionWindow As VersionWindow
            Public Property VersionWindow() As VersionWindow
                Get
                    m_VersionWindow = Create__Instance__(m_VersionWindow)
                    Return m_VersionWindow
                End Get
                Set(ByVal value As VersionWindow)
                    If value IsNot m_VersionWindow Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(m_VersionWindow)
                    End If
                End Set
            End Property
        End Class
    End Module
End Namespace

Partial Class Application
    Inherits Global.System.Windows.Application
    ''' <summary>
    ''' This Partial Class merges with the Application class declared in Application.xaml.vb. It
    ''' adds the Info property to the same type that clsBoot.main instantiates.
    ''' </summary>
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1822:MarkMembersAsStatic")> _
    Friend ReadOnly Property Info() As Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <Global.System.Diagnostics.DebuggerHidden()> _
        Get
            ' A new AssemblyInfo is built on every read. GetExecutingAssembly names the assembly
            ' that contains this code.
            Return New Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Global.System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property
End Class
#End If
