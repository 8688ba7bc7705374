' Reads, writes and deletes per-user key/value settings, optionally narrowed to one application.
' The read overloads that take a User search its in-memory collection when it is loaded and
' otherwise fall back to the name-based overloads, which open a fresh data store. Reads and
' deletes compare keys, names and application names after lowercasing, while AddUpdateUserAppData
' compares exactly. Deletes run as instance methods on a short-lived UserAppDataBL that the shared
' wrappers create and dispose.
Imports CynoDor.Contracts
Imports CynoDor.Shared
Imports CynoDor.Project.ManagementData


Partial Public Class UserAppDataBL
	Inherits BaseBL
	Public Sub New(pm As CynoDor_ProjektManagementDataStore)
		MyBase.New(pm)
	End Sub

	Public Shared Function GetUserAppDataValue(usr As User, appdataKey As UserAppDataKey) As String
		Dim lowerKey As String = appdataKey.ToString.ToLower
		If usr.UserAppData.IsLoaded Then
			' Application is ignored, so if the key exists for several applications the first row
			' in the collection wins; when nothing matches, FirstOrDefault yields Nothing, which
			' is handed to ConvertToString.
			Return usr.UserAppData.Where(Function(uad As UserAppData) uad.Key.ToLower = lowerKey).Select(
				Function(uad As UserAppData) uad.Value).FirstOrDefault.ConvertToString
		Else
			' Falling back to the name lookup lets a User whose collection was never loaded still
			' get a result, at the cost of a database query.
			Return GetUserAppDataValue(usr.Name, appdataKey)
		End If
	End Function

	Public Shared Function GetUserAppDataValue(usrName As String, appdataKey As UserAppDataKey) As String
		Dim lowerKey As String = appdataKey.ToString.ToLower
		Using pmds As CynoDor_ProjektManagementDataStore = ApplicationInfo.GetInfo.ProjektManagementDataStore
			' Both sides are lowercased, so "Admin" and "admin" refer to the same user here.
			Return (From uad As UserAppData In pmds.UserAppData
					  Where uad.User.Name.ToLower = usrName.ToLower AndAlso uad.Key.ToLower = lowerKey
				  Select uad.Value).FirstOrDefault.ConvertToString
		End Using
	End Function

	Public Shared Function GetUserAppDataValue(usr As User, appdataKey As UserAppDataKey, appKey As ApplicationNameKey) As String
		Dim lowerKey As String = appdataKey.ToString.ToLower
		Dim lowerApp As String = appKey.ToString.ToLower
		If usr.UserAppData.IsLoaded Then
			' Same as the two-argument version but also narrowed by application name; this reads
			' CynoDorApplication from each loaded row.
			Return usr.UserAppData.Where(Function(uad As UserAppData) uad.Key.ToLower = lowerKey AndAlso
																	  uad.CynoDorApplication.Name.ToLower = lowerApp
				).Select(Function(uad As UserAppData) uad.Value).FirstOrDefault.ConvertToString
		Else
			Return GetUserAppDataValue(usr.Name, appdataKey, appKey)
		End If
	End Function

	Public Shared Function GetUserAppDataValue(usrName As String, appdataKey As UserAppDataKey, appKey As ApplicationNameKey) As String
		Dim lowerKey As String = appdataKey.ToString.ToLower
		Dim lowerApp As String = appKey.ToString.ToLower
		Using pmds As CynoDor_ProjektManagementDataStore = ApplicationInfo.GetInfo.ProjektManagementDataStore
			Return (From uad As UserAppData In pmds.UserAppData
					  Where uad.User.Name.ToLower = usrName.ToLower AndAlso uad.Key.ToLower = lowerKey AndAlso
						  uad.CynoDorApplication.Name.ToLower = lowerApp Select uad.Value).FirstOrDefault.ConvertToString
		End Using
	End Function

	Public Shared Function GetUserAppDataProject(usr As User, key As UserAppDataKey) As List(Of String)
		Return GetUserAppData(usr, key, ApplicationNameKey.Project)
	End Function

	Public Shared Function GetUserAppDataCity(usr As User, key As UserAppDataKey) As List(Of String)
		Return GetUserAppData(usr, key, ApplicationNameKey.City)
	End Function

	Public Shared Function GetUserAppData(usr As User, key As UserAppDataKey, appName As ApplicationNameKey) As List(Of String)
		Return GetUserAppData(usr, key.ToString, appName.ToString)
	End Function

	''' <summary>
	''' Re-fetches the user by UserID in its own store, so the caller's object and its loading state
	''' do not matter. An unknown user gives an empty list, and every matching value is returned,
	''' not just the first.
	''' </summary>
	Private Shared Function GetUserAppData(usr As User, key As String, appName As String) As List(Of String)
		Using pmds As ProjektManagementDataStoreBL = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL
			Dim myUser As User = pmds.GetUser(usr.UserID)
			If myUser.IsNull Then Return New List(Of String)
			myUser.UserAppData.LazyLoad
			For Each tmp As UserAppData In myUser.UserAppData
				' Each application reference is loaded so the Where below can read
				' CynoDorApplication.Name in memory.
				tmp.CynoDorApplicationReference.LazyLoad
			Next
			Return myUser.UserAppData.Where(
				Function(d As UserAppData) d.Key.ToLower = key.ToLower AndAlso d.CynoDorApplication.Name.ToLower = appName.ToLower
			).Select(Function(d As UserAppData) d.Value).ToList
		End Using
	End Function

	''' <summary>
	''' Resolves an alias in two queries: first the user whose UserID entry equals the alias, then
	''' that user's IsAllowedForXML flag. Example: alias "ab" matches a row of user "Smith", whose
	''' flag reads "True", so "Smith" is returned; with no such flag "" is returned.
	''' </summary>
	Public Shared Function GetUserNameFromAlias(userAlias As String) As String
		Using pmds As CynoDor_ProjektManagementDataStore = ApplicationInfo.GetInfo.ProjektManagementDataStore
			Dim userIdKey As String = UserAppDataKey.UserID.ToString
			Dim _uid As String = (From uad As UserAppData In pmds.UserAppData Where uad.Key.ToLower = userIdKey.ToLower AndAlso uad.Value.ToLower = userAlias.ToLower Select uad.User.Name).FirstOrDefault
			' A missing, empty or whitespace-only name ends the lookup with an empty string.
			If _uid.IsEmpty OrElse _uid.Trim.IsEmpty Then Return ""
			Dim allowedKey As String = UserAppDataKey.IsAllowedForXML.ToString
			' False is passed as the fallback, so the user is only accepted when the flag converts
			' to True.
			Dim uisAllowed As Boolean = (From uad As UserAppData In pmds.UserAppData Where uad.Key.ToLower = allowedKey.ToLower AndAlso uad.User.Name.ToLower = _uid.ToLower Select uad.Value).FirstOrDefault.ConvertToBoolean(False)
			If Not uisAllowed Then Return ""
			Return _uid
		End Using
	End Function

	Public Shared Sub AddUpdateUserAppData(usr As User, appName As ApplicationNameKey, key As UserAppDataKey, value As String)
		AddUpdateUserAppData(usr, appName.ToString, key.ToString, value)
	End Sub

	Private Shared Sub AddUpdateUserAppData(usr As User, appName As String, key As String, value As String)
		Dim myUser As User
		Dim uad As IEnumerable(Of UserAppData)
		Try
			' A null or empty value removes the entry instead of storing an empty string.
			If String.IsNullOrEmpty(value) Then
				DeleteUserAppData(usr, appName, key)
			Else
				Using pmds As CynoDor_ProjektManagementDataStore = ApplicationInfo.GetInfo.ProjektManagementDataStore
					' First throws when no user has this UserID; the Catch below wraps that error.
					myUser = (From u As User In pmds.User Where u.UserID = usr.UserID Select u).First
					' The collection and each application reference are loaded first so the
					' Where below can read CynoDorApplication.Name in memory.
					myUser.UserAppData.Load()
					For Each tmp As UserAppData In myUser.UserAppData
						tmp.CynoDorApplicationReference.Load()
					Next
					' Unlike the reads and deletes, this match is case-sensitive, so a key
					' differing only in case adds a new row instead of updating.
					uad = myUser.UserAppData.Where(Function(uad2 As UserAppData) uad2.CynoDorApplication.Name = appName AndAlso uad2.Key = key).Select(Function(uad3 As UserAppData) uad3)
					If uad.Count > 0 Then
						uad.First.Value = value
					Else
						' First throws when no application has this exact name.
						Dim ga As CynoDorApplication = (From g As CynoDorApplication In pmds.CynoDorApplication Where g.Name = appName Select g).First
						Dim _uad As UserAppData = UserAppData.CreateUserAppData(Guid.NewGuid, key, value)
						_uad.CynoDorApplication = ga
						_uad.User = myUser
						pmds.AddToUserAppData(_uad)
					End If
					pmds.SaveChanges()
				End Using
			End If
		Catch ex As Exception
			' Every failure is rethrown with a message naming the user, keeping the original as
			' the inner exception.
			Throw New Exception(String.Format("Fehler bei der Aktualisierung der UserAppData des User {0}", usr.Name), ex)
		End Try
	End Sub

	Public Shared Function DeleteUserAppData(usr As User, appName As String, key As String) As Boolean
		Using bl As New UserAppDataBL(ApplicationInfo.GetInfo.ProjektManagementDataStore)
			Return bl.DeleteUserAppData(usr.UserID, key, appName)
		End Using
	End Function

	Public Shared Sub DeleteUserAppDataForAllUsers(key As String)
		Using bl As New UserAppDataBL(ApplicationInfo.GetInfo.ProjektManagementDataStore)
			bl.DeleteUserAppDataForAll(key)
		End Using
	End Sub

	''' <summary>
	''' Removes only the first matching row and reports True if one was deleted, False when none
	''' matched.
	''' </summary>
	Private Function DeleteUserAppData(userid As Guid, key As String, appName As String) As Boolean
		Dim successfullyDeleted As Boolean = False
		Dim uad As IQueryable(Of UserAppData) = From uad1 As UserAppData In DataStore.UserAppData
												Where uad1.User.UserID = userid AndAlso uad1.Key.ToLower = key.ToLower AndAlso uad1.CynoDorApplication.Name.ToLower = appName.ToLower
												Select uad1
		If uad.Count > 0 Then
			DataStore.DeleteObject(uad.First)
			SaveChanges()
			successfullyDeleted = True
		End If
		Return successfullyDeleted
	End Function

	Private Sub DeleteUserAppDataForAll(key As String)
		Dim uad As IQueryable(Of UserAppData) = From uad1 As UserAppData In DataStore.UserAppData
												Where uad1.Key.ToLower = key.ToLower
												Select uad1
		' The query is re-run on each pass, so one row is deleted and saved at a time until no row
		' with this key remains for any user or application.
		While uad.Count > 0
			DataStore.DeleteObject(uad.First)
			SaveChanges()
		End While
	End Sub

End Class
