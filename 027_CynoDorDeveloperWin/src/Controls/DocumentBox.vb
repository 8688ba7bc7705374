' DocumentBox shows one control's document rows in a grid and hands the grid's events to KarteiBL.
' Selection, adding, editing and deleting the last row each notify KarteiBL or ask it for data,
' and its answers become file names, paths and DocumentData objects for the grid. InitializeData
' loads the rows and optional column definitions through BL and binds them to the grid, and
' ResetData unbinds them. SetIsReadOnly switches grid editing off, or restores the grid
' permissions it saw on its first call.
Imports CynoDor.Developer.Win.Controls
Imports CynoDor.Win.Controls
Imports CynoDor.Win.Dialogs.DocumentDLG
Imports CynoDor.Contracts.Developer

Namespace Controls
Partial Class DocumentBox
  Inherits BaseBox
  Implements IDeveloperDataControl


#Region "Member"

  ''' <summary>
  ''' Filled by InitializeData; its TableName is the selection name used to look up the base table.
  ''' </summary>
  Private _dataTable As DataTable
  ''' <summary>
  ''' These three are held per DocumentBox, so the grid values seen by its first SetReadOnly
  ''' call are the ones this instance restores.
  ''' </summary>
  Private _allowDelete As Boolean?
  Private _allowEdit As Boolean?
  Private _allowNew As Boolean?

#End Region

  ''' <summary>
  ''' Sets only the hidden key column; InitGrid is not run and no KarteiBL is passed to the base.
  ''' </summary>
  Public Sub New(ByVal gisKeyColName As String)
    MyBase.New(gisKeyColName)
    Me.InitializeComponent()
    Me.DocumentGrid.HiddenColName = gisKeyColName
  End Sub

  'Neuer Konstruktor, der die facelift-codeconform ist!


  Friend Sub New(ByVal ctlInfo As GcfControlInfo, ByVal karteiBL As KarteiBL)
    MyBase.New(ctlInfo, karteiBL, BaseBox.BoxTyp.DocumentBox)
    ' Any failure during setup is rethrown as a DeveloperException carrying this control's
    ' CtlInfo.
    Try
      InitializeComponent()
      InitGrid()
    Catch ex As Exception
      Throw New Fehler.DeveloperException(CtlInfo, ex)
    End Try
  End Sub

#Region "Functions and Subs"

  Private Sub InitGrid()
    ' The argument is a comparison, so it is True only when this box itself is docked Fill.
    DocumentGrid.InitDockStyle(Dock = DockStyle.Fill)
    ' The first three arguments are the negations of the box's AllowNew, AllowDelete and
    ' AllowEdit.
    DocumentGrid.InitCtlLayout(Not AllowNew, _
                               Not AllowDelete, _
                               Not AllowEdit, True)
    DocumentGrid.HiddenColName = KarteiBL.DataGIS.KeyColName
  End Sub

  Private Sub DeleteEventHandler(ByVal index As Integer, ByVal currentRow As DataRow) Handles DocumentGrid.RowDeleteEvent
    ' Exceptions are shown to the user rather than rethrown, because this runs from a grid event.
    Try
      DocumentGrid.DeleteActiveRow()
    Catch ex As Exception
      ApplicationInfoDev.GetInfo.Message.Show(ex)
    End Try
  End Sub

  Private Sub GridRowCountChanged(ByVal count As Int32) Handles DocumentGrid.RowCountChanged
    Try
      SetBoxHeaderWithNameAndCount(count)
    Catch ex As Exception
      ApplicationInfoDev.GetInfo.Message.Show(ex)
    End Try
  End Sub

  Private Sub GridGetDocumentFile(ByVal index As Integer, ByVal selName As String, ByRef filename As String) Handles DocumentGrid.GetDocumentFile
    ' The result goes back to the grid through the ByRef parameter.
    filename = KarteiBL.GetDocumentBoxFile(CtlInfo, index)
  End Sub

  Private Sub GridGetDocumentPath(ByVal index As Integer, ByVal selName As String, ByRef pathName As String) Handles DocumentGrid.GetDocumentPath
    pathName = KarteiBL.GetDocumentBoxFilePath(CtlInfo)
  End Sub

  Private Sub GridAddNewDocument(ByRef docData As DocumentData, _
                                 ByVal selectionTableName As String) Handles DocumentGrid.AddNewDocument

    ' A value is added in KarteiBL first, and only then is the path taken for the new
    ' DocumentData.
    KarteiBL.AddDocumentBoxValue(CtlInfo)

    docData = New DocumentData With {.Path = KarteiBL.GetDocumentBoxFilePath(CtlInfo),
                                     .AllowEdits = Not KarteiBL.IsReadOnly,
                                     .Caption = Lbl1.Text
                                    }

  End Sub

  Private Sub GridEditDocument(ByRef docData As DocumentData, _
                               ByVal selectionTableName As String) Handles DocumentGrid.EditDocument
    ' Unlike the add case, this also passes on the grid's current AllowDelete.
    docData = New DocumentData With {.Path = KarteiBL.GetDocumentBoxFilePath(CtlInfo),
                                    .AllowEdits = Not KarteiBL.IsReadOnly,
                                    .Caption = Lbl1.Text,
                                    .AllowDelete = Me.DocumentGrid.AllowDelete
                                   }
  End Sub

  Private Sub IndexSelectedHandler(ByVal index As Integer, _
                                   ByVal ctlIsActive As Boolean, _
                                   ByVal currentRow As DataRow) Handles DocumentGrid.RowSelectedEvent
    Try
      KarteiBL.DocumentBoxIndexChanged(CtlInfo, index, ctlIsActive)
    Catch ex As Exception
      ApplicationInfoDev.GetInfo.Message.Show(ex)
    End Try
  End Sub

  Private Sub GridLastDocumentDeleted() Handles DocumentGrid.LastDocumentDeleted
    Try
      ' Index -1 tells KarteiBL that no row is selected any more.
      KarteiBL.DocumentBoxIndexChanged(CtlInfo, -1, True) ' Der Status MUSS aktiv sein, da der Use nur aktivieren und löschen kann!
    Catch ex As Exception
      ApplicationInfoDev.GetInfo.Message.Show(ex)
    End Try
  End Sub

  Private Sub SetIsReadOnly(ByVal value As Boolean) Handles MyBase.SetReadOnly

    'Beim erstmaligen Aufruf die Werte zwischenspeichern
    'Hintergrund:
    ' Wird die DocumentBox mehrmals geöffnet und geschlossen, 
    ' wird diese Routine mehrmals aufgerufen. Die Werten würden
    ' immer überschrieben, da der Status der Grids in der DB
    ' gespeichert wird. Und diese ist dann falsch.
    If Not _allowDelete.HasValue Then
      _allowDelete = Me.DocumentGrid.AllowDelete
    End If
    If Not _allowEdit.HasValue Then
      _allowEdit = Me.DocumentGrid.AllowEdit
    End If
    If Not _allowNew.HasValue Then
      _allowNew = Me.DocumentGrid.AllowNew
    End If

    ' Example: the grid starts with AllowNew True and AllowDelete False. Calling with True sets
    ' all three to False, and a later call with False restores True and False instead of leaving
    ' everything off.
    If value Then
      'Eine Änderung an der Readonly Einstellung der DocumentBox hat Einfluss auf die entsprechenden Eigenschaften des Grids
      Me.DocumentGrid.AllowDelete = Not value
      Me.DocumentGrid.AllowEdit = Not value
      Me.DocumentGrid.AllowNew = Not value
    Else
      'alten Wert vor AppDev-Änderung wiederherstellen
      Me.DocumentGrid.AllowDelete = _allowDelete.Value
      Me.DocumentGrid.AllowEdit = _allowEdit.Value
      Me.DocumentGrid.AllowNew = _allowNew.Value
    End If
  End Sub

  Friend Sub InitializeData() Implements CynoDor.IDeveloperDataControl.InitializeData
    Try

      Dim columnsToShow As List(Of GcfDialogInfo.Column) = Nothing
      ' columnsToShow is filled through the ByRef argument; if it comes back Nothing, the grid
      ' keeps its existing ColumnsList and receives Nothing as its column list.
      _dataTable = BL.GetDocumentBoxValues(CtlInfo, columnsToShow)

      Dim grdColumns As List(Of BaseGrid.Column) = Nothing

      If columnsToShow.IsNotNull() Then
        grdColumns = (From col As GcfDialogInfo.Column In columnsToShow
                      Select New BaseGrid.Column With {.Name = col.Name,
                                                       .Alias = col.Alias,
                                                       .Format = col.Format}).ToList()
        Me.DocumentGrid.ColumnsList = grdColumns
      End If

      Dim baseTableName As String = KarteiBL.GetBaseTableNameFromSelectionName(_dataTable.TableName)
      Me.DocumentGrid.InitializeData(_dataTable, baseTableName, grdColumns, KarteiBL.DataGIS)

    Catch ex As Exception
      Throw New Fehler.DeveloperException(CtlInfo, ex)
    End Try
  End Sub

  Friend Sub ResetData() Implements CynoDor.IDeveloperDataControl.ResetData
    Try
      ' Only the binding is cleared; _dataTable and the cached permission flags stay, so a later
      ' InitializeData rebinds with fresh data.
      DocumentGrid.Grid.DataSource = Nothing
    Catch ex As Exception
      Throw New Fehler.DeveloperException(CtlInfo, ex)
    End Try
  End Sub

#End Region


End Class
End Namespace
