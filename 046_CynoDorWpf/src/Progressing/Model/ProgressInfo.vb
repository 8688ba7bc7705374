Namespace Progressing.Model
''' <summary>
''' State class to be used on communicating with the progressing worker class
''' </summary>
''' <remarks></remarks>
Public Class ProgressInfo

#Region "Constructors"

    ''' <summary>
    ''' Each constructor fills only its own fields. The rest stay Nothing or 0, so receivers must
    ''' use MessageType and check which field is set.
    ''' </summary>
    Public Sub New(ByVal type As ProgressMessageTypes, ByVal description As String)
        MessageType = type
        Me.Description = description
    End Sub

    ''' <summary>
    ''' The list is stored by reference. Changing it after sending changes what the receiver sees.
    ''' </summary>
    Public Sub New(ByVal type As ProgressMessageTypes, ByVal descriptions As List(Of String))
        MessageType = type
        Me.Descriptions = descriptions
    End Sub

    Public Sub New(ByVal type As ProgressMessageTypes, ByVal ex As Exception)
        MessageType = type
        Me.[Error] = ex
    End Sub

    ''' <summary>
    ''' This chains to the description constructor, so this message carries both Description and
    ''' Maximum.
    ''' </summary>
    Public Sub New(ByVal type As ProgressMessageTypes, ByVal maximum As Integer, ByVal description As String)
        Me.New(type, description)
        Me.Maximum = maximum
    End Sub

    ''' <summary>
    ''' Only Value is set; Maximum stays 0.
    ''' </summary>
    Public Sub New(ByVal type As ProgressMessageTypes, ByVal value As Integer)
        MessageType = type
        Me.Value = value
    End Sub

    ''' <summary>
    ''' This is a signal only. Description, Descriptions and Error stay Nothing.
    ''' </summary>
    Public Sub New(ByVal type As ProgressMessageTypes)
        MessageType = type
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Type/Signal for the progressing to be informed now
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MessageType As ProgressMessageTypes


    ''' <summary>
    ''' Actual progress step informations
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Description As String


    ''' <summary>
    ''' Actual progress step informations as multiple
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Descriptions As List(Of String)


    ''' <summary>
    ''' Informations about the known progress
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Maximum As Integer


    ''' <summary>
    ''' Actual progress value
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Value As Integer


    ''' <summary>
    ''' Eventual exception that must be thrown at the progressing
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property [Error] As Exception

#End Region

End Class
End Namespace
