Imports System.ComponentModel

''' <summary>
''' Numbering differs from ApplicationTypeEnum, so casting between the two mismatches values.
''' </summary>
Public Enum CynoDorAppType 'Sehr ähnlich zu ApplicationTypeEnum
	<Description("CynoDor Project")> CynoDorProject
	<Description("CynoDor City")> CynoDorCity
	' Names 042 (CynoDor.Project2) uses.
	CynoDor = CynoDorProject
	CynoDor_City = CynoDorCity
End Enum
