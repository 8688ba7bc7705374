' Defines one search field. Besides the shared column data it holds the comparison operator, the
' input control, label and operator visibility, and the autocomplete settings. Setting DataType
' picks a matching operator and, for Boolean and Date, a control. Setting SearchControl to
' CheckBox in turn forces Equals and hides the operator. The constructor calls these setters in a
' fixed order to reach its defaults, and every setter raises PropertyChanged.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports CynoDor.Data
Imports Xceed.Wpf.Toolkit.PropertyGrid.Attributes

Namespace Types.Search
Public Class SearchColumn
    Inherits ColumnBase

#Region "Felder"

    Private _searchOperator As ComparisonType

    Private _searchOperatorVisible As Boolean
    Private _searchOperatorHasBorder As Boolean?
    Private _searchcontrol As SearchContolType
    Private _searchOnClear As Boolean
    ''' <summary>
    ''' Plain value types here, unlike their nullable counterparts in Advanced, so each column
    ''' always carries a concrete autocomplete setting.
    ''' </summary>
    Private _autoCompleteMinSearchTermLength As Integer
    Private _autoCompleteDelay As Integer
    Private _autoCompleteMaxResults As Integer
    Private _autoComplete As Boolean

#End Region

#Region "Eigenschaften"

    Private _labelVisible As Boolean
    ''' <summary>
    ''' Legt den Datentyp fest. Bei Änderungen werden zudem der Suchoperator und bei Boolean der Suchcontroll passend gesetzt
    ''' </summary>
    <XmlIgnore()>
    <Browsable(False)>
    Public Shadows Property DataType As Type
        Get
            ' Type.GetType returns Nothing when the stored name does not resolve to a loaded type.
            Return Type.GetType(DataTypeString)
        End Get
        Set(value As Type)
            ' value must not be Nothing, because StoredTypeName reads its FullName. DataType is
            ' Shadows, not Overrides, so this setter runs only through a SearchColumn reference.
            ' Assignments through ColumnBase, including the one in the base constructor, store the
            ' type without touching operator or control. Deserialization sets only DataTypeString,
            ' so the saved SearchOperator and SearchControl stay as they were.
            DataTypeString = StoredTypeName(value)
            ' Compares full names as strings. Example: Boolean sets CheckBox, whose setter already
            ' forces Equals and hides the operator, and then Equals is set again. String only
            ' switches to Like and leaves the control as it was.
            Select Case value.FullName
                Case GetType(String).FullName
                    SearchOperator = ComparisonType.Like
                Case GetType(Boolean).FullName
                    SearchControl = SearchContolType.CheckBox
                    SearchOperator = ComparisonType.Equals
                Case GetType(Date).FullName
                    SearchControl = SearchContolType.DatePickerCombo
                    SearchOperator = ComparisonType.Equals
                ' Any other type, such as Integer or Decimal, gets Equals and keeps its current
                ' control.
                Case Else
                    SearchOperator = ComparisonType.Equals
            End Select
            RaisePropertyChanged("DataType")
        End Set
    End Property


    ''' <summary>
    ''' Operator, mit dem bei der Suche verglichen wird
    ''' </summary>
    <DisplayName("Suchoperator")>
    Public Property SearchOperator As ComparisonType
        Get
            Return _searchOperator
        End Get
        Set(value As ComparisonType)
            ' Stored as given. DataType and SearchControl may overwrite it, so a different
            ' operator has to be set after them.
            _searchOperator = value
            RaisePropertyChanged("SearchOperator")
        End Set
    End Property

    ''' <summary>
    ''' Soll der Eingabebereich des Suchoperators im Suchfeld angezeigt werden?
    ''' </summary>
    <DisplayName("Suchoperator anzeigen")>
    Public Property SearchOperatorVisible As Boolean
        Get
            Return _searchOperatorVisible
        End Get
        Set(value As Boolean)
            _searchOperatorVisible = value
            RaisePropertyChanged("SearchOperatorVisible")
        End Set
    End Property

    ''' <summary>
    ''' Soll der Eingabebereich des Suchoperators mit einem Rahmen versehen werden?
    ''' </summary>
    <DisplayName("Suchoperator mit Rahmen")>
    Public Property SearchOperatorHasBorder As Boolean?
        Get
            Return _searchOperatorHasBorder
        End Get
        Set(value As Boolean?)
            _searchOperatorHasBorder = value
            RaisePropertyChanged("SearchOperatorHasBorder")
        End Set
    End Property


    ''' <summary>
    ''' Anzuzeigendes Suchcontrol im Suchfeld
    ''' </summary>
    Public Property SearchControl As SearchContolType
        Get
            Return _searchcontrol
        End Get
        Set(value As SearchContolType)
            _searchcontrol = value
            ' Only CheckBox has side effects: it sets the operator to Equals and hides the
            ' operator input, overriding earlier SearchOperator and SearchOperatorVisible values.
            ' Any other control leaves both unchanged.
            Select Case SearchControl
                Case SearchContolType.CheckBox
                    Me.SearchOperator = ComparisonType.Equals
                    Me.SearchOperatorVisible = False
                Case Else
            End Select
            RaisePropertyChanged("SearchControl")
        End Set
    End Property

    ''' <summary>
    ''' Soll die Beschriftung angezeigt werden
    ''' </summary>
    <PropertyOrder(3)>
    <DisplayName("Beschriftung anzeigen")>
    Public Overridable Property LabelVisible As Boolean
        Get
            Return _labelVisible
        End Get
        Set(value As Boolean)
            _labelVisible = value
            RaisePropertyChanged("LabelVisible")
        End Set
    End Property

    ''' <summary>
    ''' Soll nach dem Löschen aller Suchfelder automatisch neu gesucht werden?
    ''' </summary>
    <Description("Automatisch neu Suchen nach löschen eines Suchparameters")>
    Public Property SearchOnClear As Boolean
        Get
            Return _searchOnClear
        End Get
        Set(value As Boolean)
            _searchOnClear = value
            RaisePropertyChanged("SearchOnClear")
        End Set
    End Property

    ''' <summary>
    ''' Minimale Länge des zu Suchenden Parameters
    ''' </summary>
    <DisplayName("Autoverv. min Länge")>
    <Description("Autovervollständigen: Minimale Suchparameterlänge")>
    Public Property AutoCompleteMinSearchTermLength As Integer
        Get
            Return _autoCompleteMinSearchTermLength
        End Get
        Set(value As Integer)
            _autoCompleteMinSearchTermLength = value
            RaisePropertyChanged("AutoCompleteMinSearchTermLength")
        End Set
    End Property

    ''' <summary>
    ''' Zu wartende Zeit in ms nach jedem Keystroke bis der Suchvorschlag aktualisiert wird
    ''' </summary>
    <DisplayName("Autoverv. Verzögerung")>
    <Description("Autovervollständigen: Vorschläge verzögert aktualisieren (ms)")>
    Public Property AutoCompleteDelay As Integer
        Get
            Return _autoCompleteDelay
        End Get
        Set(value As Integer)
            _autoCompleteDelay = value
            RaisePropertyChanged("AutoCompleteDelay")
        End Set
    End Property

    ''' <summary>
    ''' Maximale anzahl von Suchvorschlägen
    ''' </summary>
    <DisplayName("Autoverv. max Ergebnisanzahl")>
    <Description("Autovervollständigen: Maximale Anzahl Ergebnisse")>
    Public Property AutoCompleteMaxResults As Integer
        Get
            Return _autoCompleteMaxResults
        End Get
        Set(value As Integer)
            _autoCompleteMaxResults = value
            RaisePropertyChanged("AutoCompleteMaxResults")
        End Set
    End Property

    ''' <summary>
    ''' Soll autovervollständigen angeboten werden?
    ''' </summary>
    <DisplayName("Autovervollständigen")>
    <Description("Autovervollständigen aktivieren")>
    Public Property AutoComplete As Boolean
        Get
            Return _autoComplete
        End Get
        Set(value As Boolean)
            _autoComplete = value
            RaisePropertyChanged("AutoComplete")
        End Set
    End Property

#End Region

#Region "New"

    ''' <summary>
    ''' Definiert eine Suchspalte
    ''' </summary>
    Public Sub New()
        ' Runs after ColumnBase's constructor; this call goes through the shadowing setter, so it
        ' also sets the operator to Like.
        DataType = GetType(String)
        LabelVisible = True
        ' Set before SearchControl, which would switch it back to False if the control were a
        ' CheckBox.
        SearchOperatorVisible = True
        ' Example: new SearchColumn() ends with type String, operator Like, operator and label
        ' visible, and a ComboBox control. It searches again on clear, and autocompletes from 1
        ' character after a 300 ms delay with at most 50 suggestions.
        SearchControl = SearchContolType.ComboBox
        SearchOnClear = True
        AutoCompleteMinSearchTermLength = 1
        AutoCompleteDelay = 300
        AutoCompleteMaxResults = 50
        AutoComplete = True
    End Sub

    ''' <summary>
    ''' Definiert eine Suchspalte
    ''' </summary>
    ''' <param name="colName">Name der Suchspalte</param>
    Public Sub New(colName As String)
        Me.New
        Me.Name = colName
    End Sub

    Public Sub New(colName As String, tab As TableBase)
        ' Chains New(colName, tab) to New(colName) to New(), so all defaults and the name are set
        ' before Table is assigned.
        Me.New(colName)
        Me.Table = tab
    End Sub

#End Region

End Class
End Namespace
