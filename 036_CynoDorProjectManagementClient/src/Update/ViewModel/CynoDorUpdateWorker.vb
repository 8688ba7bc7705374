Imports CynoDor.UpdateBaseLib.ViewModel

Namespace Update.ViewModel
''' <summary>
''' 009's update worker over the update-check info CynoDor keeps in its management database.
''' </summary>
Public Class CynoDorUpdateWorker
    Inherits UpdateWorker(Of [Shared].CynoDorUpdateInfo)

    Public Sub New(maximalUpdateStage As String)
        MyBase.New(maximalUpdateStage)
    End Sub
End Class
End Namespace
