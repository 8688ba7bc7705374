Imports CynoDor.Developer.Kanal
Imports CynoDor.Contracts.Developer
Imports CynoDor.Shared

Namespace Win.Controls
''' <summary>
''' UserControl KarteiContainer.
''' Managed den ganzen sichtbaren Bereich des Fensters.
''' KarteiContainer besteht aus:
'''   Kopfdaten, Karteikarten, Buttons und LookupControls.
''' KarteiContainer besitzt auch einen KarteiBL (Verwaltung von Kanaldaten).
''' </summary>
''' <remarks>
''' Es wird nur eine Instanz und generische Daten von KarteiBL an die Kindelemente weitergegeben,
''' d.h. die Kindelemente verfügen über keine gesonderten KarteiBL-Referenzen.
''' </remarks>
Public Class KarteiContainer
    ''' <summary>
    ''' Die Businesslogik aller Untercontainer (Header, Buttons, Karteikarten usw.)
    ''' </summary>
    ''' <remarks> Die Kindelemente haben auch Referenzen zwar auf die _karteiBL aber in der Zukunft falls der Container mehrere KarteiBL 
    ''' benutzten werden sollte, wäre auf die Verwendung der Referenz im Kindelement zu verzichten und Daten aus der Übergabeparameter zu holen.</remarks>
    Private WithEvents _karteiBL As KarteiBL

    ''' <summary>
    ''' Holds the width result when there is no Parent yet, so InitializeHeight still has a base
    ''' size.
    ''' </summary>
    Private _parentSize As New Size

    ''' <summary>
    ''' Der Container soll mit den Kanaldaten initialisiert werden.
    ''' Zusätzlich wird seine Größe an die neue Business-Logik angeglichen,
    ''' wobei nur der Bereich zwischen Minimalgröße und Bildschirmgröße zur Verfügung steht.
    ''' </summary>
    ''' <param name="bl">Die neue Business-Logik</param>
    ''' <remarks>
    ''' Der Aufruf dieser Methode startet auch den Ladevorgang der Kindelemente.
    ''' </remarks>
    Public Sub Initialize(ByVal bl As KarteiBL, ByVal colList As IEnumerable(Of GcfDialogInfo.Column))
        ApplicationInfoDev.GetInfo.Debug.Write("BEGIN", "KarteiContainer Initialize")
        Me._karteiBL = bl
        ' Order matters. The width is measured once the cards and header are loaded, and the
        ' height once the buttons are loaded. InitializeHeight starts from the size
        ' InitializeWidth produced.
        KarteiControlContainer.Initialize(bl)
        KarteiHeader.Initialize(bl, colList)
        InitializeWidth()
        KarteiButtons.Initialize(bl)
        InitializeHeight()
        ApplicationInfoDev.GetInfo.Debug.Write("END", "KarteiContainer Initialize")
    End Sub
    ''' <summary>
    ''' Die Breite des Karteikartencontainers 
    ''' soll nach den darin enthaltenen Controls angepasst werden
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeWidth()
        Dim s As Size
        'Die optimale Breite bestimmen

        'Breite wird nur durch die Controls in der Karteikarte bestimmt, da die Captions gekürzt werden
        s = KarteiControlContainer.OptimalSize
        ' Example: an optimal width of 300 becomes 320 here, then is raised to the 370 minimum.
        s.Width += 20 '20px = Platz für einen Scrollbalken

        'Die optimale Breite geht von 370 bis...
        If s.Width < 370 Then
            s.Width = 370
        End If
        'Die optimale Breite bezieht sich auf den Bereich, 
        'den der Bildschirm zuführung stellt
        If s.Width > My.Computer.Screen.WorkingArea.Width Then
            s.Width = My.Computer.Screen.WorkingArea.Width
        End If
        If Parent IsNot Nothing Then
            Parent.Size = s
        End If
        _parentSize = s
    End Sub
    ''' <summary>
    ''' Die Höhe des Karteikartencontainers
    ''' soll nach Kopfdaten, Karteikarte und Box mit Buttons angepasst werden.
    ''' </summary>
    ''' <remarks>Wird an die Elternelement (dlgKartei) weitergeleitet</remarks>
    Private Sub InitializeHeight()
        Dim optSize As Size
        If Parent Is Nothing Then
            optSize = _parentSize
        Else
            optSize = Parent.Size
        End If

        '---initialisiert ohne KarteiControlContainer clientgrösse height
        optSize.Height += (KarteiButtons.Height + 45)
        If KarteiHeader.HeaderIsVisible Then optSize.Height += KarteiHeader.Height

        If optSize.Height < 150 + 43 Then optSize.Height = 150 + 43
        ' When the height is capped at the screen, the width grows by 16 for the vertical
        ' scrollbar. It may then exceed the working area width.
        If optSize.Height > My.Computer.Screen.WorkingArea.Height Then
            optSize.Height = My.Computer.Screen.WorkingArea.Height
            'aktiviere Scrollbar, wenn nichtmehlr reinpast
            optSize.Width += 16
        End If

        ' Set even without a Parent, so the caller can apply the size itself.
        OptimalSize = optSize
        If Parent IsNot Nothing Then Parent.Size = optSize 'übergebe height and width
    End Sub
    ''' <summary>
    ''' Der Fenster soll nach Initialisierung der Steuerelementen die optimale Grösse haben 
    ''' dies liegt sich oberhalb von VerticalScrollBarWidth aber folgt der Bildschirm ebene
    ''' </summary>
    ''' <remarks>Wird beim Aufrufen von KarteiContainer Initialize() eingesetzt, 
    ''' um die Grösse an dlgKartei zu übergeben</remarks>
    Public Property OptimalSize As Size

#Region "Ereignisse des KarteiContainers"

    Private Sub KarteiContainerKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) _
        Handles Me.KeyDown
        Try
            If e.Shift AndAlso e.KeyCode = Keys.F3 Then
                'Exportieren als GCF:
                Dim file As String = Global.CynoDor.Win.Dialogs.InOut.SaveFileDLG(IO.Path.Combine(ApplicationInfoDev.GetInfo.AppPath, "gcf"), _
                    "CynoDor GCF (*.gcf)|*.gcf", "GCF Speichern")
                ' A cancelled save dialog yields Nothing or an empty path, so nothing is written.
                If file IsNot Nothing AndAlso file <> "" Then _karteiBL.Gcf.SaveAS(file)
            End If
        Catch ex As Exception
            ' Errors are shown instead of escaping the key handler.
            ApplicationInfoDev.GetInfo.Message.Show(ex)
        End Try
    End Sub

    Friend Function CanCloseControl() As Boolean
        ' Stays False if the message box returns a value not handled below, which keeps the card
        ' open.
        Dim result As Boolean

        If Me.ActiveControl IsNot Nothing Then
            If TypeOf Me.ActiveControl Is Controls.KarteiControlContainer Then
                ' Moving focus off the card container runs its Leave and Validating events before
                ' changes are checked.
                Me.SelectNextControl(Me.ActiveControl, True, True, True, True)
            End If
        End If

        ' In read-only mode, only changes to the multi-editor link are asked about.
        If _karteiBL.IsReadOnly = True Then
            If _karteiBL.MultiEditorBoxHasChanges = True Then
                Dim val As DialogResult
                val = Global.CynoDor.Win.Dialogs.MessageBox.ShowYesNoCancel(
                    "Wollen Sie die vorgenommenen Änderungen der Multieditorverknüpfung speichern?")
                Select Case val
                    Case DialogResult.Yes
                        _karteiBL.MultiEditorBoxSaveChanges()
                        result = True
                    Case DialogResult.No
                        result = True
                    Case DialogResult.Cancel
                        result = False
                End Select
            Else
                result = True
            End If
        Else
            ' AndAlso binds tighter than OrElse. The card closes without a prompt when nothing has
            ' changed and no new record is being added, or when a new record is being added and
            ' DlgClose is False.
            If _karteiBL.DataHasChanges(True) = False AndAlso _karteiBL.AddNewDialogBoxData = False OrElse
                (_karteiBL.AddNewDialogBoxData AndAlso _karteiBL.DlgClose = False) Then
                result = True
            Else
                Dim val As DialogResult
                Dim i As Boolean
                val = Global.CynoDor.Win.Dialogs.MessageBox.ShowYesNoCancel(Resources.Resources.DLG_0027)
                Select Case val
                    Case DialogResult.Yes
                        Dim args As New IKarteiBl.SaveDataEventArgs With {
                            .SenderFunction = IKarteiBl.SenderFunctionEnum.CanCloseControl
                        }

                        If _karteiBL.ObjectHasChanged Then _karteiBL.CommitMaintable()
                        _karteiBL.SaveData(_karteiBL.EntryDialogLevel = _karteiBL.DialogLevel, args)

                        'If anything goes wrong, cancel close
                        result = Not args.Cancel
                    Case DialogResult.No
                        ' A new record that was not saved is deleted before closing.
                        If _karteiBL.AddNewDialogBoxData AndAlso _karteiBL.DlgClose Then
                            _karteiBL.DeleteClicked(i)
                        End If
                        If _karteiBL.ObjectHasChanged Then _karteiBL.RollbackMainTable()
                        result = True
                    Case DialogResult.Cancel
                        result = False
                End Select
            End If
        End If

        ' Loading is cancelled and the business logic cleaned up only when the card really closes.
        If result Then
            KarteiHeader.CancelLoading()
            _karteiBL.CleanUp()
        End If

        Return result
    End Function

#End Region

#Region "Eigene Ereignisse"
    Friend Event CloseKartei()
    ''' <summary>
    ''' Informiert das Elternelement (DlgKartei)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub KarteiButtonsCloseKartei() Handles KarteiButtons.CloseKartei
        RaiseEvent CloseKartei()
    End Sub

#End Region

End Class
End Namespace
