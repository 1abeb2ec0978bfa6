' Exposes My.Computer, My.User, My.Log, My.Windows and My.Application for a WPF project, and is
' compiled only when the _MyType constant is not "Empty". The first four properties forward to
' ThreadSafeObjectProvider fields, while Application casts the running WPF application object.
' MyWindows holds one public backing field per window class. Each window getter passes its field
' to Create__Instance__, which builds the window when the field is Nothing, and the getter stores
' the result. Assigning Nothing calls Dispose__Instance__ to clear the field, and a thread-static
' table of types under construction stops a window constructor from reaching its own property.
#If _MyType <> "Empty" Then

Namespace My
    ''' <summary>
    ''' Module used to define the properties that are available in the My Namespace for WPF specific objects.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyWpfExtension
        ''' <summary>
        ''' Each provider builds its object on the first GetInstance call and returns that same
        ''' object on later calls from the same thread, so Computer, User, Log and Windows create
        ''' nothing until they are read.
        ''' </summary>
        Private s_Computer As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)
        Private s_User As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
        Private s_Windows As New ThreadSafeObjectProvider(Of MyWindows)
        Private s_Log As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)

        ''' <summary>
        ''' Returns information about the host computer.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                Return s_Computer.GetInstance()
            End Get
        End Property

        ''' <summary>
        ''' Returns information for the current user.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                Return s_User.GetInstance()
            End Get
        End Property

        ''' <summary>
        ''' Returns the application log object
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                Return s_Log.GetInstance()
            End Get
        End Property

        ''' <summary>
        ''' Provides access to Windows added to this project. 
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Windows() As MyWindows
            <Global.System.Diagnostics.DebuggerHidden()> _
            Get
                ' Every window property lives on the MyWindows object returned here, so windows
                ' are cached per MyWindows object rather than per window class.
                Return s_Windows.GetInstance()
            End Get
        End Property

        ''' <summary>
        ''' This class is used to access the Windows in this project. 
        ''' This class is not directly creatable but it is created by MyWpfExtension
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Friend NotInheritable Class MyWindows

#Region "Child Window factory"

#Region "Thread-Safe Multiple-Instance support"

            ''' <summary>
            ''' ThreadStatic gives each thread its own table, starting as Nothing, so the re-entry
            ''' check only sees constructions on the current thread; two threads can still build the
            ''' same window type at the same time.
            ''' </summary>
            <Global.System.ThreadStatic()> _
            Private Shared s_WindowBeingCreated As Global.System.Collections.Hashtable

            ''' <summary>
            ''' Returns Instance when it is set, else builds a new T. Each type under construction
            ''' on this thread is recorded, so a constructor that reads its own My.Windows property
            ''' throws instead of recursing without end. The window properties below call this
            ''' method and Dispose__Instance__.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(ByVal Instance As T) As T
                ' Only a Nothing field leads to construction; any existing instance, including a
                ' window that has already been closed, is returned unchanged.
                If Instance Is Nothing Then
                    ' A non-Nothing table means this thread has built a window before; it holds an
                    ' entry for a type only while that type's constructor is running.
                    If s_WindowBeingCreated IsNot Nothing Then
                        ' Example: MainWindow's constructor reads My.Windows.MainWindow.
                        ' m_MainWindow is still Nothing because the getter only assigns after New
                        ' T() returns, so this method runs again, finds GetType(MainWindow) in the
                        ' table and throws instead of recursing.
                        If s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                            Throw New Global.System.InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                        End If
                    Else
                        ' The table is created on the first construction on a thread and kept
                        ' afterwards; the Finally below removes entries but never resets it to
                        ' Nothing.
                        s_WindowBeingCreated = New Global.System.Collections.Hashtable()
                    End If
                    ' The type is recorded while New T() runs, since the constructor is what may
                    ' re-enter.
                    s_WindowBeingCreated.Add(GetType(T), Nothing)

                    Try
                        ' The New constraint on T allows this call; the window is returned, not
                        ' stored, so the calling getter must write it into its backing field.
                        Return New T()
                    Finally
                        ' Removing in Finally clears the entry even when the constructor throws,
                        ' so a failed construction does not make every later read of that window
                        ' throw the re-entry error.
                        s_WindowBeingCreated.Remove(GetType(T))
                    End Try

                Else
                    ' No re-entry check is needed on this path because nothing is constructed.
                    Return Instance
                End If
            End Function

            ''' <summary>
            ''' Clears the caller's backing field through ByRef; the window object itself is not
            ''' closed here, so a window still on screen stays open after its property is set to
            ''' Nothing, and the next read builds another one.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
                instance = Nothing
            End Sub

            ''' <summary>
            ''' The empty constructor leaves every window field Nothing, so each window is built on
            ''' the first read of its property.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Sub New()

            End Sub
            ''' <summary>
            ''' Equals, GetHashCode and ToString only defer to Object's versions; the attribute
            ''' hides them from editor member lists.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function Equals(ByVal o As Object) As Boolean
                Return MyBase.Equals(o)
            End Function
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode
            End Function
            ''' <summary>
            ''' Overloads hides Object.GetType by signature and always returns the MyWindows type.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Friend Overloads Function [GetType]() As Global.System.Type
                Return GetType(MyWindows)
            End Function
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function ToString() As String
                Return MyBase.ToString
            End Function

            ''' <summary>
            ''' The getter builds the window on first read and caches it. The setter accepts only
            ''' Nothing or the current instance: setting Nothing clears the field, while assigning a
            ''' different frm_Canvas_Shotkey throws ArgumentException.
            ''' </summary>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property frm_Canvas_Shotkey() As frm_Canvas_Shotkey
                Get
                    ' Writing the result back is what keeps later reads returning the same window.
                    m_frm_Canvas_Shotkey = Create__Instance__(m_frm_Canvas_Shotkey)
                    Return m_frm_Canvas_Shotkey
                End Get
                Set(ByVal value As frm_Canvas_Shotkey)
                    ' Assigning the cached instance, or assigning Nothing when the field is
                    ' already Nothing, matches here and changes nothing.
                    If value Is m_frm_Canvas_Shotkey Then Return
                    If value IsNot Nothing Then
                        ' Nothing is the only way to drop the cached window; the property cannot
                        ' be pointed at a window created elsewhere.
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    ' After this the field is Nothing, and the next Get calls Create__Instance__
                    ' for a new window.
                    Dispose__Instance__(m_frm_Canvas_Shotkey)
                End Set
            End Property
            ''' <summary>
            ''' This is the public backing field; reading it directly gives Nothing before the first
            ''' property read instead of building the window.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_frm_Canvas_Shotkey As frm_Canvas_Shotkey

            ''' <summary>
            ''' frm_ProgramInfo and the properties after it repeat the frm_Canvas_Shotkey pattern,
            ''' each with its own backing field.
            ''' </summary>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property frm_ProgramInfo() As frm_ProgramInfo
                Get
                    m_frm_ProgramInfo = Create__Instance__(m_frm_ProgramInfo)
                    Return m_frm_ProgramInfo
                End Get
                Set(ByVal value As frm_ProgramInfo)
                    If value Is m_frm_ProgramInfo Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_frm_ProgramInfo)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_frm_ProgramInfo As frm_ProgramInfo

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property frm_SelectUsers() As frm_SelectUsers
                Get
                    m_frm_SelectUsers = Create__Instance__(m_frm_SelectUsers)
                    Return m_frm_SelectUsers
                End Get
                Set(ByVal value As frm_SelectUsers)
                    If value Is m_frm_SelectUsers Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_frm_SelectUsers)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_frm_SelectUsers As frm_SelectUsers

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property frm_Shotkey() As frm_Shotkey
                Get
                    m_frm_Shotkey = Create__Instance__(m_frm_Shotkey)
                    Return m_frm_Shotkey
                End Get
                Set(ByVal value As frm_Shotkey)
                    If value Is m_frm_Shotkey Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_frm_Shotkey)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_frm_Shotkey As frm_Shotkey

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property frm_SwitchUsers() As frm_SwitchUsers
                Get
                    m_frm_SwitchUsers = Create__Instance__(m_frm_SwitchUsers)
                    Return m_frm_SwitchUsers
                End Get
                Set(ByVal value As frm_SwitchUsers)
                    If value Is m_frm_SwitchUsers Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_frm_SwitchUsers)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_frm_SwitchUsers As frm_SwitchUsers

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property frm_TimerAdvanced() As frm_TimerAdvanced
                Get
                    m_frm_TimerAdvanced = Create__Instance__(m_frm_TimerAdvanced)
                    Return m_frm_TimerAdvanced
                End Get
                Set(ByVal value As frm_TimerAdvanced)
                    If value Is m_frm_TimerAdvanced Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_frm_TimerAdvanced)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_frm_TimerAdvanced As frm_TimerAdvanced

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property frmZoomit_Win11() As frmZoomit_Win11
                Get
                    m_frmZoomit_Win11 = Create__Instance__(m_frmZoomit_Win11)
                    Return m_frmZoomit_Win11
                End Get
                Set(ByVal value As frmZoomit_Win11)
                    If value Is m_frmZoomit_Win11 Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_frmZoomit_Win11)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_frmZoomit_Win11 As frmZoomit_Win11

            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property MainWindow() As MainWindow
                Get
                    m_MainWindow = Create__Instance__(m_MainWindow)
                    Return m_MainWindow
                End Get
                Set(ByVal value As MainWindow)
                    If value Is m_MainWindow Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_MainWindow)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_MainWindow As MainWindow

            ''' <summary>
            ''' As with every window property, the toolBar class must derive from Window and expose
            ''' a public parameterless constructor, or the Create__Instance__ call will not compile.
            ''' </summary>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            Public Property toolBar() As toolBar
                Get
                    m_toolBar = Create__Instance__(m_toolBar)
                    Return m_toolBar
                End Get
                Set(ByVal value As toolBar)
                    If value Is m_toolBar Then Return
                    If value IsNot Nothing Then
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_toolBar)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_toolBar As toolBar

#End Region

#End Region

        End Class

        ''' <summary>
        ''' Returns the Application object for the running application.
        ''' </summary>
        Friend ReadOnly Property Application() As Global.ICanZoomit.Application
            Get
                ' CType returns Nothing when there is no current WPF application, and throws
                ' InvalidCastException when the running application is not an
                ' ICanZoomit.Application.
                Return CType(Global.System.Windows.Application.Current, Global.ICanZoomit.Application)
            End Get
        End Property

    End Module
End Namespace

#End If
