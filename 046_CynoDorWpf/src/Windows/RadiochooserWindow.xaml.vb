' Modal chooser that shows one radio button per supplied string and reports the checked text
' through SelectedValue. OK closes with DialogResult True and Cancel with False, while Description
' fills the label above the choices.
Imports System.Windows
Imports System.Windows.Controls
Namespace Windows
Public Class RadioChooserWindow

    Private mSelectedValue As String


    ''' <summary>
    ''' Without a list no radio buttons are created, so SelectedValue stays Nothing.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    Public Sub New(ByVal lst As List(Of String))

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        For Each label As String In lst
            Dim radioButton As New RadioButton()
            radioButton.Content = label
            ' All buttons share one group name, so checking one unchecks the others; duplicate
            ' strings give identical SelectedValue results.
            radioButton.GroupName = "RadioButtonGroup1"
            AddHandler radioButton.Checked, AddressOf RadioButton_Checked
            Me.spRadioButtons.Children.Add(radioButton)
        Next

    End Sub

    Public ReadOnly Property SelectedValue As String
        Get
            Return mSelectedValue
        End Get
    End Property

#Region "Properties"
    Public Property Description As String
        Get
            Return Me.lblDescription.Content
        End Get
        Set(value As String)
            Me.lblDescription.Content = value
        End Set
    End Property
#End Region

#Region "Button-Klicks"
    Private Sub btnOk_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnOk.Click
        ' OK does not require a choice; with none checked, SelectedValue is Nothing although
        ' DialogResult is True.
        Me.DialogResult = True
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnCancel.Click
        Me.DialogResult = False
        Me.Close()
    End Sub
    Private Sub RadioButton_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim radioButton As RadioButton

        Try
            radioButton = CType(sender, RadioButton)
            ' Content holds the original string, so the text of the most recently checked button
            ' is what SelectedValue returns.
            mSelectedValue = radioButton.Content
        Catch ex As Exception
            CynoDor.Wpf.Fehler.Message.Show(ex)
        End Try

    End Sub
#End Region

End Class
End Namespace
