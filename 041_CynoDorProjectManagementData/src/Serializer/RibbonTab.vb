' Describes one ribbon tab for XmlSerializer: scalar settings become XML attributes and the groups
' of the tab become child elements.
Imports System.Xml.Serialization

Namespace Serializer
<XmlRoot("RibbonTab")>
Public Class RibbonTab

    ''' <summary>
    ''' XmlIgnore keeps this ID out of the XML, so it is neither written nor read back.
    ''' </summary>
    <XmlAttribute("RibbonTabID")>
    <XmlIgnore>
    Public Property RibbonTabID As Guid

    <XmlAttribute("Name")>
    Public Property Name As String

    <XmlAttribute("Caption")>
    Public Property Caption As String

    <XmlAttribute("Position")>
    Public Property Position As Integer

    <XmlAttribute("KeyTip")>
    Public Property KeyTip As String

    <XmlAttribute("ToolTipText")>
    Public Property ToolTipText As String

    <XmlAttribute("ToolTipDescription")>
    Public Property ToolTipDescription As String

    <XmlAttribute("ToolTipDisabledText")>
    Public Property ToolTipDisabledText As String

    <XmlAttribute("Application")>
    Public Property Application As String

    Public Property RibbonGroups As List(Of RibbonGroup)

End Class
End Namespace
