Imports CynoDor.Developer
Namespace Global.CynoDor
    ''' <summary>
    ''' For controls that load project data and can reset their changes.
    ''' </summary>
    Friend Interface IDeveloperDataControl
        ''' <summary>Daten vom Projekt laden</summary>
        ''' <remarks>Sub Initialiezed</remarks>
        Sub InitializeData()

        ''' <summary>ändert Daten</summary>
        ''' <remarks>If there were any changes, show Yes/No to discard</remarks>
        Sub ResetData()

    End Interface

End Namespace
