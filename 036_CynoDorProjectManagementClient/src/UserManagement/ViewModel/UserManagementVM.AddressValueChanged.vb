' Refreshes one of twenty cached lists of distinct, non-empty address values taken from the user
' table, choosing the list by a column name passed in. Each call opens its own data store from the
' application info and disposes it when the handler ends, so a list reflects the database at the
' moment of the call. Only the list that matches the name is replaced, and the other nineteen keep
' their previous contents.
Imports CynoDor.SharedUI
Imports CynoDor.ProjectBase
Imports CynoDor.SharedUI.Command
Imports CynoDor.ProjectBase.UserBase
Imports CynoDor.ProjectBase.Types.ManagementBase
Imports SharedUI = CynoDor.SharedUI.ViewModel
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.SharedUI.DragDrop
Imports [Shared] = CynoDor.Project.Management.Shared
Imports CynoDor.Contracts

Imports System.Windows
Imports System.Data.Entity
Imports Management = CynoDor.Project.Management.Client.UserManagement.ViewModel

Imports CynoDor.Project.ManagementData

Namespace UserManagement.ViewModel

    Partial Public Class UserManagementVM
        Inherits ViewModelBase
        Implements CynoDor.SharedUI.DragDrop.IDropTarget

#Region "Sortierung"

        ''' <summary>
        ''' colName is lowered before matching, so "AddressColumn7" and "ADDRESSCOLUMN7" both reach
        ''' the seventh case. It must not be Nothing, because ToLower is called on it directly.
        ''' </summary>
        Private Sub AddressValueChangedHandler(ByVal colName As String)

            ' The store is disposed at End Using, so each query has to be run inside this block.
            ' ToList forces that, and the finished list no longer depends on the store.
            Using DB_User As ManagementData.CynoDor_ProjektManagementDataStore = ApplicationInfo.GetInfo.ProjektManagementDataStore

                ' Matching is exact string equality on the lowered name. A name outside the twenty
                ' cases, such as "addresscolumn21" or an empty string, changes no list and leaves
                ' the handler without error.
                Select Case colName.ToLower

                    ' Every case uses the same query shape on its own column. Where drops empty
                    ' values, Group By merges duplicates, and selecting the key gives one entry
                    ' per distinct value.
                    Case "addresscolumn1"
                        ' Worked example: stored values "Berlin", "", "Berlin" and "Hamburg"
                        ' produce a list of two entries, "Berlin" and "Hamburg".
                        AddressValueList1 = (From c In DB_User.User Where c.AddressColumn1 <> "" Select c Group By AddressColumn1 = c.AddressColumn1 Into Group Select AddressColumn1).ToList

                    Case "addresscolumn2"
                        AddressValueList2 = (From c In DB_User.User Where c.AddressColumn2 <> "" Select c Group By AddressColumn2 = c.AddressColumn2 Into Group Select AddressColumn2).ToList

                    Case "addresscolumn3"
                        AddressValueList3 = (From c In DB_User.User Where c.AddressColumn3 <> "" Select c Group By AddressColumn3 = c.AddressColumn3 Into Group Select AddressColumn3).ToList

                    Case "addresscolumn4"
                        AddressValueList4 = (From c In DB_User.User Where c.AddressColumn4 <> "" Select c Group By AddressColumn4 = c.AddressColumn4 Into Group Select AddressColumn4).ToList

                    Case "addresscolumn5"
                        AddressValueList5 = (From c In DB_User.User Where c.AddressColumn5 <> "" Select c Group By AddressColumn5 = c.AddressColumn5 Into Group Select AddressColumn5).ToList

                    Case "addresscolumn6"
                        AddressValueList6 = (From c In DB_User.User Where c.AddressColumn6 <> "" Select c Group By AddressColumn6 = c.AddressColumn6 Into Group Select AddressColumn6).ToList

                    Case "addresscolumn7"
                        AddressValueList7 = (From c In DB_User.User Where c.AddressColumn7 <> "" Select c Group By AddressColumn7 = c.AddressColumn7 Into Group Select AddressColumn7).ToList

                    Case "addresscolumn8"
                        AddressValueList8 = (From c In DB_User.User Where c.AddressColumn8 <> "" Select c Group By AddressColumn8 = c.AddressColumn8 Into Group Select AddressColumn8).ToList

                    Case "addresscolumn9"
                        AddressValueList9 = (From c In DB_User.User Where c.AddressColumn9 <> "" Select c Group By AddressColumn9 = c.AddressColumn9 Into Group Select AddressColumn9).ToList

                    ' Equality matching means "addresscolumn1" never catches "addresscolumn10" or
                    ' later names, even though it is a prefix of them.
                    Case "addresscolumn10"
                        AddressValueList10 = (From c In DB_User.User Where c.AddressColumn10 <> "" Select c Group By AddressColumn10 = c.AddressColumn10 Into Group Select AddressColumn10).ToList

                    Case "addresscolumn11"
                        AddressValueList11 = (From c In DB_User.User Where c.AddressColumn11 <> "" Select c Group By AddressColumn11 = c.AddressColumn11 Into Group Select AddressColumn11).ToList

                    Case "addresscolumn12"
                        AddressValueList12 = (From c In DB_User.User Where c.AddressColumn12 <> "" Select c Group By AddressColumn12 = c.AddressColumn12 Into Group Select AddressColumn12).ToList

                    Case "addresscolumn13"
                        AddressValueList13 = (From c In DB_User.User Where c.AddressColumn13 <> "" Select c Group By AddressColumn13 = c.AddressColumn13 Into Group Select AddressColumn13).ToList

                    Case "addresscolumn14"
                        AddressValueList14 = (From c In DB_User.User Where c.AddressColumn14 <> "" Select c Group By AddressColumn14 = c.AddressColumn14 Into Group Select AddressColumn14).ToList

                    Case "addresscolumn15"
                        AddressValueList15 = (From c In DB_User.User Where c.AddressColumn15 <> "" Select c Group By AddressColumn15 = c.AddressColumn15 Into Group Select AddressColumn15).ToList

                    Case "addresscolumn16"
                        AddressValueList16 = (From c In DB_User.User Where c.AddressColumn16 <> "" Select c Group By AddressColumn16 = c.AddressColumn16 Into Group Select AddressColumn16).ToList

                    Case "addresscolumn17"
                        AddressValueList17 = (From c In DB_User.User Where c.AddressColumn17 <> "" Select c Group By AddressColumn17 = c.AddressColumn17 Into Group Select AddressColumn17).ToList

                    Case "addresscolumn18"
                        AddressValueList18 = (From c In DB_User.User Where c.AddressColumn18 <> "" Select c Group By AddressColumn18 = c.AddressColumn18 Into Group Select AddressColumn18).ToList

                    Case "addresscolumn19"
                        AddressValueList19 = (From c In DB_User.User Where c.AddressColumn19 <> "" Select c Group By AddressColumn19 = c.AddressColumn19 Into Group Select AddressColumn19).ToList

                    ' The twentieth column is the highest this handler serves. Adding a column
                    ' needs a new case here as well as a matching list property and column.
                    Case "addresscolumn20"
                        ' The list property is assigned a new list rather than updated in place,
                        ' so anything bound to it sees the whole list replaced.
                        AddressValueList20 = (From c In DB_User.User Where c.AddressColumn20 <> "" Select c Group By AddressColumn20 = c.AddressColumn20 Into Group Select AddressColumn20).ToList

                End Select

            End Using

        End Sub

#End Region

    End Class

End Namespace
