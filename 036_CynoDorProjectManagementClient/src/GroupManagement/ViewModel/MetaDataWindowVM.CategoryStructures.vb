' Builds the lists of metadata entries shown in the metadata window and answers autocomplete
' queries from them. UserCategorylist takes the "User" metadata configurations from the data
' store, removes those the current user already has visible values for, and passes the rest to
' CategoryList. CategoryList then groups the entries by the class's MetadataCategories. GetItems
' searches the MetadataCategoryMembers list by name. Both list builders report an exception
' through Message.Show and return Nothing, so callers must handle a Nothing result.
Imports CynoDor.Extensions
Imports CynoDor.Project.Management.Client.Fehler
Imports CynoDor.Project.Management.Client.GroupManagement.Model
Imports CynoDor.Project.Management.NetData
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.SharedUI.AutoComplete.Providers

Namespace GroupManagement.ViewModel
    Partial Public Class MetaDataWindowVM
        Inherits ViewModelBase
        Implements IAutoCompleteDataProvider

#Region " Structures "

#Region " Categories "
        ''' <summary>
        ''' A named category with the metadata entries grouped under it.
        ''' </summary>
        Public Class MetadataCategory
            Public Property Name As String
            Public Property MetadataCategoryMembers As New List(Of MetadataCategoryMember)
        End Class


#End Region

#Region " Member MetadataMember"

        ''' <summary>
        ''' Category is the group the entry was placed in. DisplayCategory keeps the configuration's
        ''' own category, which can be Nothing or empty for general entries.
        ''' </summary>
        Public Class MetadataCategoryMember
            Public Property Name As String
            Public Property Typ As String
            Public Property Hide As Boolean
            Public Property Cat As MetadataCategory
            Public Property Category As String
            Public Property DefaultValue As String
            Public Property Description As String
            Public Property DataType As String
            Public Property Values As String
            Public Property DisplayCategory As String
        End Class

#End Region

#End Region

#Region " Methoden "

        ''' <summary>
        ''' DataObjekt must hold a User, or the cast throws and the method returns Nothing.
        ''' </summary>
        Private Function UserCategorylist(pm As CynoDor_ProjektManagementDataStore, typ As String) As List(Of MetadataCategoryMember)
            Try
                Dim currentUser = CType(DataObjekt, User)
                ' Joins the user's metadata keys to configuration names, keeping only non-hidden
                ' "User" configurations already assigned to this user.
                Dim metadataM2PUser = (From g In pm.UserMetaData
                                Join m In pm.MetaDataConfig On g.Key Equals m.Name
                                Where g.User.UserID = currentUser.UserID AndAlso m.Typ = "User" AndAlso m.Hide = False
                                Select m).ToList

                Dim metadata = (From mdc In pm.MetaDataConfig Where mdc.Typ = "User").ToList

                ' Leaves the "User" configurations this user has no visible value for yet.
                Dim metadataprocessed = metadata.Except(metadataM2PUser)


                Return CategoryList(metadataprocessed, typ)

            Catch ex As Exception

                Message.Show(ex)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Entries whose category matches no name in MetadataCategories are left out. Without an
        ''' "Allgemein" category, uncategorized entries are dropped as well.
        ''' </summary>
        Private Function CategoryList(daten3 As IEnumerable(Of MetaDataConfig), typ As String) As List(Of MetadataCategoryMember)
            Try

                Dim result As New List(Of MetadataCategoryMember)

                For Each metadaCategory In MetadataCategories

                    If metadaCategory.Name.IsEqual("Allgemein") Then

                        ' "Allgemein" also takes entries with a Nothing or empty category. For
                        ' example, an entry with category Nothing lands here with Category and
                        ' DisplayCategory both Nothing.
                        result.AddRange((From mdc In daten3 Where mdc.Category Is Nothing OrElse mdc.Category.IsEqual("Allgemein") OrElse mdc.Category = "" Order By mdc.Name Select mdc).ToList.Distinct.Select(Function(mdc) New MetadataCategoryMember With {
                        .Name = mdc.Name,
                        .Category = mdc.Category,
                        .Description = mdc.Description,
                        .DataType = mdc.DataType,
                        .Values = mdc.Values,
                        .DisplayCategory = mdc.Category,
                        .Typ = mdc.Typ
                       }))
                    Else

                        ' Other categories need an exact match, and Category is set to the group
                        ' name.
                        result.AddRange((From mdc In daten3 Where mdc.Category = metadaCategory.Name Order By mdc.Name Select mdc).ToList.Distinct.Select(Function(mdc) New MetadataCategoryMember With {
                        .Name = mdc.Name,
                        .Category = metadaCategory.Name,
                        .Description = mdc.Description,
                        .DataType = mdc.DataType,
                        .Values = mdc.Values,
                        .DisplayCategory = mdc.Category,
                        .Typ = mdc.Typ
                       }))
                    End If

                Next

                Dim final As New List(Of MetadataCategoryMember)
                final.AddRange(result.Distinct)

                Return final

            Catch ex As Exception
                Message.Show(ex)

                Return Nothing
            End Try
        End Function

#End Region

#Region "IAutoCompleteDataProvider"

        ''' <summary>
        ''' Matching is a case-sensitive substring test on Name. Results keep the list order, are
        ''' capped at maxResults, and the query runs only when it is enumerated.
        ''' </summary>
        Public Function GetItems(textPattern As String, maxResults As Integer) As IEnumerable(Of String) Implements IAutoCompleteDataProvider.GetItems

            Return From lc In MetadataCategoryMembers Where lc.Name.Contains(textPattern) Select lc.Name Take maxResults

        End Function

#End Region
    End Class

End Namespace
