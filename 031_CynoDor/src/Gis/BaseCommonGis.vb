' Abstract serializable base for the GIS helpers: it stores the initialized flag required by the
' common GIS contract and leaves quote handling of strings to each subclass.
Namespace Gis
    <Serializable()> _
    Public MustInherit Class BaseCommonGis
        Implements CynoDor.Contracts.Gis.IGisCommon
        Public MustOverride Function HandleQuotes(ByVal val As String) As String
        Private _IsInitialized As Boolean

        Public Property IsInitialized As Boolean Implements Contracts.Gis.IGisCommon.IsInitialized
            Get
                Return _IsInitialized
            End Get
            Set(value As Boolean)
                _IsInitialized = value
            End Set
        End Property
    End Class
End Namespace
