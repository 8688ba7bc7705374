Namespace Res

    ''' <summary>
    ''' Die Aufrufer binden die Ressourcen auch unter CynoDor.Res ein (Imports CynoDor.Res.Resource,
    ''' Imports CynoDor.Res.Strings, Res.ERR_0025): die Methoden stehen in CynoDor.Resource, die Texte
    ''' in CynoDor.Resources.Resources.
    ''' </summary>
    Public Class Resource
        Inherits CynoDor.Resource
    End Class

    Public Module Strings

        Public ReadOnly Property ERR_0025() As String
            Get
                Return Global.CynoDor.Resources.Resources.ERR_0025
            End Get
        End Property

        Public ReadOnly Property WRN_0122() As String
            Get
                Return Global.CynoDor.Resources.Resources.WRN_0122
            End Get
        End Property

    End Module

End Namespace
