Public Enum ApplicationTypeEnum 'Sehr ähnlich zu CynoDorAppType. 
	''' <summary>
	''' Unknown = 0 is the default; CynoDorProject is 1 here but 0 in CynoDorAppType.
	''' </summary>
	Unknown = 0
	CynoDorProject
	CynoDorProjectALKIS
	CynoDorCity
	CynoDorCityFloating
	CynoDorManagement
	InternetCity
End Enum
