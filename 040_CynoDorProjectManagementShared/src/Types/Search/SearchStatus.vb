Namespace Types.Search
    Public Enum SearchStatus
        ''' <summary>
        ''' NotStarted is 0, so a new status field reads as not started.
        ''' </summary>
        NotStarted
        InProgress
        Complete
    End Enum
End Namespace
