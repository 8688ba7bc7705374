Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls

Public Class BaseManagementControl
    Inherits UserControl

    Public Event ShowStatusMessage(ByVal text As String)

    ''' <summary>
    ''' Derived controls override this to refuse closing; the base always allows it.
    ''' </summary>
    Public Overridable ReadOnly Property CanClose As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Registered without metadata, so HelpID is 0 until set.
    ''' </summary>
    Public Shared ReadOnly HelpIDProperty As DependencyProperty = DependencyProperty.Register("HelpID", GetType(Integer), GetType(BaseManagementControl))

    Public Property HelpID As Integer
        Get
            Return CInt(GetValue(HelpIDProperty))
        End Get
        Set(ByVal pId As Integer)
            SetValue(HelpIDProperty, pId)
        End Set
    End Property

    ''' <summary>
    ''' Writes the text only to console output.
    ''' </summary>
    Protected Sub SetStatusMessage(ByVal text As String)
        Console.WriteLine(text)
    End Sub

End Class
