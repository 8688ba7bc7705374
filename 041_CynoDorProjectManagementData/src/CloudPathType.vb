' Lists cloud path kinds; only the two FTP values carry descriptions.
Imports System.ComponentModel

Public Enum CloudPathType
	<Description("FTP")> FTP
	<Description("FTP (SSL)")> FTP_SSL
	' Names 036 (CynoDor.Management) uses.
	Server
	Library
End Enum
