Imports System.Reflection
Imports CynoDor.Contracts.Data
Imports CynoDor.Data
Imports CynoDor.Data.Access

''' <summary>
''' 008 CynoDor.Data.Access: no Jet/ACE here, so the settings, the SQL it builds and the error
''' path of a connection that cannot open are tested without a file.
''' </summary>
Public Class Part008_DataAccessTests

  <Theory>
  <InlineData(True, "Microsoft.Jet.OLEDB.4.0")>
  <InlineData(False, "Microsoft.ACE.OLEDB.12.0")>
  Public Sub UseJet_SelectsProviderByValue(useJet As Boolean, engine As String)
    Dim s As New AccSettings("/tmp/x.mdb", "pw")
    s.UseJet = useJet
    Assert.Equal(engine, s.Engine)
    s.UseAce = useJet
    Assert.Equal(Not useJet, s.UseJet)
  End Sub

  ''' <summary>Column DDL of CreateTable/AddColumn/AlterColumn (private GetColumnCommand).</summary>
  <Theory>
  <InlineData("System.String", 50, 0, Nothing, "[C]TEXT(50) WITH COMPRESSION")>
  <InlineData("System.String", 300, 0, Nothing, "[C]MEMO")>
  <InlineData("System.Decimal", 10, 2, Nothing, "[C]decimal (10, 2) DEFAULT 0")>
  <InlineData("System.Double", 0, 0, "5", "[C]DOUBLE DEFAULT 5")>
  <InlineData("System.DateTime", 0, 0, Nothing, "[C]datetime")>
  Public Sub ColumnCommand_MapsTypes(typeName As String, size As Integer, decimals As Integer, defaultValue As String, expected As String)
    Dim ci As New DataTools.ColumnInfo With {.ColumnName = "C", .DataTypeFullName = typeName, .ColumnSize = size, .ColumnDecimalPlaces = decimals, .DefaultValue = defaultValue}
    Assert.Equal(expected, ColumnCommand(ci))
  End Sub

  <Fact>
  Public Sub ColumnCommand_UnknownTypeIsRefused()
    Dim ci As New DataTools.ColumnInfo With {.ColumnName = "G", .DataTypeFullName = "System.Guid"}
    Dim ex = Assert.Throws(Of TargetInvocationException)(Function() ColumnCommand(ci))
    Assert.IsType(Of NotSupportedException)(ex.InnerException)
  End Sub

  Private Shared Function ColumnCommand(ci As IColumnInfo) As String
    Dim m = GetType(AccDatabase).GetMethod("GetColumnCommand", BindingFlags.NonPublic Or BindingFlags.Instance)
    Return CStr(m.Invoke(New AccDatabase(New AccSettings("x.mdb")), {ci}))
  End Function

  <Fact>
  Public Sub SqlLiterals_DateAndQuotes()
    Dim db As New AccDatabase(New AccSettings("x.mdb"))
    Assert.Equal("#3/5/2024#", db.HandleDate("2024-03-05 14:00"))
    Assert.Equal("0", db.HandleDate("kein Datum"))
    Assert.Equal("'it''s'", db.Hq("it's"))
  End Sub

  <Fact>
  Public Sub GetDataTable_NoConnection_ThrowsWithQuery()
    Dim db As New AccDatabase(New AccSettings(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".mdb")))
    Dim ex = Assert.ThrowsAny(Of Exception)(Function() db.GetDataTable("Strassen", "SELECT [Name] FROM [Strassen]"))
    Assert.Contains("SELECT [Name] FROM [Strassen]", ex.Message)
    Assert.NotNull(ex.InnerException)
    Assert.ThrowsAny(Of Exception)(Sub() db.BeginTransaction())
    Assert.False(db.HasTransaction)
  End Sub

End Class
