' Reads DataRow and DataRowView cells as strings, Long, Integer, Double or Boolean, turning DBNull
' into an empty string, zero or False. It writes values back only when they differ, checks tables
' for pending changes, computes next key numbers, and converts user-entered text to a column's
' type with truncation and range clamping. UpdateColumn and DataTableHasChanges work as a pair: a
' row left untouched stays Unchanged, so GetChanges reports only rows whose content really
' changed. Nested classes describe schema objects for the contract interfaces: tables, columns,
' constraints, indexes, relationships, triggers, views, procedures and functions. Their list
' properties are created on first read, so callers can add items without assigning a list.
Imports CynoDor.Contracts.Data

Public Class DataTools

    ''' <summary>
    ''' Trims leading and trailing spaces with the VB Trim function on the cell's ToString text. A
    ''' DBNull cell yields an empty string, so callers cannot tell a null from a blank value.
    ''' Example: "  Abc  " gives "Abc".
    ''' </summary>
    Public Shared Function GetTrimmedRecValueS(rec As DataRow, columnName As String) As String
        If Not rec.IsNull(columnName) Then
            Return Trim(rec(columnName).ToString())
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Same rule as the DataRow overload, but it reads through the view's indexer and tests the
    ''' value against DBNull.Value directly.
    ''' </summary>
    Public Shared Function GetTrimmedRecValueS(rec As DataRowView, columnName As String) As String
        If rec(columnName) IsNot DBNull.Value Then
            Return Trim(rec(columnName).ToString())
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' colNum is the zero-based column ordinal; an ordinal outside the table's columns makes the
    ''' row throw.
    ''' </summary>
    Public Shared Function GetTrimmedRecValueS(rec As DataRow, colNum As Integer) As String
        If Not rec.IsNull(colNum) Then
            Return Trim(rec(colNum).ToString())
        Else
            Return ""
        End If
    End Function

    ''----------------------------
    ''GetRecValueS
    Public Shared Function GetRecValueS(row As DataRow, columnName As String) As String
        ' Returns the cell's ToString text untrimmed, so numbers and dates come out formatted for
        ' the current culture; DBNull gives an empty string.
        If Not row.IsNull(columnName) Then
            Return row(columnName).ToString()
        Else
            Return ""
        End If
    End Function
    Public Shared Function GetRecValueS(row As DataRow, colNum As Integer) As String
        If Not row.IsNull(colNum) Then
            Return row(colNum).ToString()
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Delegates to the DataRow overload through rowView.Row, so the same DBNull-to-empty rule
    ''' applies.
    ''' </summary>
    Public Shared Function GetRecValueS(rowView As DataRowView, columnName As String) As String
        Return GetRecValueS(rowView.Row, columnName)
    End Function

    ''----------------------------
    ''GetRecValueL

    Public Shared Function GetRecValueL(rowView As DataRowView, columnName As String) As Long
        Return GetRecValueL(rowView.Row, columnName)
    End Function

    ''' <summary>
    ''' Parses the cell's text back into a Long, so the cell must hold an integer-looking value. A
    ''' Decimal 3.5 rendered as "3.5" makes Long.Parse throw, while DBNull gives 0.
    ''' </summary>
    Public Shared Function GetRecValueL(row As DataRow, columnName As String) As Long
        If Not row.IsNull(columnName) Then
            Return Long.Parse(row(columnName).ToString())
        Else
            Return 0
        End If
    End Function

    ''----------------------------
    ''GetRecValueI
    Public Shared Function GetRecValueI(rowView As DataRowView, columnName As String) As Integer
        Return GetRecValueI(rowView.Row, columnName)
    End Function

    ''' <summary>
    ''' Same text round-trip as GetRecValueL but with Integer.Parse; a value beyond Integer range
    ''' throws an OverflowException instead of being clamped.
    ''' </summary>
    Public Shared Function GetRecValueI(row As DataRow, columnName As String) As Integer
        If Not IsDBNull(row(columnName)) Then
            Return Integer.Parse(row(columnName).ToString())
        Else
            Return 0
        End If
    End Function

    ''----------------------------
    ''GetRecValueDbl
    Public Shared Function GetRecValueDbl(rowView As DataRowView, columnName As String) As Double
        Return GetRecValueDbl(rowView.Row, columnName)
    End Function

    ''' <summary>
    ''' Double.Parse reads the culture-formatted ToString text back with the same culture. Under a
    ''' comma-decimal culture, a Decimal 1.5 becomes "1,5" and returns to 1.5. DBNull gives 0.
    ''' </summary>
    Public Shared Function GetRecValueDbl(row As DataRow, columnName As String) As Double
        If Not IsDBNull(row(columnName)) Then
            Return Double.Parse(row(columnName).ToString())
        Else
            Return 0
        End If
    End Function
    ''----------------------------
    ''GetRecValueB
    Public Shared Function GetRecValueB(rowView As DataRowView, columnName As String) As Boolean
        Return GetRecValueB(rowView.Row, columnName)
    End Function

    ''' <summary>
    ''' Boolean.Parse accepts only the words True or False, in any case and with surrounding
    ''' whitespace. A Boolean column works, but a numeric cell holding 1 or 0 throws a
    ''' FormatException. DBNull yields False.
    ''' </summary>
    Public Shared Function GetRecValueB(row As DataRow, columnName As String) As Boolean
        If Not IsDBNull(row(columnName)) Then
            Return Boolean.Parse(row(columnName).ToString())
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Gives each non-auto-increment column of type Decimal, Int32, Int16, Double, Byte or Boolean
    ''' a DefaultValue of 0, so new rows start with zero instead of DBNull. Matching is on the short
    ''' type Name, so other types such as Int64, String and DateTime keep their defaults.
    ''' Auto-increment columns are skipped because they produce their own values.
    ''' </summary>
    Public Shared Sub SetNumericDefaultValues(ByRef dt As DataTable)
        Dim type As String
        For Each col As DataColumn In dt.Columns
            If col.AutoIncrement = False Then
                type = col.DataType.Name
                Select Case type
                    Case "Decimal", "Int32", "Int16", "Double", "Byte", "Boolean"
                        col.DefaultValue = 0
                End Select
            End If
        Next
    End Sub
    ''' <summary>
    ''' Applies the table overload to each table the DataSet holds at the time of the call; tables
    ''' added later are not covered.
    ''' </summary>
    Public Shared Sub SetNumericDefaultValues(ByRef ds As DataSet)
        For Each dt As DataTable In ds.Tables
            SetNumericDefaultValues(dt)
        Next
    End Sub

    ''' <summary>
    ''' Assigns only when the cell is DBNull or its ToString text differs from value. Assigning even
    ''' an identical value would mark an Unchanged row as Modified and put it into GetChanges.
    ''' Example: an Int32 cell holding 5 with value "5" is left alone.
    ''' </summary>
    Public Shared Sub UpdateColumn(row As DataRow, colName As String, value As String)
        If IsDBNull(row(colName)) OrElse row(colName).ToString <> value Then
            row(colName) = value
        End If
    End Sub

    ''' <summary>
    ''' The typed overloads convert the current cell with CInt, CBool, CLng, CByte or CDbl before
    ''' comparing. A cell whose value cannot convert raises an InvalidCastException or
    ''' OverflowException before anything is written.
    ''' </summary>
    Public Shared Sub UpdateColumn(row As DataRow, colName As String, value As Integer)
        If IsDBNull(row(colName)) OrElse CInt(row(colName)) <> value Then
            row(colName) = value
        End If
    End Sub

    Public Shared Sub UpdateColumn(row As DataRow, colName As String, value As Boolean)
        If IsDBNull(row(colName)) OrElse CBool(row(colName)) <> value Then
            row(colName) = value
        End If
    End Sub

    Public Shared Sub UpdateColumn(row As DataRow, colName As String, value As Long)
        If IsDBNull(row(colName)) OrElse CLng(row(colName)) <> value Then
            row(colName) = value
        End If
    End Sub

    ''' <summary>
    ''' CByte of a stored value outside 0 to 255 throws an OverflowException during the comparison.
    ''' </summary>
    Public Shared Sub UpdateColumn(row As DataRow, colName As String, value As Byte)
        If IsDBNull(row(colName)) OrElse CByte(row(colName)) <> value Then
            row(colName) = value
        End If
    End Sub

    Public Shared Sub UpdateColumn(row As DataRow, colName As String, value As Double)
        ' The comparison is exact: a stored 0.1 + 0.2 and a passed 0.3 count as different, so the
        ' value is written.
        If IsDBNull(row(colName)) OrElse CDbl(row(colName)) <> value Then
            row(colName) = value
        End If
    End Sub

    ''' <summary>
    ''' Stops at the first table with pending changes; a DataSet without tables reports False.
    ''' </summary>
    Public Shared Function DataSetHasChanges(ds As DataSet) As Boolean
        For Each dt As DataTable In ds.Tables
            If DataTableHasChanges(dt) = True Then
                Return True
            End If
        Next
        Return False
    End Function
    Public Shared Function DataTableHasChanges(dt As DataTable) As Boolean
        ' GetChanges returns Nothing when no row is added, modified or deleted, hence the Nothing
        ' check before the count. The copied table is built only to be tested.
        Dim dtcheck As DataTable = dt.GetChanges
        If dtcheck IsNot Nothing AndAlso dtcheck.Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Shared Function GetNextMaxValue(dt As DataTable, colName As String, filter As String) As Integer
        ' Gives the next number above the current maximum. An empty or fully filtered-out table
        ' gives 1, and a matching maximum of 7 gives 8. Two callers that read before either
        ' inserts get the same number.
        Return GetMaxValue(dt, colName, filter) + 1
    End Function

    Public Shared Function GetMaxValue(dt As DataTable, colName As String, filter As String) As Integer
        Dim val As Object
        ' colName is inserted verbatim into the aggregate expression, so a name with spaces or
        ' special characters must be passed already in brackets. filter is a DataTable filter
        ' expression, and an empty one means all rows. With no matching rows Compute returns
        ' DBNull, which maps to 0.
        val = dt.Compute("MAX(" & colName & ")", filter)
        If val Is DBNull.Value Then
            Return 0
        Else
            ' CInt rounds a Decimal or Double maximum to the nearest even integer, so 2.5 gives 2;
            ' a maximum beyond Integer range throws.
            Return CInt(val)
        End If
    End Function


    ''' <summary>
    ''' Turns text typed by a user into an object matching the column's DataType, chosen by the
    ''' type's full name. errMsg is written only when text is truncated or a number is clamped;
    ''' otherwise it keeps what the caller passed, so callers should clear it first. Unparsable text
    ''' for DateTime, Boolean, Decimal, Int32 and Double throws from the Parse call. A columnName
    ''' missing from dt makes the column lookup return Nothing, and the DataType access then throws.
    ''' </summary>
    Public Shared Function ConvertValue(value As String, columnName As String, dt As DataTable, ByRef errMsg As String) As Object
        Select Case dt.Columns(columnName).DataType.FullName
            Case GetType(String).FullName
                ' MaxLength -1 means unlimited, so only a non-negative limit truncates. With
                ' MaxLength 5, "abcdefg" becomes "abcde" and errMsg reports the shortening in
                ' German.
                If dt.Columns(columnName).MaxLength >= 0 AndAlso Len(value) > dt.Columns(columnName).MaxLength Then
                    errMsg = columnName & " wurde auf " & dt.Columns(columnName).MaxLength & " Zeichen gekürzt!"
                    value = value.Substring(0, dt.Columns(columnName).MaxLength)
                End If
                Return value
            Case GetType(DateTime).FullName
                ' Empty text becomes DBNull so the date cell is cleared rather than parsed; other
                ' text is parsed with the current culture.
                If value = "" Then
                    Return DBNull.Value
                Else
                    Return Date.Parse(value)
                End If
            Case GetType(Boolean).FullName
                ' An empty string counts as False; any other text must be True or False in some
                ' casing.
                If value = "" Then
                    Return False
                End If
                Return Boolean.Parse(value)
            Case GetType(Decimal).FullName
                If value = "" Then
                    ' For empty text the numeric cases return a boxed Integer 0, not a value of
                    ' the column's own type. Assigning it to a row converts it to the column type.
                    Return 0
                Else
                    Return Decimal.Parse(value)
                End If
            Case GetType(Int32).FullName
                If value = "" Then
                    Return 0
                Else
                    ' Parses as Double first so that out-of-range text can be clamped instead of
                    ' overflowing: "3000000000" returns Int32.MaxValue with errMsg set. CInt
                    ' rounds in-range fractions to the nearest even integer, so "2.5" gives 2 and
                    ' "3.5" gives 4.
                    Dim result As Double = Double.Parse(value)
                    If result > Int32.MaxValue Then
                        errMsg = columnName & " muss kleiner oder gleich " & Int32.MaxValue & " sein."
                        Return Int32.MaxValue
                    ElseIf result < Int32.MinValue Then
                        errMsg = columnName & " muss größer oder gleich " & Int32.MinValue & " sein."
                        Return Int32.MinValue
                    Else
                        Return CInt(result)
                    End If
                End If
            Case GetType(Int16).FullName
                If value = "" Then
                    Return 0
                Else
                    ' Unlike the Int32 case, Val reads leading numeric characters with a period as
                    ' decimal separator whatever the culture, and returns 0 when none are found.
                    ' So "12abc" gives 12 and "abc" gives 0 without an exception. "40000" is
                    ' clamped to 32767 with errMsg set.
                    Dim result As Double = Val(value)
                    If result > Int16.MaxValue Then
                        errMsg = columnName & " muss kleiner oder gleich " & Int16.MaxValue & " sein."
                        Return Int16.MaxValue
                    ElseIf result < Int16.MinValue Then
                        errMsg = columnName & " muss größer oder gleich " & Int16.MinValue & " sein."
                        Return Int16.MinValue
                    Else
                        Return CShort(result)
                    End If
                End If
            Case GetType(Double).FullName
                If value = "" Then
                    Return 0
                Else
                    Return Double.Parse(value)
                End If
            ' Object columns and every unlisted type receive the text unchanged, with no length
            ' check.
            Case GetType(Object).FullName
                Return value
            Case Else
                Return value
        End Select
    End Function

    ''' <summary>
    ''' Describes one table's schema. Each list getter replaces Nothing with a new empty list before
    ''' returning, so callers can add items without assigning a list. Setting a list to Nothing
    ''' makes the next read start a fresh one.
    ''' </summary>
    Public Class TableInfo
        Implements CynoDor.Contracts.Data.ITableInfo

        Public Property TableName As String Implements CynoDor.Contracts.Data.ITableInfo.TableName
        Public Property TableSchema As String Implements CynoDor.Contracts.Data.ITableInfo.TableSchema
        ''' <summary>
        ''' PrimaryKey is a separate property from IndexInfos; nothing here keeps the two in step.
        ''' </summary>
        Public Property PrimaryKey As IIndexInfo Implements ITableInfo.PrimaryKey
        Public Property AutoColumns As Boolean Implements ITableInfo.AutoColumns
        Public Property AutoColumnsTableName As String Implements ITableInfo.AutoColumnsTableName
        Private _columnInfos As List(Of IColumnInfo)
        Public Property ColumnInfos As List(Of IColumnInfo) Implements ITableInfo.ColumnInfos
            Get
                If _columnInfos Is Nothing Then
                    _columnInfos = New List(Of IColumnInfo)
                End If
                Return _columnInfos
            End Get
            Set(value As List(Of IColumnInfo))
                _columnInfos = value
            End Set
        End Property

        Private _indexInfos As List(Of IIndexInfo)
        Public Property IndexInfos As List(Of IIndexInfo) Implements ITableInfo.IndexInfos
            Get
                If _indexInfos Is Nothing Then
                    _indexInfos = New List(Of IIndexInfo)
                End If
                Return _indexInfos
            End Get
            Set(value As List(Of IIndexInfo))
                _indexInfos = value
            End Set
        End Property

        Private _relationShipInfos As List(Of IRelationShipInfo)
        Public Property RelationShipInfos As List(Of IRelationShipInfo) Implements ITableInfo.RelationShipInfos
            Get
                If _relationShipInfos Is Nothing Then
                    _relationShipInfos = New List(Of IRelationShipInfo)
                End If
                Return _relationShipInfos
            End Get
            Set(value As List(Of IRelationShipInfo))
                _relationShipInfos = value
            End Set
        End Property

        Private _triggerInfos As List(Of ITriggerInfo)
        Public Property TriggerInfos As List(Of ITriggerInfo) Implements ITableInfo.TriggerInfos
            Get
                If _triggerInfos Is Nothing Then
                    _triggerInfos = New List(Of ITriggerInfo)
                End If
                Return _triggerInfos
            End Get
            Set(value As List(Of ITriggerInfo))
                _triggerInfos = value
            End Set
        End Property

        Private _constraintInfos As List(Of IConstraintInfo)
        Public Property ConstraintInfos As List(Of IConstraintInfo) Implements ITableInfo.ConstraintInfos
            Get
                If _constraintInfos Is Nothing Then
                    _constraintInfos = New List(Of IConstraintInfo)
                End If
                Return _constraintInfos
            End Get
            Set(value As List(Of IConstraintInfo))
                _constraintInfos = value
            End Set
        End Property

        Public Function ContainsConstraint(constraintName As String) As Boolean
            ' Each entry is cast to ConstraintInfo as the loop runs, so an IConstraintInfo of
            ' another class in the list throws an InvalidCastException. Names match
            ' case-insensitively via ToLower.
            For Each item As ConstraintInfo In ConstraintInfos
                If item.Name.ToLower = constraintName.ToLower Then
                    Return True
                End If
            Next
            Return False
        End Function

        Public Function GetConstraintInfo(constraintName As String) As ConstraintInfo
            ' Returns the first case-insensitive match or Nothing, with the same ConstraintInfo
            ' cast as ContainsConstraint.
            For Each item As ConstraintInfo In ConstraintInfos
                If item.Name.ToLower = constraintName.ToLower Then
                    Return item
                End If
            Next
            Return Nothing
        End Function

        Public Function ContainsColumn(columnName As String) As Boolean Implements ITableInfo.ContainsColumn
            ' Case-insensitive lookup. The loop's cast requires ColumnInfo entries, and a column
            ' whose name is Nothing throws on ToLower.
            For Each item As ColumnInfo In ColumnInfos
                If item.ColumnName.ToLower = columnName.ToLower Then
                    Return True
                End If
            Next
            Return False
        End Function
        Public Function GetColumnInfo(columnName As String) As IColumnInfo Implements ITableInfo.GetColumnInfo
            ' Returns the first matching column, so a later entry with the same name is never
            ' returned; gives Nothing when no name matches.
            For Each item As ColumnInfo In ColumnInfos
                If item.ColumnName.ToLower = columnName.ToLower Then
                    Return item
                End If
            Next
            Return Nothing
        End Function

        Public Function GetColumnNames() As List(Of String) Implements ITableInfo.GetColumnNames
            ' Builds a new list of names in ColumnInfos order with their original casing; changing
            ' it does not affect the columns.
            Return ColumnInfos.Select(Function(ci) ci.ColumnName).ToList()
        End Function

    End Class

    ''' <summary>
    ''' Holds a named constraint. The name is fixed by the constructor and is the key for
    ''' TableInfo's constraint lookups.
    ''' </summary>
    Public Class ConstraintInfo
        Implements IConstraintInfo
        Private _columnNames As List(Of String)
        Public Property ColumnNames As List(Of String) Implements IConstraintInfo.ColumnNames
            Get
                If _columnNames Is Nothing Then
                    _columnNames = New List(Of String)
                End If
                Return _columnNames
            End Get
            Set(value As List(Of String))
                _columnNames = value
            End Set
        End Property

        ''' <summary>
        ''' The numeric values matter: the interface property converts between this enum and the
        ''' contract's enum by underlying number.
        ''' </summary>
        Public Enum ConstraintType As Byte
            PrimaryKey = 1
            Check = 2
        End Enum

        Public [Type] As ConstraintType

        ''' <summary>
        ''' Exposes the public Type field to the interface. A contract value with no member here is
        ''' stored as its bare number.
        ''' </summary>
        Private Property IConstraintInfo_Type As IConstraintInfo.ConstraintType Implements IConstraintInfo.Type
            Get
                Return CType([Type], IConstraintInfo.ConstraintType)
            End Get
            Set(value As IConstraintInfo.ConstraintType)
                [Type] = CType(value, ConstraintType)
            End Set
        End Property

        Private _Name As String
        Public ReadOnly Property Name As String Implements IConstraintInfo.Name
            Get
                Return _Name
            End Get
        End Property

        Private _Constraint As String
        Public Property Constraint As String Implements IConstraintInfo.Constraint
            Get
                Return _Constraint
            End Get
            Set(value As String)
                _Constraint = value
            End Set
        End Property

        Public Sub New(name As String)
            _Name = name
        End Sub

    End Class

    ''' <summary>
    ''' Describes one column for schema comparison. Equality follows the rules in the three-argument
    ''' Equals, not reference identity.
    ''' </summary>
    Public Class ColumnInfo
        Implements IColumnInfo, IComparable(Of ColumnInfo), IEqualityComparer(Of ColumnInfo), IEquatable(Of ColumnInfo)

        Public Property ColumnName As String Implements IColumnInfo.ColumnName
        Public Property DataTypeFullName As String Implements IColumnInfo.DataTypeFullName
        Public Property ColumnSize As Integer Implements IColumnInfo.ColumnSize
        Public Property DefaultValue As String Implements IColumnInfo.DefaultValue
        Public Property AllowNull As Boolean Implements IColumnInfo.AllowNull
        Public Property AutoValue As Boolean Implements IColumnInfo.AutoValue
        Public Property ColumnDecimalPlaces As Integer Implements IColumnInfo.ColumnDecimalPlaces
        Public Property Position As Integer Implements IColumnInfo.Position

        ''' <summary>
        ''' Returns 0 when the columns match under Equals(x, y) and -1 otherwise. It separates only
        ''' equal from unequal and gives no order by name or position.
        ''' </summary>
        Public Function CompareTo(ci As ColumnInfo) As Integer Implements IComparable(Of ColumnInfo).CompareTo
            If Not Equals(Me, ci) Then
                Return -1
            End If
            Return 0
        End Function

        Public Overloads Function Equals(x As ColumnInfo, y As ColumnInfo) As Boolean Implements IEqualityComparer(Of ColumnInfo).Equals
            ' Forwards to x's two-argument Equals with nullability compared, which ends in the
            ' three-argument overload.
            Return x.Equals(y, ignoreNullable:=False)
        End Function

        ''' <summary>
        ''' Compares AllowNull unless ignoreNullable is set, then decimal places, then name and type
        ''' full name case-insensitively. For String columns the sizes must also match, except that
        ''' x sized Int32.MaxValue against y sized 0 counts as equal. That exception is one-way: x 0
        ''' against y Int32.MaxValue is unequal. Position, DefaultValue and AutoValue are not
        ''' compared, and Me is not used.
        ''' </summary>
        Public Overloads Function Equals(x As IColumnInfo, y As IColumnInfo, ignoreNullable As Boolean) As Boolean Implements IColumnInfo.Equals
            If Not ignoreNullable Then
                If x.AllowNull <> y.AllowNull Then Return False
            End If
            If x.ColumnDecimalPlaces <> y.ColumnDecimalPlaces Then Return False
            If x.ColumnName.ToLower() <> y.ColumnName.ToLower() Then Return False
            If x.DataTypeFullName.ToLower <> y.DataTypeFullName.ToLower Then Return False
            If x.DataTypeFullName.ToLower = GetType(System.String).FullName.ToLower Then
                If x.ColumnSize <> y.ColumnSize Then
                    If x.ColumnSize = Int32.MaxValue AndAlso y.ColumnSize = 0 Then
                        'Kann auch gleich sein
                    Else
                        Return False
                    End If
                End If
            End If
            Return True
        End Function

        Public Overloads Function GetHashCode(obj As ColumnInfo) As Integer Implements IEqualityComparer(Of ColumnInfo).GetHashCode
            ' Returns the identity hash of this instance without reading obj, so the value does
            ' not follow the Equals rules above.
            Return MyBase.GetHashCode()
        End Function

        ''' <summary>
        ''' Returns true, if nullable is equal
        ''' </summary>
        Public Overloads Function Equals(other As ColumnInfo) As Boolean Implements IEquatable(Of ColumnInfo).Equals
            ' Resolves to the IEqualityComparer overload with Me as x.
            Return Equals(Me, other)
        End Function

        Public Overloads Function Equals(other As IColumnInfo) As Boolean Implements IColumnInfo.Equals
            Return Equals(Me, other, ignoreNullable:=False)
        End Function
        ''' <summary>
        ''' Passes ignoreNullable through so that AllowNull can be left out of the comparison.
        ''' </summary>
        Public Overloads Function Equals(other As IColumnInfo, ignoreNullable As Boolean) As Boolean Implements IColumnInfo.Equals
            Return Equals(Me, other, ignoreNullable)
        End Function
    End Class

    ''' <summary>
    ''' Describes one index. The shared factory methods set the name and flags for primary, view,
    ''' spatial and unique indexes.
    ''' </summary>
    Public Class IndexInfo
        Implements IIndexInfo

        Public Sub New()
        End Sub

        Public Sub New(tableName As String, indexName As String, unique As Boolean, primaryKey As Boolean)
            Me.TableName = tableName
            Me.IndexName = indexName
            Me.Unique = unique
            Me.PrimaryKey = primaryKey
        End Sub

        ''' <summary>
        ''' Starts the index with exactly one column; Unique, PrimaryKey and the other flags stay
        ''' False until set.
        ''' </summary>
        Public Sub New(tableName As String, indexName As String, colInfo As ColumnInfo)
            Me.TableName = tableName
            Me.IndexName = indexName
            _columnInfos = New List(Of IColumnInfo) From {colInfo}
        End Sub

        Public Property TableName As String Implements IIndexInfo.TableName
        Public Property TableSchema As String Implements IIndexInfo.TableSchema
        Public Property IndexName As String Implements IIndexInfo.IndexName
        Public Property Unique As Boolean Implements IIndexInfo.Unique
        Public Property PrimaryKey As Boolean Implements IIndexInfo.PrimaryKey
        Public Property Clustered As Boolean Implements IIndexInfo.Clustered
        Public Property Spatial As Boolean Implements IIndexInfo.Spatial
        Public Property Bounds As Bounds Implements IIndexInfo.Bounds
        Private _columnInfos As List(Of IColumnInfo)

        ''' <summary>
        ''' The list reference cannot be replaced, but the list itself is mutable: further columns
        ''' are added to it. It is created on first read when the parameterless or four-argument
        ''' constructor was used.
        ''' </summary>
        Public ReadOnly Property ColumnInfos As List(Of IColumnInfo) Implements IIndexInfo.ColumnInfos
            Get
                If _columnInfos Is Nothing Then
                    _columnInfos = New List(Of IColumnInfo)
                End If
                Return _columnInfos
            End Get
        End Property

        ''' <summary>
        ''' Builds a view's key as a clustered unique index named like a primary key, e.g.
        ''' "PK_Orders". It then clears the PrimaryKey flag that NewPrimaryKeyIndex set.
        ''' </summary>
        Public Shared Function NewPrimaryKeyForViewIndex(tableName As String, colInfo As DataTools.ColumnInfo) As DataTools.IndexInfo
            Dim indexName As String = String.Format("PK_{0}", tableName)
            Dim ii As DataTools.IndexInfo = NewPrimaryKeyIndex(tableName, indexName, colInfo)
            ii.PrimaryKey = False
            ii.Clustered = True
            ii.Unique = True
            Return ii
        End Function


        ''' <summary>
        ''' The name follows PK_ plus the table name, so two calls for one table produce the same
        ''' index name.
        ''' </summary>
        Public Shared Function NewPrimaryKeyIndex(tableName As String, colInfo As DataTools.ColumnInfo) As DataTools.IndexInfo
            Dim indexName As String = String.Format("PK_{0}", tableName)
            Return NewPrimaryKeyIndex(tableName, indexName, colInfo)
        End Function

        Public Shared Function NewPrimaryKeyIndex(tableName As String, indexName As String, colInfo As DataTools.ColumnInfo) As DataTools.IndexInfo
            Dim ii As New DataTools.IndexInfo(tableName, indexName, colInfo)
            ii.PrimaryKey = True
            Return ii
        End Function

        Public Shared Function NewSpatialIndex(tableName As String, colInfo As DataTools.ColumnInfo, bounds As CynoDor.Contracts.Data.Bounds) As DataTools.IndexInfo
            ' The name combines table and column, e.g. "SI_Parcels_Geom", so each column gets a
            ' distinct spatial index name; bounds is stored as given.
            Dim indexName As String = String.Format("SI_{0}_{1}", tableName, colInfo.ColumnName)
            Return NewSpatialIndex(tableName, indexName, colInfo, bounds)
        End Function

        Public Shared Function NewSpatialIndex(tableName As String, indexName As String, colInfo As DataTools.ColumnInfo, bounds As CynoDor.Contracts.Data.Bounds) As DataTools.IndexInfo
            Dim ii As New DataTools.IndexInfo(tableName, indexName, colInfo)
            ii.Spatial = True
            ii.Bounds = bounds
            Return ii
        End Function

        Public Shared Function NewUniqueIndex(tableName As String, colInfo As DataTools.ColumnInfo) As DataTools.IndexInfo
            ' The default name UI_ plus the table name leaves out the column. A second unique
            ' index on the same table therefore needs the overload that takes indexName.
            Dim indexName As String = String.Format("UI_{0}", tableName)
            Return NewUniqueIndex(tableName, indexName, colInfo)
        End Function

        Public Shared Function NewUniqueIndex(tableName As String, indexName As String, colInfo As DataTools.ColumnInfo) As DataTools.IndexInfo
            Dim ii As New DataTools.IndexInfo(tableName, indexName, colInfo)
            ii.Unique = True
            Return ii
        End Function

    End Class

    ''' <summary>
    ''' Describes a foreign-key link between two tables. The column lists are read-only references,
    ''' created on first read and filled by the caller.
    ''' </summary>
    Public Class RelationShipInfo
        Implements IRelationShipInfo

        Public Property PrimaryKeyTableName As String Implements IRelationShipInfo.PrimaryKeyTableName
        Public Property PrimaryKeyTableSchema As String Implements IRelationShipInfo.PrimaryKeyTableSchema
        Public Property ForeignKeyTableName As String Implements IRelationShipInfo.ForeignKeyTableName
        Public Property ForeignKeyTableSchema As String Implements IRelationShipInfo.ForeignKeyTableSchema
        Public Property RelationShipType As RelationShipType Implements IRelationShipInfo.RelationShipType

        Private _relationShipName As String
        Public Property RelationShipName As String Implements IRelationShipInfo.RelationShipName
            Get
                ' The default name is built on first read and cached: FK table OrderLines and PK
                ' table Orders give "FK_OrderLines_Orders". Table names set after that read don't
                ' change it; assigning Nothing or an empty string makes the next read rebuild it.
                If String.IsNullOrEmpty(_relationShipName) Then
                    _relationShipName = String.Format("FK_{0}_{1}", ForeignKeyTableName, PrimaryKeyTableName)
                End If
                Return _relationShipName
            End Get
            Set(Value As String)
                _relationShipName = Value
            End Set
        End Property

        Private _primaryKeyColumns As List(Of String)
        Public ReadOnly Property PrimaryKeyColumns As List(Of String) Implements IRelationShipInfo.PrimaryKeyColumns
            Get
                If _primaryKeyColumns Is Nothing Then
                    _primaryKeyColumns = New List(Of String)
                End If
                Return _primaryKeyColumns
            End Get
        End Property

        Private _foreignKeyColumns As List(Of String)
        Public ReadOnly Property ForeignKeyColumns As List(Of String) Implements IRelationShipInfo.ForeignKeyColumns
            Get
                If _foreignKeyColumns Is Nothing Then
                    _foreignKeyColumns = New List(Of String)
                End If
                Return _foreignKeyColumns
            End Get
        End Property

    End Class

    Public Class TriggerInfo
        Implements ITriggerInfo

        Public Property TableName As String Implements ITriggerInfo.TableName
        Public Property SchemaName As String Implements ITriggerInfo.SchemaName
        Public Property TriggerType As TriggerType Implements ITriggerInfo.TriggerType
        Public Property TriggerFunction As String Implements ITriggerInfo.TriggerFunction

        Public Property TriggerName As String Implements ITriggerInfo.TriggerName
            Get
                ' Builds and caches the name on first read from the upper-cased table name plus
                ' each flag set in TriggerType, in Insert, Update, Delete order. Table Orders with
                ' Insert and Delete gives "ORDERS_INSERT_DELETE_TRIGGER". A Nothing TableName
                ' throws on ToUpper, and later changes to TableName or TriggerType don't reach a
                ' cached name.
                If _triggerName Is Nothing Then
                    _triggerName = TableName.ToUpper()
                    If (TriggerType And TriggerType.Insert) = TriggerType.Insert Then
                        _triggerName &= "_INSERT"
                    End If
                    If (TriggerType And TriggerType.Update) = TriggerType.Update Then
                        _triggerName &= "_UPDATE"
                    End If
                    If (TriggerType And TriggerType.Delete) = TriggerType.Delete Then
                        _triggerName &= "_DELETE"
                    End If
                    _triggerName &= "_TRIGGER"
                End If
                Return _triggerName
            End Get
            Set(Value As String)
                _triggerName = Value
            End Set
        End Property

        Private _triggerName As String
    End Class

    ''' <summary>
    ''' Plain holder for a view definition; no defaults or checks are applied.
    ''' </summary>
    Public Class ViewInfo
        Implements IViewInfo
        Public Property ViewName As String Implements IViewInfo.ViewName
        Public Property ViewSchema As String Implements IViewInfo.ViewSchema
        Public Property PrimaryKey As IIndexInfo Implements IViewInfo.PrimaryKey
        Public Property ViewSql As String Implements IViewInfo.ViewSql
        Public Property SchemaBinding As Boolean Implements IViewInfo.SchemaBinding
        Public Property AutoColumns As Boolean Implements IViewInfo.AutoColumns
        Public Property AutoColumnsTableName As String Implements IViewInfo.AutoColumnsTableName
        Public Property AutoColumnsSchema As String Implements IViewInfo.AutoColumnsSchema
    End Class

    ''' <summary>
    ''' Plain holder for a stored procedure; Params and Sql are kept as raw strings.
    ''' </summary>
    Public Class StoredProcedureInfo
        Implements IStoredProcedureInfo


        Public Property Name As String Implements IStoredProcedureInfo.Name
        Public Property Schema As String Implements IStoredProcedureInfo.Schema
        Public Property Params As String Implements IStoredProcedureInfo.Params
        Public Property Sql As String Implements IStoredProcedureInfo.Sql

    End Class

    ''' <summary>
    ''' The return type is described by full type name, size and decimal places, the same kind of
    ''' fields ColumnInfo compares.
    ''' </summary>
    Public Class FunctionInfo
        Implements IFunctionInfo

        Public Property Name As String Implements IFunctionInfo.Name
        Public Property Schema As String Implements IFunctionInfo.Schema
        Public Property Params As String Implements IFunctionInfo.Params
        Public Property ReturnDataTypeFullName As String Implements IFunctionInfo.ReturnDataTypeFullName
        Public Property ReturnDataTypeColumnSize As Integer Implements IFunctionInfo.ReturnDataTypeColumnSize
        Public Property ReturnDataTypeDecimalPlaces As Integer Implements IFunctionInfo.ReturnDataTypeDecimalPlaces
        Public Property SQL As String Implements IFunctionInfo.SQL
        Public Property Language As String Implements IFunctionInfo.Language

    End Class


End Class
