' Edit box for memo text. When built with a KarteiBL and control info, it checks that every column
' listed in the KennungMemo function item exists in the dialog table, is alphanumeric and has
' width 254. On the first failing column, it shows that warning followed by WRN_0056 and disables
' itself. The parameterless constructor leaves both fields Nothing, so Init skips the check.
Imports CynoDor.Project.ManagementData.Config
Imports CynoDor.Win.Dialogs
Imports CynoDor.Contracts.Developer
Imports CynoDor.Contracts.Gis

Namespace Win.Controls
Friend Class MultiTextBox
  Inherits EditBox

  Private ReadOnly _karteiBl As KarteiBL
  Private ReadOnly _ctlInfo As GcfControlInfo

#Region "Init"

  Public Sub New()
    Try
      InitializeComponent()
      Init()
    Catch ex As Exception
      Throw New Fehler.DeveloperException(CtlInfo, ex)
    End Try
  End Sub
  Public Sub New(ctlInfo As GcfControlInfo, karteibl As KarteiBL)
    MyBase.New(ctlInfo, karteibl)
    Try
      ' Both fields are assigned before Init runs, since Init returns early while either is
      ' Nothing.
      _karteiBl = karteibl
      _ctlInfo = ctlInfo
      InitializeComponent()
      Init()
    Catch ex As Exception
      Throw New Fehler.DeveloperException(Me.CtlInfo, ex)
    End Try
  End Sub

#End Region

  Private Sub Init()

    If _karteiBl Is Nothing OrElse _ctlInfo Is Nothing Then Return
    Dim msg As String = ""
    Dim tab = _karteiBl.DlgInfo.Tabelle
    Dim ctlInf = _ctlInfo.GetFunktionItemValue(IGcfControlInfo.ItemNameEnum.KennungMemo)
    If Not CheckMemoFeldSpalten(tab, ctlInf, msg) Then
      msg += Environment.NewLine & CynoDor.Resources.Resources.WRN_0056
      MessageBox.ShowInfo(msg)
      Enabled = False
    End If

  End Sub

#Region "Check "

  ''' <summary>
  ''' Passes when the column list is empty or the table is not open. Otherwise it splits the list on
  ''' commas and checks each name in order. It returns False at the first column that is missing,
  ''' not alphanumeric, or not width 254, with errMsg holding that column's message.
  ''' </summary>
  Protected Function CheckMemoFeldSpalten(linkTab As String, colList As String, ByRef errMsg As String) As Boolean
    Dim gis = _karteiBl.DataGis
    Dim count As Integer
    Dim spText() As String

    If colList = "" Then Return True
    If Not gis.Table(linkTab).Open Then Return True

    spText = colList.Split(","c)
    For Each colName In spText
      ' Cleared per column, so a column that passes leaves no message from an earlier one.
      errMsg = ""
      If Not gis.Table(linkTab).Column(colName).Exists Then
        errMsg = String.Format(Resources.Resources.WRN_0048, linkTab, colName)
      Else
        If gis.Table(linkTab).Columns.Count < count Then
          errMsg = String.Format(Resources.Resources.WRN_0048, linkTab, colName)
        ElseIf gis.Table(linkTab).Column(colName).DataTyp <> IGisData.ITable.IColumn.ColDataType.eColAlphaNum Then
          errMsg = String.Format(Resources.Resources.WRN_0049, linkTab, colName)
        ElseIf gis.Table(linkTab).Column(colName).Width <> 254 Then
          errMsg = String.Format(Resources.Resources.WRN_0049, linkTab, colName)
        End If
      End If
      If errMsg <> "" Then
        Return False
      End If
    Next
    Return True
  End Function

#End Region

End Class
End Namespace
