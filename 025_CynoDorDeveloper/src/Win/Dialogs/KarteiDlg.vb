' Shows the records of a KarteiBL in a form through a KarteiContainer control and relays the
' business object's events to the UI. The constructor requires a KarteiBL and subscribes to its
' position, yes/no and title events. InitDlg must be called before the form is shown to set the
' title, layout, size and saved position. Closing is allowed only when the container agrees, and
' the position is saved on close under the same key used to restore it. In calculate-only mode the
' form steps through every record on Load and then closes itself.
Imports CynoDor.Res
Imports CynoDor.Extensions
Imports CynoDor.Developer.Win.Controls
Imports System.IO
Imports System.Diagnostics.Process
Imports CynoDor.Win.Dialogs
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Developer.Kanal

Namespace Win.Dialogs
Public Class KarteiDlg

#Region "Members"

    ''' <summary>
    ''' Built by InitLastPosition from dialog ID and level, for example ID 7 at level 2 gives
    ''' "DLG_7_2_". FormClosed saves under this key, so it stays Nothing if InitDlg never ran.
    ''' </summary>
    Dim _startPosId As String
    ''' <summary>
    ''' Set only by the two-argument constructor and read in KarteiDlgLoad.
    ''' </summary>
    Private ReadOnly _calculateOnly As Boolean
    ''' <summary>
    ''' Held per instance, so a title suffix always follows the title most recently built by
    ''' this KarteiDlg.
    ''' </summary>
    Private _title As String
    Private _appName As String
    
#End Region ' Members

#Region "Properties"

    ''' <summary>
    ''' Reads Info.AppName on first access and caches it in _appName.
    ''' </summary>
    Private ReadOnly Property AppName As String
        Get
            If _appName.IsNull Then _appName = Info.AppName
            Return _appName
        End Get
    End Property

#End Region ' Properties

#Region "New"

    Private Property KarteiBL As KarteiBL
    Public Sub New(karteiBL As KarteiBL)

        Info.Debug.Write("", "KarteiDlg New")

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Runs before any handler is attached, so a null argument throws with no subscriptions
        ' made.
        If karteiBL.IsNull Then Throw New NoNullAllowedException(Resources.Resources.ERR_0063)

        Me.KarteiBL = karteiBL

        '' Eventhandler
        AddHandler Me.KarteiBL.DataPositionChanged, AddressOf DataPositionChanged
        AddHandler Me.KarteiBL.YesOrNoDialog, AddressOf KarteiBlYesOrNoDialog
        AddHandler Me.KarteiBL.SetDialogTitle, AddressOf SetDialogTitleByDialogId

    End Sub

    ''' <summary>
    ''' Chains to the first constructor so validation and event wiring happen before the flag is
    ''' stored.
    ''' </summary>
    Public Sub New(karteiBL As KarteiBL, nurRechnen As Boolean)
        Me.New(karteiBL)
        _calculateOnly = nurRechnen
    End Sub

#End Region ' New

#Region "InitDLG"

    Public Sub InitDlg()
        InitDlg(KarteiBL.DlgInfo.ColList)
    End Sub

    ''' <summary>
    ''' Order matters: InitSize reads OptimalSize and MinimumSize, which are only meaningful after
    ''' the container is initialized.
    ''' </summary>
    Public Sub InitDlg(colList As IEnumerable(Of GcfDialogInfo.Column))

        Info.Debug.Write("", "KarteiDlg InitDlg")

        InitTitle()
        KarteiContainer.Initialize(KarteiBL, colList)
        InitSize()
        InitLastPosition()

    End Sub

    Private Sub InitTitle()
        Info.Debug.Write("", "KarteiDlg InitTitle")
        ' Stored in _title so SetDialogTitleByDialogId can append a suffix to the base title.
        _title = $" {Resources.Resources.DLG_0225} {KarteiBL.Title}"
        Text = _title
    End Sub

    Private Sub InitSize()
        Info.Debug.Write("", "KarteiDlg InitSize")
        Size = KarteiContainer.OptimalSize
        ' A non-sizable dialog is capped at its optimal size and floored at the container minimum.
        ' Sizable dialogs keep their default limits.
        If Not KarteiBL.DlgInfo.Sizable Then
            MaximumSize = Size
            MinimumSize = KarteiContainer.MinimumSize
        End If
    End Sub

    Private Sub InitLastPosition()
        Info.Debug.Write("", "KarteiDlg InitLastPosition")
        _startPosId = $"DLG_{KarteiBL.DlgInfo.ID.ToString}_{KarteiBL.DialogLevel}_"
        DialogHelper.SetDialogToLastPosition(Me, AppName, _startPosId)
    End Sub

#End Region ' InitDLG

#Region "FormEvents"

    ''' <summary>
    ''' Rebuilding the title on every record change drops any suffix added through SetDialogTitle.
    ''' The position argument is ignored.
    ''' </summary>
    Private Sub DataPositionChanged(currentDataPosition As Integer)
        InitTitle()
    End Sub

    Private Sub KarteiDlgFormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Any failure is swallowed so closing is never interrupted. A failure in DialogClosed also
        ' skips saving the position.
        Try
            KarteiBL.DialogClosed()
            DialogHelper.SaveLastPosition(Me, AppName, _startPosId)
            KarteiBL.FetchfirstcfgAdresse()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub KarteiDlg2FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try

            ' Also vetoes the Close calls from Escape, CloseKartei and calculate-only Load.
            If Not KarteiContainer.CanCloseControl Then
                e.Cancel = True
                Exit Sub
            End If

        Catch ex As Exception
            Info.Message.Show(ex)
        End Try
    End Sub

    Private Sub KarteiContainerCloseKartei() Handles KarteiContainer.CloseKartei
        Close()
    End Sub

    Private Sub KarteiDlgKeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        Try

            ' The selection is built after Close is requested, and its errors are ignored.
            If e.KeyCode = Keys.Escape Then
                e.Handled = True
                Close()
                Try
                    KarteiBL.DataGis.CreateSelectionMiFromTable("Selection", "Selection")
                Catch ex As Exception
                    ' do nothing
                End Try
            ElseIf e.Shift AndAlso e.KeyCode = Keys.F3 Then
                ' Shift+F3 saves the Gcf. An empty file name means the save dialog was cancelled.
                Dim fileName = InOut.SaveFileDLG(Path.Combine(Info.AppPath, "cfg"), "CynoDor GCF (*.gcf)|*.gcf", "GCF Speichern")
                If fileName.IsNotEmpty Then Me.KarteiBL.Gcf.SaveAs(fileName)
            ElseIf e.KeyCode = Keys.F1 Then
                Try
                    Using dlg As New InfoDialog(KarteiBL.Gcf)
                        dlg.ShowDialog()
                    End Using
                Catch ex As Exception
                    Info.Message.Show(ex)
                End Try
            ElseIf e.Shift AndAlso e.KeyCode = Keys.F4 Then
                Try
                    ' Shift+F4 opens the Gcf file through Process.Start, which uses the program
                    ' associated with the file type.
                    If File.Exists(Me.KarteiBL.Gcf.Path) Then
                        Start(Me.KarteiBL.Gcf.Path)
                    Else
                        MessageBox.ShowWarning($"Die Gcf-Datei {Me.KarteiBL.Gcf.Path.Highlight} existiert nicht.")
                    End If
                Catch ex As Exception
                    Info.Message.Show(ex)
                End Try
            End If

        Catch ex As Exception
            Info.Message.Show(ex)
        End Try

    End Sub

#End Region ' FormEvents

#Region "BLEvents"

    ''' <summary>
    ''' Only ever sets yes to True, so on No or an error the caller's initial value stands.
    ''' </summary>
    Private Sub KarteiBlYesOrNoDialog(msg As String, ByRef yes As Boolean)
        Try
            If MessageBox.ShowYesNo(msg) = DialogResult.Yes Then
                yes = True
            End If
        Catch ex As Exception
            Info.Message.Show(ex)
        End Try
    End Sub

    Private Sub SetDialogTitleByDialogId(dialogId As Integer, value As String, replace As Boolean)
        ' With replace False the value is appended to _title, for example _title " T" and value
        ' "2" give " T 2". dialogId is not used.
        If replace Then
            Text = value
        Else
            Text = $"{_title} {value}"
        End If
    End Sub

#End Region ' BLEvents

    Private Sub KarteiDlgLoad(sender As Object, e As EventArgs) Handles Me.Load

        Info.Debug.Write("", "KarteiDlg Load")

        ' Calls FetchNextRecord DataCount times, so a count of 3 fetches three times and 0 fetches
        ' none. Close then still goes through the FormClosing check.
        If _calculateOnly Then
            For i = 1 To KarteiBL.DataCount
                KarteiBL.FetchNextRecord()
            Next
            Close()
        End If

    End Sub

    Private Sub KarteiDlg_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Info.Debug.Write("", "KarteiDlg Shown")
    End Sub

End Class
End Namespace
