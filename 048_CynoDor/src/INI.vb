Namespace CynoDor
''' <summary>
''' Represents an INI file.
''' </summary>
<CLSCompliant(True)> Public Class INI
    ''' <summary>
    ''' Kept apart from _iniFile, which is built from it when first needed.
    ''' </summary>
    Private _fileName As String
    ''' <summary>
    ''' Left as Nothing until the IniFile property first needs it.
    ''' </summary>
    Private _iniFile As IniFile

    ''' <summary>
    ''' Creates an instance of the INI class.
    ''' </summary>
    ''' <param name="fileName">Name of the file.</param>
    Public Sub New(fileName As String)
        ' No file is opened here; the name is only used when the first read or write call creates
        ' the IniFile.
        _fileName = fileName
    End Sub

    ''' <summary>
    ''' Gets or sets the name of the INI file.
    ''' </summary>
    Public Property FileName() As String
        Get
            Return _fileName
        End Get
        Set(value As String)
            ' The cached IniFile is dropped, so the next read or write uses the new name.
            _fileName = value
            _iniFile = Nothing
        End Set
    End Property

    Private ReadOnly Property IniFile() As IniFile
        Get
            If _iniFile Is Nothing Then
                ' The IniFile is built on first use, from the FileName in effect at that moment,
                ' and is reused until FileName is set.
                _iniFile = New IniFile(FileName)
            End If
            Return _iniFile
        End Get
    End Property
    ''' <summary>
    ''' Gets a string from the INI file.
    ''' </summary>
    ''' <param name="section">The section to retrieve the string from.</param>
    ''' <param name="key">The key to retrieve the string from.</param>
    ''' <param name="default">The default value to return if the key is not found.</param>
    ''' <returns>The value or <paramref name="default"/> if the key isn't found.</returns>
    Public Function GetString(section As String, key As String, [default] As String) As String
        ' Every public read and write goes through the IniFile property, so any of them may be the
        ' call that creates it.
        Return IniFile.GetString(section, key, [default])
    End Function

    ''' <summary>
    ''' Gets an integer from the INI file.
    ''' </summary>
    ''' <param name="section">The section to retrieve the integer from.</param>
    ''' <param name="key">The key to retrieve the integer from.</param>
    ''' <param name="default">The default value to return if the key is not found.</param>
    ''' <returns>The value or <paramref name="default"/> if the key isn't found.</returns>
    Public Function GetInteger(section As String, key As String, [default] As Integer) As Integer
        Return IniFile.GetInteger(section, key, [default])
    End Function

    ''' <summary>
    ''' Gets a bool from the INI file.
    ''' </summary>
    ''' <param name="section">The section to retrieve the bool from.</param>
    ''' <param name="key">The key to retrieve the bool from.</param>
    ''' <param name="default">The default value to return if the key is not found.</param>
    ''' <returns>The value or <paramref name="default"/> if the key isn't found.</returns>
    Public Function GetBoolean(section As String, key As String, [default] As Boolean) As Boolean
        Return IniFile.GetBoolean(section, key, [default])
    End Function

    ''' <summary>
    ''' Writes a string to the INI file.
    ''' </summary>
    ''' <param name="section">The section to write the string to.</param>
    ''' <param name="key">The key to write the string to.</param>
    ''' <param name="value">The value to write.</param>
    Public Sub WriteString(section As String, key As String, value As String)
        IniFile.WriteString(section, key, value)
    End Sub

    ''' <summary>
    ''' Writes an integer to the INI file.
    ''' </summary>
    ''' <param name="section">The section to write the int to.</param>
    ''' <param name="key">The key to write the int to.</param>
    ''' <param name="value">The value to write.</param>
    Public Sub WriteInteger(section As String, key As String, value As Integer)
        IniFile.WriteInteger(section, key, value)
    End Sub

    ''' <summary>
    ''' Writes a bool to the INI file.
    ''' </summary>
    ''' <param name="section">The section to write the bool to.</param>
    ''' <param name="key">The key to write the bool to.</param>
    ''' <param name="value">The value to write.</param>
    Public Sub WriteBoolean(section As String, key As String, value As Boolean)
        IniFile.WriteBoolean(section, key, value)
    End Sub
End Class
End Namespace
