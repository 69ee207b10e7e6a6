' Exposes My.Application, My.Computer, My.User, My.Log and My.Windows for a WPF project when the
' My type is enabled. The four services come from providers that hand out a lazily built instance,
' and My.Windows returns one MyWindows object that holds at most one live window per window type.
' Each window property getter goes through Create__Instance__, which builds the window on first
' read and rejects a constructor that reads its own property. Setting a property to Nothing clears
' the stored reference, so the next read builds a fresh window.
#If _MyType <> "Empty" Then

Namespace My
    ''' <summary>
    ''' Module used to define the properties that are available in the My Namespace for WPF projects.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyWpfExtension
        ''' <summary>
        ''' Each provider creates its object on the first GetInstance call and hands back that same
        ''' object on later calls from the same thread, so the properties below need no locking of
        ''' their own.
        ''' </summary>
        Private s_Computer As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)
        Private s_User As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
        Private s_Log As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)
        Private s_Windows As New ThreadSafeObjectProvider(Of MyWindows)

        ''' <summary>
        ''' Returns information about the current application.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Application() As Application
            Get
                ' Casts the running WPF application to this project's Application type. If
                ' Application.Current is Nothing the result is Nothing, and a different
                ' application type makes CType throw InvalidCastException.
                Return CType(Global.System.Windows.Application.Current, Application)
            End Get
        End Property

        ''' <summary>Returns information about the host computer.</summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                Return s_Computer.GetInstance()
            End Get

        End Property

        ''' <summary>Returns information for the current user.</summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                Return s_User.GetInstance()
            End Get

        End Property

        ''' <summary>Returns application log object.</summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                Return s_Log.GetInstance()
            End Get

        End Property

        ''' <summary>A property provider that allows access to MyWindows.</summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
                <Global.System.Runtime.CompilerServices.CompilerGenerated()> _
                Friend ReadOnly Property Windows() As MyWindows
            <Global.System.Diagnostics.DebuggerHidden()> _
            Get
                ' All window properties live on this one MyWindows instance, so reading a window
                ' twice through My.Windows on the same thread returns the same object.
                Return s_Windows.GetInstance()
            End Get

        End Property

        ''' <summary>
        ''' Holds the program's windows under My.Windows; the members below create and release each
        ''' instance.
        ''' </summary>
        <Global.System.Runtime.CompilerServices.CompilerGenerated()> _
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Friend NotInheritable Class MyWindows
            ''' <summary>
            ''' Holds the types whose constructor is currently running on this thread. ThreadStatic
            ''' gives each thread its own table, which starts as Nothing and is created on first
            ''' use.
            ''' </summary>
            <Global.System.ThreadStatic()> Private Shared s_WindowBeingCreated As Global.System.Collections.Hashtable

            ' This is used to check to see if the window is already running or not.
            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(ByVal instance As T) As T
                ' An existing window is returned unchanged, and only a Nothing field leads to
                ' construction. A window is therefore built at most once until its property is set
                ' to Nothing.
                If instance Is Nothing Then
                    If s_WindowBeingCreated IsNot Nothing Then
                        ' If T is already being constructed, a read of the same property from T's
                        ' constructor would recurse forever, so it is rejected here.
                        If s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                            Throw New InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                        End If
                    Else
                        s_WindowBeingCreated = New Global.System.Collections.Hashtable
                    End If
                    ' The marker must be added before New T() so that the recursion check above
                    ' sees it while the constructor runs.
                    s_WindowBeingCreated.Add(GetType(T), Nothing)
                    Try
                        Return New T()
                    Finally
                        ' Removing the marker in Finally clears it even when the constructor
                        ' throws, so a later read can try again instead of hitting the recursion
                        ' error.
                        s_WindowBeingCreated.Remove(GetType(T))
                    End Try
                Else
                    Return instance
                End If
            End Function

            ''' <summary>
            ''' Only clears the caller's field through ByRef; the window itself is not closed here,
            ''' and the next property read constructs a new instance.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()> _
            Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
                instance = Nothing
            End Sub

            <Global.System.Diagnostics.DebuggerHidden()> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Sub New()
                MyBase.New()
            End Sub

            ''' <summary>
            ''' Equals, GetHashCode and ToString forward to Object and are hidden from IntelliSense,
            ''' so My.Windows lists only the window properties.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function Equals(ByVal o As Object) As Boolean
                Return MyBase.Equals(o)
            End Function

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode()
            End Function

            ''' <summary>
            ''' Overloads the inherited GetType, hides it the same way, and always reports
            ''' MyWindows.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Friend Overloads Function [GetType]() As Global.System.Type
                Return GetType(MyWindows)
            End Function

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function ToString() As String
                Return MyBase.ToString()
            End Function

            ''' <summary>
            ''' Backing field for About. Nothing means no window has been created yet, or that it
            ''' was released through the setter.
            ''' </summary>
            Public m_About As About

            Public Property About() As About
                Get
                    ' Writing the result back stores a newly created window, so later reads return
                    ' that same one.
                    m_About = Create__Instance__(Of About)(m_About)
                    Return m_About
                End Get
                Set(ByVal value As About)
                    ' Assigning the current instance does nothing; this includes assigning Nothing
                    ' when no window exists.
                    If value Is m_About Then Return

                    ' Only Nothing is accepted, and it releases the stored window. For example,
                    ' setting My.Windows.About = Nothing and then reading My.Windows.About yields
                    ' a newly constructed About. Any other window throws ArgumentException.
                    If value Is Nothing Then
                        Dispose__Instance__(Of About)(m_About)
                    Else
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                End Set
            End Property

            Public m_CheckVersion As CheckVersion

            Public Property CheckVersion() As CheckVersion
                Get
                    ' Same lazy pattern as About: CheckVersion is built on the first read and
                    ' reused after that.
                    m_CheckVersion = Create__Instance__(Of CheckVersion)(m_CheckVersion)
                    Return m_CheckVersion
                End Get
                Set(ByVal value As CheckVersion)
                    If value Is m_CheckVersion Then Return

                    If value Is Nothing Then
                        Dispose__Instance__(Of CheckVersion)(m_CheckVersion)
                    Else
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                End Set
            End Property

            Public m_MainWindow As MainWindow

            Public Property MainWindow() As MainWindow
                Get
                    ' MainWindow follows the same create-on-read rule, and setting it to Nothing
                    ' only drops this reference.
                    m_MainWindow = Create__Instance__(Of MainWindow)(m_MainWindow)
                    Return m_MainWindow
                End Get
                Set(ByVal value As MainWindow)
                    If value Is m_MainWindow Then Return

                    If value Is Nothing Then
                        Dispose__Instance__(Of MainWindow)(m_MainWindow)
                    Else
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                End Set
            End Property

            Public m_ManualUpgrade As ManualUpgrade

            Public Property ManualUpgrade() As ManualUpgrade
                Get
                    ' ManualUpgrade is likewise created only when the field is Nothing.
                    m_ManualUpgrade = Create__Instance__(Of ManualUpgrade)(m_ManualUpgrade)
                    Return m_ManualUpgrade
                End Get
                Set(ByVal value As ManualUpgrade)
                    If value Is m_ManualUpgrade Then Return

                    If value Is Nothing Then
                        Dispose__Instance__(Of ManualUpgrade)(m_ManualUpgrade)
                    Else
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                End Set
            End Property

            Public m_NewNovelWizard As NewNovelWizard

            Public Property NewNovelWizard() As NewNovelWizard
                Get
                    ' NewNovelWizard is built on first read; release it with Nothing to get a
                    ' fresh wizard on the next read.
                    m_NewNovelWizard = Create__Instance__(Of NewNovelWizard)(m_NewNovelWizard)
                    Return m_NewNovelWizard
                End Get
                Set(ByVal value As NewNovelWizard)
                    If value Is m_NewNovelWizard Then Return

                    If value Is Nothing Then
                        Dispose__Instance__(Of NewNovelWizard)(m_NewNovelWizard)
                    Else
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                End Set
            End Property

            Public m_PublishMain As PublishMain

            Public Property PublishMain() As PublishMain
                Get
                    ' PublishMain uses the same guarded construction, so its constructor must not
                    ' read My.Windows.PublishMain.
                    m_PublishMain = Create__Instance__(Of PublishMain)(m_PublishMain)
                    Return m_PublishMain
                End Get
                Set(ByVal value As PublishMain)
                    If value Is m_PublishMain Then Return

                    If value Is Nothing Then
                        Dispose__Instance__(Of PublishMain)(m_PublishMain)
                    Else
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                End Set
            End Property

            Public m_TrialUpgrade As TrialUpgrade

            Public Property TrialUpgrade() As TrialUpgrade
                Get
                    m_TrialUpgrade = Create__Instance__(Of TrialUpgrade)(m_TrialUpgrade)
                    Return m_TrialUpgrade
                End Get
                Set(ByVal value As TrialUpgrade)
                    If value Is m_TrialUpgrade Then Return

                    If value Is Nothing Then
                        Dispose__Instance__(Of TrialUpgrade)(m_TrialUpgrade)
                    Else
                        ' A TrialUpgrade built elsewhere cannot be stored here; windows enter only
                        ' through the getter.
                        Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                    End If
                End Set
            End Property

        End Class

    End Module

End Namespace

#End If
