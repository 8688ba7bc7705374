' Enumerates two update actions: download-or-install and download-and-install.
Namespace Model
Public Enum UpdateAction
    DownloadOrInstall
    DownloadAndInstall
End Enum
End Namespace
