Imports CynoDor.SharedUI.ViewModel

Namespace Progressing.ViewModel

    Public Class ProgressStepModel

        Inherits ViewModelBase

#Region "Private members"

        Private _Description As String
        ''' <summary>
        ''' This field backs IsFaultilyEnded.
        ''' </summary>
        Private _IsFaultilyEnded As Boolean = False
        Private _IsSuccessfullyEnded As Boolean = False
        Private _IsWorking As Boolean

#End Region

#Region "Constructor"

        ''' <summary>
        ''' The field is set directly, so no notification is raised. All state flags start False, so
        ''' a new step counts as waiting for execution.
        ''' </summary>
        Public Sub New(ByVal desc As String)
            'Store data
            _Description = desc
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets or sets the description
        ''' </summary>
        Public Property Description() As String

            Get
                Return _Description
            End Get
            Set(ByVal value As String)
                _Description = value
                'Notify property changed
                Me.RaisePropertyChanged("Description")

            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the transition state from work to finished.
        ''' </summary>
        Public Property IsFaultilyEnded() As Boolean

            Get
                Return _IsFaultilyEnded
            End Get
            Set(ByVal value As Boolean)
                ' The end flag is stored before IsWorking is cleared. The IsWaitingForExecution
                ' notification raised from there therefore already sees the step as ended.
                _IsFaultilyEnded = value

                'Notify property changed
                Me.RaisePropertyChanged("IsFaultilyEnded")

                'No longer working. Finished!
                Me.IsWorking = False

            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the transition state from work to finished.
        ''' </summary>
        Public Property IsSuccessfullyEnded() As Boolean

            Get
                Return _IsSuccessfullyEnded
            End Get
            Set(ByVal value As Boolean)
                _IsSuccessfullyEnded = value

                'Notify property changed
                Me.RaisePropertyChanged("IsSuccessfullyEnded")

                'No longer working. Finished!
                Me.IsWorking = False

            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the transition state from not working to work or vice verca.
        ''' </summary>
        Public Property IsWorking() As Boolean

            Get
                Return _IsWorking
            End Get
            Set(ByVal value As Boolean)
                _IsWorking = value

                'Notify property changed
                Me.RaisePropertyChanged("IsWorking")
                ' IsWaitingForExecution is computed from the flags, so it has to be announced
                ' whenever IsWorking changes. The end-flag setters rely on this call.
                Me.RaisePropertyChanged("IsWaitingForExecution")

            End Set
        End Property

        ''' <summary>
        ''' Returns whether the step is waiting for execution <see cref="ProgressStepModel.IsWorking"></see>
        ''' </summary>
        Public ReadOnly Property IsWaitingForExecution() As Boolean

            Get
                ' A step waits only while it is neither working nor ended in either way.
                Return Not Me.IsWorking AndAlso Not Me.IsFaultilyEnded AndAlso Not Me.IsSuccessfullyEnded
            End Get
        End Property

#End Region

    End Class

End Namespace
