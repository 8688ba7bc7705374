''' <summary> 
''' Used to describe the enum with how it should be displayed on the UI 
''' </summary> 
<AttributeUsage(AttributeTargets.Field)>
Public Class ToolTipAttribute
    Inherits Attribute
    ''' <summary>
    ''' Applies to fields, including enum members. It pairs a display description with a tooltip
    ''' text.
    ''' </summary>
    Public Sub New(ByVal description As String, ByVal tooltip As String)
        _Description = description
        _ToolTip = tooltip
    End Sub
    Public Property Description As String
    Public Property ToolTip As String
End Class

''' <summary>
''' This is Friend, so only code in this assembly can apply it. It targets enum types and can
''' optionally name a MetaDataTable.
''' </summary>
<AttributeUsage(AttributeTargets.Enum)>
Friend Class MetaDataEnumAttribute
    Inherits Attribute
    Public Sub New(ByVal description As String)
        _Description = description
    End Sub
    Public Sub New(ByVal description As String, ByVal table As MetaDataTable)
        _Description = description
        _MetaDataTable = table
    End Sub
    Public Property MetaDataTable As MetaDataTable
    Public Property Description As String
End Class

<AttributeUsage(AttributeTargets.Field)>
Public Class MetaDataAttribute
    Inherits Attribute

    ''' <summary>
    ''' Each longer overload calls the next shorter one and then sets one more property. For
    ''' example, New("Name", "string", "x") sets Description, DataType and DefaultValue and leaves
    ''' the rest at their defaults.
    ''' </summary>
    Public Sub New(ByVal description As String)
        _Description = description
    End Sub

    Public Sub New(ByVal description As String, ByVal dataType As String)
        Me.New(description)
        _DataType = dataType
    End Sub

    Public Sub New(ByVal description As String, ByVal dataType As String, ByVal defaultValue As String)
        Me.New(description, dataType)
        _DefaultValue = defaultValue
    End Sub

    Public Sub New(ByVal description As String, ByVal dataType As String, ByVal defaultValue As String, ByVal values() As String)
        Me.New(description, dataType, defaultValue)
        _Values = values
    End Sub

    Public Sub New(ByVal description As String, ByVal dataType As String, ByVal defaultValue As String, ByVal values() As String, ByVal hide As Boolean)
        Me.New(description, dataType, defaultValue, values)
        _Hide = hide
    End Sub

    Public Sub New(ByVal description As String, ByVal dataType As String, ByVal defaultValue As String, ByVal values() As String, ByVal hide As Boolean, ByVal category As String)
        Me.New(description, dataType, defaultValue, values, hide)
        _Category = category
    End Sub

    ''' <summary>
    ''' The initializers run in the innermost constructor before its body, so they supply defaults
    ''' without overwriting any constructor argument.
    ''' </summary>
    Public Property Description As String = ""
    Public Property DataType As String = ""
    Public Property DefaultValue As String = ""
    ''' <summary>
    ''' The default is an empty array rather than Nothing, so callers can enumerate Values without a
    ''' null check.
    ''' </summary>
    Public Property Values As String() = {}
    Public Property Hide As Boolean = False
    Public Property Category As String = ""
End Class
