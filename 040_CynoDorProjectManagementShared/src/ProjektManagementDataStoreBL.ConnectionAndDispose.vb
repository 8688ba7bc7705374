' Probes and repairs the connection to the management database, builds unused names, and releases
' the entity context for the partial ProjektManagementDataStoreBL class. TestConnectionSettings
' works entirely on the shared ApplicationInfo.GetInfo state: it changes DbConfig, calls
' RefreshConnection after each change so ProjektManagementDataStore uses the new settings, and at
' the end either saves or reloads the configuration. The two name helpers only work on strings,
' and GetNextFreeName leaves the existence check to a function the caller passes in. Dispose
' follows the usual IDisposable pattern around the ObjectContext behind DataStore.
Imports System.Data.Entity.Core
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports CynoDor.Common
Imports xModels = CynoDor.Project.Management.[Shared].Model

Imports CynoDor.Extensions
Imports CynoDor.UpdateBase.Lib

Partial Public Class ProjektManagementDataStoreBL

    Implements IDisposable

#Region "Public Methods"
    ''' <summary>
    ''' Returns a result whose Value becomes True once any connection attempt opens. If every
    ''' attempt fails, the user gets a warning and Value keeps its default.
    ''' </summary>
    Public Shared Function TestConnectionSettings() As ManagementData.BooleanResult
        ' In multi-management mode, a loaded DbConfig whose name differs from the selected
        ' management is reloaded first, so the test runs against the selected one.
        If ApplicationInfo.GetInfo.UserSettings.UseMultiCynoDorManagement Then
            If ApplicationInfo.GetInfo.DbConfig.IsNotNull AndAlso ApplicationInfo.GetInfo.UserSettings.CynoDorManagement <> ApplicationInfo.GetInfo.DbConfig.Name Then
                ApplicationInfo.GetInfo.RefreshConfig()
            End If
        End If
        Dim ret As ManagementData.BooleanResult = Nothing
        Dim configConnectionInfoFound As Boolean
        With ApplicationInfo.GetInfo
            Dim configConnectionInfo = .CynoDorConfigConnectionInfo(False)
            If configConnectionInfo.IsNull Then
                ' Message marks that no connection info was found and it had to be obtained by the
                ' second call, with True.
                ret.Message = "NewConfig"
                configConnectionInfo = .CynoDorConfigConnectionInfo(True)
            End If

            If configConnectionInfo.IsNull Then
                Helper.MessageBoxWarning("Es wurden keine gültigen Verbindungsparameter für das CynoDor Management gefunden.")
            Else
                Try
                    ' This first attempt uses the configuration as stored. Only its failure is
                    ' logged; failures in the fallback probes below are swallowed.
                    DirectCast(.ProjektManagementDataStore, Objects.ObjectContext).Connection.Open()
                    ret.Value = True
                Catch ex As Exception
                    ApplicationInfo.GetInfo.Protocol.Write(ex)
                End Try


                '' Fehlersuche
                Dim timeoutZwischenspeichern As Integer
                ' sName keeps the original server, so the attempts that rename the server can
                ' restore it when they fail.
                Dim sName As String = .DbConfig.Server

                timeoutZwischenspeichern = .DbConfig.ConnectTimeout
                ' Each fallback probe waits at most 5 seconds. The saved timeout is put back only
                ' in the failure branch below.
                .DbConfig.ConnectTimeout = 5

                '' 1. Versuch --> Standardea
                If Not ret.Value AndAlso Not .DbConfig.IntegratedSecurity Then
                    ' The fallbacks run in this order: integrated security, then the server suffix
                    ' changed to SQLEXPRESS, integrated security again, the suffix removed, and
                    ' integrated security a third time. Each catch undoes its own change and
                    ' refreshes the connection. The integrated-security probes are skipped when it
                    ' is already on.
                    Try
                        .DbConfig.IntegratedSecurity = True
                        .RefreshConnection()

                        DirectCast(.ProjektManagementDataStore, Objects.ObjectContext).Connection.Open()
                        ret.Value = True
                        configConnectionInfoFound = True
                    Catch
                        .DbConfig.IntegratedSecurity = False
                        .RefreshConnection()
                    End Try
                End If


                '' 1. Versuch --> SQL Express
                If Not ret.Value Then
                    Try
                        ' For example, "HOST\CynoDor" becomes "HOST\SQLEXPRESS".
                        .DbConfig.Server = .DbConfig.Server.Replace("\CynoDor", "\SQLEXPRESS")
                        .RefreshConnection()

                        DirectCast(.ProjektManagementDataStore, Objects.ObjectContext).Connection.Open()
                        ret.Value = True
                        configConnectionInfoFound = True
                    Catch
                        .DbConfig.Server = sName
                        .RefreshConnection()
                    End Try
                End If

                '' 2. Versuch --> Standardea
                If Not ret.Value AndAlso Not .DbConfig.IntegratedSecurity Then
                    Try
                        .DbConfig.IntegratedSecurity = True
                        .RefreshConnection()

                        DirectCast(.ProjektManagementDataStore, Objects.ObjectContext).Connection.Open()
                        ret.Value = True
                        configConnectionInfoFound = True
                    Catch
                        .DbConfig.IntegratedSecurity = False
                        .RefreshConnection()
                    End Try
                End If


                '' 2. Versuch --> Kein Namenszusatz
                If Not ret.Value Then
                    Try
                        ' For example, "HOST\CynoDor" becomes "HOST". Without a "\CynoDor"
                        ' suffix, the name stays unchanged.
                        .DbConfig.Server = .DbConfig.Server.Replace("\CynoDor", "")
                        .RefreshConnection()

                        DirectCast(.ProjektManagementDataStore, Objects.ObjectContext).Connection.Open()
                        ret.Value = True
                        ' A success here keeps the shortened server name in DbConfig, and the save
                        ' below stores it.
                        configConnectionInfoFound = True
                    Catch
                        .DbConfig.Server = sName
                        .RefreshConnection()
                    End Try
                End If

                '' 2. Versuch --> Standardea
                If Not ret.Value AndAlso Not .DbConfig.IntegratedSecurity Then
                    Try
                        .DbConfig.IntegratedSecurity = True
                        .RefreshConnection()

                        DirectCast(.ProjektManagementDataStore, Objects.ObjectContext).Connection.Open()
                        ret.Value = True
                        configConnectionInfoFound = True
                    Catch
                        .DbConfig.IntegratedSecurity = False
                        .RefreshConnection()
                    End Try
                End If


                '' Fehlermeldung
                If Not ret.Value Then
                    Dim msg = $"Es konnte keine Verbindung zum CynoDor Management aufgebaut werden.{Environment.NewLine}Bitte überprüfen Sie die Verbindungsparameter."
                    Helper.MessageBoxWarning(msg)
                    ' Restores the timeout, closes the connection and reloads the configuration,
                    ' so none of the probe changes stay in effect.
                    .DbConfig.ConnectTimeout = timeoutZwischenspeichern
                    DirectCast(.ProjektManagementDataStore, Objects.ObjectContext).Connection.Close()
                    .RefreshConfig()
                Else
                    ' Only a success found by a fallback probe is saved, which keeps the changed
                    ' server or security setting. A direct success leaves the stored configuration
                    ' as it is.
                    If configConnectionInfoFound Then
                        .Config.SaveCurrentConfig()
                    End If
                End If
            End If

        End With

        Return ret
    End Function

    ''' <summary>
    ''' With the suffix format " {0}", names run Base, Base 1, Base 2 and so on.
    ''' </summary>
    Public Shared Function GetNextFreeName(baseName As String, checkName As Func(Of String, Object)) As String
        Return GetNextFreeName(baseName, checkName, " {0}")
    End Function

    Public Shared Function GetNextFreeName(baseName As String, checkName As Func(Of String, Object), suffixFormat As String) As String
        If baseName.IsEmpty Then baseName = "Neu"
        Dim name As String = ""
        Dim i As Integer = 0
        ' Tries i = 0, 1, 2 and so on until checkName reports a free candidate. i = 0 gives the
        ' bare base name.
        While i >= 0
            name = baseName & If(i = 0, "", String.Format(suffixFormat, i.ToString))
            Dim newName As Object = checkName(name)

            ' A candidate counts as taken only when checkName returns a value other than Nothing
            ' that passes both the ConvertToBoolean check and the ConvertToInt > 0 check, such as
            ' True or a positive count. Nothing, False or 0 ends the search. For example, if "Neu"
            ' and "Neu 1" are taken, the result is "Neu 2".
            If newName IsNot Nothing AndAlso ObjectExtensions.ConvertToBoolean(newName, True) AndAlso ObjectExtensions.ConvertToInt(newName, 1) > 0 Then
                i += 1
                Continue While
            End If
            Exit While
        End While
        Return name
    End Function

    ''' <summary>
    ''' "Plan" becomes "Plan - Kopie", "Plan - Kopie" becomes "Plan - Kopie (2)", and "Plan - Kopie
    ''' (2)" becomes "Plan - Kopie (3)".
    ''' </summary>
    Public Shared Function GetNextFreeCopyName(newUserName As String) As String
        Dim str = ""
        If InStr(newUserName, " - Kopie") > 0 Then
            If InStr(newUserName, " - Kopie (") > 0 Then
                ' The lazy pattern matches each parenthesised group on its own, for example both
                ' "(1)" and "(2)" in "A (1) - Kopie (2)".
                Dim copyNumberRegex As Regex = New [RegularExpressions].Regex("\((.*?)\)")
                ' Without a numeric counter " - Kopie" is appended again.
                str = newUserName & " - Kopie"
                For Each mStr As Match In copyNumberRegex.Matches(newUserName)
                    Dim strCopy As String = mStr.Value.Replace("(", "")
                    strCopy = strCopy.Replace(")", "")

                    If Not strCopy.IsNumeric Then
                        Continue For
                    End If

                    Dim nr = CInt(strCopy) + 1
                    ' Each numeric match replaces str with a result built from the original name,
                    ' so the last numeric match wins. A match not preceded by " - Kopie " leaves
                    ' the name unchanged: "(1)" gives "A (1) - Kopie (2)", then "(2)" gives "A (1)
                    ' - Kopie (3)".
                    str = newUserName.Replace(" - Kopie " & mStr.Value, " - Kopie (" & nr & ")")
                Next
            Else
                str = newUserName & " (2)"
            End If
        Else
            str = newUserName & " - Kopie"
        End If
        Return str
    End Function

#End Region ' Methods
#Region "Constructor"

    ''' <summary>
    ''' The ObjectContext behind DataStore is disposed on the first call, whether disposing is True
    ''' or False. After that, _disposedValue makes repeated calls do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me._disposedValue Then
            If disposing Then
                ' dispose managed state (managed objects).
            End If

            DirectCast(Me.DataStore, Objects.ObjectContext).Dispose()
        End If
        Me._disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        ' Cleanup has already run, so the finalizer is not needed for this instance.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class 'ProjektManagementDataStoreBL
