''' <summary>
''' Diese Klasse sollte nur Shared Property's oder Eigenschaften enthalten.
''' </summary>
Public Class Globals
    Inherits Project.Contracts.Globals


    ''' <summary>
    ''' One shared instance serves every caller in the AppDomain.
    ''' </summary>
    Protected Friend Shared ReadOnly Property TableManager As New TableManager
    ''' <summary>
    ''' Fixed en-US culture for culture-independent formatting.
    ''' </summary>
    Public Shared ReadOnly Property CultureInfoEn As System.Globalization.CultureInfo = Globalization.CultureInfo.GetCultureInfo("en-US")

End Class
