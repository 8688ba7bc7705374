' Defines a four-part version number with long and short display text. Init parses the number from
' a string, CompareTo orders two versions, and IsBuildUpdate checks the number against an
' installed version.
Namespace Update.Model
    Public Interface IVersionNumber
        Property Major As Integer
        Property Minor As Integer
        Property Revision As Integer
        Property Build As Integer
        ReadOnly Property FullDisplay As String
        ReadOnly Property ShortDisplay As String
        Function CompareTo(version2 As IVersionNumber) As Integer
        Sub Init(version As String)
        Function IsBuildUpdate(installVersion As IVersionNumber) As Boolean
    End Interface
End Namespace
