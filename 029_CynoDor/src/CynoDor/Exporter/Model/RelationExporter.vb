' Builds a DataSet from relations whose names are tables, using GIS provider metadata to decide
' how each table is read. ODBC-linked tables are filled directly from their stored query and
' connection string. An ODBC table whose connection cannot be opened falls back to the GIS
' provider, like all other tables. A refused login prompts for a password.
Imports System.Data.Odbc
Imports CynoDor.Shared.Gis.Collection
Imports CynoDor.Shared.Tools
Imports CynoDor.Shared.Tools.Xlsx
Imports CynoDor.Exporter.View

Namespace CynoDor.Exporter.Model
    Public MustInherit Class RelationExporter

        ''' <summary>
        ''' Maps each connection string read from metadata to the password-completed string that
        ''' opened it, for the life of this exporter.
        ''' </summary>
        Private _connectionStrings As Dictionary(Of String, String)

        Private ReadOnly Property ConnectionStringsCompleted As Dictionary(Of String, String)
            Get
                If _connectionStrings Is Nothing Then
                    _connectionStrings = New Dictionary(Of String, String)
                End If
                Return _connectionStrings
            End Get
        End Property

        Public Function GetDataSetToExport(relationsToExport As IEnumerable(Of Relation)) As DataSet
            Dim myGisTables As New List(Of String)
            Dim myODBCTables As New List(Of String)

            For Each myRelation In relationsToExport
                ' The comparison ignores case, so "odbc" and "ODBC" both take the direct ODBC
                ' path.
                If GisProvider.GetMetaData(myRelation.Name, "\DATALINK\ToolKit").ToUpper = "ODBC" Then
                    myODBCTables.Add(myRelation.Name)
                Else
                    myGisTables.Add(myRelation.Name)
                End If
            Next
            Dim ds = New DataSet
            For Each myODBCTable In myODBCTables
                Dim odbcConn = GetConnection(myODBCTable)
                If (odbcConn IsNot Nothing) Then
                    Dim OdbcData = New OdbcDataAdapter(GetSelectionString(myODBCTable), odbcConn)
                    Try
                        ' The named table is created before Fill, so the rows land in a DataSet
                        ' table named after the relation.
                        ds.Tables.Add(myODBCTable)
                        OdbcData.Fill(ds, myODBCTable)
                    Finally
                        OdbcData.Dispose()
                        odbcConn.Close()
                    End Try
                Else
                    ' Without a connection the table is not dropped; it is read later with the GIS
                    ' tables.
                    myGisTables.Add(myODBCTable)
                End If
            Next

            For Each myDataTable In GisProvider.GetDataTables(myGisTables)
                ds.Tables.Add(myDataTable)
            Next

            Return ds
        End Function

        Private Function GetConnection(tableName As String) As Odbc.OdbcConnection
            Dim connectionStringRead = GisProvider.GetMetaData(tableName, "\DATALINK\ConnectionString")
            Dim ConnectionString As String
            ' Reuses a string already completed with a password, so the login form is not shown
            ' again for the same raw string.
            If ConnectionStringsCompleted.ContainsKey(connectionStringRead) Then
                ConnectionString = ConnectionStringsCompleted(connectionStringRead)
            Else
                ConnectionString = connectionStringRead
            End If
            Dim odbcConn = New OdbcConnection(ConnectionString)
            ' The single-element array runs the body exactly once; the connection rebuilt with the
            ' password is opened in the catch branch.
            For Each rr In {True}

                Try
                    odbcConn.Open()
                    Exit For
                Catch ex As OdbcException
                    ' Only a refused login (SQL state 28000) leads to the password prompt; any other
                    ' failure returns Nothing.
                    If (ex.Errors.Cast(Of OdbcError)().Any(Function(e) e.SQLState = "28000")) Then
                        ConnectionString = CompleteConnectionString(connectionStringRead)
                        If String.IsNullOrEmpty(ConnectionString) Then Return Nothing
                        odbcConn = New OdbcConnection(ConnectionString)
                        Try
                            odbcConn.Open()
                        Catch
                            odbcConn.Dispose()
                            Return Nothing
                        End Try
                    Else
                        Return Nothing
                    End If
                Catch ex As Exception
                    Return Nothing
                End Try
            Next

            ' Only a string that changed, i.e. one with a password appended, is stored; an
            ' existing entry is left as it is.
            If connectionStringRead <> ConnectionString Then
                If Not ConnectionStringsCompleted.ContainsKey(connectionStringRead) Then
                    ConnectionStringsCompleted.Add(connectionStringRead, ConnectionString)
                End If
            End If

            Return odbcConn
        End Function

        Private Function GetSelectionString(tableName As String) As String
            ' Removes the ,"OBJECT" column from the stored query; for example, SELECT
            ' "ID","OBJECT" FROM T becomes SELECT "ID" FROM T.
            Return GisProvider.GetMetaData(tableName, "\DATALINK\Query").Replace(",""OBJECT""", String.Empty)
        End Function

        Private Function CompleteConnectionString(connectionStringRead As String) As String
            ' Prefills the form with the database and user from the raw string; cancelling returns
            ' an empty string, which makes GetConnection return Nothing.
            Dim form = New LoginForm With {
                .DbName = GetConnectionStringEntry(connectionStringRead, "DATABASE"),
                .Username = GetConnectionStringEntry(connectionStringRead, "UID")
                }
            If (form.ShowDialog() = DialogResult.OK) Then
                ' For example, "DSN=Gis;UID=user1" with password "pw" becomes "DSN=Gis;UID=user1;
                ' pwd=pw".
                Return $"{connectionStringRead}; pwd={form.Password}"
            Else
                Return String.Empty
            End If
        End Function

        Private Function GetConnectionStringEntry(connectionString As String, key As String) As String
            Try
                If connectionString.Contains(key) Then
                    ' Takes the first segment that starts with the key, ignoring case, and returns
                    ' the part after its first equals sign. For example, "DSN=Gis;UID=user1" with
                    ' key "UID" gives "user1". Any exception gives an empty string.
                    Return connectionString.Split(";"c).Where(Function(x) x.StartsWith(key, StringComparison.CurrentCultureIgnoreCase)).First().ToString().Split("="c)(1)
                Else
                    Return ""
                End If
            Catch
                Return ""
            End Try
        End Function

    End Class
End Namespace
