' Lists the two city licence kinds; SingleUser and MultiUser reuse their numbers.
Imports System.ComponentModel

Public Enum CityLicenceType
	<Description("Arbeitsplatzlizenz")> Arbeitsplatzlizenz
	<Description("Zugriffslizenz")> Zugriffslizenz
	' Names 042 (CynoDor.Project2) uses.
	SingleUser = Arbeitsplatzlizenz
	MultiUser = Zugriffslizenz
End Enum
