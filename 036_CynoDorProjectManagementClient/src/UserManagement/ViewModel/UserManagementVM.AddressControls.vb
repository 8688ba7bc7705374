' Reloads the user address field settings and suggestion lists from the project management data
' store into the view model. RefreshAddressControls opens one data context, reads twenty
' configuration rows by fixed Id into AdrConfig1 to AdrConfig20, and collects the distinct values
' stored in each of the twenty User address columns into AddressValueList1 to AddressValueList20.
' Each config slot is matched to the value list with the same number.
Imports CynoDor.SharedUI.ViewModel

Namespace UserManagement.ViewModel
Partial Public Class UserManagementVM
	Inherits ViewModelBase
	Implements CynoDor.SharedUI.DragDrop.IDropTarget

	''' <summary>
	''' Runs forty separate queries, one per config row and one per address column, so its cost
	''' grows with the number of users. It must be called again to see changes saved elsewhere,
	''' because it only updates the properties when it runs.
	''' </summary>
	Sub RefreshAddressControls()
		' The context is disposed at End Using. Every query below therefore finishes with First or
		' ToList, which runs it and materializes the results while the context is still open. A
		' deferred query kept in a property would fail when read after disposal.
		Using ent = ApplicationInfo.GetInfo.ProjektManagementDataStore
			' First throws InvalidOperationException if no row with the requested Id exists.
			' Configuration rows 1 through 20 are therefore a precondition, and a missing row
			' stops the refresh at that point.
			AdrConfig1 = (From a In ent.UserAddressDataConfig Where a.Id = 1 Select a).First
			AdrConfig2 = (From a In ent.UserAddressDataConfig Where a.Id = 2 Select a).First
			AdrConfig3 = (From a In ent.UserAddressDataConfig Where a.Id = 3 Select a).First
			AdrConfig4 = (From a In ent.UserAddressDataConfig Where a.Id = 4 Select a).First
			AdrConfig5 = (From a In ent.UserAddressDataConfig Where a.Id = 5 Select a).First
			AdrConfig6 = (From a In ent.UserAddressDataConfig Where a.Id = 6 Select a).First
			AdrConfig7 = (From a In ent.UserAddressDataConfig Where a.Id = 7 Select a).First
			AdrConfig8 = (From a In ent.UserAddressDataConfig Where a.Id = 8 Select a).First
			AdrConfig9 = (From a In ent.UserAddressDataConfig Where a.Id = 9 Select a).First
			AdrConfig10 = (From a In ent.UserAddressDataConfig Where a.Id = 10 Select a).First
			AdrConfig11 = (From a In ent.UserAddressDataConfig Where a.Id = 11 Select a).First
			AdrConfig12 = (From a In ent.UserAddressDataConfig Where a.Id = 12 Select a).First
			AdrConfig13 = (From a In ent.UserAddressDataConfig Where a.Id = 13 Select a).First
			AdrConfig14 = (From a In ent.UserAddressDataConfig Where a.Id = 14 Select a).First
			AdrConfig15 = (From a In ent.UserAddressDataConfig Where a.Id = 15 Select a).First
			AdrConfig16 = (From a In ent.UserAddressDataConfig Where a.Id = 16 Select a).First
			AdrConfig17 = (From a In ent.UserAddressDataConfig Where a.Id = 17 Select a).First
			AdrConfig18 = (From a In ent.UserAddressDataConfig Where a.Id = 18 Select a).First
			AdrConfig19 = (From a In ent.UserAddressDataConfig Where a.Id = 19 Select a).First
			AdrConfig20 = (From a In ent.UserAddressDataConfig Where a.Id = 20 Select a).First
			' Group By on the column followed by selecting only its key gives the distinct
			' non-empty values of that column. For example, three users holding Berlin, Berlin and
			' Bonn produce a two-entry list. No Order By is applied, so the order comes from the
			' data store.
			AddressValueList1 = (From c In ent.User Where c.AddressColumn1 <> "" Group By c.AddressColumn1 Into Group Select AddressColumn1).ToList
			AddressValueList2 = (From c In ent.User Where c.AddressColumn2 <> "" Group By c.AddressColumn2 Into Group Select AddressColumn2).ToList

			AddressValueList3 = (From c In ent.User Where c.AddressColumn3 <> "" Group By c.AddressColumn3 Into Group Select AddressColumn3).ToList
			AddressValueList4 = (From c In ent.User Where c.AddressColumn4 <> "" Group By c.AddressColumn4 Into Group Select AddressColumn4).ToList
			AddressValueList5 = (From c In ent.User Where c.AddressColumn5 <> "" Group By c.AddressColumn5 Into Group Select AddressColumn5).ToList
			AddressValueList6 = (From c In ent.User Where c.AddressColumn6 <> "" Group By c.AddressColumn6 Into Group Select AddressColumn6).ToList
			AddressValueList7 = (From c In ent.User Where c.AddressColumn7 <> "" Group By c.AddressColumn7 Into Group Select AddressColumn7).ToList
			AddressValueList8 = (From c In ent.User Where c.AddressColumn8 <> "" Group By c.AddressColumn8 Into Group Select AddressColumn8).ToList
			AddressValueList9 = (From c In ent.User Where c.AddressColumn9 <> "" Group By c.AddressColumn9 Into Group Select AddressColumn9).ToList
			AddressValueList10 = (From c In ent.User Where c.AddressColumn10 <> "" Group By c.AddressColumn10 Into Group Select AddressColumn10).ToList
			AddressValueList11 = (From c In ent.User Where c.AddressColumn11 <> "" Group By c.AddressColumn11 Into Group Select AddressColumn11).ToList
			AddressValueList12 = (From c In ent.User Where c.AddressColumn12 <> "" Group By c.AddressColumn12 Into Group Select AddressColumn12).ToList
			AddressValueList13 = (From c In ent.User Where c.AddressColumn13 <> "" Group By c.AddressColumn13 Into Group Select AddressColumn13).ToList
			AddressValueList14 = (From c In ent.User Where c.AddressColumn14 <> "" Group By c.AddressColumn14 Into Group Select AddressColumn14).ToList
			AddressValueList15 = (From c In ent.User Where c.AddressColumn15 <> "" Group By c.AddressColumn15 Into Group Select AddressColumn15).ToList
			AddressValueList16 = (From c In ent.User Where c.AddressColumn16 <> "" Group By c.AddressColumn16 Into Group Select AddressColumn16).ToList
			AddressValueList17 = (From c In ent.User Where c.AddressColumn17 <> "" Group By c.AddressColumn17 Into Group Select AddressColumn17).ToList
			AddressValueList18 = (From c In ent.User Where c.AddressColumn18 <> "" Group By c.AddressColumn18 Into Group Select AddressColumn18).ToList
			AddressValueList19 = (From c In ent.User Where c.AddressColumn19 <> "" Group By c.AddressColumn19 Into Group Select AddressColumn19).ToList
			' The twentieth list ends the set. Adding another address column would need its own
			' config row, its own value list and its own query line here.
			AddressValueList20 = (From c In ent.User Where c.AddressColumn20 <> "" Group By c.AddressColumn20 Into Group Select AddressColumn20).ToList
		End Using
	End Sub

End Class
End Namespace
