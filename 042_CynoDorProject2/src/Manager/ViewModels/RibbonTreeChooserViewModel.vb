' Holds what the user picked in the ribbon tree chooser and decides whether OK may be pressed.
' Setting Type or ControlType raises a change notification for OkEnable, so a bound OK button
' re-reads it after each selection.
Imports Caliburn.Micro
Imports CynoDor.Gis.MapInfo64
Imports CynoDor.Gis.MapInfo64.Serializer
Imports CynoDor.Project2.ViewModels

Namespace Manager.ViewModels
    Public Class RibbonTreeChooserViewModel
        Inherits BaseWindowViewModel

        Public Property Name As String
        Private _Type As Type

        Public Property Type As Type
            Get
                Return _Type
            End Get
            Set
                _Type = Value
                NotifyOfPropertyChange(NameOf(OkEnable))

            End Set
        End Property

        Private _ControlType As Serializer.Control.TypeEnum

        Public Property ControlType As Serializer.Control.TypeEnum
            Get
                Return _ControlType
            End Get
            Set
                _ControlType = Value
                NotifyOfPropertyChange(NameOf(OkEnable))

            End Set
        End Property

        ''' <summary>
        ''' True only for a ribbon Group, or for a Control whose ControlType is Button. The Is
        ''' checks match the exact type, so subclasses of either give False.
        ''' </summary>
        Public ReadOnly Property OkEnable() As Boolean
            Get
                If Type Is GetType(Serializer.Group) Then
                    Return True
                End If

                If Type Is GetType(Serializer.Control) Then
                    If ControlType = Serializer.Control.TypeEnum.Button Then
                        Return True
                    End If
                End If

                Return False

            End Get

        End Property

    End Class
End Namespace
