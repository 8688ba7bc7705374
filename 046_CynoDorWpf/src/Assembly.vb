Imports System.Windows.Markup

' XmlnsDefinition registriert den Namespace in Xaml-Dokumenten
' XmlnsPrefix
<Assembly: XmlnsDefinition("http://schemas.example/wpf/2016/05", "CynoDor.Wpf.Controls")>
<Assembly: XmlnsPrefix("http://schemas.example/wpf/2016/05", "wpf")>
