''' <summary>
''' Describes one Access table or view by its name, schema and raw type text. It maps that text onto
''' the contract's DbTableType and a German display label.
''' </summary>
Public Class AccTable
    Implements Contracts.Data.ITable

    Public Sub New()
    End Sub

    Public Property Name As String Implements Contracts.Data.ITable.Name
    Public Property Schema As String Implements Contracts.Data.ITable.Schema
    Public Property TableTypeName As String Implements Contracts.Data.ITable.TableTypeName

    Public ReadOnly Property TableType As Contracts.Data.DbTableType Implements Contracts.Data.ITable.TableType
        Get
            ' Only "BASE TABLE" and "VIEW" are recognised. Any other text, including Nothing,
            ' becomes Unknown.
            Select Case TableTypeName
                Case "BASE TABLE"
                    Return Contracts.Data.DbTableType.Table
                Case "VIEW"
                    Return Contracts.Data.DbTableType.View
                Case Else
                    Return Contracts.Data.DbTableType.Unknown
            End Select
        End Get
    End Property

    Public ReadOnly Property TableTypeDescription As String Implements Contracts.Data.ITable.TableTypeDescription
        Get
            ' The label is derived from the mapped TableType rather than the raw text, so the two
            ' always agree.
            Select Case TableType
                Case Contracts.Data.DbTableType.Table
                    Return "Access Tabelle"
                Case Contracts.Data.DbTableType.View
                    Return "Access Sicht"
                Case Else
                    Return "Access Unbekannt"
            End Select
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' The object shows as its table name wherever it is turned into text.
        Return Name
    End Function
End Class
