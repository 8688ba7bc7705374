Namespace Types.Search
    Public Enum SearchStatus
        ''' <summary>
        ''' NotStarted is 0, so a new status field reads as not started.
        ''' </summary>
        NotStarted
        InProgress
        Complete
        ' The names 043's search box (SearchInputControl) uses.
        None = NotStarted
        Searched = Complete
    End Enum
End Namespace
