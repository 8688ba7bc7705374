Namespace Gis.MI
''' <summary>
''' Klasse zur Bearbeitung der Metadaten aus Tab Dateien
''' </summary>
Public Class MetaData
  ''' <summary>
  ''' Keys are stored with a leading backslash. Entries cleared by RemoveKey keep their slot with
  ''' Key Nothing, and Update skips them.
  ''' </summary>
  Dim _items As MetaDataItem()
  Dim _tabFile As String
  Dim _tabText As String
  Dim _metaText As String
#Disable Warning BC42303 ' Bezeichner muss grammatisch übereinstimmende Kleinschreibung aufweisen.
  Const MiMetaReadonly As String = "\IsReadOnly"
  Const MiMetaActiveobject As String = "\ActiveObject"
#Enable Warning BC42303 ' Bezeichner muss grammatisch übereinstimmende Kleinschreibung aufweisen.

  ' params:   tabFile = Dateiname einer tab Datei inklusive vollständigem Pfad
  Public Sub New (tabFile As String)
    _tabFile = tabFile
    ' falls ein gültiger Metatextbaustein vorhanden ist, dann gleich die daraus abgeleiteten Elemente in _items einstellen (siehe InitFromMetaText)
    InitFromFile()
  End Sub

#Region "Getter and Setter"
  ''' <summary>
  ''' getter für Metastruktur in tab Datei
  ''' </summary>
  ''' <param name="key">key entspricht dem Textbaustein vor "Value"</param>
  Public Function GetValue(key As String) As String
#Disable Warning IDE0059 'no Value assigned
    Dim value As String = ""
#Enable Warning IDE0059
    Dim i As Integer
    If _items Is Nothing OrElse key.Length = 0 Then Return value
    ' Normalising first makes "Name", "\Name" and "\""Name""" find the same entry. The first match
    ' wins.
    FormatKey(key)
    For i = 0 To _items.GetUpperBound(0)
      If _items(i).Key = key Then
        value = _items(i).Value
        Exit For
      End If
    Next
    Return value
  End Function

  ''' <summary>
  ''' setter für Metastruktur in tab Datei. Schreibt nur in _items.KEY. der neue Inhalt wird in die PC Datei erst geschreiben, wenn MetaDaten.Update ausgeführt wird.
  ''' </summary>
  ''' <param name="key">key entspricht dem Textbaustein vor "Value"</param>
  ''' <param name="value">Textbaustein, der zwischen den Anführungszeichen nach Value innerhalb der tab Datei angezeigt wird.</param>
  Public Sub SetValue(key As String, value As String)
    Dim fnd As Boolean
    Dim i As Integer
    Dim ub As Integer
    FormatKey(key)
    ' After FormatKey the key is at least "\", so Length > 1 means a real name. Internal keys are
    ' silently refused; use SetValueReadOnly. Nothing happens while _items is Nothing.
    If _items IsNot Nothing AndAlso key.Length > 1 AndAlso Not IsInternal(key) Then
      While Not fnd AndAlso i <= _items.GetUpperBound(0)
        If _items(i).Key = key Then
          _items(i).Value = value
          fnd = True
        End If
        i = i + 1
      End While
      If Not fnd Then
        ' Changes stay in memory until Update rewrites the file.
        ub = _items.GetUpperBound(0) + 1
        ReDim Preserve _items(ub)
        _items(ub).Key = key
        _items(ub).Value = value
      End If
    End If
  End Sub

  ''' <summary>
  ''' setter nur für Readonly,  innerhalb der Kartei als \IsReadOnly geführt. schreibt nur in _items.KEY muss noch aktualisiert (update) werden.
  ''' </summary>
  ''' <param name="value">True oder False, je nachdem, ob schreibgeschützt oder nicht.</param>
  Public Sub SetValueReadOnly(value As Boolean)
    Dim fnd As Boolean
    Dim i As Integer
    Dim ub As Integer
    Dim key As String = MiMetaReadonly.ToString
    FormatKey(key)
    If _items IsNot Nothing AndAlso key.Length > 1 Then
      While Not fnd AndAlso i <= _items.GetUpperBound(0)
        If _items(i).Key = key Then
          ' The Boolean is stored as the text "True" or "False". The default block written for
          ' files without metadata uses "FALSE".
          _items(i).Value = value
          fnd = True
        End If
        i = i + 1
      End While
      If Not fnd Then
        ub = _items.GetUpperBound(0) + 1
        ReDim Preserve _items(ub)
        _items(ub).Key = key
        _items(ub).Value = value
      End If
    End If
  End Sub
#End Region

  Public Sub RemoveKey(key As String)
    Dim fnd As Integer = -1
    Dim i As Integer
    FormatKey(key)
    If _items IsNot Nothing AndAlso key.Length > 1 AndAlso Not IsInternal(key) Then
      While fnd < 0 AndAlso i <= _items.GetUpperBound(0)
        If _items(i).Key = key Then
          fnd = i
        End If
        i = i + 1
      End While
      ' The slot is cleared, not removed, so the array length and the indexes of the other entries
      ' stay the same.
      If fnd >= 0 Then Array.Clear(_items, fnd, 1)
    End If
  End Sub

  ''' <summary>
  ''' getter für _items
  ''' </summary>
  Public Function GetItems() As MetaDataItem()
    Dim i As Integer
    Dim itemArray As MetaDataItem() = Nothing ' formatiert für anwendenden code
    If _items IsNot Nothing Then
      For i = 0 To _items.GetUpperBound(0)
        ReDim Preserve itemArray(i)
        ' Strips the backslash prefix. Cleared slots give Key Nothing through the
        ' null-conditional. The structures are copied, so changes to the result do not reach
        ' _items.
        itemArray(i).Key = _items(i).Key?.Remove(0, 1)
        itemArray(i).Value = _items(i).Value
        itemArray(i).IsReadOnly = _items(i).IsReadOnly
      Next
    End If
    Return itemArray
  End Function

#Disable Warning IDE1006 ' Naming Styles
  Public Structure MetaDataItem
    Dim Key As String
    Dim Value As String
    Dim IsReadOnly As Boolean
  End Structure

#Enable Warning IDE1006 ' Naming Styles
#Region "Read Tab Files"

  ''' <summary>
  ''' aktuellster Inhalt von _items überschreibt die metadaten aus der tab Datei am PC. fügt nicht anzeigbare Zeichen an das Ende von metaText an, damit Kartei dies als Textbaustein erkennt
  ''' </summary>
  ''' <returns>true, wenn die update durchführbar war</returns>
  Public Function Update() As Boolean
    Dim metaText As String
    Dim item As MetaDataItem
    Dim enc As Text.Encoding
    Dim sw As IO.StreamWriter
    ' metaText mit Kartei-Beginn initialisieren
    metaText = "ReadOnly" & Environment.NewLine & "begin_metadata" & Environment.NewLine
    For Each item In If(_items, New MetaDataItem() {})
      ' Doubling embedded quotes mirrors the un-doubling in InitFromMetaText.
      If item.Key IsNot Nothing Then metaText = metaText & """" & item.Key & """ = """ & item.Value.Replace("""", """""") & """" & Environment.NewLine
    Next
    metaText = metaText & "end_metadata" & Environment.NewLine
    ' Same code page as InitFromFile, so the text before the block is written back unchanged.
    enc = Text.Encoding.GetEncoding(1252)
    sw = New IO.StreamWriter(_tabFile, False, enc)
    sw.Write(_tabText)
    sw.Write(metaText)
    sw.Close()
    ' Always True; write errors surface as exceptions.
    Return True
  End Function

  ''' <summary>
  ''' The key is passed by value, so normalising here does not change the caller's variable.
  ''' \IsReadOnly must match as a whole; any key starting with \ActiveObject counts.
  ''' </summary>
  Public Shared Function IsInternal(key As String) As Boolean
    FormatKey(key)
    Return key.IsEqual(MiMetaReadonly, True) OrElse key.StartsWithIC(MiMetaActiveobject)
  End Function

  ''' <summary>
  ''' daten aus file in _items[] einstellen und _tabtext mit anteil vor dem Komplex "begin_metadata" ... "end_metadata" initialisieren. .
  ''' </summary>
  ''' <returns>true, falls ok</returns>
  Private Function InitFromFile() As Boolean
    Dim enc As Text.Encoding
    Dim sr As IO.StreamReader
    Dim i As Integer
    Dim s As String

    ' tab File mit Default-Encoding lesen
    enc = Text.Encoding.GetEncoding(1252)
    sr = New IO.StreamReader(_tabFile, enc)
    _tabText = sr.ReadToEnd
    sr.Close()

    ' ohne table / version sicher kein gültiges mapinfo tabfile
    i = InStr( _tabText, "!table", CompareMethod.Text)
    If i <> 1 Then
      Throw New Exception("Unbekanntes Tab-Format!")
    End If
    i = InStr( _tabText, "!version", CompareMethod.Text)
    If i < 1 Then
      Throw New Exception("Unbekanntes Tab-Format!")
    End If

    ' metatext (falls vorhanden) abtrennen
    s = String.Concat(Environment.NewLine, "begin_metadata", Environment.NewLine)
    ' InStr gives 0 when the marker is missing, so i becomes -1. Otherwise i is the 0-based index
    ' of the line break before begin_metadata, and that break goes to _metaText.
    i = InStr(_tabText, s) - 1
    If i > 0 Then
      _metaText = _tabText.Substring(i)
      ' _tabText keeps the line break before the block but not the "ReadOnly" line that Update
      ' writes again.
      _tabText = _tabText.Substring(0, i + Environment.NewLine.Length)
      If _tabText.EndsWith(Environment.NewLine & "ReadOnly" & Environment.NewLine) Then _tabText = _tabText.Substring(0, _tabText.Length - "ReadOnly".Length - Environment.NewLine.Length)
    Else
      ' The default block holds one internal entry, so _items is not Nothing afterwards and
      ' SetValue can add keys.
      _metaText = String.Concat("ReadOnly", Environment.NewLine, "begin_metadata", Environment.NewLine,
        """\IsReadOnly"" = ""FALSE""", Environment.NewLine, "end_metadata", Environment.NewLine)
    End If

    Return InitFromMetaText()

  End Function
  ''' <summary>
  ''' Elemente der _items-Structur aus dem Txtbaustein der Mapinfo-Metainfos (_metaText) in _items holen.
  ''' </summary>
  ''' <returns>true, falls ok</returns>
  Private Function InitFromMetaText() As Boolean
    Dim lines() As String
    Dim line() As String
    Dim i As Integer
    Dim ii As Integer
    Dim j As Integer
    Dim s As String
    Dim l As String

    ' einzelne Zeilen in Struktur _items bringen
    lines = Split(_metaText, "end_metadata")
    ' Every entry must start with a quote and a backslash. Element 0 is the header and is skipped.
    lines = Split(lines(0), """\")
    i = -1
    ' If the block has no entries, _items stays Nothing.
    _items = Nothing
    If lines.GetUpperBound(0) > 0 Then
      For ii = 1 To lines.GetUpperBound(0)
        line = Split(lines(ii), """ = """)
        ' Pieces without the " = " separator are ignored.
        If line.GetUpperBound(0) > 0 Then
          ' key vorbereiten (ohne führende Anführungszeichen)
          s = "\" & line(0)
          ' Value vorbereiten (Anführungszeichen am Ende entfernen, falls vorhanden)
          ' doppelte Anführungszeichen zurückwandeln
          l = ""
          For j = 1 To line.GetUpperBound(0)
            l = l + line(j)
          Next
          If l.EndsWith(Environment.NewLine) Then l = l.Substring(0, l.Length - 2)
          If l.EndsWith("""") Then l = l.Substring(0, l.Length - 1)
          ' Example: "\Author" = "a ""b""" gives the value a "b" after the line break and closing
          ' quote are removed.
          l = l.Replace("""""", """")
          i += 1
          ReDim Preserve _items(i)
          _items(i).Key = s
          ' key auf readOnly prüfen
          If (IsInternal(s)) Then _items(i).IsReadOnly = True
          _items(i).Value = l
        End If
      Next
    End If
    Return True

  End Function

  ''' <summary>
  ''' Works on the caller's variable (ByRef). Quotes are removed, then the prefix is added; the
  ''' length is kept, as keys read from the file keep theirs.
  ''' </summary>
  Private Shared Sub FormatKey(ByRef key As String)
    ' Anführungszeichen entfernen
    key = key.Replace("""", "")
    ' Präfix muss vorhanden sein
    If Not key.StartsWithIC("\") Then key = String.Concat("\", key)
  End Sub
#End Region

End Class
End Namespace
