' Lets a management configuration serve as a database link source by reusing the SQL Server link
' behaviour and supplying the configuration's own name.
Imports CynoDor
Imports CynoDor.Project.Management.Shared.Serializer

Namespace DatabaseManagement.ViewModel
    Public Class DbLinkSourceFromManagement
        Inherits DbLinkSourceFromSqlServer
        ''' <summary>
        '''     Erzeugt ein neues Linkobjekt aus einem Datenquellenobjekt
        ''' </summary>
        ''' <param name="mc"></param>
        Public Sub New(mc As ManagementConfiguration)
            MyBase.New(mc)
        End Sub

        ''' <summary>
        ''' Shadows the base LinkSource with the narrower type; TryCast gives Nothing when the
        ''' stored source is not a ManagementConfiguration, and Name then reads as an empty string.
        ''' </summary>
        Public Shadows ReadOnly Property LinkSource As ManagementConfiguration
            Get
                Return TryCast(_source, ManagementConfiguration)
            End Get
        End Property

        Public Overrides Property Name As String
            Get
                If IsNothing(LinkSource) Then
                    Return String.Empty
                End If
                Return LinkSource.Name
            End Get
            Set(Value As String)
                LinkSource.Name = Value
            End Set
        End Property

        ''' <summary>
        ''' Stays empty and ignores writes, the same as the base property.
        ''' </summary>
        Public Overrides Property Description As String
            Get
                Return String.Empty
            End Get
            Set(Value As String)
            End Set
        End Property
    End Class
End Namespace
