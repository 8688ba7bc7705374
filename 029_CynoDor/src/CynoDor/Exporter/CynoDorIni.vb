' Wraps an IniFile and exposes settings from its "Allgemein" section as typed properties.
' CynoDorDir reads and writes through to the file on every access and returns an empty string when
' the key is absent. DebugType is read from the file once and then held in memory.
Imports CynoDor.Shared.Tools

Namespace CynoDor.Exporter
    Class CynoDorIni

        Private _Ini As IniFile

        Sub New(ini As IniFile)
            _Ini = ini
        End Sub

        Public ReadOnly Property Ini As IniFile
            Get
                Return _Ini
            End Get
        End Property

        Public Property CynoDorDir As String
            Get
                Return Ini.GetString("Allgemein", "CynoDorDir", "")
            End Get
            Set(value As String)
                Ini.WriteString("Allgemein", "CynoDorDir", value)
            End Set
        End Property

        ''' <summary>
        ''' Records whether _debugType has been loaded from the ini file, so the file is read at
        ''' most once per instance.
        ''' </summary>
        Private Property DebugTypeInit As Boolean

        Private _debugType As DebugTypeEnum
        Public Property DebugType As DebugTypeEnum
            Get
                If DebugTypeInit = False Then
                    ' An absent key reads as 0, and any stored value other than 1 or 2 also
                    ' becomes None; for example, 7 gives None.
                    Select Case Ini.GetInteger("Allgemein", "DebugType", 0)
                        Case 1
                            _debugType = DebugTypeEnum.File
                        Case 2
                            _debugType = DebugTypeEnum.Database
                        Case Else
                            _debugType = DebugTypeEnum.None
                    End Select
                    DebugTypeInit = True
                End If
                Return _debugType
            End Get
            Set(value As DebugTypeEnum)
                ' Reading DebugType here loads the stored value first, so setting the value
                ' already in the file writes nothing.
                If DebugType <> value Then
                    _debugType = value
                    Ini.WriteInteger("Allgemein", "DebugType", value)
                End If
            End Set
        End Property

        Public Enum DebugTypeEnum
            None = 0
            File = 1
            Database = 2
        End Enum
    End Class
End Namespace
