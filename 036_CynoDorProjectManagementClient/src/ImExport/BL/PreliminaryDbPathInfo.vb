' Extends PreliminaryImportInfo with database connection text: server, database, DSN, user name
' and password, plus description, type and metadata.
Namespace ImExport.BL
Public Class PreliminaryDbPathInfo
    Inherits PreliminaryImportInfo
   
    Public Property ServerName As String
    Public Property DatabaseName As String
    Public Property DSN As String
    Public Property Description As String
    Public Property UserName As String
    Public Property Password As String
    Public Property Type As String
    Public Property MetaData As String
End Class
End Namespace
