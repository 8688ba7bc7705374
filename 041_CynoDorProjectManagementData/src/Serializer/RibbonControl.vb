' Maps one ribbon control to XML for XmlSerializer. Scalar settings become attributes, and child
' controls nest recursively through the RibbonControls list, so a whole control tree round-trips
' as one element hierarchy. Both Guid keys are ignored, so a caller must restore them after
' deserializing.
Imports System.Xml.Serialization

Namespace Serializer

  ''' <summary>
  ''' surragate class for CYNODOR_RibbonControls.
  ''' </summary>
  ''' <remarks>used for xml serialization</remarks>
  <XmlRoot("RibbonControl")>
  Public Class RibbonControl
    ''' <summary>
    ''' XmlIgnore overrides XmlAttribute, so this key is neither written nor read.
    ''' </summary>
    <XmlAttribute("RibbonControlID")>
    <XmlIgnore>
    Property RibbonControlID As Guid
    ''' <summary>
    ''' This key is also ignored, so in the XML a control's parent shows only through nesting.
    ''' </summary>
    <XmlAttribute("ParentId")>
    <XmlIgnore>
    Property ParentId As Guid

    <XmlAttribute("Name")>
    Property Name As String
    <XmlAttribute("Caption")>
    Property Caption As String
    <XmlAttribute("KeyTip")>
    Property KeyTip As String
    <XmlAttribute("Position")>
    Property Position As Integer
    <XmlAttribute("Calling")>
    Property Calling As String
    <XmlAttribute("CursorId")>
    Property CursorId As Integer
    <XmlAttribute("DrawMode")>
    Property DrawMode As Integer
    <XmlAttribute("Type")>
    Property Type As String
    <XmlAttribute("Enabled")>
    Property Enabled As Boolean
    <XmlAttribute("Visible")>
    Property Visible As Boolean
    <XmlAttribute("IsLarge")>
    Property IsLarge As Boolean
    <XmlAttribute("ModifierKeys")>
    Property ModifierKeys As Boolean
    <XmlAttribute("SmallIconName")>
    Property SmallIconName As String
    <XmlAttribute("LargeIconName")>
    Property LargeIconName As String
    <XmlAttribute("IconDLL")>
    Property IconDLL As String
    <XmlAttribute("ToolTipText")>
    Property ToolTipText As String
    <XmlAttribute("ToolTipDescription")>
    Property ToolTipDescription As String
    <XmlAttribute("ToolTipDisabledText")>
    Property ToolTipDisabledText As String
    <XmlAttribute("Application")>
    Property Application As String
    ''' <summary>
    ''' Having no attribute mapping, the list is written as a child element holding one
    ''' RibbonControl element per item, and a Nothing list is omitted.
    ''' </summary>
    Property RibbonControls As List(Of RibbonControl)

  End Class

End Namespace
