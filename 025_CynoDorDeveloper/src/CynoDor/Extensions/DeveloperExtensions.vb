' Extension helpers for the developer layer. One turns a control's type and ID into a text prefix
' for log or error messages. The other builds a new Infragistics Appearance from a configured
' developer font style.
Imports CynoDor.Developer
Imports System.Runtime.CompilerServices
Imports CynoDor.Contracts.Developer
Imports CynoDor.Project.ManagementData.Config


Namespace Global.CynoDor.Extensions
  Public Module DeveloperExtensions
    <Extension()>
    Public Function DebugInfo(info As IGcfControlInfo) As String
      Return $"Control [Typ: {info.Typ}, ID {info.Id}]: "
    End Function

    <Extension()>
    Public Function ToAppearance(cfgStyle As GcfStyleInfo.DeveloperFontStyle) As Infragistics.Win.Appearance
      Dim appearance = New Infragistics.Win.Appearance()

      ' Each font flag is set explicitly to DefaultableBoolean True or False, so bold, italic and
      ' underline never stay at Default and cannot be inherited from another appearance.
      appearance.FontData.Bold = If(cfgStyle.Font.Bold, Infragistics.Win.DefaultableBoolean.True, Infragistics.Win.DefaultableBoolean.False)
      appearance.FontData.Italic = If(cfgStyle.Font.Italic, Infragistics.Win.DefaultableBoolean.True, Infragistics.Win.DefaultableBoolean.False)
      appearance.FontData.Underline = If(cfgStyle.Font.Underline, Infragistics.Win.DefaultableBoolean.True, Infragistics.Win.DefaultableBoolean.False)
      appearance.FontData.Name = cfgStyle.Font.Name
      appearance.FontData.SizeInPoints = cfgStyle.Font.SizeInPoints
      appearance.ForeColor = cfgStyle.ForeColor

      Return appearance
    End Function
  End Module
End Namespace
