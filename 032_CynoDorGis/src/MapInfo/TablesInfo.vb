' Lists the tables open in MapInfo by their one-based position and reports how many there are
' through Numtables(). GetList always skips the table named Selection and, when temporary tables
' are excluded, asks TableInfo attribute 7 for each remaining table.
Namespace MapInfo
Partial Public Class Application
    Inherits BaseApplicationGis

    Private Class TablesInfo
        Inherits BaseTablesInfo

        Private ReadOnly Property MiAppGis As Application

        Public Sub New(ByVal dataGis As Application)
            MiAppGis = dataGis
        End Sub

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return Integer.Parse(MiAppGis.MiEval("Numtables()", False))
            End Get
        End Property

        Public Overrides Function GetList() As List(Of String)
            Return GetList(True)
        End Function

        Public Overrides Function GetList(ByVal includeTemporary As Boolean) As List(Of String)
            Dim tableList As New List(Of String)
            For i As Integer = 1 To Count
                Dim addTable As Boolean = False
                Dim tableName As String = MiAppGis.MiEval($"TableInfo({i}, {1})")
                ' The Selection table is left out even when temporary tables are requested.
                If Not tableName.IsEqual("Selection", True) Then
                    If includeTemporary Then
                        addTable = True
                    Else
                        addTable = Not MiAppGis.MiEval($"TableInfo({tableName}, {7})", False).ToBool
                    End If
                End If
                If addTable Then
                    tableList.Add(tableName)
                End If
            Next
            Return tableList
        End Function
    End Class

End Class
End Namespace
