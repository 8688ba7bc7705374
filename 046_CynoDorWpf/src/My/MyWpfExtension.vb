' Supplies the My.Computer, My.Application, My.User, My.Log and My.Windows shortcuts for a WPF
' project. Computer, User, Log and Windows each go through a ThreadSafeObjectProvider, which gives
' each thread its own lazily created object, while Application is read straight from the running
' WPF application. My.Windows returns a MyWindows holder with one property per window type.
' Reading such a property creates the window on first use through Create__Instance__ and caches
' it, and setting it to Nothing drops the cached reference so the next read makes a new one. A
' thread-static table of types under construction stops a window's constructor from reaching its
' own property.
Option Strict On
Option Explicit On
Option Infer Off

Imports System
Imports System.ComponentModel
Imports System.Windows

Namespace My
    ''' <summary>
    ''' Module used to define the properties that are available in the My Namespace for WPF projects.
    ''' </summary>
    ''' <remarks></remarks>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Module MyWpfExtension
        ''' <summary>
        ''' Lazily made and kept once per thread, so two threads reading My.Computer get different
        ''' Computer objects.
        ''' </summary>
        Private ReadOnly s_Computer As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)
        ''' <summary>
        ''' Returns information about the host computer.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                ' GetInstance returns this thread's Computer, creating it on that thread's first
                ' call.
                Return s_Computer.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' Returns information about the current application.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
        Friend ReadOnly Property Application() As Application
            Get
                ' Nothing unless the running WPF Application is this class; its Shared Info works regardless.
                Return TryCast(Global.System.Windows.Application.Current, Application)
            End Get
        End Property
        ''' <summary>
        ''' A per-thread lazy holder like s_Computer, so My.User on one thread never hands back
        ''' another thread's User object.
        ''' </summary>
        Private ReadOnly s_User As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
        ''' <summary>
        ''' Returns information for the current user.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                Return s_User.GetInstance()
            End Get
        End Property
        Private ReadOnly s_Log As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)
        ''' <summary>
        ''' Used for logging
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                Return s_Log.GetInstance()
            End Get
        End Property

        ''' <summary>
        ''' Provides access to the windows of the application.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
        Friend ReadOnly Property Windows() As MyWindows
            <Global.System.Diagnostics.DebuggerHidden()>
            Get
                ' Because s_Windows is per thread, a window cached on one thread is not seen
                ' through My.Windows on another thread, and each thread builds its own set.
                Return s_Windows.GetInstance
            End Get
        End Property
        ''' <summary>
        ''' Declared below its use, but module fields are initialized before any module member runs,
        ''' so the order does not matter.
        ''' </summary>
        Private ReadOnly s_Windows As New ThreadSafeObjectProvider(Of MyWindows)

        ''' <summary>
        ''' Provides strongly typed access to all Windows in the application.
        ''' </summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Friend NotInheritable Class MyWindows

            ''' <summary>
            ''' Thread-static, so every thread starts with Nothing here, which is why the table is
            ''' created lazily below. Keys are window types whose creation is under way on this thread;
            ''' the values are unused.
            ''' </summary>
            <Global.System.ThreadStaticAttribute()> Private Shared s_WindowBeingCreated As Global.System.Collections.Hashtable
            ''' <summary>
            ''' Returns the cached window when there is one, otherwise constructs one with the
            ''' parameterless constructor that the New constraint demands. It does not store the
            ''' result; each property getter writes the result back to its own field.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()> Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(ByVal instance As T) As T
                If instance Is Nothing Then
                    ' A thread with no table has never started creating a window, so there is
                    ' nothing to check against yet.
                    If s_WindowBeingCreated IsNot Nothing Then
                        ' Re-entrancy guard. If the AboutWindow constructor reads
                        ' My.Windows.AboutWindow, m_AboutWindow is still Nothing because the
                        ' getter assigns it only after New T() returns. Without this check the
                        ' getter would build another AboutWindow and recurse until the stack
                        ' overflows.
                        If s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                            Throw New Global.System.InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                        End If
                    Else
                        ' The field is thread-static, so a thread's first creation finds Nothing
                        ' and makes its table here.
                        s_WindowBeingCreated = New Global.System.Collections.Hashtable()
                    End If
                    ' Add throws on a duplicate key, but the ContainsKey check above rules that
                    ' case out.
                    s_WindowBeingCreated.Add(GetType(T), Nothing)
                    Try
                        Return New T()
                    Finally
                        ' Finally removes the type even when the constructor throws, so one failed
                        ' creation does not block every later attempt for that type on this
                        ' thread.
                        s_WindowBeingCreated.Remove(GetType(T))
                    End Try
                Else
                    Return instance
                End If
            End Function

            ''' <summary>
            ''' Only clears the caller's field through ByRef; the window itself is not closed or
            ''' touched.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()> Private Sub Dispose__Instance__(Of T As Window)(ByRef instance As T)
                instance = Nothing
            End Sub

            ''' <summary>
            ''' Public and parameterless so ThreadSafeObjectProvider can construct it; hidden from
            ''' IntelliSense.
            ''' </summary>
            <Global.System.Diagnostics.DebuggerHidden()> <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> Public Sub New()
            End Sub

            ' Equals, GetHashCode, ToString and GetType methods are intentionally not overriden in order to defend against
            ' accidentally creating an instance of the Window class using the default constructor and calling methods on
            ' this class instead of the instance wanted, which is impossible to disambiguate.
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> Public Overrides Function Equals(ByVal o As Object) As Boolean
                Return MyBase.Equals(o)
            End Function

            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode
            End Function

            ''' <summary>
            ''' Hides Object.GetType with a Friend overload that answers with the MyWindows type
            ''' itself.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> Friend Overloads Function [GetType]() As Global.System.Type
                Return GetType(MyWindows)
            End Function

            <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> Public Overrides Function ToString() As String
                Return MyBase.ToString
            End Function


            ''' <summary>
            ''' The getter creates the window on this thread's first read and caches it in
            ''' m_AboutWindow. Later reads return that same window until the property is set to
            ''' Nothing.
            ''' </summary>
            Public Property AboutWindow() As Global.CynoDor.Wpf.Windows.AboutWindow
                Get
                    Me.m_AboutWindow = Create__Instance__(Me.m_AboutWindow)
                    Return Me.m_AboutWindow
                End Get
                Set(ByVal value As Global.CynoDor.Wpf.Windows.AboutWindow)
                    ' Assigning the cached window to itself does nothing, and any other
                    ' non-Nothing value throws. Callers can therefore only clear the cache, never
                    ' put in a window of their own.
                    If value IsNot Me.m_AboutWindow Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        ' Clears m_AboutWindow so the next read builds a fresh AboutWindow.
                        Me.Dispose__Instance__(Me.m_AboutWindow)
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Public backing field; writing it directly skips both the Nothing-only check and the
            ''' creation guard.
            ''' </summary>
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_AboutWindow As Global.CynoDor.Wpf.Windows.AboutWindow

            ''' <summary>
            ''' Same create-on-read and clear-with-Nothing pattern as AboutWindow, here for
            ''' DirectoryBrowser.
            ''' </summary>
            Public Property DirectoryBrowser() As Global.CynoDor.Wpf.FileExplorer.DirectoryBrowser
                Get
                    Me.m_DirectoryBrowser = Create__Instance__(Me.m_DirectoryBrowser)
                    Return Me.m_DirectoryBrowser
                End Get
                Set(ByVal value As Global.CynoDor.Wpf.FileExplorer.DirectoryBrowser)
                    If value IsNot Me.m_DirectoryBrowser Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Me.m_DirectoryBrowser)
                    End If
                End Set
            End Property
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_DirectoryBrowser As Global.CynoDor.Wpf.FileExplorer.DirectoryBrowser

            ''' <summary>
            ''' Cached per MyWindows instance, and so per thread. Setting the property to Nothing is
            ''' the only way to get a new ProgressBarWindow from it.
            ''' </summary>
            Public Property ProgressBarWindow() As Global.CynoDor.Wpf.Progressing.UI.ProgressBarWindow
                Get
                    Me.m_ProgressBarWindow = Create__Instance__(Me.m_ProgressBarWindow)
                    Return Me.m_ProgressBarWindow
                End Get
                Set(ByVal value As Global.CynoDor.Wpf.Progressing.UI.ProgressBarWindow)
                    If value IsNot Me.m_ProgressBarWindow Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Me.m_ProgressBarWindow)
                    End If
                End Set
            End Property
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_ProgressBarWindow As Global.CynoDor.Wpf.Progressing.UI.ProgressBarWindow

            ''' <summary>
            ''' Same pattern for RadioChooserWindow; reading it from that window's own constructor
            ''' throws InvalidOperationException through Create__Instance__.
            ''' </summary>
            Public Property RadioChooserWindow() As Global.CynoDor.Wpf.Windows.RadioChooserWindow
                Get
                    Me.m_RadioChooserWindow = Create__Instance__(Me.m_RadioChooserWindow)
                    Return Me.m_RadioChooserWindow
                End Get
                Set(ByVal value As Global.CynoDor.Wpf.Windows.RadioChooserWindow)
                    If value IsNot Me.m_RadioChooserWindow Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Me.m_RadioChooserWindow)
                    End If
                End Set
            End Property
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_RadioChooserWindow As Global.CynoDor.Wpf.Windows.RadioChooserWindow

            Public Property StatusWindow() As Global.CynoDor.Wpf.StatusWindow
                Get
                    Me.m_StatusWindow = Create__Instance__(Me.m_StatusWindow)
                    Return Me.m_StatusWindow
                End Get
                Set(ByVal value As Global.CynoDor.Wpf.StatusWindow)
                    ' Setting Nothing while the field is already Nothing takes the no-op path,
                    ' since value IsNot m_StatusWindow is False.
                    If value IsNot Me.m_StatusWindow Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        Me.Dispose__Instance__(Me.m_StatusWindow)
                    End If
                End Set
            End Property
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_StatusWindow As Global.CynoDor.Wpf.StatusWindow

            Public Property StepWindow() As Global.CynoDor.Wpf.Progressing.UI.StepWindow
                Get
                    Me.m_StepWindow = Create__Instance__(Me.m_StepWindow)
                    Return Me.m_StepWindow
                End Get
                Set(ByVal value As Global.CynoDor.Wpf.Progressing.UI.StepWindow)
                    If value IsNot Me.m_StepWindow Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        ' Dispose__Instance__ sets the field to Nothing by reference; the
                        ' StepWindow object itself is left as it was.
                        Me.Dispose__Instance__(Me.m_StepWindow)
                    End If
                End Set
            End Property
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_StepWindow As Global.CynoDor.Wpf.Progressing.UI.StepWindow

            ''' <summary>
            ''' Last of the window properties: WaitingWindow is created on first read, cached, and
            ''' cleared only by assigning Nothing.
            ''' </summary>
            Public Property WaitingWindow() As Global.CynoDor.Wpf.Progressing.UI.WaitingWindow
                Get
                    Me.m_WaitingWindow = Create__Instance__(Me.m_WaitingWindow)
                    Return Me.m_WaitingWindow
                End Get
                Set(ByVal value As Global.CynoDor.Wpf.Progressing.UI.WaitingWindow)
                    If value IsNot Me.m_WaitingWindow Then
                        If value IsNot Nothing Then
                            Throw New Global.System.ArgumentException("Property can only be set to Nothing")
                        End If
                        ' After this m_WaitingWindow is Nothing, and Create__Instance__ will
                        ' construct a new window on the next read.
                        Me.Dispose__Instance__(Me.m_WaitingWindow)
                    End If
                End Set
            End Property
            <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> Public m_WaitingWindow As Global.CynoDor.Wpf.Progressing.UI.WaitingWindow

        End Class

    End Module


End Namespace
