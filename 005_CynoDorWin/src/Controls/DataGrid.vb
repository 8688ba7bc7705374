Imports Infragistics.Win.UltraWinGrid

Namespace Controls

    Partial Public Class DataGrid


    End Class

End Namespace
