' Code-behind for several manager windows. Each exposes the same settings (context type, groups,
' user and argument) and passes them straight to a hosted control. Most classes forward to
' MacroControl and call its Refresh. LinkManager instead goes through LinkControl's view model,
' can read back Groups and Argument, and refreshes by running the view model's RefreshCommand. The
' setters only pass values on, and no class keeps state of its own.
Imports CynoDor.Project.Management.Client
Imports CynoDor.Project.Management.Client.Manager.ViewModel
Imports CynoDor.Project.ManagementData

Namespace Manager


    ''' <summary>
    ''' The properties are write-only and the values live on MacroControl, so nothing can be read
    ''' back through this class.
    ''' </summary>
    Public Class WindowManager


        Public WriteOnly Property ContextType() As ContextType
            Set(ByVal value As contextType)
                Me.MacroControl.ContextType = value
            End Set
        End Property

        Public WriteOnly Property Groups() As List(Of Group)
            Set(ByVal value As List(Of Group))

                Me.MacroControl.Groups = value

            End Set
        End Property

        Public WriteOnly Property User() As User
            Set(ByVal value As User)

                Me.MacroControl.User = value

            End Set
        End Property

        Public WriteOnly Property Argument() As String
            Set(ByVal value As String)

                Me.MacroControl.Argument = value

            End Set
        End Property
        ''' <summary>
        ''' Delegates to the control's own Refresh. None of the setters call it, so the caller
        ''' decides when it runs.
        ''' </summary>
        Public Sub Refresh()
            Me.MacroControl.Refresh()
        End Sub
    End Class
    ''' <summary>
    ''' Same forwarding shape as WindowManager, aimed at this window's MacroControl.
    ''' </summary>
    Public Class SearchManager


        Public WriteOnly Property ContextType() As ContextType
            Set(ByVal value As contextType)
                Me.MacroControl.ContextType = value
            End Set
        End Property

        Public WriteOnly Property Groups() As List(Of Group)
            Set(ByVal value As List(Of Group))

                Me.MacroControl.Groups = value

            End Set
        End Property

        Public WriteOnly Property User() As User
            Set(ByVal value As User)

                Me.MacroControl.User = value

            End Set
        End Property

        Public WriteOnly Property Argument() As String
            Set(ByVal value As String)

                Me.MacroControl.Argument = value

            End Set
        End Property
        Public Sub Refresh()
            Me.MacroControl.Refresh()
        End Sub
    End Class

    ''' <summary>
    ''' Unlike the other managers, this one talks to LinkControl's view model rather than to the
    ''' control itself. It also exposes Groups and Argument as read-write, so callers can read back
    ''' what the view model holds.
    ''' </summary>
    Public Class LinkManager


        ''' <summary>
        ''' Named CallType here, but the value is stored as the view model's ContextType.
        ''' </summary>
        Public WriteOnly Property CallType() As ContextType
            Set(ByVal value As contextType)
                Me.LinkControl.ViewModel.ContextType = value
            End Set
        End Property

        ''' <summary>
        ''' The getter returns whatever list the view model holds at that moment, including any
        ''' change the view model made after it was set.
        ''' </summary>
        Public Property Groups() As List(Of Group)
            Get

                Return Me.LinkControl.ViewModel.Groups

            End Get

            Set(ByVal value As List(Of Group))

                Me.LinkControl.ViewModel.Groups = value

            End Set
        End Property

        Public WriteOnly Property User() As User
            Set(ByVal value As User)

                Me.LinkControl.ViewModel.User = value

            End Set
        End Property

        Public Property Argument() As String
            Get
                Return Me.LinkControl.ViewModel.Argument
            End Get
            Set(ByVal value As String)
                Me.LinkControl.ViewModel.Argument = value
            End Set
        End Property
        Public Sub Refresh()
            ' The view model is cast to BaseManagerControlVM to reach RefreshCommand, and the cast
            ' throws an InvalidCastException if the view model is of another type. The command is
            ' executed with Nothing as its parameter.
            CType(LinkControl.ViewModel, BaseManagerControlVM).RefreshCommand.Execute(Nothing)
        End Sub

    End Class

    ''' <summary>
    ''' Forwards to MacroControl exactly as WindowManager does.
    ''' </summary>
    Public Class MultiEditorManager

        Public WriteOnly Property ContextType() As ContextType
            Set(ByVal value As contextType)
                Me.MacroControl.ContextType = value
            End Set
        End Property

        Public WriteOnly Property Groups() As List(Of Group)
            Set(ByVal value As List(Of Group))

                Me.MacroControl.Groups = value

            End Set
        End Property

        Public WriteOnly Property User() As User
            Set(ByVal value As User)

                Me.MacroControl.User = value

            End Set
        End Property

        Public WriteOnly Property Argument() As String
            Set(ByVal value As String)

                Me.MacroControl.Argument = value

            End Set
        End Property
        Public Sub Refresh()
            Me.MacroControl.Refresh()
        End Sub

    End Class
    ''' <summary>
    ''' Same write-only pass-through to this window's MacroControl as WindowManager.
    ''' </summary>
    Public Class StyleManager


        Public WriteOnly Property ContextType() As ContextType
            Set(ByVal value As contextType)
                Me.MacroControl.ContextType = value
            End Set
        End Property

        Public WriteOnly Property Groups() As List(Of Group)
            Set(ByVal value As List(Of Group))

                Me.MacroControl.Groups = value

            End Set
        End Property

        Public WriteOnly Property User() As User
            Set(ByVal value As User)

                Me.MacroControl.User = value

            End Set
        End Property

        Public WriteOnly Property Argument() As String
            Set(ByVal value As String)

                Me.MacroControl.Argument = value

            End Set
        End Property
        Public Sub Refresh()
            Me.MacroControl.Refresh()
        End Sub
    End Class
    ''' <summary>
    ''' Same write-only pass-through to MacroControl, with Refresh delegated likewise.
    ''' </summary>
    Public Class MultiSQLManager


        Public WriteOnly Property ContextType() As ContextType
            Set(ByVal value As contextType)
                Me.MacroControl.ContextType = value
            End Set
        End Property

        Public WriteOnly Property Groups() As List(Of Group)
            Set(ByVal value As List(Of Group))

                Me.MacroControl.Groups = value

            End Set
        End Property

        Public WriteOnly Property User() As User
            Set(ByVal value As User)

                Me.MacroControl.User = value

            End Set
        End Property

        Public WriteOnly Property Argument() As String
            Set(ByVal value As String)

                Me.MacroControl.Argument = value

            End Set
        End Property
        Public Sub Refresh()
            Me.MacroControl.Refresh()
        End Sub
    End Class
    ''' <summary>
    ''' Same pattern again: write-only setters and Refresh all forward to MacroControl.
    ''' </summary>
    Public Class MacroManager

        Public WriteOnly Property ContextType() As ContextType
            Set(ByVal value As contextType)
                Me.MacroControl.ContextType = value
            End Set
        End Property

        Public WriteOnly Property Groups() As List(Of Group)
            Set(ByVal value As List(Of Group))

                Me.MacroControl.Groups = value

            End Set
        End Property

        Public WriteOnly Property User() As User
            Set(ByVal value As User)

                Me.MacroControl.User = value

            End Set
        End Property

        Public WriteOnly Property Argument() As String
            Set(ByVal value As String)

                Me.MacroControl.Argument = value

            End Set
        End Property
        Public Sub Refresh()
            Me.MacroControl.Refresh()
        End Sub
    End Class
End Namespace
