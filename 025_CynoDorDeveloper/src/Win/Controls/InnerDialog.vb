Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Contracts.Developer

Namespace Win.Controls
Friend Class InnerDialog
    Inherits BaseControl
    Implements IDeveloperDataControl

#Region " Windows-Formular-Designer generierter Code "

    Public Sub New(ctlInfo As GcfControlInfo, karteiBL As KarteiBL)
        MyBase.New(ctlInfo, karteiBL)

        Try
            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            InitializeControl()
        Catch ex As Exception
            Throw New Fehler.DeveloperException(CtlInfo, ex)
        End Try
    End Sub

#End Region

#Region "Form Event Handlers - Handle Menu Items Stuff Here!!"


    ''' <summary>Dieselben Daten speichern.</summary>
    ''' <remarks>Diese Funktion speichert nur die angezeigten Aufla#tabellen.
    ''' Bei einem neuen Datensatz existiert noch kein Artikel.
    ''' </remarks>
    Private Sub SaveInnerDialog(ctlId As Long) Handles KarteiBL.SaveInnerDialog
        ' A ctlId of 0 addresses every inner dialog; any other value only the one with this
        ' control id.
        If CtlInfo.Id <> ctlId AndAlso ctlId <> 0 Then
            Exit Sub
        End If

        Dim saveDataArgs As New IKarteiBl.SaveDataEventArgs With {.SenderFunction = IKarteiBl.SenderFunctionEnum.InnerDialog}

        ' Nothing to save until RefreshInnerDialog has handed over a sub record set.
        If _subBL Is Nothing Then
            Exit Sub
        End If

        ' While the parent saves under its application lock, the nested set inherits that lock.
        If KarteiBL.AppLockSave Then
            _subBL.AppLockBase = True
            _subBL.SaveData(False, saveDataArgs)
        Else
            _subBL.SaveData(True, saveDataArgs)
        End If

        ' Tables the nested save modified are queued so the parent refreshes them too.
        KarteiBL.AddModifiedTablesToRefresh(_subBL.SelectionNameManager.GetModifiedTableNames)
    End Sub

    Private Sub CleanUpInnerDialog(ctlId As Long) Handles KarteiBL.CleanUpInnerDialog
        If CtlInfo.Id <> ctlId AndAlso ctlId <> 0 Then
            Exit Sub
        End If
        If _subBL IsNot Nothing Then
            _subBL.CleanUp()
        End If
    End Sub

    Private Sub RefreshInnerDialog(ctlId As Long, subKarteiBL As KarteiBL) Handles KarteiBL.RefreshInnerDialog
        ' Unlike save and cleanup, 0 is not a broadcast here; only an exact id match loads.
        If CtlInfo.Id <> ctlId Then
            Exit Sub
        End If
        ' Assigning the WithEvents field moves the SaveOuterDialog handler to the new instance.
        _subBL = subKarteiBL
        KarteiControlContainer1.Initialize(_subBL)
    End Sub

#End Region

    Private Sub InitializeControl()
        'Combos fuellen
    End Sub

    Friend Sub InitializeData() Implements IDeveloperDataControl.InitializeData
        Debug.Print("InitializeData for " & CtlInfo.Text1)

        KarteiControlContainer1.Controls.Clear()
    End Sub

    Friend Sub ResetData() Implements IDeveloperDataControl.ResetData
        Debug.Print("ResetData for " & CtlInfo.Text1)
    End Sub

    ''' <summary>
    ''' Only ever sets hasChanged to True, so a True from other handlers is never cleared.
    ''' </summary>
    Private Sub DataHasChanged(ByRef hasChanged As Boolean) Handles KarteiBL.DataHasChanged
        Dim subHasChanged As Boolean

        ' variable vollstaendig initialisieren
        If _subBL IsNot Nothing Then subHasChanged = _subBL.DataHasChanges(True)

        'IFHDatabase.DataHasChanges hat Priv#res Flag als default-Input-Parameter
        If subHasChanged Then hasChanged = True
    End Sub

    ''' <summary>Wird bei Verlassen des Karteikartencontrols ausgeloest.</summary>
    ''' <remarks>Speichert die Innere Dialogmaske auch ohne dass das Kontextmenue aufgerufen wird.</remarks>
    Private Sub SaveOuterDialog() Handles _subBL.SaveOuterDialog
        Dim args As New IKarteiBl.SaveDataEventArgs With {.SenderFunction = IKarteiBl.SenderFunctionEnum.DataHasChanged}
        KarteiBL.ApplyData(args) 'Erforderlich, damit die Daten aus den Controls aktuallisiert werden.
    End Sub

    Private WithEvents _subBL As KarteiBL
End Class

End Namespace
