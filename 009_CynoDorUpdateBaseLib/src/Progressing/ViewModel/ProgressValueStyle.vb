' Enumerates three progress value styles: none, absolute value, or percentage.
Namespace Progressing.ViewModel
Public Enum ProgressValueStyle
    None
    AbsoluteValue
    Percentage
End Enum
End Namespace
