Namespace Dialogs
    ''' <summary>
    ''' Dialogfeld um einen neuen Wert ein- bzw. auszugeben (allgemeine Version)
    ''' </summary>
    Public Class ValueEditDLG

        ''' <summary>
        ''' If no handler sets Handled, the value is accepted unchecked. If Handled is set with
        ''' result False, infoMsg is shown and the dialog stays open for correction.
        ''' </summary>
        Public Delegate Sub CheckValueEventHandler(ByVal newValue As String, ByVal oldValue As String, ByRef result As Boolean, ByRef Handled As Boolean, ByRef infoMsg As String)
        Public Event CheckValue As CheckValueEventHandler
        ' ======================================================================================
        '   Entwurf
        ' ======================================================================================
        ''' <summary>
        ''' Standardkonstruktor
        ''' </summary>
        Public Sub New()

            ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
            Me.InitializeComponent()

        End Sub

        ''' <summary>
        ''' der übergebene Wert wird als Vergleichswert übernommen und die Onlinehilfe entsprechend der Hilfe-ID aktiviert
        ''' </summary>
        ''' <param name="oldValue">der Vergleichswert oder Startwert im Textfeld</param>
        Public Sub New(ByVal oldValue As String, ByVal helpID As Int32)

            ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
            Me.InitializeComponent()

            ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
            mOldValue = oldValue
            Me.Value = oldValue

            ' Onlinehilfe aktivieren/deaktivieren
            Me.btnHelp.TopicID = helpID
            ' The help button appears only when a topic ID other than 0 is given.
            Me.btnHelp.Visible = (Me.btnHelp.TopicID <> 0)
        End Sub

        ''' <summary>
        ''' der listValues ist eine Liste mit Werten welche in der Combobox angezeigt werden sollen, der übergebene Wert wird in die Combobox eingetragen
        ''' und der Cursor in die Combobox mittels Select gesetzt
        ''' </summary>
        ''' <param name="oldValue">der Vergleichswert oder Startwert im Textfeld</param>
        ''' <param name="listValues">Auswahlliste mit möglichen Werten</param>
        Public Sub New(ByVal oldValue As String, ByVal helpID As Int32, ByVal listValues As List(Of String))

            ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
            Me.InitializeComponent()

            ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
            mOldValue = oldValue
            ' ListValues must be set before Value, because the Value setter picks the text box or
            ' the combo box by whether ListValues is Nothing.
            Me.ListValues = listValues
            Me.Value = oldValue

            ' Onlinehilfe aktivieren/deaktivieren
            Me.btnHelp.TopicID = helpID
            Me.btnHelp.Visible = (Me.btnHelp.TopicID <> 0)
        End Sub

        ' ======================================================================================
        '   Membervariablen
        ' ======================================================================================
        Private mOldValue As String
        ''' <summary>
        ''' Nothing means text mode: the value is read from and written to the text box.
        ''' </summary>
        Private mListValues As List(Of String)
        ' ======================================================================================
        '   Eigenschaften
        ' ======================================================================================
        ''' <summary>
        ''' Gibt den alten Wert (Startwert) zurück
        ''' </summary>
        Private ReadOnly Property OldValue() As String
            Get
                Return mOldValue
            End Get
        End Property
        ''' <summary>
        ''' Liste von Werten die in der Combobox angezeigt werden sollen
        ''' </summary>
        Private Property ListValues() As List(Of String)
            Get
                Return mListValues
            End Get
            Set(ByVal listValues As List(Of String))
                ' A non-Nothing list, even an empty one, switches to the combo box. Entries are
                ' added as given, duplicates included.
                If Not listValues Is Nothing Then
                    mListValues = listValues

                    ' BeginUpdate/EndUpdate keep the combo box from redrawing once per added
                    ' entry.
                    Me.cmbValue.BeginUpdate()
                    Me.cmbValue.Items.Clear()
                    For Each s As String In listValues
                        Me.cmbValue.Items.Add(s)
                    Next
                    Me.cmbValue.EndUpdate()

                    Me.txtValue.Visible = False
                    Me.cmbValue.Visible = True
                Else
                    Me.txtValue.Visible = True
                    Me.cmbValue.Visible = False
                End If
            End Set
        End Property

        ''' <summary>
        ''' In list mode this is the combo box text, which may differ from every list entry.
        ''' </summary>
        Public Property Value() As String
            Get
                If Me.ListValues Is Nothing Then
                    Return Me.txtValue.Text
                Else
                    Return Me.cmbValue.Text
                End If
            End Get
            Set(ByVal Value As String)
                If Me.ListValues Is Nothing Then
                    Me.txtValue.Text = Value
                    Me.txtValue.Select()
                Else
                    Me.cmbValue.Text = Value
                    Me.cmbValue.Select()
                End If
            End Set
        End Property
        ' ======================================================================================
        '   Methoden
        ' ======================================================================================
        Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
            ' With these defaults, an event without handlers counts as not handled, so the value
            ' is accepted.
            Dim _newValue As String = Nothing
            Dim _result As Boolean = False
            Dim _handled As Boolean = False
            Dim _infoMsg As String = Nothing

            Try
                _newValue = txtValue.Text
                ' The trimmed text is written back into the control, so Value returns the trimmed
                ' text after OK.
                If Me.txtValue.Visible Then
                    Me.txtValue.Text = Me.txtValue.Text.Trim
                    _newValue = Me.txtValue.Text
                Else
                    Me.cmbValue.Text = Me.cmbValue.Text.Trim
                    _newValue = Me.cmbValue.Text
                End If


                ' oldValue is Nothing when the parameterless constructor was used.
                RaiseEvent CheckValue(_newValue, mOldValue, _result, _handled, _infoMsg)

                ' Not handled means no check took place, so the value is accepted as is.
                If Not _handled Then
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                    Me.Close()
                Else
                    If _result Then
                        Me.DialogResult = Windows.Forms.DialogResult.OK
                        Me.Close()
                    Else
                        MessageBox.ShowInfo(_infoMsg)
                        ' Focus returns to whichever input control is in use, so the value can be
                        ' corrected at once.
                        If Me.txtValue.Visible Then
                            Me.txtValue.Select()
                        Else
                            Me.cmbValue.Select()
                        End If

                    End If
                End If

            Catch ex As Exception
                MessageBox.ShowInfo(ex.Message)
            End Try

        End Sub
    End Class
End Namespace
