' Serves as a base for classes that query one SQL Server database described by an
' EntityConnectionInfo, which either constructor sets once. Each query opens its own SqlConnection
' from that info's ConnectionString and closes it through Using. The table-name list is read from
' ADO.NET schema metadata on first use and then cached.
Imports System.Data
Imports System.Data.SqlClient

Public MustInherit Class DataBase
  Private _entityConnectionInfo As EntityConnectionInfo
  Private _tableList As List(Of String)

  Public Sub New(dataSource As String, initialCatalog As String)
    Me.EntityConnectionInfo = New EntityConnectionInfo(dataSource, initialCatalog)
  End Sub

  Public Sub New(connectionInfo As EntityConnectionInfo)
    Me.EntityConnectionInfo = connectionInfo
  End Sub

  Protected Property EntityConnectionInfo As EntityConnectionInfo
    Get
      Return _entityConnectionInfo
    End Get
    Private Set(value As EntityConnectionInfo)
      _entityConnectionInfo = value
    End Set
  End Property

  ''' <summary>
  ''' Filled on the first read only, so tables created or dropped afterwards are not reflected for
  ''' the rest of this object's life.
  ''' </summary>
  Protected ReadOnly Property TableList As List(Of String)
    Get
      If _tableList Is Nothing Then
        _tableList = GetTableList()
      End If
      Return _tableList
    End Get
  End Property

  Protected Function ExecuteScalar(cmdText As String) As Object
    ' Verbindung öffnen, Befehl ausführen und Verbindung schließen.
    Using connection As New SqlConnection(EntityConnectionInfo.ConnectionString)
      connection.Open()
      Using cmd As New SqlCommand(cmdText, connection)
        ' Returns the first column of the first row, or Nothing when the query yields no rows.
        ' Using disposes the command and the connection even though Return leaves from inside.
        Return cmd.ExecuteScalar()
      End Using
    End Using
  End Function

  Private Function GetTableList() As List(Of String)
    Dim result As New List(Of String)
    Dim tableList = GetSchemaTable("Tables")
    tableList.DefaultView.Sort = "TABLE_NAME"
    For Each row As DataRowView In tableList.DefaultView
      ' Only TABLE_NAME is kept, so equal names in different schemas appear twice.
      result.Add(row.Item("TABLE_NAME").ToString())
    Next
    Return result
  End Function

  Private Function GetSchemaTable(collectionName As String) As DataTable
    ' Verbindung zur bereitgestellten Datenquelle erstellen und öffnen.
    Using connection As New SqlConnection(EntityConnectionInfo.ConnectionString)
      connection.Open()
      ' Standardschemainformationen mithilfe von GetSchema erhalten, 
      ' angeben des Auflistungsnamens.
      Return connection.GetSchema(collectionName)
    End Using
  End Function

End Class
