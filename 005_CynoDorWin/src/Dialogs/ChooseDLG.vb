Imports CynoDor.Data.DataTools
Imports CynoDor.Resource


Namespace Dialogs

    ''' <summary>
    ''' Dialog zur Selektion eines Eintrages aus einem DataSet
    ''' </summary>
    ''' <remarks>
    ''' Das Dataset darf nur _eine_ Column enthalten, die anhand ihres
    ''' Namens selektiert werden kann. Es werden alle Zeilen berücksicht-
    ''' tigt denen in dieser das angegebenen Column nicht DBNull ist.
    ''' 
    ''' Bedienelemente
    '''   lsbItems       [rw]    Listbox zur Auswahl '
    ''' </remarks>
    Partial Public Class ChooseDLG
        Inherits CynoDor.Win.Dialogs.BaseDLG

#Region " Konstruktoren "

        ''' <summary>
        ''' Private: instances are only created through the shared GetChooseDLG functions.
        ''' </summary>
        Private Sub New()
            MyBase.New()

            InitializeComponent()
        End Sub

        ''' <summary>
        ''' Me.New() runs InitializeComponent first, because AddItems needs the list box and its
        ''' font.
        ''' </summary>
        Private Sub New(ByVal values As String())
            Me.New()

            AddItems(values)
        End Sub

#End Region ' Konstruktoren

#Region " Events "

        Private Sub CmdOKClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
            OK()
        End Sub

        Private Sub LsbItemsDoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles lsbItems.DoubleClick
            OK()
        End Sub

#End Region ' Events

#Region " Eigene Methoden "

        ''' <summary>
        ''' Reached from the OK button, from Enter via AcceptButton and from a double-click. The
        ''' dialog stays open with a hint while nothing is selected. cmdOK has no DialogResult of
        ''' its own, so OK is set here before closing.
        ''' </summary>
        Private Sub OK()

            If lsbItems.SelectedIndex < 0 Then

                If lsbItems.SelectionMode = SelectionMode.MultiExtended Then
                    MessageBox.ShowInfo(GetResStr("DLG_0001")) 'Bitte wählen Sie mind. einen Eintrag aus!
                Else
                    MessageBox.ShowInfo(GetResStr("DLG_0002")) 'Bitte wählen Sie einen Eintrag aus!
                End If

            Else

                DialogResult = System.Windows.Forms.DialogResult.OK
                Close()

            End If

        End Sub

        Private Sub AddItems(ByVal values() As String)
            ' values must not be Nothing, since the loop iterates it directly. The form only
            ' widens, never shrinks. For example, an entry measuring 300 px needs 335, so a form
            ' narrower than 345 is set to 345.
            Dim MaxWidth As Integer = lsbItems.Width
            Dim calcWidth As Integer
            Dim listItem As String
            Dim Bereich As Graphics = Nothing

            'kleinstmöglichste Größe ermitteln
            If IsNothing(Bereich) Then
                Bereich = Me.CreateGraphics()
            End If
            For Each listItem In values
                calcWidth = CInt((Bereich.MeasureString(listItem, lsbItems.Font).Width)) + 35
                If calcWidth > MaxWidth Then
                    MaxWidth = calcWidth
                End If
            Next

            lsbItems.BeginUpdate()
            lsbItems.Items.Clear()
            lsbItems.Items.AddRange(values)
            lsbItems.EndUpdate()

            'Ändern der Formularbreite?
            If MaxWidth > Width - 10 Then
                Width = MaxWidth + 10
            End If

        End Sub

        ''' <summary>
        ''' Keeps the caption inside the form with 20 px to spare. The form is never narrowed here.
        ''' </summary>
        Private Sub LblCaptionSizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lblCaption.SizeChanged
            ' Bei Anpassung der Label-Breite
            ' Formularbreite anpassen
            If lblCaption.Width > Width Then Width = lblCaption.Width + 20
        End Sub

#End Region ' Eigene Methoden

#Region " Shared Funktionalitäten "

        ''' <summary>
        ''' Dialog zur Selektion eines Eintrages aus einem DataSet
        ''' </summary>
        ''' <param name="recs"></param>
        ''' <param name="columnName"></param>
        ''' <param name="dialogTitel"></param>
        ''' <param name="title"></param>
        ''' <param name="selectedValue"></param>
        ''' <param name="selectedIndex"></param>
        ''' <param name="preselectedValue">Vorbelegung des Dialoges</param>
        ''' <returns></returns>
        ''' <remarks>
        ''' Das Dataset darf nur _eine_ Column enthalten, die anhand ihres
        ''' Namens selektiert werden kann. Es werden alle Zeilen berücksicht-
        ''' tigt denen in dieser das angegebenen Column nicht DBNull ist.
        ''' </remarks>
        Public Shared Function GetChooseDLG( _
            ByVal recs As DataRowCollection, _
            ByVal columnName As String, _
            ByVal dialogTitel As String, _
            ByVal title As String, _
            ByRef selectedValue As String, _
            ByRef selectedIndex As Integer, _
            Optional ByVal preselectedValue As String = "" _
        ) As Boolean
            ' Starts at -1 so the first non-null row lands at index 0.
            Dim nIndex As Integer = -1 ' Laufindex
            ' Defaults to 0, so without a match the first entry is preselected. With duplicates
            ' the last match wins. The empty default of preselectedValue matches any value that
            ' trims to empty.
            Dim ndxPreselected As Integer
            Dim rec As DataRow
            Dim values() As String = Nothing

            ' Values (ArrayListe) vorbereiten... 
            ' ...Kollekion durchlaufen...
            For Each rec In recs

                ' ...Column prüfen...
                If Not rec.IsNull(columnName) Then

                    ' ...dimensionieren...
                    nIndex += 1
                    ' Grows the array by one per non-null row.
                    ReDim Preserve values(nIndex)

                    ' ...und füllen
                    values(nIndex) = GetTrimmedRecValueS(rec, columnName)

                    ' ggf. den Vorbelegungseitnrag merken
                    If values(nIndex) = preselectedValue Then
                        ndxPreselected = nIndex
                    End If

                End If

                ' Kollekion: Nächste Zeile
            Next
            ' values-Array ist ebenfalls mit füllung und preselect ndx
            ' Nur DBNull: nichts zur Auswahl
            If values Is Nothing Then Return False

            ' Dialog aufrufen
            selectedIndex = ndxPreselected
            Return GetChooseDLG( _
                values, _
                dialogTitel, _
                title, _
                selectedValue, _
                selectedIndex _
                )

        End Function

        ''' <summary>
        ''' Dialog zur Selektion eines Eintrages aus einem DataSet
        ''' </summary>
        ''' <param name="recs"></param>
        ''' <param name="columnName"></param>
        ''' <param name="dialogTitel"></param>
        ''' <param name="title"></param>
        ''' <param name="selectedValue"></param>
        ''' <param name="selectedIndex"></param>
        ''' <param name="preselectedValue"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetChooseDLG( _
            ByVal recs() As DataRow, _
            ByVal columnName As String, _
            ByVal dialogTitel As String, _
            ByVal title As String, _
            ByRef selectedValue As String, _
            ByRef selectedIndex As Integer, _
            Optional ByVal preselectedValue As String = "" _
            ) As Boolean

            ' Same collection logic as the DataRowCollection overload, applied to an array of
            ' rows.
            Dim nIndex As Integer = -1 ' Laufindex
            Dim ndxPreselected As Integer
            Dim rec As DataRow
            Dim values() As String = Nothing

            ' Values (ArrayListe) vorbereiten... 
            ' ...Kollekion durchlaufen...
            For Each rec In recs

                ' ...Column prüfen...
                If Not rec.IsNull(columnName) Then

                    ' ...dimensionieren...
                    nIndex += 1
                    ReDim Preserve values(nIndex)

                    ' ...und füllen
                    values(nIndex) = GetTrimmedRecValueS(rec, columnName)

                    ' ggf. den Vorbelegungseitnrag merken
                    If values(nIndex) = preselectedValue Then
                        ndxPreselected = nIndex
                    End If

                End If

                ' Kollekion: Nächste Zeile
            Next
            ' values-Array ist ebenfalls mit füllung und preselect ndx
            ' Nur DBNull: nichts zur Auswahl
            If values Is Nothing Then Return False

            ' Dialog aufrufen
            selectedIndex = ndxPreselected
            Return GetChooseDLG( _
                values, _
                dialogTitel, _
                title, _
                selectedValue, _
                selectedIndex _
                )

        End Function

        ''' <summary>
        ''' Dialog zur Selektion eines Eintrages aus einem DataSet
        ''' </summary>
        ''' <param name="values"></param>
        ''' <param name="dialogTitel"></param>
        ''' <param name="title"></param>
        ''' <param name="selectedValue"></param>
        ''' <param name="selectedIndex"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetChooseDLG( _
            ByVal values() As String, _
            ByVal dialogTitel As String, _
            ByVal title As String, _
            ByRef selectedValue As String, _
            ByRef selectedIndex As Integer _
            ) As Boolean

            Dim fDLG As New ChooseDLG(values)
            Dim nValuesNdx As Integer
            Dim sVal As String

            ' Form initialisieren...
            nValuesNdx = -1
            fDLG.Text = dialogTitel
            fDLG.lblCaption.Text = title
            fDLG.lsbItems.SelectionMode = SelectionMode.One

            ' Vorauswahlwert ?
            If Not selectedValue Is Nothing AndAlso Not selectedValue = "" Then
                ' A non-empty selectedValue takes precedence: its first exact match replaces
                ' selectedIndex. Without a match, selectedIndex is kept as passed.
                For Each sVal In values
                    nValuesNdx += 1
                    If values(nValuesNdx) = selectedValue Then
                        selectedIndex = nValuesNdx
                        Exit For
                    End If
                Next
                ' Cleared so that a cancelled dialog hands back Nothing instead of the input
                ' value.
                selectedValue = Nothing
            End If


            ' selectedIndex must be -1 or a valid index. This runs outside the Try, so an
            ' out-of-range value reaches the caller as an exception.
            fDLG.lsbItems.SelectedIndex = selectedIndex

            ' ...und anzeigen.
            Try
                ' Only OK counts. Cancel or closing the window returns False, with selectedIndex
                ' still holding the preselection.
                If fDLG.ShowDialog() = DialogResult.OK Then
                    If fDLG.lsbItems.SelectedItems.Count < 1 Then
                        Return False
                    Else
                        ' Results are read here, before Finally disposes the dialog.
                        selectedValue = fDLG.lsbItems.SelectedItems(0).ToString()
                        selectedIndex = fDLG.lsbItems.SelectedIndices(0)
                        Return True
                    End If
                End If
            Catch ex As Exception
                ' Fehlermeldung ausgeben
                Fehler.Message.Show(ex)
            Finally
                If Not fDLG Is Nothing Then
                    fDLG.Dispose()
                    fDLG = Nothing
                End If
            End Try

            Return False

        End Function

        Public Shared Function GetChooseDLG(ByVal values() As String, _
                                            ByVal dialogTitel As String, _
                                            ByVal title As String, _
                                            ByVal selectedValue As String, _
                                            ByVal selectedIndex As Integer, _
                                            ByRef selectedValues() As String, _
                                            ByRef selectedIndices() As Integer) As Boolean
            ' Multi-selection variant. selectedIndex names one entry to preselect, and results
            ' come back in selectedValues and selectedIndices.
            Dim fDLG As New ChooseDLG(values)
            Dim i As Integer
            Dim anzahlGewählt As Integer

            ' Form initialisieren...
            fDLG.Text = dialogTitel
            fDLG.lblCaption.Text = title
            fDLG.lsbItems.SelectionMode = SelectionMode.MultiExtended

            ' Skipped on an empty list, where setting an index other than -1 would throw.
            If fDLG.lsbItems.Items.Count > 0 Then
                fDLG.lsbItems.SelectedIndex = selectedIndex
            End If

            ' ...und anzeigen.
            If fDLG.ShowDialog() = DialogResult.OK Then
                If fDLG.lsbItems.SelectedItems.Count < 1 Then
                    Return False
                Else
                    ' This is an upper bound, not a count: three selected entries give arrays
                    ' indexed 0 to 2. Both collections follow list order, so position i pairs a
                    ' value with its index.
                    anzahlGewählt = fDLG.lsbItems.SelectedItems.Count - 1
                    ReDim selectedValues(anzahlGewählt)
                    ReDim selectedIndices(anzahlGewählt)
                    For i = 0 To anzahlGewählt
                        selectedValues(i) = fDLG.lsbItems.SelectedItems(i).ToString()
                        selectedIndices(i) = fDLG.lsbItems.SelectedIndices(i)
                    Next
                    Return True
                End If
            Else
                ' On False the output arrays are left as the caller passed them.
                Return False
            End If

        End Function

#End Region ' Shared Funktionalitäten

        Private Sub ChooseDLG_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        End Sub
    End Class

End Namespace
