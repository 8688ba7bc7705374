' Extends the shared SQL connection info with an Entity Framework connection string for the
' project-management model. It also supplies shared helpers that build plain SQL Server connection
' strings with SqlConnectionStringBuilder. The public overloads fill in defaults, first integrated
' security and then a 15-second timeout, and both funnel into the private overload.
Imports CynoDor.Data

Public Class EntityConnectionInfo

  Inherits SqlServer.SqlConnectionInfo

  Public Sub New(dataSrc As String, initCatalog As String)
    MyBase.New(dataSrc, initCatalog)

  End Sub

  Public Sub New(dataSrc As String, initCatalog As String, usrID As String, pwd As String)
    MyBase.New(dataSrc, initCatalog, usrID, pwd)

  End Sub

  Public ReadOnly Property EntityConnectionString As String
    Get
      ' Metadata paths of the embedded conceptual, storage and mapping resources, handed to the
      ' base class's GetEntityConnectionString.
      Const MD = "res://*/ProjectManagementDataStore.csdl|" & _
                 "res://*/ProjectManagementDataStore.ssdl|" & _
                 "res://*/ProjectManagementDataStore.msl"
      Return GetEntityConnectionString(MD)
    End Get
  End Property

  Public Overloads Shared Function GetConnectionString(dataSource As String, initialCatalog As String) As String
    Return GetConnectionString(dataSource, initialCatalog, True, Nothing, Nothing)
  End Function

  Public Overloads Shared Function GetConnectionString(dataSource As String,
                                     initialCatalog As String,
                                     integratedSecurity As Boolean,
                                     userID As String, password As String) As String
    Return GetConnectionString(dataSource, initialCatalog,
                               integratedSecurity, userID, password, 15)
  End Function

  Private Overloads Shared Function GetConnectionString(dataSource As String,
                                              initialCatalog As String,
                                              integratedSecurity As Boolean,
                                              userID As String, password As String,
                                              connectTimeout As Integer) As String
    ' No data source yields an empty string rather than a partial connection string.
    If String.IsNullOrEmpty(dataSource) Then
      Return ""
    End If
    ' --------------------------------------------------------- Sql-Conn-String:
    Dim connStr = New System.Data.SqlClient.SqlConnectionStringBuilder()

    connStr.DataSource = dataSource
    If Not String.IsNullOrEmpty(initialCatalog) Then
      connStr.InitialCatalog = initialCatalog
    End If

    ' SQL login is used only when integrated security is off and a user ID is given; e.g.
    ' integratedSecurity False with an empty userID still produces Integrated Security=True.
    If Not integratedSecurity AndAlso Not String.IsNullOrEmpty(userID) Then
      connStr.IntegratedSecurity = False
      connStr.UserID = userID
      If Not String.IsNullOrEmpty(password) Then
        connStr.Password = password
      End If
    Else
      connStr.IntegratedSecurity = True
    End If

    ' Zero or negative leaves the builder's default timeout.
    If connectTimeout > 0 Then
      connStr.ConnectTimeout = connectTimeout
    End If

    ' MARS lets one connection keep several open readers at once.
    connStr.MultipleActiveResultSets = True

    Return connStr.ToString
  End Function


End Class
