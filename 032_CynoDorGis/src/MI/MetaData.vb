' Loads the metadata block of a MapInfo table definition file into a list of key/value items, lets
' callers read, set and remove entries, and writes the file back. The constructor reads the whole
' file in code page 1252 and splits it into the table text before the block and the block itself.
' It then parses the block into _items, where every key carries a leading backslash. SetValue,
' SetValueReadOnly and RemoveKey change only _items; nothing reaches disk until Update rewrites
' the file from the kept table text and a block rebuilt from _items. Keys that IsInternal flags
' are refused by SetValue and RemoveKey, and only SetValueReadOnly writes the \IsReadOnly entry.
Option Explicit On
Option Strict On

Namespace MI
    Public Class MetaData

        ''' <summary>
        ''' Both internal keys are stored with their leading backslash, the same form FormatKey
        ''' gives to caller keys, so plain string comparison matches them.
        ''' </summary>
        Private Const MiMetaReadonly As String = "\IsReadOnly"
        Private Const MiMetaActiveobject As String = "\ActiveObject"

        ''' <summary>
        ''' IsReadOnly is set only for internal keys during parsing; items added later keep the
        ''' default False.
        ''' </summary>
        Public Structure MetaDataItem
            Public Key As String
            Public Value As String
            Public IsReadOnly As Boolean
        End Structure

        ''' <summary>
        ''' Holds keys with a leading backslash; a slot emptied by RemoveKey keeps its place with a
        ''' Nothing key, and GetItems and Update skip such slots. Stays Nothing when the block has
        ''' no parsable entries, and then every lookup and change is a no-op.
        ''' </summary>
        Private _items() As MetaDataItem
        Private ReadOnly _tabFile As String
        ''' <summary>
        ''' Text before the metadata block, ending with the line break that preceded begin_metadata,
        ''' so Update can append the rebuilt block directly.
        ''' </summary>
        Private _tabText As String
        Private _metaText As String

        ''' <summary>
        ''' Parsing happens at once: a file that does not start with !table or lacks !version throws
        ''' here, as do read errors.
        ''' </summary>
        Public Sub New(tabFile As String)
            _tabFile = tabFile
            InitFromFile()
        End Sub


        ''' <summary>
        ''' GetValue(Key) - Gibt Value zum Key zurueck.
        ''' </summary>
        Public Function GetValue(key As String) As String
            Dim value As String = ""
            Dim aktList As Integer
            ' The empty check runs before FormatKey, which would otherwise turn "" into "\" and
            ' search for that; an unknown key returns "".
            If (Not _items Is Nothing) AndAlso (key.Length > 0) Then
                FormatKey(key)
                For aktList = 0 To _items.GetUpperBound(0)
                    If _items(aktList).Key = key Then
                        value = _items(aktList).Value
                        Exit For
                    End If
                Next
            End If
            Return value
        End Function

        ''' <summary>
        ''' SetValue(key, value) - Setzt einen (key, value)-Wert in die Metadatenliste.
        ''' </summary>
        Public Sub SetValue(key As String, value As String)
            Dim found As Boolean
            Dim aktItem As Integer
            Dim newItem As Integer
            FormatKey(key)
            ' The length test runs after FormatKey, so an empty key, which has become "\", is
            ' rejected.
            If (Not _items Is Nothing) AndAlso (key.Length > 1) AndAlso (Not IsInternal(key)) Then

                ' Wenn key bereits vorhanden ist, wird das Datenelement ueberschrieben.

                found = False
                For aktItem = 0 To _items.GetUpperBound(0)
                    If _items(aktItem).Key = key Then
                        _items(aktItem).Value = value
                        found = True
                        Exit For
                    End If
                Next
                If Not found Then
                    ' A new key is appended at the end; a slot cleared by RemoveKey is not reused.
                    newItem = _items.GetUpperBound(0) + 1
                    ReDim Preserve _items(newItem)
                    _items(newItem).Key = key
                    _items(newItem).Value = value
                End If
            End If
        End Sub


        ''' <summary>
        ''' Setzt den "Schreibschutz" für die Attributtabelle
        ''' </summary>
        Public Sub SetValueReadOnly(value As Boolean)
            Dim key As String = MiMetaReadonly.ToString
            Dim found As Boolean
            Dim aktItem As Integer
            Dim newItem As Integer
            FormatKey(key)
            ' No IsInternal check here, unlike SetValue, so this is the one path that can change
            ' the read-only flag.
            If (Not _items Is Nothing) AndAlso (key.Length > 1) Then

                ' Wenn key bereits vorhanden ist, wird das Datenelement ueberschrieben.

                found = False
                For aktItem = 0 To _items.GetUpperBound(0)
                    If _items(aktItem).Key = key Then
                        ' CStr of a Boolean writes "True" or "False", while the default block from
                        ' InitFromFile holds "FALSE".
                        _items(aktItem).Value = CStr(value)
                        found = True
                        Exit For
                    End If
                Next
                If Not found Then
                    newItem = _items.GetUpperBound(0) + 1
                    ReDim Preserve _items(newItem)
                    _items(newItem).Key = key
                    _items(newItem).Value = CStr(value)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Entfernt einen Key mit seinem Value aus der Metadatenliste. Wenn Key nicht vorhanden ist, passiert nichts.
        ''' </summary>
        Public Sub RemoveKey(key As String)
            Dim found As Integer = -1
            Dim aktItem As Integer
            FormatKey(key)
            If (Not _items Is Nothing) AndAlso (key.Length > 1) AndAlso (Not IsInternal(key)) Then
                For aktItem = 0 To _items.GetUpperBound(0)
                    If _items(aktItem).Key = key Then
                        found = aktItem
                        Exit For
                    End If
                Next
                If found >= 0 Then
                    ' Clearing resets the whole structure to its defaults (Key and Value Nothing),
                    ' which marks the slot as removed without shrinking the array.
                    Array.Clear(_items, found, 1)
                End If
            End If
        End Sub


        ''' <summary>
        ''' Gibt die Metadatenliste als MetaData.MetaDataItem() zurueck.
        ''' </summary>
        Public Function GetItems() As MetaDataItem()
            Dim items() As MetaDataItem = Nothing
            Dim aktItems As Integer
            Dim aktList As Integer
            If _items IsNot Nothing Then
                For aktList = 0 To _items.GetUpperBound(0)
                    If _items(aktList).Key IsNot Nothing Then
                        ReDim Preserve items(aktItems)
                        ' Strips the stored backslash, so callers see "Name" for the internal
                        ' "\Name".
                        items(aktItems).Key = _items(aktList).Key.Remove(0, 1)
                        items(aktItems).Value = _items(aktList).Value
                        items(aktItems).IsReadOnly = _items(aktList).IsReadOnly
                        aktItems += 1
                    End If
                Next
            End If
            ' Nothing, not an empty array, when no live items exist.
            Return items
        End Function


        ''' <summary>
        ''' Uebertraegt die Metadaten in die Tabellendefinitionsdatei.
        ''' </summary>
        Public Function Update() As Boolean
            ' The ReadOnly line that InitFromFile cut from _tabText is written again in front of
            ' the block.
            Dim metaText As String = "ReadOnly" & Environment.NewLine &
                                     "begin_metadata" & Environment.NewLine
            For Each item As MetaDataItem In If(_items, New MetaDataItem() {})
                If Not item.Key Is Nothing Then
                    ' Quotes inside values are doubled; for example key \Name with value a"b
                    ' becomes "\Name" = "a""b".
                    metaText &= """" & item.Key & """ = """ & item.Value.Replace("""", """""") &
                           """" & Environment.NewLine
                End If
            Next
            metaText &= "end_metadata" & Environment.NewLine

            Dim latin1 As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)
            ' False means overwrite: the file is replaced by _tabText plus the new block, so
            ' anything after end_metadata in the old file is not kept.
            Dim s As New IO.StreamWriter(_tabFile, False, latin1)
            s.Write(_tabText)
            s.Write(metaText)
            s.Close()
            Return True
        End Function

        ''' <summary>
        ''' Entscheidet, ob ein Attribut vom System verwendet wird
        ''' </summary>
        ''' <param name="key">Key-Name</param>
        ''' <returns>Wert "False", falls kein MapInfo intern verwendet wird</returns>
        Public Shared Function IsInternal(key As String) As Boolean
            FormatKey(key)
            ' Because FormatKey adds the backslash first, "IsReadOnly" and "\IsReadOnly" both
            ' count; any key starting with \ActiveObject counts too.
            Return key.IsEqual(MiMetaReadonly, True) OrElse key.StartsWithIC(MiMetaActiveobject)
        End Function
        Private Function InitFromFile() As Boolean
            Dim latin1 As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)
            Dim s As New IO.StreamReader(_tabFile, latin1)
            _tabText = s.ReadToEnd()
            s.Close()

            ' InStr is 1-based, so the test demands !table at the very start of the file.
            Dim aktPos As Integer = InStr(_tabText, "!table", CompareMethod.Text)
            If aktPos <> 1 Then
                Throw New Exception("Unbekanntes Tab-Format!")
            End If
            aktPos = InStr(_tabText, "!version", CompareMethod.Text)
            If aktPos < 1 Then
                Throw New Exception("Unbekanntes Tab-Format!")
            End If

            Dim meta As String = Environment.NewLine & "begin_metadata" & Environment.NewLine
            ' Subtracting 1 turns the 1-based hit into the 0-based index of the line break; a miss
            ' gives -1, and a hit can't be at index 0 because !table comes first.
            aktPos = InStr(_tabText, meta) - 1
            If aktPos > 0 Then
                _metaText = _tabText.Substring(aktPos)
                ' _tabText keeps the line break before the block but not the "ReadOnly" line
                ' that Update writes again.
                _tabText = _tabText.Substring(0, aktPos + Environment.NewLine.Length)
                If _tabText.EndsWith(Environment.NewLine & "ReadOnly" & Environment.NewLine) Then
                    _tabText = _tabText.Substring(0, _tabText.Length - "ReadOnly".Length - Environment.NewLine.Length)
                End If
            Else
                ' A file without a block gets one holding only \IsReadOnly = FALSE, so _items is
                ' never Nothing in that case.
                _metaText = "ReadOnly" & Environment.NewLine &
                            "begin_metadata" & Environment.NewLine &
                            """\IsReadOnly"" = ""FALSE""" & Environment.NewLine &
                            "end_metadata" & Environment.NewLine
            End If

            Return InitFromMetaText()
        End Function

        Private Function InitFromMetaText() As Boolean
            ' Everything from end_metadata on is ignored.
            Dim metaTexte() As String = Split(_metaText, "end_metadata")
            ' Splitting on a quote plus backslash means only keys written with a leading backslash
            ' are found; for "\Name" = "x" the element is Name" = "x" plus the line end.
            Dim elemente() As String = Split(metaTexte(0), """\")
            Dim unterElement() As String
            Dim key As String
            Dim value As String
            Dim akt As Integer = -1
            Dim aktUnter As Integer

            _items = Nothing
            If elemente.GetUpperBound(0) > 0 Then
                For aktItem As Integer = 1 To elemente.GetUpperBound(0)
                    ' That element splits into Name and x" plus the line end; an element without
                    ' the separator is skipped.
                    unterElement = Split(elemente(aktItem), """ = """)
                    If unterElement.GetUpperBound(0) > 0 Then
                        ' Restores the backslash that the first split removed.
                        key = "\" & unterElement(0)
                        value = ""
                        For aktUnter = 1 To unterElement.GetUpperBound(0)
                            value &= unterElement(aktUnter)
                        Next
                        If value.EndsWith(Environment.NewLine) Then
                            ' The two characters removed are the carriage return and line feed,
                            ' then the closing quote goes, and doubled quotes are undone,
                            ' reversing what Update writes.
                            value = value.Substring(0, value.Length - 2)
                        End If
                        If value.EndsWith("""") Then
                            value = value.Substring(0, value.Length - 1)
                        End If
                        value = value.Replace("""""", """")

                        akt += 1
                        ReDim Preserve _items(akt)
                        _items(akt).Key = key
                        If IsInternal(key) Then
                            _items(akt).IsReadOnly = True
                        End If
                        _items(akt).Value = value
                    End If
                Next
            End If

            Return True
        End Function


        Private Shared Sub FormatKey(ByRef key As String)
            ' Example: Ab"c becomes \Abc. Quotes are removed and a backslash is added if missing; the
            ' length is kept, as keys read from the file keep theirs.
            key = key.Replace("""", "")
            If Not key.StartsWithIC("\") Then
                key = "\" & key
            End If
        End Sub


    End Class
End Namespace
