' Shows a business-logic object's records in a dialog through a hosted container control, and
' keeps the window title, size and position in step with that object. The constructor subscribes
' to three events from the business object: position changes, yes/no questions and title updates.
' InitDlg has to run before the form is shown: it sets the title, fills the container, sizes the
' form from the container and restores the saved position. On close the business object is
' notified and the position is saved under the key built during InitDlg. In calculate-only mode,
' Load steps through the records and closes the form at once.
Imports System.IO
Imports CynoDor.Extensions
Imports CynoDor.Res

Namespace Dialogs
Public Class KarteiDlg : Inherits CynoDor.Win.Dialogs.BaseDLG

#Region "members"
    ''' <summary>
    ''' Built in InitLastPosition and reused by SaveLastPosition on close; stays Nothing if InitDlg
    ''' was never called.
    ''' </summary>
    Private _startPosId As String
    ''' <summary>
    ''' Assigned only by the two-argument constructor, after the chained constructor has already
    ''' wired the events.
    ''' </summary>
    Private ReadOnly _calculateOnly As Boolean
    ''' <summary>
    ''' Base title kept so that SetDialogTitleByDialogId can append text to it rather than to
    ''' whatever Text currently shows.
    ''' </summary>
    Private _title As String
    Private _appName As String
    Private Property KarteiBL As KarteiBL

#End Region ' members

#Region "props"
    Private ReadOnly Property AppName As String
        Get
            ' Looked up on first access and cached for later calls.
            If _appName.IsNull Then
                _appName = ApplicationInfoWin.GetInfoWin.AppName
            End If
            Return _appName
        End Get
    End Property
#End Region ' props

#Region "construct"
        
        Public Sub New(karteiBL As KarteiBL)
            ApplicationInfoDev.GetInfo.Debug.Write("", "KarteiDlg New")
            InitializeComponent()

            ' The check runs after InitializeComponent, so designer setup has already happened
            ' when the exception is thrown.
            If karteiBL.IsNull Then
                Throw New NoNullAllowedException(Resources.Resources.ERR_0063)
            End If
            Me.KarteiBL = karteiBL
            AddHandler Me.KarteiBL.DataPositionChanged, AddressOf DataPositionChanged
            'Zur Behandlung von NO mittels YesOrNoDialog Event
            AddHandler Me.KarteiBL.YesOrNoDialog, AddressOf KarteiBlYesOrNoDialog
            AddHandler Me.KarteiBL.SetDialogTitle, AddressOf SetDialogTitleByDialogId
        End Sub

        Public Sub New(karteiBL As KarteiBL, nurRechnen As Boolean)
            Me.New(karteiBL)
            _calculateOnly = nurRechnen
        End Sub

#End Region ' construct


        Public Sub InitDlg()
            ' Uses the column list from the business object's dialog info; the overload lets
            ' callers pass a different column set.
            InitDlg(KarteiBL.DlgInfo.ColList)
        End Sub

        Public Sub InitDlg(colList As IEnumerable(Of GcfDialogInfo.Column))
            ApplicationInfoDev.GetInfo.Debug.Write("", "KarteiDlg InitDlg")

            InitTitle()
            ' The container must be initialized before InitSize, because InitSize reads the
            ' container's OptimalSize and MinimumSize.
            KarteiContainer.Initialize(KarteiBL, colList)
            InitSize()
            InitLastPosition()
        End Sub

        Private Sub InitTitle()
            ApplicationInfoDev.GetInfo.Debug.Write("", "KarteiDlg InitTitle")
            ' The text starts with a space, e.g. resource "Kartei" and title "Kunden" give "
            ' Kartei Kunden".
            _title = $" {Resources.Resources.DLG_0225} {KarteiBL.Title}"
            Text = _title
        End Sub

        Private Sub InitSize()
            ApplicationInfoDev.GetInfo.Debug.Write("", "KarteiDlg InitSize")
            Me.Size = KarteiContainer.OptimalSize
            ' A non-sizable dialog is capped at its optimal size but can still shrink down to the
            ' container's minimum.
            If KarteiBL.DlgInfo.Sizable = False Then
                MaximumSize = Me.Size
                MinimumSize = KarteiContainer.MinimumSize
            End If
        End Sub

        Private Sub InitLastPosition()
            ApplicationInfoDev.GetInfo.Debug.Write("", "KarteiDlg InitLastPosition")
            ' For dialog ID 7 at level 2 the key is "DLG_7_2_", so nested levels of the same
            ' dialog store separate positions.
            _startPosId = String.Format("DLG_{0}_{1}_", KarteiBL.DlgInfo.ID.ToString(), KarteiBL.DialogLevel)
            DialogHelper.SetDialogToLastPosition(Me, AppName, _startPosId)
        End Sub


        ' Bei Datenbewegung den Titel ändern
        Private Sub DataPositionChanged(currentDataPosition As Integer)
            ' Rebuilds _title from the business object, which also discards any text appended by
            ' SetDialogTitleByDialogId.
            Me.InitTitle()
        End Sub

        Private Sub KarteiDlgFormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
            ' Every exception is swallowed; if DialogClosed throws, the position is not saved and
            ' the cfg reload is skipped.
            Try
                KarteiBL.DialogClosed()
                DialogHelper.SaveLastPosition(Me, AppName, _startPosId)

                'Wenn man Objektpass öffnet und die erste Datenbank nicht die passende ist dann wird 
                'vom Karteibl wieder die erste cfg-Datei geladen. (mit der alten erstellten Karteibl)
                KarteiBL.FetchfirstcfgAdresse()
            Catch ex As Exception
            End Try
        End Sub


        'close karteitab only when text could be saved
        Private Sub KarteiDlg2FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
            Try
                ' Cancelling the close keeps the form open whenever the container reports it
                ' cannot close.
                If Not KarteiContainer.CanCloseControl() Then
                    e.Cancel = True
                End If

            Catch ex As Exception
                ApplicationInfoDev.GetInfo.Message.Show(ex)
            End Try
        End Sub

        Private Sub KarteiContainerCloseKartei() Handles KarteiContainer.CloseKartei
            Me.Close()
        End Sub


#Region "keyhandlers"
        Private Sub KarteiDlgKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
            Try

                ' Close runs before the selection is created, and any error from creating the
                ' selection is ignored.
                If e.KeyCode = Keys.Escape Then
                    e.Handled = True
                    Me.Close()
                    Try
                        KarteiBL.DataGIS.CreateSelectionMiFromTable("Selection", "Selection")
                    Catch ex As Exception
                    End Try

                ElseIf e.Shift AndAlso e.KeyCode = Keys.F3 Then
                    ' Shift+F3 saves the current Gcf under a chosen file name; an empty result
                    ' means the user cancelled.
                    Dim dlgFile As String = CynoDor.Win.Dialogs.InOut.SaveFileDLG(Path.Combine(ApplicationInfoDev.GetInfo.AppPath, "cfg"), "CynoDor GCF (*.gcf)|*.gcf", "GCF Speichern")
                    If dlgFile.IsNotEmpty Then
                        KarteiBL.Gcf.SaveAS(dlgFile)
                    End If

                ElseIf e.KeyCode = Keys.F1 Then
                    Try
                        ' The F1 branch does not test Shift, so Shift+F1 opens the info dialog as
                        ' well.
                        Using gcfInfo As InfoDialog = New InfoDialog(KarteiBL.Gcf)
                            gcfInfo.ShowDialog()
                        End Using
                    Catch ex As Exception
                        ApplicationInfoDev.GetInfo.Message.Show(ex)
                    End Try

                ElseIf e.Shift AndAlso e.KeyCode = Keys.F4 Then
                    'Shift F4 -> Gcf im Editor öffnen
                    Try
                        If File.Exists(KarteiBL.Gcf.Path) Then
                            ' Opens the file with the application associated with its type.
                            Process.Start(KarteiBL.Gcf.Path)
                        Else
                            CynoDor.Win.Dialogs.MessageBox.ShowWarning($"Die Gcf-Datei {KarteiBL.Gcf.Path.Highlight} existiert nicht.")
                        End If
                    Catch ex As Exception
                        ApplicationInfoDev.GetInfo.Message.Show(ex)
                    End Try
                End If

            Catch ex As Exception
                ApplicationInfoDev.GetInfo.Message.Show(ex)
            End Try
        End Sub
#End Region ' keyhandlers


        Private Sub KarteiBlYesOrNoDialog(msg As String, ByRef yes As Boolean)
            Try
                Dim ret As DialogResult = CynoDor.Win.Dialogs.MessageBox.ShowYesNo(msg)
                ' Only Yes changes the flag, so on No or an error the caller's initial value stays
                ' unchanged.
                If ret = Windows.Forms.DialogResult.Yes Then
                    yes = True
                End If
            Catch ex As Exception
                ApplicationInfoDev.GetInfo.Message.Show(ex)
            End Try

        End Sub

        Private Sub SetDialogTitleByDialogId(dialogId As Integer, value As String, replace As Boolean)
            If replace Then
                ' Replace overwrites the whole title; otherwise the value is appended after the
                ' stored base title.
                Text = value
            Else
                Text = $"{_title} {value}"
            End If
        End Sub

        Private Sub KarteiDlgLoad(sender As Object, e As EventArgs) Handles MyBase.Load
            ApplicationInfoDev.GetInfo.Debug.Write("", "KarteiDlg Load")

            If _calculateOnly Then
                Dim i As Integer
                ' Calls FetchNextRecord once for each record in DataCount; with a count of zero
                ' the loop is skipped and the form just closes.
                For i = 1 To KarteiBL.DataCount
                    KarteiBL.FetchNextRecord()
                Next
                Close()
            End If
        End Sub

        Private Sub KarteiDlg_Shown(sender As Object, e As EventArgs) Handles Me.Shown
            ' Only writes a debug trace; nothing else depends on the Shown event.
            ApplicationInfoDev.GetInfo.Debug.Write("", "KarteiDlg Shown")
        End Sub
    End Class
End Namespace
