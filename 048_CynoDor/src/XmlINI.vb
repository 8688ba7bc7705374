Imports System
Imports System.IO
Imports System.Collections.Generic
Imports System.Linq
Imports System.Xml.Linq

Namespace CynoDor
''' <summary>
''' Interaktion mit der INI-Datei im XML-Format
''' </summary>
''' <remarks>Erstmal nur zum Lesen gedacht und verwendet GroßKleinschreibung!</remarks>
Public Class XmlINI
	Private _FileName As String

    Private _document As XDocument
    Private _rootElement As XElement

    Public Const ElementnameSqlServer As String = "Server"
    Public Const ElementnameSqlDatabase As String = "Database"
    Public Const ElementnameSqlIntegratedSecurity As String = "IntegratedSecurity"
    Public Const ElementnameSqlUserName As String = "SqlUserName"
    Public Const ElementnameSqlUserPassword As String = "SqlUserPassword"

#Region "Konstruktor"
    Public Sub New()
        ' Defaults to a file in the application's directory.
        Me.New(System.IO.Path.Combine(My.Application.Info.DirectoryPath(), "CynoDor.Config.xml"))
    End Sub
    Public Sub New(fName As String)

        ' Only the path is stored here. The file is read on first access to Document.
        Try
            FileName = fName
        Catch ex As System.Exception
            Throw New Exception(String.Format("Fehler beim Auslesen der Datei {0}.", FileName))
        End Try
    End Sub
#End Region
#Region "Eigenschaften"
    Private Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal value As String)
            _FileName = value
        End Set
    End Property
    Private ReadOnly Property Document() As XDocument
        Get
            Dim rootName As XNamespace = XNamespace.Get("")
            Dim elementName As XName = rootName.GetName("Ini")

            If _document Is Nothing Then
                ' A missing file gives an in-memory document with an empty root. The file is
                ' created on the first Save, and content that is not well-formed XML throws from
                ' Parse.
                If File.Exists(FileName) Then
                    Dim content = File.ReadAllText(FileName)
                    _document = XDocument.Parse(content)
                Else
                    _document = New XDocument(New XDeclaration("1.0", Nothing, Nothing), New XElement(elementName))
                End If
            End If
            Return _document
        End Get
    End Property

    Private ReadOnly Property RootElement() As XElement
        Get
            ' Cached until Refresh clears it together with the document.
            If (_rootElement Is Nothing) Then
                _rootElement = Document.Root
            End If

            Return _rootElement
        End Get
    End Property
#End Region

#Region "String-Funktionen"
    ''' <summary>
    ''' Liest einen String aus der inifile. Existiert dieser nicht, so wird er mit dem Standardwert angelegt.
    ''' </summary>
    ''' <param name="section"></param>
    ''' <param name="name"></param>
    ''' <param name="key"></param>
    ''' <param name="default">Default value</param>
    ''' <returns>WertAusINI-Datei oder Defaultwert</returns>
    Public Function GetString(section As String, name As String, key As String, [default] As String) As String
        Dim ret As String = ReadXMLString(section, name, key)
        ' Only a missing key (Nothing) is replaced by the default and written back. An empty
        ' element returns an empty string.
        If (ret Is Nothing) Then
            ret = [default]
            WriteString(section, name, key, ret)
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Liest einen String aus der inifile. Existiert dieser nicht, so wird er mit dem Standardwert angelegt.
    ''' </summary>
    ''' <param name="section"></param>
    ''' <param name="key"></param>
    ''' <param name="default">Default value</param>
    ''' <returns>WertAusINI-Datei oder Defaultwert</returns>
    Public Function GetString(section As String, key As String, [default] As String) As String
        Dim ret As String = ReadXMLString(section, key)
        If (ret Is Nothing) Then
            ret = [default]
            WriteString(section, key, ret)
        End If
        Return ret
    End Function
#End Region

#Region "Integer-Funktionen"
    ''' <summary>
    ''' Liest eine Integer-Zahl aus der inifile. Existiert diese nicht, so wird diese mit dem Standardwert angelegt.
    ''' </summary>
    ''' <param name="section"></param>
    ''' <param name="name"></param>
    ''' <param name="key"></param>
    ''' <param name="default">Default value</param>
    ''' <returns>WertAusINI-Datei oder Defaultwert</returns> 
    Public Function GetInteger(section As String, name As String, key As String, [default] As Integer) As Integer
        Dim ret As String = ReadXMLString(section, name, key)
        If (ret IsNot Nothing) Then
            ' CInt converts with the current culture. Text that is not a number throws
            ' InvalidCastException.
            Return CInt(ret)
        Else
            Dim ret2 As Integer = [default]
            WriteInteger(section, name, key, ret2)
            Return ret2
        End If
    End Function

    ''' <summary>
    ''' Liest eine Integer-Zahl aus der inifile. Existiert diese nicht, so wird diese mit dem Standardwert angelegt.
    ''' </summary>
    ''' <param name="section"></param>
    ''' <param name="key"></param>
    ''' <param name="default">Default value</param>
    ''' <returns>WertAusINI-Datei oder Defaultwert</returns> 
    Public Function GetInteger(section As String, key As String, [default] As Integer) As Integer
        Dim ret As String = ReadXMLString(section, key)
        If (ret IsNot Nothing) Then
            Return CInt(ret)
        Else
            Dim ret2 As Integer = [default]
            WriteInteger(section, key, ret2)
            Return ret2
        End If
    End Function
#End Region

#Region "Boolean-Funktionen"
    ''' <summary>
    ''' Liest eine Boolean-Zahl aus der inifile. Existiert diese nicht, so wird diese mit dem Standardwert angelegt.
    ''' </summary>
    ''' <param name="section"></param>
    ''' <param name="name"></param>
    ''' <param name="key"></param>
    ''' <param name="default">Default value</param>
    ''' <returns>True/False</returns>
    Public Function GetBoolean(section As String, name As String, key As String, [default] As Boolean) As Boolean
        Dim ret As String = ReadXMLString(section, name, key)
        If (ret IsNot Nothing) Then
            ' Only text starting with uppercase "T" reads as True. Boolean.ToString writes "True"
            ' or "False", so written values round-trip, but "true" reads as False.
            If ret.StartsWith("T") Then
                Return True
            Else
                Return False
            End If
        Else
            Dim ret2 As Boolean = [default]
            WriteBoolean(section, name, key, ret2)
            Return ret2
        End If
    End Function

    ''' <summary>
    ''' Liest eine Boolean-Zahl aus der inifile. Existiert diese nicht, so wird diese mit dem Standardwert angelegt.
    ''' </summary>
    ''' <param name="section"></param>
    ''' <param name="key"></param>
    ''' <param name="default">Default value</param>
    ''' <returns>True/False</returns>
    Public Function GetBoolean(section As String, key As String, [default] As Boolean) As Boolean
        Dim ret As String = ReadXMLString(section, key)
        If (ret IsNot Nothing) Then
            If ret.StartsWith("T") Then
                Return True
            Else
                Return False
            End If
        Else
            Dim ret2 As Boolean = [default]
            WriteBoolean(section, key, ret2)
            Return ret2
        End If
    End Function
#End Region

#Region "Write-Funktionen"
    ''' <summary>
    ''' Schreibt einen String in die inifile.
    ''' </summary>
    ''' <param name="section"></param>
    ''' <param name="name"></param>
    ''' <param name="key"></param>
    ''' <param name="value"></param>
    Public Sub WriteString(section As String, name As String, key As String, value As String)
        WriteXMLString(section, name, key, value)
    End Sub

    ''' <summary>
    ''' Schreibt einen String in die inifile.
    ''' </summary>
    ''' <param name="section"></param>
    ''' <param name="key"></param>
    ''' <param name="value"></param>
    Public Sub WriteString(section As String, key As String, value As String)
        WriteXMLString(section, key, value)
    End Sub

    ''' <summary>
    ''' Schreibt eine Ganzzahl in die inifile.
    ''' </summary>
    ''' <param name="section"></param>
    ''' <param name="name"></param>
    ''' <param name="key"></param>
    ''' <param name="value"></param>
    Public Sub WriteInteger(section As String, name As String, key As String, value As Integer)
        WriteXMLString(section, name, key, value.ToString())
    End Sub

    ''' <summary>
    ''' Schreibt eine Ganzzahl in die inifile.
    ''' </summary>
    ''' <param name="section"></param>
    ''' <param name="key"></param>
    ''' <param name="value"></param>
    Public Sub WriteInteger(section As String, key As String, value As Integer)
        WriteXMLString(section, key, value.ToString())
    End Sub

    ''' <summary>
    ''' Schreibt eine boolean-Zahl in die inifile.
    ''' </summary>
    ''' <param name="section"></param>
    ''' <param name="name"></param>
    ''' <param name="key"></param>
    ''' <param name="value"></param>
    Public Sub WriteBoolean(section As String, name As String, key As String, value As Boolean)
        WriteXMLString(section, name, key, value.ToString())
    End Sub

    ''' <summary>
    ''' Schreibt eine boolean-Zahl in die inifile.
    ''' </summary>
    ''' <param name="section"></param>
    ''' <param name="key"></param>
    ''' <param name="value"></param>
    Public Sub WriteBoolean(section As String, key As String, value As Boolean)
        WriteXMLString(section, key, value.ToString())
    End Sub
#End Region

#Region "Read-Funktionen"
    Private Function ReadXMLString(section As String, name As String, key As String) As String

        ' Returns Nothing when no section with this name and Name attribute exists, or when the
        ' key is missing. The first match in document order wins. The attribute is checked for
        ' Nothing before its value is read.
        Dim Count As Integer = (From el As XElement In RootElement.Elements Where (el.Name = section And el.Attribute("Name") IsNot Nothing AndAlso el.Attribute("Name").Value = name)).Count()
        Dim value As String = Nothing             'da der Aufrufer und DIM as string
        If Count > 0 Then
            Dim SessionElement As XElement = (From el As XElement In RootElement.Elements Where (el.Name = section And el.Attribute("Name") IsNot Nothing AndAlso el.Attribute("Name").Value = name) Select el).First()
            value = GetValue(SessionElement, key)
        End If
        Return value
    End Function

    Private Function ReadXMLString(section As String, key As String) As String
        ' Matches on element name alone, so a section that carries a Name attribute also
        ' qualifies. The first in document order wins.
        Dim Count As Integer = (From el As XElement In RootElement.Elements Where (el.Name = section)).Count()
        Dim value As String = Nothing             'da der Aufrufer und DIM as string
        If Count > 0 Then
            Dim SessionElement As XElement = (From el As XElement In RootElement.Elements Where (el.Name = section) Select el).First()
            value = GetValue(SessionElement, key)
        End If
        Return value
    End Function

    Private Function GetValue(element As XElement, key As String) As String
        Dim Count As Integer = (From el As XElement In element.Elements Where (el.Name = key)).Count()
        If Count > 0 Then
            ' Value concatenates all descendant text of the key element.
            Return (From el As XElement In element.Elements Where (el.Name = key) Select el.Value).First()
        End If
        Return Nothing
    End Function
#End Region

#Region "Write-Funktionen xml"
    Private Sub WriteXMLString(section As String, name As String, key As String, value As String)
        ' Section and key are created when missing. Section and key must be valid XML names, or
        ' the XElement constructor throws.
        Try
            Dim SessionCount As Integer = (From el As XElement In RootElement.Elements Where (el.Name = section And el.Attribute("Name") IsNot Nothing AndAlso el.Attribute("Name").Value = name)).Count
            Dim SessionElement As XElement
            If SessionCount > 0 Then
                SessionElement = (From el As XElement In RootElement.Elements Where (el.Name = section And el.Attribute("Name") IsNot Nothing AndAlso el.Attribute("Name").Value = name) Select el).First()
            Else
                SessionElement = New XElement(section)
                SessionElement.SetAttributeValue("Name", name)
                RootElement.Add(SessionElement)
            End If

            Dim ValueCount As Integer = (From el As XElement In SessionElement.Elements Where (el.Name = key)).Count
            Dim ValueElement As XElement
            If ValueCount > 0 Then
                ValueElement = (From el As XElement In SessionElement.Elements Where (el.Name = key) Select el).First()
            Else
                ValueElement = New XElement(key)
                SessionElement.Add(ValueElement)
            End If
            ' Setting Value replaces any child content with text. The setter rejects Nothing.
            ValueElement.Value = value

        Finally
            ' Runs even when the write throws, so everything changed up to that point is
            ' persisted.
            Save()
        End Try
    End Sub

    Private Sub WriteXMLString(section As String, key As String, value As String)
        Try
            Dim SectionCount As Integer = (From el As XElement In RootElement.Elements Where (el.Name = section)).Count
            Dim SectionElement As XElement
            If SectionCount > 0 Then
                SectionElement = (From el As XElement In RootElement.Elements Where (el.Name = section) Select el).First()
            Else
                SectionElement = New XElement(section)
                RootElement.Add(SectionElement)
            End If

            Dim KeyCount As Integer = (From el As XElement In SectionElement.Elements Where (el.Name = key)).Count
            Dim KeyElement As XElement
            If KeyCount > 0 Then
                KeyElement = (From el As XElement In SectionElement.Elements Where (el.Name = key) Select el).First()
            Else
                KeyElement = New XElement(key)
                SectionElement.Add(KeyElement)
            End If
            KeyElement.Value = value
        Finally
            Save()
        End Try
    End Sub

    Private Sub Save()
        ' Overwrites the file with the whole document. XDocument.ToString omits the XML
        ' declaration.
        My.Computer.FileSystem.WriteAllText(FileName, Document.ToString(), False)
    End Sub

#End Region

    ''' <summary>
    ''' The next access re-reads the file. Every write has already saved, so no change is dropped.
    ''' </summary>
    Public Sub Refresh()
        _document = Nothing
        _rootElement = Nothing
    End Sub

    Private Function GetSections(sectionName As String) As List(Of String)
        Dim rootName As XNamespace = XNamespace.Get("")
        Dim attributeName As XName = rootName.GetName("Name")

        ' Matching sections without a Name attribute are skipped.
        Return (From element As XElement In RootElement.Elements Where element.Name = sectionName AndAlso element.Attribute("Name") IsNot Nothing Select element.Attribute("Name").Value).ToList()
    End Function

    Public Function ManagementConfigurationList() As List(Of String)
        Return GetSections("ManagementConfiguration")
    End Function

    ''' <summary>
    ''' Copies the five connection keys from the named ManagementConfiguration profile into the
    ''' single SQL-Server section. A key missing from the profile is written as an empty string.
    ''' </summary>
    Public Sub SetCynoDorManagement(name As String)
        If (name Is Nothing) Then Return
        Try
            Dim aktValue As String = ReadXMLString("ManagementConfiguration", name, ElementnameSqlServer)
            ' Each write saves on its own, and the final Save writes once more.
            WriteXMLString("SQL-Server", ElementnameSqlServer, If(aktValue, String.Empty))

            aktValue = ReadXMLString("ManagementConfiguration", name, ElementnameSqlDatabase)
            WriteXMLString("SQL-Server", ElementnameSqlDatabase, If(aktValue, String.Empty))

            aktValue = ReadXMLString("ManagementConfiguration", name, ElementnameSqlIntegratedSecurity)
            WriteXMLString("SQL-Server", ElementnameSqlIntegratedSecurity, If(aktValue, String.Empty))

            aktValue = ReadXMLString("ManagementConfiguration", name, ElementnameSqlUserName)
            WriteXMLString("SQL-Server", ElementnameSqlUserName, If(aktValue, String.Empty))

            aktValue = ReadXMLString("ManagementConfiguration", name, ElementnameSqlUserPassword)
            WriteXMLString("SQL-Server", ElementnameSqlUserPassword, If(aktValue, String.Empty))
        Finally
            Save()
        End Try
    End Sub
End Class
End Namespace
