' Builds the license usage tree, grouping license log entries either by user or by application
' name. RefreshLic picks the grouping from CurrentViewVal and passes the current list back to the
' builder. The builder reloads every log from LicenseDataBL, groups and sorts them, and reuses
' existing tree items whose key matches. Each rebuild replaces the backing list and raises a
' change notification for LicenseTreeViewList. LicenseTreeViewItem turns one log entry into a
' display line with time, date, icon and an extra label when the used license type differs from
' the assigned one.
Imports CynoDor.SharedUI.ViewModel
Imports System.ComponentModel
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Shared.License
Imports ApplicationInfo = CynoDor.Project.Management.Shared.ApplicationInfo

Namespace ViewModel
Public Class LicenseInfoViewModel
    Inherits ViewModelBase

    Public Sub New()
        ' Puts the data store's connection description into the status text as soon as the view
        ' model is created.
        SetStatusText(ApplicationInfo.GetInfo().ProjektManagementDataStoreBL.ConnectionInfoString, ViewModelBase.StatusTextTypeEnum.Normal)
    End Sub

    Private _licenseTreeViewList As List(Of TreeViewItemViewModel)

    Public ReadOnly Property LicenseTreeViewList As List(Of TreeViewItemViewModel)
        Get
            Return _licenseTreeViewList
        End Get
    End Property

    Public Property CurrentViewVal As CurrentView

    ''' <summary>
    ''' Reuses the caller's AppLicense. Setting DecryptedCode from the license code is what makes
    ''' AppName reflect that license, so the name is read right after assignment, before the next
    ''' call overwrites it.
    ''' </summary>
    Private Function GetApp(ByRef appL As AppLicense, lic As CynoDor.Project.ManagementData.License) As String
        appL.DecryptedCode = lic.Code
        Return appL.AppName
    End Function

    Public Sub SetUserTreeView(treeViewItemList As List(Of TreeViewItemViewModel))
        Dim uExists As Boolean = False
        If treeViewItemList IsNot Nothing Then
            ' Reuse is decided from the first item only. If the old list holds user items, every
            ' item is later cast to LicenseUserTreeViewItem and matched by UserID.
            If treeViewItemList.Count > 0 AndAlso TypeOf treeViewItemList(0) Is LicenseUserTreeViewItem Then uExists = True
        End If
        ' A new list is built on every call, and any carried-over items are the old instances with
        ' their log list replaced.
        _licenseTreeViewList = New List(Of TreeViewItemViewModel)
        Using dataBL As New LicenseDataBL


            Dim licenseSet = dataBL.GetLicenseLog()

            Dim licLogs = licenseSet.Select(Function(li) li).ToList

            ' Groups logs per user and orders the groups by user name, and each group's logs
            ' become that item's LicenseLogList.
            Dim licGrp = From lic In licLogs Group By user = lic.User Into computerGroup = Group, Count() Order By user.Name

            For Each item In licGrp
                Dim licList = New List(Of LicenseLog)
                For Each licLog In item.computerGroup
                    licList.Add(licLog)
                Next
                Dim ltv As LicenseUserTreeViewItem = Nothing
                If uExists Then
                    Dim userID = item.user.UserID.ToString
                    ' UserIDs are compared as text, and the first match is reused with only its
                    ' logs swapped.
                    Dim list = treeViewItemList.Where(Function(z) DirectCast(z, LicenseUserTreeViewItem).User.UserID.ToString = userID).ToList()
                    If list.Count > 0 Then
                        ltv = DirectCast(list(0), LicenseUserTreeViewItem)
                        ltv.LicenseLogList = licList
                    End If

                End If

                ' Users with no previous item, and all users when nothing is reused, get a new
                ' item.
                If ltv Is Nothing Then ltv = New LicenseUserTreeViewItem(item.user, licList)

                _licenseTreeViewList.Add(ltv)
            Next
        End Using

        RaisePropertyChanged("LicenseTreeViewList")
    End Sub


    Private Sub SetAppTreeView(treeViewItemList As List(Of TreeViewItemViewModel))

        Dim uExists As Boolean = False
        If treeViewItemList IsNot Nothing Then
            If treeViewItemList.Count > 0 AndAlso TypeOf treeViewItemList(0) Is ApplicationTreeViewItem Then uExists = True
        End If
        _licenseTreeViewList = New List(Of TreeViewItemViewModel)
        Using dataBL As New LicenseDataBL


            Dim licenseSet = dataBL.GetLicenseLog()

            Dim licLogs = licenseSet.Select(Function(li) li).ToList

            ' One AppLicense is shared across the projection, and ToList evaluates GetApp for each
            ' log in turn, so every name is taken before the next code overwrites it.
            Dim appLic = New AppLicense

            Dim licAppl = licLogs.Select(Function(lcl) New With {.application = GetApp(appLic, lcl.License), .licenseinfo = lcl}).ToList

            ' Groups by application name in ascending order: logs for apps B, A, B yield group A
            ' with one log and group B with two.
            Dim licApplGrp = From lic In licAppl Group By application = lic.application Into applicationGroup = Group, Count() Order By application

            For Each item In licApplGrp
                Dim licList = New List(Of LicenseLog)
                For Each licLog In item.applicationGroup
                    licList.Add(licLog.licenseinfo)
                Next
                Dim ltv As ApplicationTreeViewItem = Nothing
                If uExists Then
                    Dim applName = item.application
                    ' Existing application items are matched by their application name string.
                    Dim list = treeViewItemList.Where(Function(z) DirectCast(z, ApplicationTreeViewItem).Application = applName).ToList()
                    If list.Count > 0 Then
                        ltv = DirectCast(list(0), ApplicationTreeViewItem)
                        ltv.LicenseLogList = licList
                    End If

                End If

                If ltv Is Nothing Then ltv = New ApplicationTreeViewItem(item.application, licList)

                _licenseTreeViewList.Add(ltv)
            Next
        End Using

        RaisePropertyChanged("LicenseTreeViewList")
    End Sub

    Public Sub RefreshLic()

        ' Passing the current list lets the builder reuse items when the view kind is unchanged.
        ' After a switch, the first item's type differs, so all items are recreated.
        If CurrentViewVal = CurrentView.Application Then
            SetAppTreeView(LicenseTreeViewList)
        Else
            SetUserTreeView(LicenseTreeViewList)
        End If

    End Sub
End Class

Public Class LicenseTreeViewItem
    Inherits LicenseInfoTreeViewModelBase

    Public Sub New(licLog As LicenseLog)
        Init(licLog)
    End Sub

    Private Sub Init(licLog As LicenseLog)
        LicensLog = licLog
        Dim applLic As New AppLicense
        applLic.DecryptedCode = licLog.License.Code
        Name = applLic.AppName

        ' Time and date text come from TimeStamp using the current culture's long time and short
        ' date formats.
        Time = licLog.TimeStamp.Value.ToLongTimeString
        DateValue = licLog.TimeStamp.Value.ToShortDateString
        ' LicenseType selects one of three icons, and any other value leaves LicenseIcon unset.
        Select Case licLog.LicenseType
            Case 1
                LicenseIcon = "/CynoDor.LicenseInfo;component/Images/edit.png"
            Case 2
                LicenseIcon = "/CynoDor.LicenseInfo;component/Images/eye.png"
            Case 3
                LicenseIcon = "/CynoDor.LicenseInfo;component/Images/clock.png"
        End Select
    End Sub

    Public Property ChooseAppl As Boolean

    Public Property Name As String
    Public Property LicensLog As LicenseLog
    Public Property Time As String
    Public Property DateValue As String

    Public ReadOnly Property LicenseInfo As String
        Get
            Dim str As String
            ' ChooseAppl switches the leading text from the application name to the user's name
            ' and later appends the computer name.
            If ChooseAppl Then
                str = LicensLog.User.Name
            Else
                str = Name
            End If

            ' A label is added only when the used type differs: Name "App" with LicenseType 1 and
            ' LicenseTypeUsed 3 gives "App (Test) - seit: <time> <date>".
            If LicensLog.LicenseType <> LicensLog.LicenseTypeUsed Then
                Select Case LicensLog.LicenseTypeUsed
                    Case 1
                        str = String.Format("{0} ({1})", str, "Voll")
                    Case 2
                        str = String.Format("{0} ({1})", str, "Auskunft")
                    Case 3
                        str = String.Format("{0} ({1})", str, "Test")
                End Select
            End If
            str = $"{str} - seit: {Time} {DateValue}"
            If ChooseAppl Then str = $"{str} an {LicensLog.ComputerName}"
            Return str
        End Get
    End Property

    Public Property LicenseIcon As String

    Public Overrides Sub UpdateChildren(treeViewItemList As List(Of LicenseInfoTreeViewModelBase))
        ' The passed list is ignored, and only LicenseInfo is re-announced so bindings re-read the
        ' composed text.
        RaisePropertyChanged("LicenseInfo")
    End Sub
End Class
End Namespace
