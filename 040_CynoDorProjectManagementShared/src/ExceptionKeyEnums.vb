''' <summary>
''' Codes for exception cases; the members without explicit values count on from 7, so
''' LicenceSelection is 8 and NameEqualsAlias is 12.
''' </summary>
Public Enum ExceptionKeyEnums
    UserName = 0
    UserAlias = 1
    UserNameAlias = 2
    CityLicense = 3
    CityLicenseType = 4
    CityMachineName = 5
    InUseLicense = 6
    CheckLicenceConflicts = 7
    ' Names 036 (CynoDor.Management) uses.
    LicenceSelection
    CityWorkstationCount
    NameValid
    NameAlias
    NameEqualsAlias
End Enum
