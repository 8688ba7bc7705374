' Declares the automation interfaces through which the program drives a COM automation server: an
' application object, its collection of global variables and a single global, and tables with
' their row and field collections. Every interface is IDispatch-only, so each call is routed by
' its DispId rather than by vtable position, and the Guid attribute ties each interface to its COM
' counterpart. Members that hand back other objects are typed Object, so callers cast each result
' to the interface they expect, for example a table's Rows to DMIRows before reading Count or
' Item.
Imports CynoDor
Namespace Global.MapInfo
''' <summary>
''' TypeIdentifier makes these type-equivalent local definitions, so the runtime unifies them with
''' any other interop type that has the same Guid; editing a Guid breaks both that match and the
''' cast from the COM object.
''' </summary>
<Runtime.InteropServices.ComImport(), _
 Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), _
 Runtime.InteropServices.Guid("1D42EC69-7B28-11CE-B83D-00AA002C4F58"), _
 Reflection.DefaultMember("Item"), _
 Runtime.InteropServices.TypeIdentifier()> _
Public Interface DMBGlobals
Inherits System.Collections.IEnumerable
    ''' <summary>
    ''' DispId 0 makes Item the default member, so VB can write globals(key); the index travels as a
    ''' VARIANT, so either a position or a name can be passed.
    ''' </summary>
    <Runtime.InteropServices.DispId(0)> _
    Function Item(<Runtime.InteropServices.In(), Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.Struct)> ByVal index As Object) As Object

End Interface


<Runtime.InteropServices.ComImport(), _
 Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), _
 Runtime.InteropServices.Guid("1D42EC65-7B28-11CE-B83D-00AA002C4F58"), _
 Reflection.DefaultMember("Item"), _
 Runtime.InteropServices.TypeIdentifier()> _
Public Interface DMBApplications
Inherits System.Collections.IEnumerable
<Runtime.InteropServices.DispId(0)> _
Function Item(<Runtime.InteropServices.In(), Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.Struct)> ByVal index As Object) As Object

''' <summary>
''' DispId -4 is the standard enumerator id; Shadows replaces the inherited
''' IEnumerable.GetEnumerator, so For Each obtains its enumerator through this dispatch slot.
''' </summary>
<Runtime.InteropServices.DispId(-4)> _
Shadows Function GetEnumerator() As System.Collections.IEnumerator

End Interface


<Runtime.InteropServices.ComImport(), _
 Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), _
 Runtime.InteropServices.Guid("1D42EC6B-7B28-11CE-B83D-00AA002C4F58"), _
 Reflection.DefaultMember("Value"), _
 Runtime.InteropServices.TypeIdentifier()> _
Public Interface DMBGlobal 
    ''' <summary>
    ''' Value has DispId 0 and is the declared default member, so late-bound code that uses a global
    ''' as a plain string reads this property.
    ''' </summary>
    <Runtime.InteropServices.DispId(0)> _
    Property Value As String
End Interface


<Runtime.InteropServices.ComImport(), _
 Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), _
 Runtime.InteropServices.Guid("7BB760A1-735A-11CF-A5C4-444553540000"), _
 Runtime.InteropServices.TypeIdentifier()> _
Public Interface DMIField

    ''' <summary>
    ''' The brackets let the keyword Type serve as a member name; binding comes only from the
    ''' DispId, so renaming these .NET members is harmless while changing a DispId is not.
    ''' </summary>
    <Runtime.InteropServices.DispId(1610678274)> _
    Function [Type]() As Int16
    <Runtime.InteropServices.DispId(1610678275)> _
    Function Name() As String
    <Runtime.InteropServices.DispId(1610678276)> _
    Function Width() As Int16
End Interface

<Runtime.InteropServices.ComImport(), _
 Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), _
 Runtime.InteropServices.Guid("FBF6F281-72A1-11CF-A5C4-444553540000"), _
 Runtime.InteropServices.TypeIdentifier()> _
Public Interface DMIRow
    ''' <summary>
    ''' The declared return type is String, so every value reaches .NET code as text and callers
    ''' convert numbers themselves.
    ''' </summary>
    <Runtime.InteropServices.DispId(1610678274)> _
    ReadOnly Property Value(<Runtime.InteropServices.In(), Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.Struct)> ByVal vIndex As Object) As String

End Interface


<Runtime.InteropServices.ComImport(), _
 Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), _
 Runtime.InteropServices.Guid("BEE95EA1-72A1-11CF-A5C4-444553540000"), _
 Reflection.DefaultMember("Item"), _
 Runtime.InteropServices.TypeIdentifier()> _
Public Interface DMIRows
    Inherits System.Collections.IEnumerable

    <Runtime.InteropServices.DispId(1610678274)> _
    ReadOnly Property Count() As Integer

    <Runtime.InteropServices.DispId(0)> _
    Function Item(<Runtime.InteropServices.In(), Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.Struct)> ByVal index As Object) As Object

End Interface

<Runtime.InteropServices.ComImport(), _
 Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), _
 Runtime.InteropServices.Guid("3D941701-735A-11CF-A5C4-444553540000"), _
 Reflection.DefaultMember("Item"), _
 Runtime.InteropServices.TypeIdentifier()> _
Public Interface DMIFields
    Inherits System.Collections.IEnumerable
    <Runtime.InteropServices.DispId(0)> _
    Function Item(<Runtime.InteropServices.In(), Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.Struct)> ByVal index As Object) As Object
End Interface
<Runtime.InteropServices.ComImport(), _
 Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), _
 Runtime.InteropServices.Guid("8F122421-7691-11CF-A5C4-444553540000"), _
 Runtime.InteropServices.TypeIdentifier()> _
Public Interface DMITable

    ''' <summary>
    ''' Both collections come back untyped; callers cast them to the row and field collection
    ''' interfaces before use.
    ''' </summary>
    <Runtime.InteropServices.DispId(1610678275)> _
    ReadOnly Property Rows() As Object
    <Runtime.InteropServices.DispId(1610678276)> _
    ReadOnly Property Fields() As Object

End Interface

<Runtime.InteropServices.ComImport(), _
 Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), _
 Runtime.InteropServices.Guid("1D42EC6D-7B28-11CE-B83D-00AA002C4F58"), _
 Runtime.InteropServices.TypeIdentifier()> _
Public Interface DMIMapGen

    ''' <summary>
    ''' The table name is marshalled as a BSTR, and the Object result is cast by callers to
    ''' DMITable.
    ''' </summary>
    <Runtime.InteropServices.DispId(1610678304)> _
    Function GetTable(<Runtime.InteropServices.In(), Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.BStr)> ByVal TableName As String) As Object
End Interface


<Runtime.InteropServices.ComImport(), _
 Runtime.InteropServices.InterfaceType(Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), _
 Runtime.InteropServices.Guid("1D42EC67-7B28-11CE-B83D-00AA002C4F58"), _
 Reflection.DefaultMember("Name"), _
 Runtime.InteropServices.TypeIdentifier()> _
Public Interface DMapBasicApplication
    <Runtime.InteropServices.DispId(1610678275)> _
    ReadOnly Property FullName As String
    <Runtime.InteropServices.DispId(1610678276)> _
    ReadOnly Property MBGlobals As Object
    <Runtime.InteropServices.DispId(0)> _
    ReadOnly Property Name As String
End Interface
End Namespace
