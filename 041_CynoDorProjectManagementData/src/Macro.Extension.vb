' Extends the Macro entity with a name-based ToString, flags that match the name, and a typed view
' of the nullable Type value. LazyLoad calls LazyLoad on each related reference and collection,
' and then on the references nested inside them.
Imports CynoDor.Data
Imports CynoDor.Extensions

Partial Public Class Macro

#Region " Eigenschaften "

    Property FilePathId As Guid

#End Region

#Region " Methoden "

    Public Overrides Function ToString() As String
        Return Name
    End Function

#End Region

#Region " Extension "

    Public ReadOnly Property IsAutoStart As Boolean
        Get
            Return Name.IsEqual("autostart", True)
        End Get
    End Property

    Public ReadOnly Property IsAutoEnde As Boolean
        Get
            Return Name.IsEqual("autoende", True)
        End Get
    End Property

    Property MacroType As MacroTypeEnum
        Get
            ' A Nothing Type reads as 0, so the getter returns CType(0, MacroTypeEnum).
            Return CType(Type.GetValueOrDefault, MacroTypeEnum)
        End Get
        Set(value As MacroTypeEnum)
            Type = value
        End Set
    End Property

#End Region

#Region " Methoden "


    Public Sub LazyLoad()

        FilePathReference.LazyLoad
        MacroUser.LazyLoad
        MacroUserGroup.LazyLoad
        GroupMacro.LazyLoad()
        For Each item In GroupMacro
            item.GroupReference.LazyLoad
        Next

        TableRelationReference.LazyLoad

        ' The TableRelation getter reads TableRelationReference.Value, so that reference is loaded
        ' before this test. When no relation exists, both table references are skipped.
        If TableRelation.IsNotNull Then
            TableRelation.DestinationTableReference.LazyLoad
            TableRelation.SourceTableReference.LazyLoad
        End If

    End Sub

#End Region

End Class
