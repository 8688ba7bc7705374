Imports System.Drawing
Imports System.IO
Imports CynoDor.Tools

Public Class Part048_CynoDorTests
    Implements IDisposable

    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "p048_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(_dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(_dir, True)
        Catch
        End Try
    End Sub

    <Fact>
    Public Sub XmlINI_WritesReadsAndCopiesManagementProfile()
        Dim fileName = Path.Combine(_dir, "CynoDor.Config.xml")
        Dim xml As New XmlINI(fileName)
        ' A missing key gives the default and is written back.
        Assert.Equal("srv1", xml.GetString("SQL-Server", XmlINI.ElementnameSqlServer, "srv1"))
        xml.WriteInteger("Allgemein", "DebugType", 2)
        xml.WriteString("ManagementConfiguration", "Test", XmlINI.ElementnameSqlServer, "127.0.0.1")
        For Each key In {XmlINI.ElementnameSqlDatabase, XmlINI.ElementnameSqlIntegratedSecurity, XmlINI.ElementnameSqlUserName, XmlINI.ElementnameSqlUserPassword}
            xml.WriteString("ManagementConfiguration", "Test", key, key & "1")
        Next
        xml.SetCynoDorManagement("Test")

        Dim again As New XmlINI(fileName)
        Assert.Equal(2, again.GetInteger("Allgemein", "DebugType", 0))
        Assert.Equal({"Test"}, again.ManagementConfigurationList())
        Assert.Equal("127.0.0.1", again.GetString("SQL-Server", XmlINI.ElementnameSqlServer, ""))
        Assert.Equal("Database1", again.GetString("SQL-Server", XmlINI.ElementnameSqlDatabase, ""))

        ' A profile under integrated security has no user name or password; switching to it
        ' copies its keys and empties the others.
        again.WriteString("ManagementConfiguration", "Integriert", XmlINI.ElementnameSqlServer, "srv2")
        again.WriteString("ManagementConfiguration", "Integriert", XmlINI.ElementnameSqlDatabase, "Kataster")
        again.WriteString("ManagementConfiguration", "Integriert", XmlINI.ElementnameSqlIntegratedSecurity, "True")
        again.SetCynoDorManagement("Integriert")
        Assert.Equal("srv2", again.GetString("SQL-Server", XmlINI.ElementnameSqlServer, ""))
        Assert.Equal("Kataster", again.GetString("SQL-Server", XmlINI.ElementnameSqlDatabase, ""))
        Assert.Equal("", again.GetString("SQL-Server", XmlINI.ElementnameSqlUserName, "x"))
        ' A ManagementConfiguration section written without a name is not listed.
        Dim other As New XmlINI(Path.Combine(_dir, "Ohne.Config.xml"))
        other.WriteString("ManagementConfiguration", XmlINI.ElementnameSqlServer, "srv3")
        other.WriteString("ManagementConfiguration", "Test", XmlINI.ElementnameSqlServer, "srv4")
        Assert.Equal({"Test"}, other.ManagementConfigurationList())
    End Sub

    <Fact>
    Public Sub INI_WritesAndReadsThroughTheIniFile()
        Dim fileName = Path.Combine(_dir, "CynoDor.ini")
        Dim ini As New INI(fileName)
        ini.WriteString("Allgemein", "CynoDorDir", "C:\CynoDor")
        ini.WriteInteger("Allgemein", "DebugType", 1)
        ini.WriteBoolean("Allgemein", "Aktiv", True)

        Dim again As New INI(fileName)
        Assert.Equal("C:\CynoDor", again.GetString("Allgemein", "CynoDorDir", ""))
        Assert.Equal(1, again.GetInteger("Allgemein", "DebugType", 0))
        Assert.True(again.GetBoolean("Allgemein", "Aktiv", False))
        Assert.Equal("fehlt", again.GetString("Allgemein", "Unbekannt", "fehlt"))
    End Sub

    <Fact>
    Public Sub INI_AfterANewFileNameReadsAndWritesTheNewFile()
        Dim ini As New INI(Path.Combine(_dir, "Alt.ini"))
        ini.WriteString("Allgemein", "Wert", "alt")
        ini.FileName = Path.Combine(_dir, "Neu.ini")
        Assert.Equal("fehlt", ini.GetString("Allgemein", "Wert", "fehlt"))
        ini.WriteString("Allgemein", "Wert", "neu")
        Assert.Equal("alt", New INI(Path.Combine(_dir, "Alt.ini")).GetString("Allgemein", "Wert", ""))
    End Sub

    <Theory>
    <InlineData("abc")>
    <InlineData("einSehrLangerSchluessel")>
    Public Sub Verschluesselung_DesRoundTrip(key As String)
        ' Keys are padded or cut to the 8 characters DES needs.
        Dim encrypted = Verschluesselung.Verschluessel("geheim123", key)
        Assert.NotEqual("geheim123", encrypted)
        Assert.Equal("geheim123", Verschluesselung.Entschluessel(encrypted, key))
        Assert.Equal("Passwort", Verschluesselung.EntschluesselDBMS(Verschluesselung.VerschluesselDBMS("Passwort")))
        ' A wrong key or text that is no Base64 gives an empty string.
        Assert.Equal(String.Empty, Verschluesselung.Entschluessel("keinBase64!", key))
    End Sub

    <Theory>
    <InlineData("Bericht.docx")>
    <InlineData("Liste.xls")>
    <InlineData("Daten.zzz")>
    Public Sub InOut_FindsTheImageOfEachFileType(fileName As String)
        ' doc/xls types and unknown types (the "unknown" image) have an image and an icon.
        Assert.IsAssignableFrom(Of Image)(InOut.GetFileImage(fileName, InOut.ImageSize.Small))
        Assert.IsType(Of Icon)(InOut.GetFileIcon(fileName))
    End Sub

    <Fact>
    Public Sub Zip_PacksADirectoryAndExtractsIt()
        Dim src = Directory.CreateDirectory(Path.Combine(_dir, "src")).FullName
        File.WriteAllText(Path.Combine(src, "a.txt"), "Inhalt A")
        Directory.CreateDirectory(Path.Combine(src, "sub"))
        File.WriteAllText(Path.Combine(src, "sub", "b.txt"), "Inhalt B")
        Dim zipName = Path.Combine(_dir, "archiv.zip")
        Zip.CreateDirectory(src, zipName, True)

        Dim target = Path.Combine(_dir, "ziel")
        Zip.Extract(zipName, target)
        ' The archive holds the directory itself, as its top folder.
        Assert.Equal("Inhalt B", File.ReadAllText(Path.Combine(target, "src", "sub", "b.txt")))
    End Sub

    Private Class Knoten
        Inherits VerketterKnoten(Of Knoten)
    End Class

    <Fact>
    Public Sub VerketterKnoten_AddsMovesAndRemoves()
        Dim a As New Knoten, b As New Knoten, c As New Knoten
        a.Add(b)
        a.Add(c)
        Assert.Equal(3, a.Count)
        Assert.Throws(Of NotImplementedException)(Sub() a.Add(b))

        c.Move(0)
        Assert.Same(c, a.FirstElement)
        Assert.Same(b, c.Item(2))

        a.Remove()
        Assert.Equal(2, c.Count)
        Assert.Same(b, c.NextElement)
    End Sub

    <Fact>
    Public Sub Tools_RelativePathOfASiblingFolderAndIntegerText()
        Assert.Equal("a.tab", InOut.GetRelativePath("/daten/a.tab", "/daten"))
        Assert.Equal("/daten2/a.tab", InOut.GetRelativePath("/daten2/a.tab", "/daten"))
        Assert.True(RegExp.IsInteger("-12"))
        Assert.False(RegExp.IsInteger("-"))
        Assert.False(RegExp.IsInteger("1-2"))
    End Sub
End Class
