' Lists the four project licence kinds, information or full version, each with or without ALKIS.
Imports System.ComponentModel

Public Enum ProjectLicenceType
	<Description("Auskunftsversion")> Auskunftsversion
	<Description("Vollversion")> Vollversion
	<Description("Auskunftsversion mit ALKIS")> Auskunftsversion_mit_ALKIS
	<Description("Vollversion mit ALKIS")> Vollversion_mit_ALKIS
	' Names 042 (CynoDor.Project2) uses (the same licence by number).
	Basis = Auskunftsversion
	Classic = Vollversion
	WebLookUp = Auskunftsversion_mit_ALKIS
	Echtzeit = Vollversion_mit_ALKIS
End Enum
