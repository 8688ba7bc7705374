' Builds and releases temporary Buchung tables for two dialogs of a KarteiBL. InitializeKarteiBl
' stores the KarteiBL and resets the cached flurbuch level, and it must run before any event
' arrives. Dialog 1 filters Buchung into tmpBuchung_<level>. Dialog 2 filters that table again
' into tmpDevBuchung, so it depends on dialog 1 having run first at the same level.
' AfterDialogClosed closes whichever table the closing dialog created.
Imports CrystalDecisions.CrystalReports.Engine

Namespace Developer.PlugIn.AlkAlb
Public Class AlkAlbPlugIn
    Implements Contracts.Developer.PlugIn.IPlugIn

#Region "Member"

    Private WithEvents _karteiBL As KarteiBL
    ''' <summary>
    ''' Cached level; -1 means it has not been computed yet.
    ''' </summary>
    Private _flurbuchDialogLevel As Integer

#End Region

#Region "Member"

    Private ReadOnly Property CurrentDialogInfo As GcfDialogInfo
        Get
            Return _karteiBL.DlgInfo
        End Get
    End Property
    ''' <remarks>Bei GemarkungsFlurstück ist FlurbuchDialogLevel=DialogLevel</remarks>
    Private ReadOnly Property FlurbuchDialogLevel As Integer
        Get
            ' Only dialogs 1 and 2 set the cache; any other Id leaves -1, so the value is
            ' recomputed on the next read. Example: dialog 1 at DialogLevel 3 stores 3, and dialog
            ' 2 at level 4 would also give 4-1=3, so both resolve to tmpBuchung_3.
            If _flurbuchDialogLevel = -1 Then
                If (Me.CurrentDialogInfo.Id = 1) Then
                    _flurbuchDialogLevel = _karteiBL.DialogLevel
                ElseIf Me.CurrentDialogInfo.Id = 2 Then
                    _flurbuchDialogLevel = _karteiBL.DialogLevel - 1
                End If
            End If
            Return _flurbuchDialogLevel
        End Get
    End Property

    Private ReadOnly Property TempTableBuchungFlurbuch As String
        Get
            Return "tmpBuchung_" & FlurbuchDialogLevel
        End Get
    End Property

    Private ReadOnly Property TempTableBuchung As String
        Get
            Return "tmpDevBuchung"
        End Get
    End Property

    Public Sub InitializeKarteiBl(karteiBL As Contracts.Developer.IKarteiBl) Implements Contracts.Developer.PlugIn.IPlugIn.InitializeKarteiBl
        Me._karteiBL = DirectCast(karteiBL, KarteiBL)
        ' Reset on every initialization, so a new KarteiBL never inherits an old cached level.
        Me._flurbuchDialogLevel = -1
    End Sub


#End Region

#Region "KarteiBL-Events"

    ''' <summary>
    ''' Zusätzliche Tabellen in temp anlegen, mit select nach der oID
    ''' </summary>
    Private Sub KarteiBLBeforeDialogSet() Handles _karteiBL.BeforeDialogSet
        Try
            If Me.CurrentDialogInfo.Id = 1 Then
                ' Only row 0 of the current selection is read, so the filter follows the first
                ' selected record.
                Dim fStt = CStr(Me._karteiBL.DataGis.Table(Me._karteiBL.GetSelectionNameCurrent()).GetRawValue("index1", 0))
                _karteiBL.DataGis.CreateTempTable("Buchung", Me.TempTableBuchungFlurbuch, "index1", fStt, True)

            ElseIf Me.CurrentDialogInfo.Id = 2 Then
                Dim index0Buchung = CStr(Me._karteiBL.DataGis.Table(Me._karteiBL.GetSelectionNameCurrent()).GetRawValue("index0", 0))
                ' Dialog 2 narrows dialog 1's table rather than Buchung itself.
                _karteiBL.DataGis.CreateTempTable(Me.TempTableBuchungFlurbuch, Me.TempTableBuchung, "index0", index0Buchung, True)
            End If

        Catch ex As Exception
            ' Errors are logged and not rethrown, so the dialog still opens without the temp
            ' table.
            ApplicationInfoDev.GetInfo.Protocol.Write(ex)
        End Try

    End Sub

    Private Sub KarteiBLAfterDialogClosed() Handles _karteiBL.AfterDialogClosed
        Try
            ' The Nothing check comes before Id is read, so a missing dialog info leads to no
            ' Close call.
            If Not Me.CurrentDialogInfo Is Nothing AndAlso Me.CurrentDialogInfo.Id = 2 Then
                _karteiBL.DataGis.Table(Me.TempTableBuchung).Close()
            ElseIf Not Me.CurrentDialogInfo Is Nothing AndAlso Me.CurrentDialogInfo.Id = 1 Then
                _karteiBL.DataGis.Table(Me.TempTableBuchungFlurbuch).Close()
            End If
        Catch ex As Exception
            ApplicationInfoDev.GetInfo.Protocol.Write(ex)
        End Try

    End Sub

#End Region


    Public Sub ExecuteFunction(functionName As String) Implements Contracts.Developer.PlugIn.IPlugIn.ExecuteFunction

    End Sub

End Class

End Namespace
