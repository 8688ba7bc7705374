' Extension methods read and write named entries of an IDbSettings object's AdditionalParameters,
' matching names case-insensitively, so GetParameter finds what SetParameter stored.
Namespace Data
	Public Module Extensions

		<System.Runtime.CompilerServices.Extension()> _
		Function GetParameter(settings As IDbSettings, name As String, Optional defaultValue As String = "") As String
			' No settings, no list or an empty list yields defaultValue.
			If settings Is Nothing OrElse settings.AdditionalParameters Is Nothing OrElse settings.AdditionalParameters.Count = 0 Then Return defaultValue

			Dim param = (From p In settings.AdditionalParameters Where p.Name.Equals(name, StringComparison.CurrentCultureIgnoreCase)).FirstOrDefault

			If param IsNot Nothing Then Return param.Value
			Return defaultValue
		End Function

		<System.Runtime.CompilerServices.Extension()> _
		Sub SetParameter(settings As IDbSettings, name As String, value As String)
			If settings Is Nothing Then Return

			Dim param = (From p In settings.AdditionalParameters Where p.Name.Equals(name, StringComparison.CurrentCultureIgnoreCase)).FirstOrDefault

			' An unknown name is appended as a new entry; a known one has its first match
			' overwritten.
			If param Is Nothing Then
				settings.AdditionalParameters.Add(New IDbSettings.DbParameter(name, value))
			Else
				param.Value = value
			End If
		End Sub
	End Module
End Namespace
