Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  Texte des Relation-Exporters.
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module ExporterResource

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("My.Resources.ExporterResource", GetType(ExporterResource).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Anmeldetext mit dem Namen der Datenbank ({0}).
        '''</summary>
        Friend ReadOnly Property DbLoginInfo() As String
            Get
                Return ResourceManager.GetString("DbLoginInfo")
            End Get
        End Property

        '''<summary>
        '''  Tooltip der Schaltfläche für den Export.
        '''</summary>
        Friend ReadOnly Property XlsxFormat() As String
            Get
                Return ResourceManager.GetString("XlsxFormat")
            End Get
        End Property
    End Module
End Namespace
