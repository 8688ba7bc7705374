Imports CynoDor.Contracts.Gis


Namespace Gis.MapInfo
    Partial Public Class Application
        Inherits BaseApplicationGis

        Private Class TablesInfo
            Inherits BaseApplicationGis.BaseTablesInfo


            Public Sub New(ByVal dataGis As Application)
                _MiAppGis = dataGis
            End Sub

            Private ReadOnly Property MiAppGis As Application
                Get
                    Return _MiAppGis
                End Get
            End Property

            Public Overrides ReadOnly Property Count As Integer
                Get
                    Return Integer.Parse(MiAppGis.MiEval("Numtables()", False))
                End Get
            End Property

            Public Overrides Function GetList() As List(Of String)
                Return GetList(True)
            End Function

            Public Overrides Function GetList(includeTemporary As Boolean) As System.Collections.Generic.List(Of String)
                Dim tableAliasList As New System.Collections.Generic.List(Of String)
                ' The loop bound calls Count only once, at loop start. Tables opened during the
                ' loop are not visited.
                For ixTable As Integer = 1 To Count
                    Dim includeTable As Boolean = False
                    Dim tableAlias As String = MiAppGis.MiEval(String.Format("TableInfo({0}, {1})", ixTable, 1), True)
                    ' The comparison ignores case, so "selection" is skipped as well.
                    If Not tableAlias.IsEqual("Selection", True) Then
                        If includeTemporary Then
                            includeTable = True
                        Else
                            includeTable = Not MiAppGis.MiEval(String.Format("TableInfo({0}, {1})", tableAlias, 7), False).ToBool
                        End If
                    End If
                    If includeTable Then tableAliasList.Add(tableAlias)
                Next

                Return tableAliasList
            End Function


        End Class

    End Class
End Namespace
