' Extends the base document dialog so that date/time columns get an Infragistics date editor whose
' input mask depends on the column's type in the GIS data, and so that the dialog reopens where it
' was last closed. AddCustomControl looks up each column in DataGis by table and column name, so
' the constructor must supply it. The position is saved on Closed and restored in the load
' override, both under the application name and the key "DocumentDLG".
Imports System.Collections.Generic
Imports CynoDor.Contracts.Gis

Namespace Win.Dialogs
Partial Public Class DocumentDLG
    Inherits CynoDor.Win.Dialogs.DocumentDLG


    Sub New(ByVal docData As DocumentData, _
            ByVal tabFileHandler As TabFileHandlerDelegate, _
            ByVal protectedColumns As List(Of String), _
            ByVal gisKeyColName As String, _
            ByVal dataGis As IGisData)
        MyBase.New(docData, tabFileHandler, protectedColumns, gisKeyColName)

        ' Official designer code
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.DataGis = dataGis
        AddHandler Me.Closed, AddressOf Me.Form_Closed

    End Sub

    Public Property DataGis() As IGisData
    Private _appName As String
    Private ReadOnly Property AppName() As String
        Get
            ' The application name is fetched on first use and cached for later calls.
            If _appName.IsNull Then _appName = ApplicationInfoDev.GetInfo.AppName
            Return _appName
        End Get
    End Property

    ''' <summary>
    ''' Only DateTime columns replace ctl; columns of any other type leave it as passed in.
    ''' </summary>
    Protected Overrides Sub AddCustomControl(ByRef ctl As System.Windows.Forms.Control, ByVal col As System.Data.DataColumn)
        Select Case col.DataType.FullName
            Case "System.DateTime"
                Dim ctldate As New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor

                ctldate.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.OnMouseEnter
                ' GIS column types other than the three below keep the editor's default mask.
                Select Case DataGis.Table(col.Table.TableName).Column(col.ColumnName).DataTyp

                    Case Contracts.Gis.IGisData.ITable.IColumn.ColDataType.Date
                        ctldate.MaskInput = "{date}"
                    Case Contracts.Gis.IGisData.ITable.IColumn.ColDataType.DateTimestampISO
                        ctldate.MaskInput = "{date} {longtime}"
                    Case Contracts.Gis.IGisData.ITable.IColumn.ColDataType.Timestamp
                        ctldate.MaskInput = "{longtime}"
                        ' Timestamp columns are edited as time only, so the calendar drop-down
                        ' button is hidden.
                        ctldate.DropDownButtonDisplayStyle = Infragistics.Win.ButtonDisplayStyle.Never
                End Select

                ctl = ctldate
        End Select
    End Sub

    Private Sub Form_Closed(sender As Object, e As EventArgs)
        CynoDor.DialogHelper.SaveLastPosition(Me, AppName, "DocumentDLG")
    End Sub

    Protected Overrides Sub DocumentDLGLoad(sender As Object, e As System.EventArgs)
        MyBase.DocumentDLGLoad(sender, e)
        ' The saved position is applied after the base load has run.
        CynoDor.DialogHelper.SetDialogToLastPosition(Me, AppName, "DocumentDLG")
    End Sub
End Class
End Namespace
