' Builds a throwaway GCF configuration file in the temp folder and fills it with a small fixed
' sample: one value list, two links, one meta relation, two dialogs and nine controls. GcfPath
' lazily reserves a unique .gcf path. Gcf lazily creates the file at that path, reopens it through
' AccDatabase and fills one table at a time, then loads a fresh Gcf from the finished file. Both
' results are cached in fields, so the file is built at most once per instance. The Add*Row
' helpers only stage rows in a DataTable, and nothing reaches the file until UpdateDataTable is
' called for that table.
Imports CynoDor.Data.Access
Imports CynoDor.Shared
Imports System.IO

Namespace Global.CynoDor.Developer
    Public Class DummyGcf
        ''' <summary>
        ''' Name shared by the main dialog's table, the Tab1 side of both links and the
        ''' MetaRelationen row, so changing it keeps those sample rows consistent with one another.
        ''' </summary>
        Public Const DefaultName As String = "StartNET1"

        ''' <summary>
        ''' Stays Nothing until GcfPath is first read, and afterwards holds the same path for the
        ''' life of the instance.
        ''' </summary>
        Private _gcfPath As String
        ''' <summary>
        ''' Nothing means the sample file has not been built yet, and the Gcf getter tests it for
        ''' that.
        ''' </summary>
        Private _dummyGcf As Gcf

        Public ReadOnly Property GcfPath() As String
            Get
                ' The first read creates the file on disk through GetTempGcfFile, and later reads
                ' return the cached path without touching the file system.
                If _gcfPath Is Nothing Then
                    _gcfPath = GetTempGcfFile()
                End If

                Return _gcfPath
            End Get
        End Property

        Public ReadOnly Property Gcf() As Gcf
            Get
                'Copy Empty GCF File
                If _dummyGcf Is Nothing Then
                    ' The Gcf is saved to its own path before AccDatabase opens that path, so the
                    ' tables exist when rows are added below.
                    _dummyGcf = New Gcf(GcfPath)

                    _dummyGcf.SaveAS(GcfPath)

                    ' The instance made before the rows were written is dropped, and the Gcf
                    ' returned is the one created after every table is updated.
                    _dummyGcf = Nothing

                    Dim accdb As New CynoDor.Data.Access.AccDatabase(New CynoDor.Data.Access.AccSettings(GcfPath))

                    'Add DataRows to ListValue-Table
                    Dim tbl As DataTable = accdb.GetDataTable("ListValue")

                    ' Builds list 1 with Sort 1 to 9 and values "1" to "9". The DropList control
                    ' below refers to it through "ListID=1".
                    For i As Integer = 1 To 9
                        AddListValueRow(1, i, i.ToString, tbl)
                    Next

                    ' Writes the staged ListValue rows to the file before tbl is reused for the
                    ' next table.
                    accdb.UpdateDataTable(tbl)

                    'Add DataRows to Link-Table
                    tbl = accdb.GetDataTable("Link")

                    ' Link IDs 1 and 2 are the targets of the DialogBox control's "LinkID=1" and
                    ' the DocumentBox control's "LinkID=2".
                    AddLinkRow(1, DummyGcf.DefaultName, "ID", "StartNET2", "ID", tbl)
                    AddLinkRow(2, DummyGcf.DefaultName, "ID", "StartNET3", "ID", tbl)

                    accdb.UpdateDataTable(tbl)

                    'Add DataRows to MetaRelationen-Table
                    tbl = accdb.GetDataTable("MetaRelationen")

                    ' The key text "PrimaryKey" matches the name of
                    ' GcfMetaRelationenInfo.Keys.PrimaryKey, and it marks column ID for table
                    ' StartNET1.
                    AddMetaRelationenRow(DummyGcf.DefaultName, "PrimaryKey", "ID", tbl)

                    accdb.UpdateDataTable(tbl)

                    'Add DataRows to Dialog-Table
                    tbl = accdb.GetDataTable("Dialog")

                    ' Only dialog 1 has HauptDialog set, and every control below belongs to it.
                    AddDialogRow(1, DefaultName, True, tbl)
                    AddDialogRow(2, "StartNET2", False, tbl)

                    accdb.UpdateDataTable(tbl)

                    'Add Datarows To Control-Table
                    tbl = accdb.GetDataTable("Control")

                    ' Arguments are id, dialog, parent, Breite1, Oben1, DB column, Hoehe, Breite,
                    ' Typ, Funktion and Format. Controls 1 and 3 have parent 0. Pages 4 to 7 hang
                    ' under TabBox 3, while controls 2, 8 and 10 sit on pages 4, 5 and 7. ID 9 is
                    ' not used.
                    AddControlRow(1, 1, 0, 5, False, "ID", 1, 5, "EditBox", "", "{9.2} m²", tbl)
                    AddControlRow(2, 1, 4, 5, True, "", 3, 5, "DialogBox", "LinkID=1", "", tbl)
                    AddControlRow(3, 1, 0, 0, False, "", 8, 10, "TabBox", "", "", tbl)
                    AddControlRow(4, 1, 3, 0, False, "", 2, 10, "TabBoxPage", "", "", tbl)
                    AddControlRow(5, 1, 3, 0, False, "", 2, 10, "TabBoxPage", "", "", tbl)
                    AddControlRow(6, 1, 3, 0, False, "", 2, 10, "TabBoxPage", "", "", tbl)
                    AddControlRow(7, 1, 3, 0, False, "", 2, 10, "TabBoxPage", "", "", tbl)
                    AddControlRow(8, 1, 5, 5, False, "", 3, 5, "DocumentBox", "LinkID=2", "", tbl)
                    AddControlRow(10, 1, 7, 5, False, "Wert", 3, 5, "DropList", "ListID=1;Width=100;", "", tbl)

                    accdb.UpdateDataTable(tbl)

                    ' Reopens the finished file, so the cached Gcf sees every row written above.
                    _dummyGcf = New Gcf(GcfPath)
                End If

                Return _dummyGcf
            End Get
        End Property

        ''' <summary>
        ''' Returns the path of an existing empty file with a .gcf extension. For example, a temp
        ''' file tmpA1B2.tmp becomes tmpA1B2.gcf in the same folder. A stale .gcf of that name is
        ''' deleted first, and a failed delete is ignored here. If the name is still taken, the loop
        ''' keeps asking for new temp names until a free one is found.
        ''' </summary>
        Private Function GetTempGcfFile() As String
            Dim tempFile As String = IO.Path.GetTempFileName()
            Dim gcfFileNameOld As String = IO.Path.Combine(IO.Path.GetDirectoryName(tempFile), IO.Path.GetFileNameWithoutExtension(tempFile) + ".gcf")

            If (IO.File.Exists(gcfFileNameOld)) Then
                Try
                    IO.File.Delete(gcfFileNameOld)
                Catch
                End Try
            End If

            Dim gcfFileName As String = gcfFileNameOld

            While (IO.File.Exists(gcfFileName)) 'Hier wird eine neue Datei generiert, falls die Alte noch besteht (z.B. wenn diese aufgrund fehlender Berechtigung nicht gelöscht werden konnte)
                tempFile = IO.Path.GetTempFileName
                gcfFileName = IO.Path.Combine(IO.Path.GetDirectoryName(tempFile), IO.Path.GetFileNameWithoutExtension(tempFile) + ".gcf")
            End While

            ' Renames the empty temp file, so the returned path already exists on disk.
            IO.File.Move(tempFile, gcfFileName)

            Return gcfFileName
        End Function

        ''' <summary>
        ''' Each Add*Row helper stages one row through NewRow and Rows.Add. Every column name must
        ''' exist in the table's schema, or the DataRow indexer throws.
        ''' </summary>
        Private Sub AddListValueRow(ByVal id As Integer, ByVal sort As Integer, ByVal value As String, ByRef listValueDataTable As DataTable)
            Dim dt As DataRow = listValueDataTable.NewRow

            dt("ListID") = id
            dt("Sort") = sort
            dt("Value") = value

            listValueDataTable.Rows.Add(dt)
        End Sub

        Private Sub AddLinkRow(ByVal id As Integer, ByVal tab1 As String, ByVal link1 As String, ByVal tab2 As String, ByVal link2 As String, ByRef linkDataTable As DataTable)
            Dim dt As DataRow = linkDataTable.NewRow

            dt("ID") = id
            dt("Tab1") = tab1
            dt("Link1") = link1
            dt("Tab2") = tab2
            dt("Link2") = link2
            ' Every sample link gets the same join type.
            dt("Verbindung") = "JOIN"

            linkDataTable.Rows.Add(dt)
        End Sub

        Private Sub AddMetaRelationenRow(ByVal table As String, ByVal key As String, ByVal value As String, ByRef dt As DataTable)
            Dim dRow As DataRow = dt.NewRow

            dRow("Table") = table
            dRow("Key") = key
            dRow("Value") = value

            dt.Rows.Add(dRow)
        End Sub

        Private Sub AddDialogRow(ByVal id As Integer, ByVal tblName As String, ByVal mainDialog As Boolean, ByRef dialogDataTable As DataTable)
            Dim dt As DataRow = dialogDataTable.NewRow

            dt("ID") = id
            dt("Tabelle") = tblName
            ' Both sample dialogs share these fixed spacing and heading values, and only ID, table
            ' and main flag differ.
            dt("ZeilenAbstand") = 20
            dt("SpaltenAbstand") = 2
            dt("Ueberschrift") = "ID"
            dt("HauptDialog") = mainDialog

            dialogDataTable.Rows.Add(dt)
        End Sub

        Private Sub AddControlRow(ByVal id As Integer, ByVal dialogId As Integer, ByVal parentControlId As Integer, ByVal breite1 As Integer, ByVal oben1 As Boolean, ByVal dbSpalte As String, ByVal hoehe As Integer, ByVal breite As Integer, ByVal typ As String, ByVal funktion As String, ByVal format As String, ByRef controlDataTable As DataTable)
            Dim dt As DataRow = controlDataTable.NewRow

            dt("ID") = id
            dt("DialogID") = dialogId
            dt("ParentControlID") = parentControlId
            ' Every control is placed at row 1 and column 1, and its caption is built from its ID.
            ' For example, ID 10 gives "Control 10".
            dt("Zeile") = 1
            dt("Spalte") = 1
            dt("Text1") = "Control " & id
            dt("Breite1") = breite1
            dt("Oben1") = oben1
            dt("DBSpalte") = dbSpalte
            dt("Hoehe") = hoehe
            dt("Breite") = breite
            dt("Typ") = typ
            dt("Funktion") = funktion
            dt("Format") = format

            controlDataTable.Rows.Add(dt)
        End Sub
    End Class
End Namespace
