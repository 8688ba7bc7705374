' An edit box that, when built with control info and a KarteiBL, checks that each column in the
' control's ColList exists in the dialog's table as a memo column of width 254. When a column
' fails, the warning for the first failing column is shown with a general notice added, and the
' control is disabled. The check passes without looking at any column when the list is empty or
' the table is not open.
Namespace Controls

    Friend Class MultiTextBox
        Inherits EditBox

        Private ReadOnly _karteiBl As KarteiBL
        Private ReadOnly _ctlInfo As GcfControlInfo

        Sub New()
            Try
                InitializeComponent()
                ' Both fields are set only by the constructor that takes arguments, so here they
                ' are still Nothing and Init is skipped.
                If _karteiBl IsNot Nothing AndAlso _ctlInfo IsNot Nothing Then Init()
            Catch ex As Exception
                Throw New Fehler.DeveloperException(CtlInfo, ex)
            End Try
        End Sub

        Sub New(ctlInfo As GcfControlInfo, karteibl As KarteiBL)
            MyBase.New(ctlInfo, karteibl)
            Try
                ' The fields are stored before Init runs, because Init reads both of them.
                _karteiBl = karteibl
                _ctlInfo = ctlInfo
                InitializeComponent()
                Init()
            Catch ex As Exception
                Throw New Fehler.DeveloperException(CtlInfo, ex)
            End Try
        End Sub

        Private Sub Init()
            Dim errMsg As String = ""
            Dim linkTab As String = _karteiBl.DlgInfo.Tabelle
            Dim strColList As String = _ctlInfo.GetFunktionItemValue(CynoDor.Contracts.Developer.IGcfControlInfo.ItemNameEnum.ColList)
            ' The warning for the first failing column gets a general notice appended before it is
            ' shown.
            If Not CheckMemoFeldSpalten(linkTab, strColList, errMsg) Then
                errMsg &= Environment.NewLine & CynoDor.Resources.Resources.WRN_0056
                CynoDor.Win.Dialogs.MessageBox.ShowInfo(errMsg)
                ' A failed check disables the control instead of throwing.
                Enabled = False
            End If
        End Sub

        Protected Function CheckMemoFeldSpalten(ByVal linkTab As String, ByVal colList As String, ByRef errMsg As String) As Boolean
            Dim gisTab As Integer
            Dim gis As CynoDor.Contracts.Gis.IGisData = _karteiBl.DataGIS

            ' An empty list or a closed table counts as passing and leaves errMsg as it was passed
            ' in.
            If colList = "" Then Return True
            If Not gis.Table(linkTab).Open Then Return True
            ' The list is split on commas only, e.g. "Memo1,Memo2" checks Memo1 and then Memo2,
            ' stopping at the first failure.
            Dim cols() As String = colList.Split(CChar(","))
            For Each col As String In cols
                ' SpaltenListe zulässig in GCF aber nicht in GIS
                errMsg = ""

                ' Existence is checked first; the type and then the width are checked only for
                ' columns that exist.
                If Not gis.Table(linkTab).Column(col).Exists Then
                    errMsg = String.Format(CynoDor.Resources.Resources.WRN_0048, linkTab, col)
                Else
                    ' Spaltenname geändert oder gelöscht
                    If gis.Table(linkTab).Columns.Count < gisTab Then
                        errMsg = String.Format(CynoDor.Resources.Resources.WRN_0048, linkTab, col)
                    Else
                        ' Spaltenattribute geändert
                        If gis.Table(linkTab).Column(col).DataTyp <> CynoDor.Contracts.Gis.IGisData.ITable.IColumn.ColDataType.TypeMemo Then
                            errMsg = String.Format(CynoDor.Resources.Resources.WRN_0049, linkTab, col)
                        Else
                            ' A memo column passes only if its width is exactly 254.
                            If gis.Table(linkTab).Column(col).Width <> 254 Then
                                errMsg = String.Format(CynoDor.Resources.Resources.WRN_0049, linkTab, col)
                            End If
                        End If
                    End If
                End If
                ' Fehlermeldungen ausgeben
                If errMsg <> "" Then Return False
            Next
            ' Reached only when every column passed, in which case errMsg is empty.
            Return True
        End Function

    End Class

End Namespace
