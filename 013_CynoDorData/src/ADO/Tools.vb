Namespace ADO
  Public Class Tools

#Region "Methodes"

    ''' <summary>
    ''' Wrapt einen String in Hochkommata, ersetzt Hochkommata innerhalb des Strings durch doppelte Hochkommata.
    ''' </summary>
    ''' <param name="value">String den man in Hochkommatas wrappen will.</param>
    ''' <returns>Gewrappter String.</returns>
    ''' <remarks>Dieser String wird direkt in einem Sql-Statement verwendet.</remarks>
    Public Shared Function HQ(ByRef value As String) As String
      ' Each single quote is doubled so the value stays one SQL string literal. For example,
      ' O'Neil becomes 'O''Neil'.
      Return "'" & value.Replace("'", "''") & "'"
    End Function

    ''' <summary>
    ''' Adding dt to ds fails if ds already holds a table of the same name. The settings below are
    ''' then looked up again by that name.
    ''' </summary>
    Public Shared Sub AddDataTable(ByVal dt As DataTable, ByRef ds As DataSet)
      'Berechtigungseinstellungen merken.
      Dim allowNew As Boolean = dt.DefaultView.AllowNew
      ' These view flags are captured before the Add so they can be written back afterwards.
      Dim allowEdit As Boolean = dt.DefaultView.AllowEdit
      Dim allowDelete As Boolean = dt.DefaultView.AllowDelete

      'DataTable zum DataSet hinzufügen.
      '  BUG: Das Hinzufügen zum DataSet bewirkt, dass die Berechtigungseinstellungen für Neu, Ändern und Löschen wieder zurückgesetzt werden.
      ds.Tables.Add(dt)

      'Berechtigungseinstellungen wieder herstellen.
      ds.Tables(dt.TableName).DefaultView.AllowNew = allowNew
      ds.Tables(dt.TableName).DefaultView.AllowEdit = allowEdit
      ds.Tables(dt.TableName).DefaultView.AllowDelete = allowDelete
    End Sub

#End Region

  End Class
End Namespace
