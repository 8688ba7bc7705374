' Names the message kinds for progress steps, progress bars and waiting text.
Namespace Progressing.Model
Public Enum ProgressMessageTypes
    StartProgressStep
    FinishedProgressStep
    StartProgressBar
    IncreaseProgessBar
    FinishProgressBar
    ChangeWaitingText
    FinishWaiting
End Enum
End Namespace
