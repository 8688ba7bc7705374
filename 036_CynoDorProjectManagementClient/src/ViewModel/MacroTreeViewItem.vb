' Tree node for one Macro entity. Order and Name read and write the macro's Sort and Name
' directly. Every PropertyChanged raised by the macro is saved at once through a newly opened
' business-layer store. Id is always Guid.Empty and Hierarchy is always 0.
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Extensions.ManagementDataExtensions

Namespace ViewModel
Public Class MacroTreeViewItem : Inherits BaseTreeViewItem 'Zum Benutzergruppen baum

    Public Sub New()
        MyBase.New(Nothing, True)
        Me.AliasName = String.Empty 'Vermeiden wir Exceptions im Filter
    End Sub
    Public Property User As User
    Public Property UserGroup As UserGroup
    Private WithEvents _macro As Macro
    Public Property Macro As Macro
        Get
            Return Me._macro
        End Get
        Set(value As Macro)
            Me._macro = value
            Me.RaisePropertyChanged("Macro")
        End Set
    End Property


    Public Overrides Sub UpdateChildrenOrder(Optional ByVal firstOrder As Integer = 1)


    End Sub

    ''' <summary>
    ''' A null Sort reads as 0, and setting 3 stores Sort = 3. Requires Macro to be set.
    ''' </summary>
    Public Overrides Property Order As Integer
        Get
            Return Me.Macro.Sort.GetValueOrDefault
        End Get
        Set(value As Integer)
            Me.Macro.Sort = New Integer?(value)
        End Set
    End Property

    Private _Hierarchy As Integer = 0
    Public Overrides ReadOnly Property Hierarchy As Integer
        Get
            Return _Hierarchy
        End Get
    End Property

    Public Overrides Property AliasName As String

    ''' <summary>
    ''' Names are trimmed when read and when written. A null or empty value is ignored, so " Report
    ''' " is stored as "Report", while "" keeps the old name.
    ''' </summary>
    Public Overrides Property Name As String
        Get
            Return Macro.Name.Trim()
        End Get
        Set(value As String)
            If Not String.IsNullOrEmpty(value) Then
                value = value.Trim()
                Me.Macro.Name = value
                Me.RaisePropertyChanged("Name")
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property Id As Guid
        Get
            Return Guid.Empty
        End Get
    End Property

    ''' <summary>
    ''' Because _macro is WithEvents, this runs for whichever macro is currently assigned. Errors
    ''' are shown through Fehler.Message.Show rather than thrown.
    ''' </summary>
    Private Sub Group_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _macro.PropertyChanged
        Try

            Using db As CynoDor_ProjektManagementDataStore = ApplicationInfo.GetInfo.ProjektManagementDataStore
                Dim bl As New ProjektManagementDataStoreBL(db)

                bl.SaveMacroChanges(Me.Macro, False)
            End Using
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub
End Class

End Namespace
