Imports CynoDor.Contracts.Developer
Imports CynoDor.Fehler

Namespace Controls

''' <summary>
''' Zeigt den inneren Dialog an
''' </summary>
''' <remarks></remarks>
Friend Class InnerDialog
    Inherits BaseControl
    Implements IDeveloperDataControl

    Private WithEvents _subBL As KarteiBL

    ''' <summary>
    ''' Neue Instanz des inneren Dialogs
    ''' </summary>
    ''' <param name="ctlInfo">Metadaten des inneren Dialogs</param>
    ''' <param name="karteiBL">Business-Layer-Reference</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal ctlInfo As GcfControlInfo, ByVal karteiBL As KarteiBL)
        MyBase.New(ctlInfo, karteiBL)
        Try
            InitializeComponent()
            InitializeControl()
        Catch ex As Exception
            Throw New DeveloperException(Me.CtlInfo, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Speichert Daten vom inneren Dialog
    ''' </summary>
    ''' <param name="ctlId">Identifikation des gewünschten Dialogs</param>
    ''' <remarks></remarks>
    Private Sub SaveInnerDialog(ByVal ctlId As Long) Handles KarteiBL.SaveInnerDialog
        ' A ctlId of 0 addresses every inner dialog; any other value addresses only the dialog
        ' whose Id matches.
        If Me.CtlInfo.Id = ctlId OrElse ctlId = 0 Then
            Dim args As New IKarteiBl.SaveDataEventArgs
            args.SenderFunction = IKarteiBl.SenderFunctionEnum.SaveInnerDialog

            ' Until the first refresh there is no inner BL, so nothing is saved.
            If Not _subBL Is Nothing Then
                ' The inner save follows the outer AppLockSave state, passing it on through
                ' AppLockBase.
                If Me.KarteiBL.AppLockSave Then
                    _subBL.AppLockBase = True
                    _subBL.SaveData(False, args)
                Else
                    _subBL.SaveData(True, args)
                End If

                ' Tables changed by the inner dialog are handed to the outer BL so they are
                ' refreshed as well.
                Me.KarteiBL.AddModifiedTablesToRefresh(_subBL.SelectionNameManager.GetModifiedTableNames())
            End If
        End If
    End Sub

    ''' <summary>
    ''' Schließt den inneren Dialog
    ''' </summary>
    ''' <param name="ctlId">Identifikation des inneren Dialogs</param>
    ''' <remarks></remarks>
    Private Sub CleanUpInnerDialog(ByVal ctlId As Long) Handles KarteiBL.CleanUpInnerDialog
        If Me.CtlInfo.Id = ctlId OrElse ctlId = 0 Then
            If Not _subBL Is Nothing Then
                _subBL.CleanUp()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Aktualisiert die Daten
    ''' </summary>
    ''' <param name="ctlId">Identifikation des inneren Dialogs</param>
    ''' <param name="subKarteiBL">BL des inneren Dialogs</param>
    ''' <remarks></remarks>
    Private Sub RefreshInnerDialog(ByVal ctlId As Long, ByVal subKarteiBL As KarteiBL) Handles KarteiBL.RefreshInnerDialog
        ' Unlike save and cleanup, a ctlId of 0 does not match here.
        If Me.CtlInfo.Id = ctlId Then
            ' Because _subBL is declared WithEvents, this assignment moves the SaveOuterDialog
            ' handler over to the new inner BL.
            _subBL = subKarteiBL
            KarteiControlContainer1.Initialize(_subBL)
        End If
    End Sub

    ''' <summary>
    ''' Initialisiert die Steuerung beim Layout
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeControl()
    End Sub

    ''' <summary>
    ''' Initialisiert die Daten
    ''' </summary>
    Friend Overloads Sub InitializeData() Implements IDeveloperDataControl.InitializeData
        KarteiControlContainer1.Controls.Clear()
    End Sub

    ''' <summary>
    ''' Setzt die Daten zurück
    ''' </summary>
    Friend Overloads Sub ResetData() Implements IDeveloperDataControl.ResetData
    End Sub

    ''' <summary>
    ''' Only ever sets hasChanged to True and never back to False, so a True set by another handler
    ''' survives. Without an inner BL the value stays unchanged.
    ''' </summary>
    Private Sub DataHasChanged(ByRef hasChanged As Boolean) Handles KarteiBL.DataHasChanged
        Dim subKarteiHasChanged As Boolean

        If Not _subBL Is Nothing Then
            subKarteiHasChanged = _subBL.DataHasChanges(True)
        End If

        If subKarteiHasChanged Then
            hasChanged = True
        End If
    End Sub

    private Sub SaveOuterDialog() Handles _subBL.SaveOuterDialog
        Dim args As New IKarteiBl.SaveDataEventArgs
        args.SenderFunction = IKarteiBl.SenderFunctionEnum.SaveOuterDialog
        Me.KarteiBL.ApplyData(args)
    End Sub
End Class
End Namespace
