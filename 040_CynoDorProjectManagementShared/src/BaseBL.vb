Imports CynoDor.Project.ManagementData

Public Class BaseBL
    Implements IDisposable
    Public ReadOnly DataStore As CynoDor_ProjektManagementDataStore


    ''' <summary>
    ''' Disposing this object also disposes the store passed in here, so any other holder of that
    ''' store loses it too.
    ''' </summary>
    Public Sub New(pm As CynoDor_ProjektManagementDataStore)
        DataStore = pm
    End Sub

    ''' <summary>
    ''' Returns how many entries Entity Framework wrote.
    ''' </summary>
    Public Function SaveChanges() As Integer
        Return DataStore.SaveChanges
    End Function

#Region "IDisposable Dispose"  ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.

    Private _disposedValue As Boolean = False

    ' Gibt die von uns offengelegten Ressourcen frei.
    '
    ' @param   disposing     false, wenn vom Garbage Collector abgearbeitet wird.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' This guard makes repeated Dispose calls release the store only once.
        If Not Me._disposedValue Then
            If disposing Then
            End If

            ' Other objects cleaned up here
            DataStore.Dispose()
        End If
        Me._disposedValue = True
    End Sub

    ' IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region
End Class
