Imports CynoDor.Contracts.Update.Model

''' <summary>
''' Methode, um die auszuliefernde neue Version für eine bestimmte Anwendung/Komponente und hier eine kundenspezifische Version zu bestimmen.
''' </summary>
''' <param name="comp">Zugehörige Anwendung, Komponente etc.</param>
''' <param name="customerId">ID des Kunden, dessen Anwendung geprüft wird.</param>
''' <returns>Die ermittelte neueste Version.</returns>
Public Delegate Function VersionGetterDelegate(comp As ComponentConfig,
                                               customerId As String) As UpdateService.VersionNumber2
