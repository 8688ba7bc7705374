Imports CynoDor.Project.ManagementData

Namespace Global.CynoDor.Project.Management.Client.ViewModel
    ''' <summary>
    ''' Eintrag der Auswahl beim Login: die zuletzt geöffneten Gruppen ("AutoStart"), die Gruppenauswahl
    ''' oder eine gespeicherte Gruppenzusammenstellung (Id = GroupCollectionID).
    ''' </summary>
    Public Class GroupCollectionVM
        Public Enum CollectionType
            LastGroups
            Groups
            GroupCollection
        End Enum

        Private _type As CollectionType = CollectionType.GroupCollection
        Public Property Type As CollectionType
            Get
                Return _type
            End Get
            Set(value As CollectionType)
                _type = value
            End Set
        End Property

        Private _groupCollection As GroupCollection
        Public Property GroupCollection As GroupCollection
            Get
                Return _groupCollection
            End Get
            Set(value As GroupCollection)
                _groupCollection = value
                _type = CollectionType.GroupCollection
            End Set
        End Property

        Public ReadOnly Property Id As String
            Get
                Select Case Type
                    Case CollectionType.LastGroups : Return "AutoStart"
                    Case CollectionType.Groups : Return String.Empty
                    Case Else : Return GroupCollection?.GroupCollectionID.ToString()
                End Select
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Select Case Type
                    Case CollectionType.LastGroups : Return "Zuletzt geöffnete Gruppen"
                    Case CollectionType.Groups : Return "Gruppen auswählen"
                    Case Else : Return GroupCollection?.Name
                End Select
            End Get
        End Property

        Public ReadOnly Property UserGroup As String
            Get
                Return If(GroupCollection?.UserGroup?.Name, String.Empty)
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class
End Namespace
