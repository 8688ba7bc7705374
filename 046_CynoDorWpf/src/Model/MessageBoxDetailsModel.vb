' Holds the text for an extended message box: a description, an optional list of details and an
' optional footer. Each setter raises change notifications both for its own property and for the
' matching visibility flag, so bound views show or hide those sections.
Namespace Model
    Public Class MessageBoxDetailsModel
        Inherits ViewModel.ViewModelBase

        Private _details As ObjectModel.ObservableCollection(Of String)
        Private _description As String
        Private _footer As String

        ''' <summary>
        ''' Übergibt oder ermittelt weiter Informationen.
        ''' </summary>
        Public Property Details() As ObjectModel.ObservableCollection(Of String)
            Get
                If (_details.IsNull()) Then
                    _details = New ObjectModel.ObservableCollection(Of String)()
                End If

                Return _details
            End Get
            Set(ByVal Value As ObjectModel.ObservableCollection(Of String))
                ' Short lists are merged into Description instead of kept. For example, with
                ' Description "A" and Value {"x","y"}, Description becomes "A", newline, "x",
                ' newline, "y", and Value is emptied, so DetailsVisibility is False. A list of 10
                ' or more entries stays as Details.
                If (Value.Count() < 10) Then
                    For Each item In Value
                        ' A Nothing description compares equal to "" in VB, so the first merged
                        ' line gets no leading newline.
                        If (Description <> "") Then
                            _description &= Environment.NewLine
                        End If
                        _description &= item
                        RaisePropertyChanged(Function() Description)
                    Next
                    ' This empties the collection the caller passed in, not a copy of it.
                    Value.Clear()
                End If


                _details = Value
                RaisePropertyChanged(Function() Details)
                RaisePropertyChanged(Function() DetailsVisibility)
            End Set
        End Property

        ''' <summary>
        ''' Übergibt oder ermittelt die Beschreibung.
        ''' </summary>
        Public Property Description() As String
            Get
                Return _description
            End Get
            Set(ByVal Value As String)
                _description = Value
                RaisePropertyChanged(Function() Description)
            End Set
        End Property

        ''' <summary>
        ''' Übergibt oder ermittelt der Footer.
        ''' </summary>
        Public Property Footer() As String
            Get
                Return _footer
            End Get
            Set(ByVal Value As String)
                _footer = Value
                RaisePropertyChanged(Function() Footer)
                RaisePropertyChanged(Function() FooterVisibility)
            End Set
        End Property

        ''' <summary>
        ''' Ermittelt ob Details sichtbar sind..
        ''' </summary>
        Public ReadOnly Property DetailsVisibility() As Boolean
            Get
                ' Because short lists are moved into Description, this is normally true only for
                ' lists of 10 or more entries.
                If (Details.IsNotEmpty()) Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Ermittelt ob der Footer sichtbar ist.
        ''' </summary>
        Public ReadOnly Property FooterVisibility() As Boolean
            Get
                If (_footer.IsNotEmpty()) Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property
    End Class
End Namespace
