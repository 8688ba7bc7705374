' Provides a picture button that opens help on click. An existing help file is started directly;
' otherwise the topic and version are passed to a lazily created help object. Errors, including
' the rejection of the old .hlp format, are shown through the shared error message dialog rather
' than raised.
Namespace Controls

    Partial Public Class HelpButton
        Inherits PictureButton

        Private _TopicID As Integer
        Private _HelpFileName As String
        Private _Version As Integer
        Private _help As CynoDor.[Shared].Tools.Help


        Public Property TopicID() As Integer
            Get
                Return _TopicID
            End Get
            Set(ByVal value As Integer)
                _TopicID = value
            End Set
        End Property

        Public Property HelpFileName() As String
            Get
                Return _HelpFileName
            End Get
            Set(ByVal value As String)
                _HelpFileName = value
            End Set
        End Property

        Public Property Version() As Integer
            Get
                Return _Version
            End Get
            Set(ByVal value As Integer)
                _Version = value
            End Set
        End Property

        ''' <summary>
        ''' Reading or writing the directory goes through Help, so the help object is created on
        ''' first use and the value is held there, not in this control.
        ''' </summary>
        Public Property HelpDirectory() As String
            Get
                Return Help.HelpDirectory
            End Get
            Set(ByVal value As String)
                Help.HelpDirectory = value
            End Set
        End Property

        Private ReadOnly Property Help() As CynoDor.[Shared].Tools.Help
            Get
                If _help Is Nothing Then
                    _help = New CynoDor.[Shared].Tools.Help
                End If
                Return _help
            End Get
        End Property


        Private Sub HelpButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Click
            Try
                If Not String.IsNullOrEmpty(HelpFileName) Then
                    ' The extension is lowered first, so a name ending in ".HLP" is rejected as
                    ' well, and this check runs before the existence test.
                    If IO.Path.GetExtension(HelpFileName).ToLower = ".hlp" Then
                        Throw New Exception("Hilfen im hlp Format werden nicht mehr unterstützt.")
                    ElseIf IO.File.Exists(HelpFileName) Then
                        Process.Start(HelpFileName)
                    ElseIf TopicID > 0 OrElse Version > 0 Then
                        Help.ShowHelp(HelpFileName, TopicID, Version)
                    End If
                ElseIf TopicID > 0 OrElse Version > 0 Then
                    Help.ShowHelp(HelpFileName, TopicID, Version)
                End If
            Catch ex As Exception
                Win.Fehler.Message.Show(ex)
            End Try
        End Sub

    End Class

End Namespace
