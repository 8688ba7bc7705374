' Extends a TableInfo schema description with audit columns and SQL Server triggers that stamp who
' created or last changed a row and when. AddTimestampInfo appends four nullable columns, then an
' insert trigger and an update trigger whose T-SQL bodies come from the private helpers.
' GetUserDetermination declares @username, GetUpdateSql writes it and GetDate() into a By/Date
' column pair, and GetCondition guards the update trigger.
Imports CynoDor.Contracts.Data
Imports CynoDor.Data.DataTools
Imports TriggerInfo = CynoDor.Data.DataTools.TriggerInfo
Imports System.Runtime.CompilerServices
Imports System.Text

Public Module TableInfoExtensions

  ''' <summary>
  ''' These names are used both for the added columns and inside the generated trigger SQL, so the
  ''' two stay in step.
  ''' </summary>
  Const ColCreatedBy = "CreatedBy"
  Const ColCreatedDate = "CreatedDate"
  Const ColChangedBy = "ChangedBy"
  Const ColChangedDate = "ChangedDate"

  ''' <summary>Supplemented the TabelInfo by CreatedBy and ChangedBy columns and its triggers</summary>
  ''' <param name="tabInfo">TableInfo to which the columns and triggers are to be added</param>
  ''' <param name="excludingColumns">Optional ColumnNames as string array which are to be ignored concerning
  ''' Update-Trigger. E.g. a value is updated only by triggers excluding this columns as well as its own
  ''' columns. Usefull in a hierarchical structure if UpdateTrigger a non-active value in a subnode e.g. 
  ''' to update the value hierarchically upstream. </param>
  <Extension()>
  Sub AddTimestampInfo(ByVal tabInfo As TableInfo, ByVal ParamArray excludingColumns() As String)
    ' --------------------------------------------------------- UpdateColumn info
    Dim colInfoCreatedBy = New Global.CynoDor.Data.DataTools.ColumnInfo With {
      .ColumnName = ColCreatedBy,
      .DataTypeFullName = GetType(String).FullName,
      .ColumnSize = 50,
      .AllowNull = True
    }
    ' Size 50 matches the varchar(50) @username that the triggers write into this column.
    tabInfo.ColumnInfos.Add(colInfoCreatedBy)
    Dim colInfoCreatedDate = New Global.CynoDor.Data.DataTools.ColumnInfo With {
      .ColumnName = ColCreatedDate,
      .DataTypeFullName = GetType(DateTime).FullName,
      .AllowNull = True
    }
    tabInfo.ColumnInfos.Add(colInfoCreatedDate)

    Dim colInfoChangedBy = New Global.CynoDor.Data.DataTools.ColumnInfo With {
      .ColumnName = ColChangedBy,
      .DataTypeFullName = GetType(String).FullName,
      .ColumnSize = 50,
      .AllowNull = True
    }
    tabInfo.ColumnInfos.Add(colInfoChangedBy)
    Dim colInfoChangedDate = New Global.CynoDor.Data.DataTools.ColumnInfo With {
      .ColumnName = ColChangedDate,
      .DataTypeFullName = GetType(DateTime).FullName,
      .AllowNull = True
    }
    tabInfo.ColumnInfos.Add(colInfoChangedDate)

    ' ------------------------------------------------------------- Trigger info
    Dim insertTrigger = New TriggerInfo With {
      .TriggerName = String.Format("tg_{0}_Insert", tabInfo.TableName),
      .TriggerType = TriggerType.Insert,
      .TableName = tabInfo.TableName,
      .TriggerFunction = String.Format("{0} {1}", GetUserDetermination(), GetUpdateSql(ColCreatedBy, ColCreatedDate, tabInfo))
    }
    ' Insert trigger body: determine the user, then set CreatedBy and CreatedDate on the inserted
    ' rows.
    tabInfo.TriggerInfos.Add(insertTrigger)

    ' The update trigger stamps ChangedBy and ChangedDate only when the GetCondition guard is
    ' true.
    Dim updateTrigger = New TriggerInfo With {
      .TriggerName = String.Format("tg_{0}_Update", tabInfo.TableName),
      .TriggerType = TriggerType.Update,
      .TableName = tabInfo.TableName,
      .TriggerFunction = String.Format("IF {0} BEGIN {1} {2} END",
                                       GetCondition(excludingColumns),
                                       GetUserDetermination(),
                                       GetUpdateSql(ColChangedBy, ColChangedDate, tabInfo))
    }
    tabInfo.TriggerInfos.Add(updateTrigger)

  End Sub

  ''' <summary>
  ''' The trigger's own UPDATE sets ChangedBy and ChangedDate, so a firing caused by it fails this
  ''' guard; updates that touch an excluded column are skipped likewise. Example: excludingColumns
  ''' {"Total"} appends " AND NOT UPDATE([Total])".
  ''' </summary>
  Private Function GetCondition(excludingColumns As IEnumerable(Of String)) As String
    Dim sb = New StringBuilder(String.Format("NOT UPDATE({0}) AND NOT UPDATE({1}) AND NOT UPDATE({2}) AND NOT UPDATE({3})",
     ColCreatedDate, ColCreatedBy, ColChangedDate, ColChangedBy))
    For Each xCol In excludingColumns
      sb.Append(String.Format(" AND NOT UPDATE([{0}])", xCol))
    Next
    Return sb.ToString
  End Function

  Private Function GetUpdateSql(colBy As String, colDate As String, tabInfo As TableInfo) As String
    ' Joins on the first primary-key column only, so the TableInfo needs a primary key. Example:
    ' table Task keyed by TaskID with CreatedBy/CreatedDate gives UPDATE [Task] SET [CreatedBy] =
    ' @username, [CreatedDate] = GetDate() FROM [Task], inserted WHERE [Task].[TaskID] =
    ' inserted.[TaskID].
    Return String.Format(
        "UPDATE [{0}] SET [{2}] = @username, [{3}] = GetDate() FROM [{0}], inserted WHERE [{0}].[{1}] = inserted.[{1}]",
                         tabInfo.TableName, tabInfo.PrimaryKey.ColumnInfos(0).ColumnName, colBy, colDate)
  End Function

  Private Function GetUserDetermination() As String
    ' @username starts as 'Admin (host)' and is replaced by the Name of the user in the newest
    ' LicenseLog entry for this HOST_NAME(). With no such entry the SELECT assigns nothing, and
    ' the default remains.
    Return String.Format("{0} {1} {2} {3}",
    " Declare @username varchar(50) ",
    "SET @username = 'Admin (' + HOST_NAME() + ')' ",
        "SELECT @username = Name FROM LicenseLog, [User]  WHERE ComputerName = HOST_NAME() " &
          "AND LicenseLog.UserID = [User].UserID " &
          "AND Timestamp = (SELECT max(TimeStamp) FROM LicenseLog " &
          "WHERE ComputerName = HOST_NAME()) ",
        "if LEN(@username) > 50 SET @username = SUBSTRING(@username,0, 50)")
  End Function

End Module
