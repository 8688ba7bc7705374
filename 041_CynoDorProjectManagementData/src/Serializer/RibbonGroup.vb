' Maps a ribbon group to XML for XmlSerializer. Its settings become attributes, and its controls
' nest as RibbonControl elements, each of which may carry further child controls. Neither Guid key
' reaches the XML, so both the group's identity and its link to a tab are lost on a round trip.
Imports System.Xml.Serialization

Namespace Serializer

  ''' <summary>
  ''' class represents the ribbonGroup node with all subnodes
  ''' </summary>
  ''' <remarks>used for xml serialization</remarks>
  <XmlRoot("RibbonGroup")>
  Public Class RibbonGroup

    ''' <summary>
    ''' XmlIgnore wins over XmlAttribute, so this key is not serialized.
    ''' </summary>
    <XmlAttribute("RibbonGroupID")>
    <XmlIgnore>
    Property RibbonGroupID As Guid

    <XmlIgnore>
    Property RibbonTabID As Guid

    <XmlAttribute("Name")>
    Property Name As String
    <XmlAttribute("Caption")>
    Property Caption As String
    <XmlAttribute("KeyTip")>
    Property KeyTip As String
    <XmlAttribute("Position")>
    Property Position As Integer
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
    ''' Property RibbonControls
    ''' </summary>
    Property RibbonControls As List(Of RibbonControl)

  End Class

End Namespace
