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
	' Names 040 (CynoDor.Project.Management.Shared) uses.
	ProjectCS
	ProjectMono
	CityCS
	CityMono
	City_VM
	Desktop_RDP
	Desktop_VM
	ESF_VM
	ManagementSetting
	Transfer
	Undefined = Unknown
	' Names 042 (CynoDor.Project2) uses.
	CynoDor = CynoDorProject
	CynoDorAlkisOnly = CynoDorProjectALKIS
	CynoDor_City = CynoDorCity
	CynoDor_City_F = CynoDorCityFloating
	Geo = 30
	Budget
	Viewer
	' Names 021 (the starter) uses for the values 040 stores and reads.
	Project = ProjectCS
	ProjectGeoRPR3 = ProjectMono
	City = CityCS
	CityGeoRPR3 = CityMono
	Management = CynoDorManagement
	' Name 036 (CynoDor.Management) uses.
	eCynoDorCity = CynoDorCity
	' Name 042 (CynoDor.Project2, login) further uses.
	CynoDorLite = Viewer + 1
End Enum
