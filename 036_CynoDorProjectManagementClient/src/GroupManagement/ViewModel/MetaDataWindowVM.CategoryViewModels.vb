' Defines tree-view view models for a metadata window: category nodes that build their member
' nodes, and member nodes that carry a metadata entry's fields for display. A named category loads
' its members, sorted and deduplicated, and expands itself; otherwise it becomes an empty node
' named "Allgemein". Each member receives the last metadata name so it can report whether it is
' the selected one. Both node kinds strip the "Group|" prefix and, when a colon remains, ask the
' data store's business layer for the display category.
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Client.GroupManagement.Extensions
Imports CynoDor.Project.Management.Shared
Imports CynoDor.SharedUI.AutoComplete.Providers
Imports CynoDor.SharedUI.ViewModel

Namespace GroupManagement.ViewModel
    Partial Public Class MetaDataWindowVM
        Inherits ViewModelBase
        Implements IAutoCompleteDataProvider

    End Class

#Region "GroupMetaData"

    Public Class MetaDataCategoryViewModel
        Inherits TreeViewItemViewModel
        Public Property LastMetadataName As String
        Public Property Name As String
        Public Property DisplayCategory As String
        Public Property Cat2 As MetaDataWindowVM.MetadataCategory
        Public Sub New(ByVal cat2 As MetaDataWindowVM.MetadataCategory, ByVal lastmetaname As String)
            MyBase.New(Nothing, True)
            ' A null or empty category leaves Cat2 unset, so LoadChildren adds nothing and the
            ' node stays collapsed.
            If cat2 Is Nothing Then
                Name = "Allgemein"
            ElseIf (Len(cat2.Name) = 0) Then
                Name = "Allgemein"
            Else
                Name = cat2.Name
                Me.Cat2 = cat2
                LoadChildren()
                IsExpanded = True
            End If
            LastMetadataName = lastmetaname
            ' Example: "Group|A:B" becomes "A:B", which contains a colon and is resolved through
            ' GetDisplayCategory. "Group|A" becomes "A" and is kept as is, although the store
            ' connection is still opened and disposed.
            DisplayCategory = Name.Replace("Group|", "")
            Using srv = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                If DisplayCategory.Contains(":") Then
                    DisplayCategory = srv.GetDisplayCategory(DisplayCategory)
                End If
            End Using
        End Sub
        Protected Overrides Sub LoadChildren()
            If (Cat2 Is Nothing) Then
                Return
            Else
                ' Distinct relies on the member type's own equality. Sorting by Name fixes the
                ' child order, and each child gets this category as its parent.
                For Each member In Cat2.MetadataCategoryMembers.Distinct.OrderBy(Function(m) m.Name).Select(Function(m) New MetaDataMemberViewModel(m, Me, LastMetadataName))
                    Children.Add(member)
                Next
            End If
        End Sub
    End Class

    Public Class MetaDataMemberViewModel
        Inherits TreeViewItemViewModel
        Public Property Category As String
        Public Property NameToCheck As String
        Public Property Name As String
        Public Property DataType As String
        Public Property Typ As String
        Public Property DefaultValue As String
        Public Property Description As String
        Public Property Hide As Boolean
        Public Property Values As String
        Public Property DisplayCategory As String

        ''' <summary>
        ''' This parentless overload does not set Category, Values or DisplayCategory, so they stay
        ''' Nothing.
        ''' </summary>
        Sub New(member As MetaDataWindowVM.MetadataCategoryMember, lastMetaName As String)
            MyBase.New(Nothing, False)
            Name = member.Name
            Typ = member.Typ
            Hide = member.Hide
            Description = member.Description
            DataType = member.DataType
            NameToCheck = lastMetaName
            DefaultValue = member.DefaultValue
        End Sub

        Sub New(member As MetaDataWindowVM.MetadataCategoryMember, parentCategory As MetaDataCategoryViewModel, lastMetaName As String)
            MyBase.New(parentCategory, True)
            Name = member.Name
            Typ = member.Typ
            Category = parentCategory.Name
            Hide = member.Hide
            Description = member.Description
            DataType = member.DataType
            NameToCheck = lastMetaName
            DefaultValue = member.DefaultValue
            Values = member.Values
            ' Same prefix stripping and colon lookup as the category, applied to the parent's raw
            ' name.
            DisplayCategory = Category.Replace("Group|", "")
            Using srv = ApplicationInfo.GetInfo().ProjektManagementDataStoreBL
                If DisplayCategory.Contains(":") Then
                    DisplayCategory = srv.GetDisplayCategory(DisplayCategory)
                End If
            End Using
        End Sub

        Public ReadOnly Property ToolTip As String
            Get
                ' Example: Description "Height", DataType "int", Values "1;2" gives "Height (int)
                ' Werte: 1;2". An empty DataType or Values drops its part.
                Return $"{Description}{If(DataType.IsNotEmpty(), $" ({DataType})", "")}{If(Values.IsNotEmpty(), $" Werte: {Values}", "")}"
            End Get
        End Property

        Public ReadOnly Property NameSelected As Boolean
            Get
                ' True only when this member's name equals the last metadata name handed down from
                ' the category.
                If (NameToCheck = Name) Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property


        ''' <summary>
        ''' Returns the bare Name, not the display category or the tooltip text.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Name
        End Function

    End Class

#End Region

End Namespace
