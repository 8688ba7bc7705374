' Provides view-models for resolving table conflicts: a group list plus tables to add, ignore or
' remove. TableVM links its properties through their setters. Setting Status to Konflikt sets
' Ignore, and ignoring an Add entry clears its GroupName. Assigning a non-empty GroupName clears
' Ignore. GroupNameDlg and Icon compute display text and an image path from Status, Ignore and
' GroupName, and the setters raise change notifications so bound views refresh.
Imports System.ComponentModel
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project2.Fehler
Imports CynoDor.SharedUI.ViewModel

Namespace ConflictManagement.ViewModel
Public Class ConflictManagementVM
    Inherits ViewModelBase

    Public Property GroupList As List(Of DataTypes.LinqGroupListItem)
    Public Property TableDataAdd As List(Of TableVM)
    Public Property TableDataIgnore As List(Of TableVM)
    Public Property TableDataRemove As List(Of TableVM)
End Class

Public Class TableVM
    Inherits ViewModelBase

    ''' <summary>
    ''' Display texts returned by GroupNameDlg.
    ''' </summary>
    Public Const TextWillNotBeAdded As String = "wird nicht hinzugefügt"
    Public Const TextWillNotBeDeleted As String = "wird nicht entfernt"
    Public Const TextWillBeDeleted As String = "wird entfernt"
    Public Const TableAssignToGroup As String = "Bitte Gruppe hier zuordnen"

    ''' <summary>
    ''' Zero is not a member, so a fresh TableVM's Status falls into Case Else in GroupNameDlg and
    ''' Icon, and both return "".
    ''' </summary>
    Public Enum StatusEn As Byte
        Add = 1
        Konflikt = 2
        Remove = 3
    End Enum

    Public Property Name As String
    Private _aliasName As String
    Public Property AliasName As String
        Get
            ' Falls back to Name when no alias is set.
            Return If(_aliasName.IsNotEmpty(), _aliasName, Name)
        End Get
        Set
            _aliasName = Value
        End Set
    End Property

    Private _status As StatusEn
    Public Property Status As StatusEn
        Get
            Return _status
        End Get
        Set
            _status = Value
            ' Konflikt entries start ignored; the Ignore setter raises Icon, and this setter
            ' raises it once more.
            If Status = StatusEn.Konflikt Then
                Ignore = True
            End If
            RaisePropertyChanged(Function() Icon)
            RaisePropertyChanged(Function() Status)
        End Set
    End Property

    Public Property Konflikt As String
    Public Property TableId As Guid
    Public Property Path As String
    Public ReadOnly Property UncPath As String
        Get
            ' Resolved again on every read; nothing is cached.
            Return Helper.ResolveToUnc(Path)
        End Get
    End Property

    Public ReadOnly Property RelativPath As String
        Get
            ' A Static local in an instance property is kept per instance, so the path from the
            ' first read is reused even if Path changes later. If the first lookup is empty, the
            ' UNC form is tried on that read and on every later one, and each read still opens and
            ' disposes the data store.
            Static rp As String = Nothing
            Using PMData = Globals.Info.ProjektManagementDataStoreBL
                If rp Is Nothing Then rp = PMData.GetRelativePath(Path)
                If String.IsNullOrEmpty(rp) Then rp = PMData.GetRelativePath(UncPath)

                Return rp
            End Using
        End Get
    End Property

    Private _ignore As Boolean
    Public Property Ignore As Boolean
        Get
            Return _ignore
        End Get
        Set
            _ignore = Value
            ' Ignoring an Add entry drops its group. Setting GroupName to "" leaves Ignore alone,
            ' so the two setters do not call each other in a loop.
            If Status = StatusEn.Add AndAlso Value Then
                GroupName = ""
            End If
            RaisePropertyChanged(Function() Icon)
        End Set
    End Property

    Private _groupName As String

    Public Property GroupName As String
        Get
            ' Nothing is normalised to "", so the Select Case in GroupNameDlg can match "".
            If _groupName Is Nothing Then _groupName = ""
            Return _groupName
        End Get
        Set
            _groupName = Value
            ' Assigning a group un-ignores the entry. Ignore = False never clears the group, so
            ' the new value stays.
            If _groupName <> "" Then Ignore = False
            RaisePropertyChanged(Function() GroupNameDlg)
            RaisePropertyChanged(Function() Status)
        End Set
    End Property

    Public ReadOnly Property GroupNameDlg As String
        Get
            ' For example, Add with GroupName "" and Ignore True gives "wird nicht hinzugefügt",
            ' and with Ignore False gives "Bitte Gruppe hier zuordnen". Remove with Ignore False
            ' gives "wird entfernt".
            Select Case Status
                Case StatusEn.Add
                    Select Case GroupName
                        Case ""
                            If Ignore Then
                                Return TextWillNotBeAdded
                            End If

                            Return TableAssignToGroup
                        Case Else
                            Return GroupName
                    End Select
                Case StatusEn.Remove
                    If Ignore Then
                        Return TextWillNotBeDeleted
                    End If

                    Return TextWillBeDeleted
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    Public ReadOnly Property Icon As String
        Get
            Dim result As String
            Select Case Status
                Case StatusEn.Add
                    ' An ignored Add shows the delete image and an ignored Remove shows the add
                    ' image, so the icon shows the action that will actually happen.
                    result = If(Ignore = False, "/CynoDor.Project2;component/Images/add.png", "/CynoDor.Management;component/Images/delete-16.png")
                Case StatusEn.Remove
                    result = If(Ignore = False, "/CynoDor.Management;component/Images/delete-16.png", "/CynoDor.Project2;component/Images/add.png")
                Case Else
                    Return ""
            End Select

            ' Reading Icon also raises GroupNameDlg, so the dialog text refreshes whenever a
            ' binding re-reads Icon after a Status or Ignore change. Konflikt and unset statuses
            ' return before this line.
            RaisePropertyChanged(Function() GroupNameDlg)

            Return result
        End Get
    End Property

End Class
End Namespace
