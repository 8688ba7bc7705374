' Observable list of column view items for a table, refilled from the corrected column infos the
' business layer returns, in sequence-number order.
Imports System.Collections.ObjectModel
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.ManagementData

Namespace ViewModel
Public Class ColumnInfoVICollection
 Inherits ObservableCollection(Of ColumnInfoVI)
 Public Sub New()
 End Sub
 Public Sub New(list As IEnumerable(Of ColumnInfoVI))
  MyBase.New(list)
 End Sub
 Public Function Correct(management As ProjektManagementDataStoreBL, tbl As Table, doResetOrder As Boolean, doCorrectData As Boolean) As String
  Dim correctedText As String = String.Empty
  Dim correctedColumnInfos = New ColumnInfoBL(management.DataStore).GetCorrectedColumnInfos(tbl, doResetOrder, doCorrectData, correctedText)
  ' Items are sorted ascending by SequenceNumber before wrapping, so the list order matches the
  ' corrected column order.
  Dim sorted = (From ci In correctedColumnInfos Order By ci.SequenceNumber).Select(Function(ci) New ColumnInfoVI(ci))
  ' Clearing and re-adding in place keeps existing bindings attached to this same collection.
  Clear()
  For Each ci In sorted
   Add(ci)
  Next
  Return correctedText
 End Function
End Class
End Namespace
