' Wraps one menu entry DataRow with typed properties for its IDs, name, tooltip, type and icon.
' All getters read through GetTrimmedRecValueS, and all setters write through UpdateColumn on the
' row held by GcfInfo.
Imports CynoDor.Data

Namespace Developer

    Public Class GcfDeveloperMenuInfo
        Inherits GcfInfo

        Public Sub New(ByRef cfgRow As DataRow)
            MyBase.New(cfgRow)
        End Sub

        Public Property ID As Integer
            Get
                ' The trimmed column text is converted to Integer by Visual Basic's implicit
                ' conversion. The same happens for ParentID, TypID and IconID, so text that is not
                ' a whole number fails when read.
                Return _row.GetTrimmedRecValueS("ID")
            End Get
            Set(ByVal Value As Integer)
                ' Every setter in this class writes through UpdateColumn, not the row indexer.
                _row.UpdateColumn("ID", Value)
            End Set
        End Property

        Public Property ParentID As Integer
            Get
                Return _row.GetTrimmedRecValueS("ParentID")
            End Get
            Set(ByVal Value As Integer)
                _row.UpdateColumn("ParentID", Value)
            End Set
        End Property

        Public Property Name() As String
            Get
                Return _row.GetTrimmedRecValueS("Name")
            End Get
            Set(ByVal Value As String)
                _row.UpdateColumn("Name", Value)
            End Set
        End Property

        Public Property ToolTip() As String
            Get
                Return _row.GetTrimmedRecValueS("ToolTip")
            End Get
            Set(ByVal Value As String)
                _row.UpdateColumn("ToolTip", Value)
            End Set
        End Property

        Public Property Typ() As String
            Get
                Return _row.GetTrimmedRecValueS("Typ")
            End Get
            Set(ByVal Value As String)
                _row.UpdateColumn("Typ", Value)
            End Set
        End Property

        Public Property TypID() As Integer
            Get
                ' Read as trimmed text and converted to Integer, like ID.
                Return _row.GetTrimmedRecValueS("TypID")
            End Get
            Set(ByVal Value As Integer)
                _row.UpdateColumn("TypID", Value)
            End Set
        End Property

        Public Property IconID() As Integer
            Get
                Return _row.GetTrimmedRecValueS("IconID")
            End Get
            Set(ByVal Value As Integer)
                _row.UpdateColumn("IconID", Value)
            End Set
        End Property

        Public Property IconDLL() As String
            Get
                ' Returned as trimmed text with no conversion, unlike the numeric ID properties.
                Return _row.GetTrimmedRecValueS("IconDLL")
            End Get
            Set(ByVal Value As String)
                _row.UpdateColumn("IconDLL", Value)
            End Set
        End Property
    End Class
End Namespace
