' Holds link records in a DataTable named gmLink, and a typed row class for it, in which each row
' joins a Tab1/Link1 pair to a Tab2/Link2 pair along with connection, type, ordering and scope
' columns. Rows are split by GroupId. ClearGlobalLinks removes those whose GroupId is null, empty
' or blank, and ClearGcfLinks removes the rest, so calling both clears every current row. Max
' reads the largest value of a column through DataTable.Compute. As in the sibling tables, the
' overridden row factory is what makes the typed NewRow cast valid.
Imports CynoDor.Extensions

Namespace Config.Tables

    ''' <summary>
    ''' Tabelle, welche die Verbindungen von Tab+Link1 zu Tab+Link2 beschreibt (für globale und
    ''' lokale Verbindungen)... Die constraint hier dürfte sein, dass sich die Verbindungen für
    ''' jeede Anwendung unterscheiden (Die Identifikationedes "Verweises" ist der Link1 oder Link2,
    ''' aus verschiedenen Karteien...).
    ''' </summary>
    Public Class GmLink
        Inherits DataTable

        ''' <summary>
        ''' Name becomes the DataTable's TableName. The Col constants name the columns the
        ''' constructor adds and the cells the row properties index.
        ''' </summary>
        Public Const Name$ = "gmLink"
        Public Const ColId$ = "Id"
        Public Const ColTab1$ = "Tab1"
        Public Const ColLink1$ = "Link1"
        Public Const ColTab2$ = "Tab2"
        Public Const ColLink2$ = "Link2"
        Public Const ColVerbindung$ = "Verbindung"
        Public Const ColInterlink$ = "Interlink"

        ''' <summary>
        ''' Linktyp
        ''' </summary>
        Private Const ColLinktyp$ = "LinkTyp"

        Public Const ColKeineloeschWeitergabe$ = "KeineLoeschWeitergabe"
        Public Const ColSortsequence$ = "Sortsequence"

        ''' <summary>
        ''' Gruppen-Id
        ''' </summary>
        Private Const ColGroupId$ = "GroupId"

        ''' <summary>
        ''' Anwendungsname
        ''' </summary>
        Private Const ColApplicationName$ = "ApplicationName"

        ''' <summary>
        ''' Initializes a new instance of the <see cref="GmLink"/> class.
        ''' </summary>
        Public Sub New()
            TableName = Name

            ' Id is a plain Integer column with no auto-increment or key constraint, so its value
            ' comes from whoever fills the row. Max(ColId) reports the highest value present.
            Columns.Add(New DataColumn(ColId, GetType(Integer)))
            Columns.Add(New DataColumn(ColTab1, GetType(String)) With {.MaxLength = 50})
            Columns.Add(New DataColumn(ColLink1, GetType(String)) With {.MaxLength = 50})
            Columns.Add(New DataColumn(ColTab2, GetType(String)) With {.MaxLength = 50})
            Columns.Add(New DataColumn(ColLink2, GetType(String)) With {.MaxLength = 50})
            Columns.Add(New DataColumn(ColVerbindung, GetType(String)) With {.MaxLength = 50})
            Columns.Add(New DataColumn(ColInterlink, GetType(String)) With {.MaxLength = 50})
            ' ColLinktyp, ColGroupId and ColApplicationName are Private, so only this class and
            ' its nested row type can name these columns by constant.
            Columns.Add(New DataColumn(ColLinktyp, GetType(String)) With {.MaxLength = 50})
            Columns.Add(New DataColumn(ColKeineloeschWeitergabe, GetType(Boolean)))
            Columns.Add(New DataColumn(ColSortsequence, GetType(Integer)))
            Columns.Add(New DataColumn(ColGroupId, GetType(String)) With {.MaxLength = 40})
            ' ApplicationName allows 254 characters here, against 50 in gmGroupTable and
            ' gmStaticLabel.
            Columns.Add(New DataColumn(ColApplicationName, GetType(String)) With {.MaxLength = 254})
        End Sub

        ''' <summary>
        ''' Remove all links from table which have no associated Gcf file
        ''' </summary>
        Public Sub ClearGlobalLinks()
            ' The filter treats a null, empty or whitespace-only GroupId the same way: ISNULL
            ' turns null into an empty string, TRIM strips surrounding spaces, and LEN of the
            ' result is 0. For example, GroupId "  " gives LEN(TRIM("  ")) = 0 and the row is
            ' deleted, while "G1" gives 2 and the row is kept.
            Dim rows() As DataRow = Me.Select(String.Format("LEN(TRIM(ISNULL({0}, ''))) = 0", ColGroupId))

            ' Select returns an array separate from the Rows collection, so deleting rows inside
            ' this loop does not disturb the iteration.
            For Each row As DataRow In rows
                ' Delete removes a row that was only Added outright. Any other row is marked
                ' Deleted and stays until AcceptChanges, and Select skips it on later calls.
                row.Delete()
            Next
        End Sub

        ''' <summary>
        ''' Remove all links from table which have an associated Gcf file
        ''' </summary>
        Public Sub ClearGcfLinks()
            ' This is the exact complement of ClearGlobalLinks. LEN(...) > 0 matches every row
            ' that the = 0 filter does not, so no current row escapes both methods.
            Dim rows() As DataRow = Me.Select(String.Format("LEN(TRIM(ISNULL({0}, ''))) > 0", ColGroupId))

            For Each row As DataRow In rows
                row.Delete()
            Next
        End Sub

        ''' <summary>
        ''' Größter Wert...
        ''' </summary>
        Public Function Max(columnName$) As Integer
            ' Compute evaluates the aggregate over all current rows, and the empty filter means no
            ' restriction. For example, Id values 3, 7 and 5 give 7. columnName is spliced into
            ' the expression unchanged, so it must be a column name the expression parser accepts.
            ' The Object result is turned into an Integer by ObjectExtensions.ConvertToInt.
            Return ObjectExtensions.ConvertToInt(Compute($"MAX({columnName})", String.Empty))
        End Function


        ''' <summary>
        ''' Typed counterpart of DataTable.NewRow. The cast is valid because NewRowFromBuilder
        ''' produces a GmLinkRow for every row.
        ''' </summary>
        Public Overloads Function NewRow() As GmLinkRow
            Return CType(MyBase.NewRow(), GmLinkRow)
        End Function

        ''' <summary>
        ''' Lets DataTable build arrays of GmLinkRow, so the arrays from Select in the Clear methods
        ''' hold typed rows.
        ''' </summary>
        Protected Overrides Function GetRowType() As Type
            Return GetType(GmLinkRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(builder As DataRowBuilder) As DataRow
            Return New GmLinkRow(builder)
        End Function

        ''' <summary>
        ''' Datenzeile
        ''' </summary>
        Public Class GmLinkRow
            Inherits DataRow

            Friend Sub New(builder As DataRowBuilder)
                MyBase.New(builder)
            End Sub


            ''' <summary>
            ''' Primary-Key
            ''' </summary>
            Public Property Id() As Integer
                Get
                    ' Converts the raw cell implicitly to Integer. There is no ConvertToInt here,
                    ' unlike in Max.
                    Return Me(ColId)
                End Get
                Set(value As System.Int32)
                    Me(ColId) = value
                End Set
            End Property


            ''' <summary>
            ''' Tabelle
            ''' </summary>
            Public Property Tab1() As String
                Get
                    Return Me(ColTab1)
                End Get
                Set(value As System.String)
                    Me(ColTab1) = value
                End Set
            End Property


            ''' <summary>
            ''' Link
            ''' </summary>
            Public Property Link1() As String
                Get
                    Return Me(ColLink1)
                End Get
                Set(value As System.String)
                    Me(ColLink1) = value
                End Set
            End Property


            ''' <summary>
            ''' Zieltabelle
            ''' </summary>
            Public Property Tab2() As String
                Get
                    Return Me(ColTab2)
                End Get
                Set(value As System.String)
                    Me(ColTab2) = value
                End Set
            End Property


            ''' <summary>
            ''' Ziellink
            ''' </summary>
            Public Property Link2() As String
                Get
                    Return Me(ColLink2)
                End Get
                Set(value As System.String)
                    Me(ColLink2) = value
                End Set
            End Property


            ''' <summary>
            ''' Verbindung
            ''' </summary>
            Public Property Verbindung() As String
                Get
                    Return Me(ColVerbindung)
                End Get
                Set(value As System.String)
                    Me(ColVerbindung) = value
                End Set
            End Property


            ''' <summary>
            ''' Interlink
            ''' </summary>
            Public Property Interlink() As String
                Get
                    Return Me(ColInterlink)
                End Get
                Set(value As System.String)
                    Me(ColInterlink) = value
                End Set
            End Property


            ''' <summary>
            ''' Verbindungstyp
            ''' </summary>
            Public Property Linktyp() As String
                Get
                    ' Backed by the private ColLinktyp column, which this nested row class can
                    ' reach.
                    Return Me(ColLinktyp)
                End Get
                Set(value As System.String)
                    Me(ColLinktyp) = value
                End Set
            End Property


            ''' <summary>
            ''' Link nicht löschen
            ''' </summary>
            Public Property Keineloeschweitergabe() As Boolean
                Get
                    Return Me(ColKeineloeschWeitergabe)
                End Get
                Set(value As System.Boolean)
                    Me(ColKeineloeschWeitergabe) = value
                End Set
            End Property


            ''' <summary>
            ''' Sortierfolge
            ''' </summary>
            Public Property SortSequence() As Integer
                Get
                    Return Me(ColSortsequence)
                End Get
                Set(value As System.Int32)
                    Me(ColSortsequence) = value
                End Set
            End Property


            ''' <summary>
            ''' Gruppen-Id
            ''' </summary>
            Public Property GroupId() As String
                Get
                    ' Unlike the other string getters in this row, GroupId goes through
                    ' ObjectExtensions.ConvertToString. GroupId is also the column both Clear
                    ' methods filter on.
                    Return ObjectExtensions.ConvertToString(Me(ColGroupId))
                End Get
                Set(value As System.String)
                    Me(ColGroupId) = value
                End Set
            End Property


            ''' <summary>
            ''' Anwendungsname
            ''' </summary>
            Public Property ApplicationName() As String
                Get
                    Return Me(ColApplicationName)
                End Get
                Set(value As System.String)
                    Me(ColApplicationName) = value
                End Set
            End Property

        End Class

    End Class

End Namespace
