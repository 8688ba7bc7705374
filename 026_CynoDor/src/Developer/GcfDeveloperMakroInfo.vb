' Wraps one macro definition DataRow, exposing its name, menu, text, sort order, button pad and
' icon as properties. Getters read from the row wrapped by GcfInfo, and setters assign straight
' back into it, so edits live in that row until its table is saved.
Imports CynoDor.Data

Namespace Developer

    Public Class GcfDeveloperMakroInfo
        Inherits GcfInfo

        ''' <summary>
        ''' Unlike GcfApplicationInfo, this constructor is Public.
        ''' </summary>
        Public Sub New(ByRef cfgRow As DataRow)
            MyBase.New(cfgRow)
        End Sub

        Public Property MakroName() As String
            Get
                ' String getters return the trimmed column text through GetTrimmedRecValueS.
                Return _row.GetTrimmedRecValueS("MakroName")
            End Get
            Set(ByVal Value As String)
                _row("MakroName") = Value
            End Set
        End Property

        Public Property MakroMenu() As String
            Get
                Return _row.GetTrimmedRecValueS("MakroMenu")
            End Get
            Set(ByVal Value As String)
                _row("MakroMenu") = Value
            End Set
        End Property

        Public Property MakroText() As String
            Get
                Return _row.GetTrimmedRecValueS("MakroText")
            End Get
            Set(ByVal Value As String)
                _row("MakroText") = Value
            End Set
        End Property

        Public Property Sortierung() As Integer
            Get
                ' This is the only numeric property here, and it reads through GetIntegerValue
                ' instead of the string extension.
                Return GetIntegerValue("Sortierung")
            End Get
            Set(ByVal Value As Integer)
                _row("Sortierung") = Value
            End Set
        End Property

        Public Property Buttonpad() As String
            Get
                Return _row.GetTrimmedRecValueS("Buttonpad")
            End Get
            Set(ByVal Value As String)
                _row("Buttonpad") = Value
            End Set
        End Property

        Public Property Icon() As String
            Get
                Return _row.GetTrimmedRecValueS("Icon")
            End Get
            Set(ByVal Value As String)
                _row("Icon") = Value
            End Set
        End Property
    End Class
End Namespace
