' Validates and upgrades the GCF developer configuration database on top of BaseUpgradeDB.
' CheckConfigFormat rejects a database that lacks any of five core tables. CheckConfigTables first
' runs CheckTable on each known table definition. It then applies data migrations chosen by the
' stored Version, which is compared against fixed thresholds below the code version. The view and
' stored-procedure hooks are empty, so this database type has nothing to check there.
Imports CynoDor.Shared
Imports CynoDor.Shared.Error
Imports CynoDor.Data.Tables.Gcf
Imports CynoDor.Extensions
Imports CynoDor.Contracts.Data

Namespace Data
Friend Class UpgradeDeveloperMdb
    Inherits BaseUpgradeDB

#Region "Versionen"

    ''' <summary>
    ''' Code version reported through CodeVersion; the migration thresholds in CheckConfigTables
    ''' (1.22 to 1.27, and up to 1.35) all lie below it.
    ''' </summary>
    Private Const codeVers As Double = 1.39

#End Region

#Region "Constructors"

    Public Sub New(ByVal db As IDatabase, checkFormat As Boolean, noUpgrade As Boolean)
        MyBase.New(db, checkFormat, noUpgrade, True)
    End Sub

#End Region

#Region "BaseUpgradeDB"

    Public Overrides ReadOnly Property CodeVersion() As Double
        Get
            Return codeVers
        End Get
    End Property

    Public Overrides ReadOnly Property CodeType() As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Tables are checked in a fixed order, and the first missing one throws. Every table gives the
    ''' same message, so the exception does not say which table is absent.
    ''' </summary>
    Public Overrides Sub CheckConfigFormat()
        If Not TableExistsBeforeTransaction("Application") Then
            Throw New InfoException("Die GCF-Konfigurationsdatenbank hat das falsche Format!")
        End If
        If Not TableExistsBeforeTransaction("Control") Then
            Throw New InfoException("Die GCF-Konfigurationsdatenbank hat das falsche Format!")
        End If
        If Not TableExistsBeforeTransaction("Dialog") Then
            Throw New InfoException("Die GCF-Konfigurationsdatenbank hat das falsche Format!")
        End If
        If Not TableExistsBeforeTransaction("Link") Then
            Throw New InfoException("Die GCF-Konfigurationsdatenbank hat das falsche Format!")
        End If
        If Not TableExistsBeforeTransaction(CynoDor.Data.Tables.Gcf.System.TableName) Then
            Throw New InfoException("Die GCF-Konfigurationsdatenbank hat das falsche Format!")
        End If
    End Sub

    ''' <summary>
    ''' Every table definition is passed to CheckTable with the same flag, one after another. The
    ''' version-gated data migrations run only after all of these checks.
    ''' </summary>
    Public Overrides Sub CheckConfigTables()
        Dim tabInfo = CynoDor.Data.Tables.Gcf.Application.GetTabInfo()
        CheckTable(tabInfo, True)
        tabInfo = CynoDor.Data.Tables.Gcf.Control.GetTabInfo()
        CheckTable(tabInfo, True)
        tabInfo = CynoDor.Data.Tables.Gcf.Dialog.GetTabInfo()
        CheckTable(tabInfo, True)
        tabInfo = CynoDor.Data.Tables.Gcf.Link.GetTabInfo()
        CheckTable(tabInfo, True)
        tabInfo = CynoDor.Data.Tables.Gcf.System.GetTabInfo()
        CheckTable(tabInfo, True)
        tabInfo = CynoDor.Data.Tables.Gcf.TabellenDefinition.GetTabInfo()
        CheckTable(tabInfo, True)
        tabInfo = CynoDor.Data.Tables.Gcf.ListValue.GetTabInfo()
        CheckTable(tabInfo, True)
        tabInfo = CynoDor.Data.Tables.Gcf.Style.GetTabInfo()
        CheckTable(tabInfo, True)
        tabInfo = CynoDor.Data.Tables.Gcf.DevMenu.GetTabInfo()
        CheckTable(tabInfo, True)
        tabInfo = CynoDor.Data.Tables.Gcf.DeveloperMakro.GetTabInfo()
        CheckTable(tabInfo, True)
        tabInfo = CynoDor.Data.Tables.Gcf.MetaRelationen.GetTabInfo()
        CheckTable(tabInfo, True)
        tabInfo = CynoDor.Data.Tables.Gcf.Search.GetTabInfo()
        CheckTable(tabInfo, True)
        tabInfo = CynoDor.Data.Tables.Gcf.SearchColumns.GetTabInfo()
        CheckTable(tabInfo, True)

        ' Versions 1.22 through 1.27 inclusive copy the old Wert column into ListValue.ColValue
        ' and then drop Wert; for example 1.25 runs this and 1.28 skips it. The transaction is
        ' committed before DropColumn runs, and the Finally block reopens a transaction whether or
        ' not the drop succeeds, so later steps still find one open.
        If Version >= 1.22 AndAlso Version <= 1.27 Then
            Try
                Dim sql As String
                sql = String.Format("UPDATE [{0}] SET [{1}]=[{2}]", ListValue.TableName, ListValue.ColValue, "Wert")
                ConfigDB.ExecuteNonQuery(sql)
                ConfigDB.CommitTransaction()
                Try
                    ConfigDB.DropColumn(ListValue.TableName, "Wert")
                Finally
                    ConfigDB.BeginTransaction()
                End Try
            Catch ex As Exception
                ApplicationInfoDev.GetInfo.Protocol.Write(ex)
            End Try
        End If
        ' This gate also covers every version below 1.22, so a 1.25 database gets both migrations.
        ' Only rows whose HelpFile is exactly one of the three old .hlp names are rewritten to the
        ' matching XML config name.
        If Version <= 1.35 Then
            Try
                Dim sql As String
                sql = "UPDATE [Application] SET [HelpFile]='CynoDor_ALK_ALB_HelpConfig.xml' WHERE [HelpFile]='CynoDor_ALK_ALB.hlp'"
                ConfigDB.ExecuteNonQuery(sql)
                sql = "UPDATE [Application] SET [HelpFile]='CynoDor_Kanal_HelpConfig.xml' WHERE [HelpFile]='Cynodor_Kanal.hlp'"
                ConfigDB.ExecuteNonQuery(sql)
                sql = "UPDATE [Application] SET [HelpFile]='CynoDor_Bebauungsplan_HelpConfig.xml' WHERE [HelpFile]='CynoDor_Bebauungsplan.hlp'"
                ConfigDB.ExecuteNonQuery(sql)
            Catch ex As Exception
                ApplicationInfoDev.GetInfo.Protocol.Write(ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Nothing to check for views or stored procedures in this database.
    ''' </summary>
    Public Overrides Sub CheckConfigViews()
    End Sub

    Public Overrides Sub CheckStoredProcedures()
    End Sub

#End Region

End Class
End Namespace
