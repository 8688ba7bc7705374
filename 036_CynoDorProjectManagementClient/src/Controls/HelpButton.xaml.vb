' Button that opens help for a topic. Its click calls ShowHelp, which passes TopicID and
' HelpConfigName to the application-wide ShowHelp. Any exception from that call is caught and
' handed to Fehler.Message.Show instead of leaving the click handler.
Imports System.Windows

Namespace Controls
''' <summary>
''' Interaction logic for HelpButton.xaml
''' </summary>
Public Class HelpButton

    ''' <summary>
    ''' Registered without metadata, so the string properties default to Nothing and the integers
    ''' default to 0; a button whose TopicID is never set asks for topic 0.
    ''' </summary>
    Public Shared ReadOnly HelpDirectoryProperty As DependencyProperty = DependencyProperty.Register("HelpDirectory", GetType(String), GetType(HelpButton))
    Public Shared ReadOnly HelpConfigNameProperty As DependencyProperty = DependencyProperty.Register("HelpConfigName", GetType(String), GetType(HelpButton))
    Public Shared ReadOnly TopicIDProperty As DependencyProperty = DependencyProperty.Register("TopicID", GetType(Integer), GetType(HelpButton))
    Public Shared ReadOnly VersionProperty As DependencyProperty = DependencyProperty.Register("Version", GetType(Integer), GetType(HelpButton))

    Public Property HelpDirectory As String
        Get
            ' GetValue returns Object, and the implicit conversion to the property type only
            ' compiles with Option Strict off.
            Return GetValue(HelpDirectoryProperty)
        End Get
        Set(value As String)
            SetValue(HelpDirectoryProperty, value)
        End Set
    End Property

    Public Property HelpConfigName As String
        Get
            Return GetValue(HelpConfigNameProperty)
        End Get
        Set(value As String)
            SetValue(HelpConfigNameProperty, value)
        End Set
    End Property

    Public Property TopicID As Integer
        Get
            Return GetValue(TopicIDProperty)
        End Get
        Set(value As Integer)
            SetValue(TopicIDProperty, value)
        End Set
    End Property

    Public Property Version As Integer
        Get
            Return GetValue(VersionProperty)
        End Get
        Set(value As Integer)
            SetValue(VersionProperty, value)
        End Set
    End Property

    Private Sub ImageButton_Click(sender As Object, e As RoutedEventArgs)

        Try
            ShowHelp()
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try

    End Sub

    Public Sub ShowHelp()
        ApplicationInfo.GetInfo().ShowHelp(TopicID, HelpConfigName)
    End Sub

End Class
End Namespace
