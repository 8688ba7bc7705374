' Helper offers shared UI, path, naming and password utilities, mostly as thin wrappers over
' TaskDialog and the application's ini settings. Every message box routes through ShowMessageBox,
' or builds TaskDialogOptions directly, with German button labels and the application name as the
' default title. It maps the chosen custom-button index back to a MessageBoxResult. Window
' placement is saved and restored per window type under the ini section "WindowStartupLocation".
' ResolveToUnc relies on the private ResolveToRootUnc and GetDriveLetter helpers, which query WMI
' for mapped network drives.
Imports System.IO
Imports System.Management
Imports System.Windows
Imports CynoDor.SharedUI.Windows
Imports CynoDor.[Shared].Tools

Public Class Helper

#Region "Fields"

    ''' <summary>
    ''' The single key passed to Security.Encrypt and Security.Decrypt below, so a value can only be
    ''' decrypted with the same constant that encrypted it.
    ''' </summary>
    Private Const EncryptionKeyPassword As String = "ENCRYPTION_KEY_PLACEHOLDER"

#End Region

#Region "Public Methods"

#Region "MessageBoxes"

    ''' <summary>
    ''' The default icon is Information, but the buttons passed on are OkCancel, so the dialog shows
    ''' "Ok" and "Abbrechen".
    ''' </summary>
    Public Shared Sub MessageBoxOk(ByVal msg As String, Optional ByVal icon As TaskDialog.TaskDialogIcon = TaskDialog.TaskDialogIcon.Information)
        ShowMessageBox(msg, Nothing, TaskDialog.TaskDialogButtons.OkCancel, icon)
    End Sub

    Public Shared Sub MessageBoxOk(ByVal msg As String, ByVal title As String, Optional ByVal icon As TaskDialog.TaskDialogIcon = TaskDialog.TaskDialogIcon.Information)
        ShowMessageBox(msg, title, TaskDialog.TaskDialogButtons.OkCancel, icon)
    End Sub

    ''' <summary>
    ''' checkboxresult is both input and output: its incoming value presets the verification
    ''' checkbox, and on return it holds the state the user left it in.
    ''' </summary>
    Public Shared Function MessageBoxOk(ByVal msg As String, ByVal checkboxtext As String, ByRef checkboxresult As Boolean) As MessageBoxResult
        Dim taskDialogOptions As New TaskDialog.TaskDialogOptions() With {.Title = ApplicationInfo.GetInfo.AppName, .Content = msg, .VerificationByDefault = checkboxresult, .VerificationText = checkboxtext}

        Dim result As TaskDialog.TaskDialogResult = TaskDialog.TaskDialog.Show(taskDialogOptions)
        checkboxresult = CBool(result.VerificationChecked)

        Return result.Result
    End Function


    Public Shared Function MessageBoxYesNo(msg As String, Optional title As String = Nothing, Optional icon As TaskDialog.TaskDialogIcon = TaskDialog.TaskDialogIcon.Question) As MessageBoxResult
        Return ShowMessageBox(msg, title, TaskDialog.TaskDialogButtons.YesNo, icon)
    End Function

    ''' <summary>
    ''' Uses its own dialog instead of ShowMessageBox so it can add the verification checkbox; the
    ''' checkbox text defaults to a German "don't show again" label.
    ''' </summary>
    Public Shared Function MessageBoxYesNo(msg As String, ByRef checkboxresult As Boolean, Optional icon As TaskDialog.TaskDialogIcon = TaskDialog.TaskDialogIcon.Question, Optional checkbxtext As String = "Diese Meldung nicht mehr anzeigen") As MessageBoxResult

        Dim taskDialogOptions As New TaskDialog.TaskDialogOptions() With {
                                                                         .Title = ApplicationInfo.GetInfo.AppName,
                                                                         .Content = msg,
                                                                         .VerificationByDefault = checkboxresult,
                                                                         .VerificationText = checkbxtext,
                                                                         .CustomButtons = {"Ja", "Nein"},
                                                                         .MainIcon = icon
                                                                         }
        Dim result As TaskDialog.TaskDialogResult = TaskDialog.TaskDialog.Show(taskDialogOptions)
        checkboxresult = CBool(result.VerificationChecked)
        ' A ticked checkbox also sets the application-wide DontShowConflictMessage flag, so the
        ' caller's choice persists beyond this one call.
        If checkboxresult Then ApplicationInfo.GetInfo.DontShowConflictMessage = True
        ' Custom button index 0 is "Ja" and maps to Yes; any other result maps to No.
        Return If(result.CustomButtonResult = 0, MessageBoxResult.Yes, MessageBoxResult.No)

    End Function


    Public Shared Function MessageBoxCommandLink(msg As String, cmd1 As String, ByRef cmd2 As String, ByRef cmd3 As String, Optional icon As TaskDialog.TaskDialogIcon = TaskDialog.TaskDialogIcon.Question) As CommandResult
        Dim taskDialogOptions As New TaskDialog.TaskDialogOptions() With {
            .Title = ApplicationInfo.GetInfo.AppName,
            .Content = msg,
            .MainIcon = icon,
            .CommandButtons = {cmd1, cmd2, cmd3}
            }

        If Application.Current.IsNotNull Then taskDialogOptions.Owner = Application.Current.MainWindow

        Dim result As TaskDialog.TaskDialogResult = TaskDialog.TaskDialog.Show(taskDialogOptions)
        ' The command-button index is cast directly to CommandResult, so the order of cmd1, cmd2,
        ' cmd3 must match Cmd1, Cmd2, Cmd3.
        Return CType(result.CommandButtonResult.Value, CommandResult)
    End Function


    Public Shared Function MessageBoxWarning(msg As String) As MessageBoxResult
        Return ShowMessageBox(msg, Nothing, TaskDialog.TaskDialogButtons.OkCancel, TaskDialog.TaskDialogIcon.Warning)
    End Function

    Public Shared Function MessageBoxError(msg As String) As MessageBoxResult
        ' Falls through the two-argument overload, giving an OkCancel dialog with the Error icon
        ' and the application name as title.
        Return ShowMessageBox(msg, Nothing)
    End Function

#End Region

#Region "ShowMessageBox"

    Public Shared Function ShowMessageBox(msg As String, title As String) As MessageBoxResult
        Return ShowMessageBox(msg, title, TaskDialog.TaskDialogButtons.OkCancel, TaskDialog.TaskDialogIcon.Error)
    End Function


    ''' <summary>
    ''' Builds German custom buttons from the requested TaskDialogButtons value, shows the dialog
    ''' owned by the main window when a WPF Application exists, then translates the clicked button's
    ''' index back into a MessageBoxResult.
    ''' </summary>
    Public Shared Function ShowMessageBox(msg As String, title As String, ByVal button As TaskDialog.TaskDialogButtons, ByVal icon As TaskDialog.TaskDialogIcon) As MessageBoxResult

        Dim buttons() As String
        Select Case button
            Case TaskDialog.TaskDialogButtons.Close : buttons = {"Schließen"}
            Case TaskDialog.TaskDialogButtons.OkCancel : buttons = {"Ok", "Abbrechen"}
            Case TaskDialog.TaskDialogButtons.YesNo : buttons = {"Ja", "Nein"}
            Case TaskDialog.TaskDialogButtons.RetryCancel : buttons = {"Wiederholen", "Abbrechen"}
            Case TaskDialog.TaskDialogButtons.YesNoCancel : buttons = {"Ja", "Nein", "Abbrechen"}
            ' None and any other unlisted value fall back to a single "Ok" button.
            Case Else : buttons = {"Ok"}
        End Select
        ' Stays at the default MessageBoxResult value (None) when button is None or an index has
        ' no mapping.
        Dim mbr As MessageBoxResult = Nothing
        Dim taskDialogOptions As New TaskDialog.TaskDialogOptions() With {
            .Title = If(title.IsNull, ApplicationInfo.GetInfo.AppName, title),
            .Content = msg,
            .CustomButtons = buttons,
            .MainIcon = icon
        }
        If Application.Current.IsNotNull Then taskDialogOptions.Owner = Application.Current.MainWindow
        Dim res1 = TaskDialog.TaskDialog.Show(taskDialogOptions)

        Select Case button
        Case TaskDialog.TaskDialogButtons.None
            'nothing
        Case TaskDialog.TaskDialogButtons.OkCancel, TaskDialog.TaskDialogButtons.RetryCancel, TaskDialog.TaskDialogButtons.Close
            Dim res2 = res1.CustomButtonResult
            ' For RetryCancel and Close the first button also yields OK, so "Wiederholen" and
            ' "Schließen" both return MessageBoxResult.OK.
            If res2 = 0 Then mbr = MessageBoxResult.OK
            If res2 = 1 Then mbr = MessageBoxResult.Cancel
        Case TaskDialog.TaskDialogButtons.YesNo, TaskDialog.TaskDialogButtons.YesNoCancel
            Dim res2 = res1.CustomButtonResult
            If res2 = 0 Then mbr = MessageBoxResult.Yes
            If res2 = 1 Then mbr = MessageBoxResult.No
            If res2 = 2 Then mbr = MessageBoxResult.Cancel
        Case Else
            ' Reached for values whose only button is "Ok": index 0 gives OK, anything else
            ' Cancel.
            mbr = CType(IIf(CBool(res1.CustomButtonResult = 0), MessageBoxResult.OK, MessageBoxResult.Cancel), MessageBoxResult)
        End Select
        Return mbr
    End Function

#End Region

#Region "Show not implemented"

    Public Shared Sub ShowNotImplementedException()
        MessageBoxError("Diese Funktion ist aktuell noch nicht implementiert.")
    End Sub

    Public Shared Sub ShowNotImplementedException(ByVal functionName As String)
        ' The function name is passed through Highlight before being formatted into the German
        ' message.
        MessageBoxError(String.Format("Die Funktion {0} ist aktuell noch nicht implementiert.", functionName.Highlight))
    End Sub

#End Region

#Region "GetAppDataPath"

    Public Shared Function GetAppDataPath() As String
        ' The folder sits under the user's roaming ApplicationData directory; the result is
        ' Nothing when InOut.CreateDirectory reports failure.
        Dim appDataLocation As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "AGIS")
        Return If(InOut.CreateDirectory(appDataLocation), appDataLocation, Nothing)
    End Function

#End Region

#Region "GetTableAliasName"

    ''' <summary>
    ''' Turns a free-form name into an identifier-like alias: trims it, prefixes "selection",
    ''' replaces disallowed characters, and prefixes a leading digit. For example, "3 Zonen-A"
    ''' becomes "3_Zonen_A" and then "_3_Zonen_A".
    ''' </summary>
    Public Shared Function GetTableAliasName(ByVal aliasName As String) As String

        Dim alias1 As String = Trim(aliasName)
        ' Blank or whitespace-only input returns an empty string instead of an alias.
        If alias1 = "" Then Return ""

        ' um das Problem mit der Selekction zu umgehen könnte man die Selektionstabelle umbenennen z.B. "_selection"
        If alias1.IsEqual("selection", True) Then alias1 = "_" & alias1

        ' ctype identifier, die wir behalten wollen
        alias1 = System.Text.RegularExpressions.Regex.Replace(alias1, "[^a-zA-Z0-9äÄöÖüÜß]", "_")

        'muss mit mit character beginnen
        If Left(alias1, 1).IsNumeric Then alias1 = "_" & alias1
        alias1 = alias1.Replace(" ", "_")


        Return alias1
    End Function

#End Region

#Region "Persist / Restore Window Location"

    ''' <summary>
    ''' Only restores when both stored coordinates are above 0, which the default of 0 rules out for
    ''' windows never saved. If the window would spill past the virtual screen, e.g. X 1500 plus
    ''' width 500 against a width of 1920, it is centred instead.
    ''' </summary>
    Public Shared Sub RestoreWindowStartupLocation(ByRef window As Window)
        Dim windowName As String = GetWindowName(window)
        If Not String.IsNullOrEmpty(windowName) Then

            Dim startPosX As Integer = ApplicationInfo.GetInfo.Ini.GetInteger("WindowStartupLocation", String.Format("DLG_{0}_StartPosX", windowName), 0)
            Dim startPosY As Integer = ApplicationInfo.GetInfo.Ini.GetInteger("WindowStartupLocation", String.Format("DLG_{0}_StartPosY", windowName), 0)

            If startPosX > 0 AndAlso startPosY > 0 Then

                If SystemParameters.VirtualScreenHeight >= (startPosY + window.Height) AndAlso
                   SystemParameters.VirtualScreenWidth >= (startPosX + window.Width) Then

                    ' Only the TableBrowser window also has its width and height restored,
                    ' matching what SaveWindowStartupLocation writes for it.
                    If windowName = "TableBrowser" Then

                        Dim startPosWidth As Integer = ApplicationInfo.GetInfo.Ini.GetInteger("WindowStartupLocation", String.Format("DLG_{0}_StartPosWidth", windowName), 0)
                        Dim startPosHeight As Integer = ApplicationInfo.GetInfo.Ini.GetInteger("WindowStartupLocation", String.Format("DLG_{0}_StartPosHeight", windowName), 0)

                        Dim newPosition As Rect = New Rect(startPosX, startPosY, startPosWidth, startPosHeight)
                        window.Left = newPosition.Left
                        window.Top = newPosition.Top
                        window.Width = startPosWidth
                        window.Height = startPosHeight
                        window.WindowStartupLocation = WindowStartupLocation.Manual

                    Else

                        Dim newPosition As Rect = New Rect(startPosX, startPosY, window.Width, window.Height)
                        window.Left = newPosition.Left
                        window.Top = newPosition.Top
                        window.WindowStartupLocation = WindowStartupLocation.Manual

                    End If

                Else
                    window.WindowStartupLocation = WindowStartupLocation.CenterScreen
                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Uses RestoreBounds so the normal-state position is stored even when the window is maximized
    ''' or minimized.
    ''' </summary>
    Public Shared Sub SaveWindowStartupLocation(ByVal window As Window)
        Dim windowName As String = GetWindowName(window)
        If Not String.IsNullOrEmpty(windowName) Then

            ' RestoreBounds is Rect.Empty, with infinite X and Y, when no normal bounds are known;
            ' this check keeps those values out of the ini. CInt rounds the remaining doubles.
            If window.RestoreBounds.X <> Double.PositiveInfinity AndAlso window.RestoreBounds.Y <> Double.PositiveInfinity Then
                ApplicationInfo.GetInfo.Ini.WriteInteger("WindowStartupLocation", String.Format("DLG_{0}_StartPosX", windowName), CInt(window.RestoreBounds.X))
                ApplicationInfo.GetInfo.Ini.WriteInteger("WindowStartupLocation", String.Format("DLG_{0}_StartPosY", windowName), CInt(window.RestoreBounds.Y))

                If windowName = "TableBrowser" Then
                    ApplicationInfo.GetInfo.Ini.WriteInteger("WindowStartupLocation", String.Format("DLG_{0}_StartPosWidth", windowName), CInt(window.RestoreBounds.Width))
                    ApplicationInfo.GetInfo.Ini.WriteInteger("WindowStartupLocation", String.Format("DLG_{0}_StartPosHeight", windowName), CInt(window.RestoreBounds.Height))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The key is the window's type name, so every instance of one window class shares a single
    ''' stored position.
    ''' </summary>
    Private Shared Function GetWindowName(ByVal window As Window) As String
        Return window.GetType().Name
    End Function

#End Region

    ''' <summary>
    ''' Returns the root exception of all exeptions
    ''' </summary>
    ''' <param name="ex"></param>
    ''' <returns></returns>
    Public Shared Function GetFirstException(ByVal ex As Exception) As Exception
        ' Walks InnerException recursively; passing Nothing raises a NullReferenceException.
        If ex.InnerException Is Nothing Then Return ex
        Return GetFirstException(ex.InnerException)
    End Function

#Region "Security"

    Public Shared Function EncryptPasswordCaseInsensitive(password As String) As String
        ' Lower-casing before encryption lets two passwords differing only in case encrypt from
        ' the same input.
        Return CynoDor.[Shared].Tools.Security.Encrypt(password.ToLower, EncryptionKeyPassword)
    End Function

    Public Shared Function EncryptPassword(ByVal password As String) As String
        Return CynoDor.[Shared].Tools.Security.Encrypt(password, EncryptionKeyPassword)
    End Function

    Public Shared Function DecryptPassword(ByVal password As String) As String
        Return CynoDor.[Shared].Tools.Security.Decrypt(password, EncryptionKeyPassword)
    End Function

#End Region

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' A path starting with a backslash is treated as UNC and its directory root is returned.
    ''' Otherwise Win32_LogicalDisk is queried for the drive letter, e.g. "Z:". A network drive
    ''' yields its ProviderName share path, and any other type yields e.g. "C:\".
    ''' </summary>
    Private Shared Function ResolveToRootUnc(ByVal filepath As String) As String
        Using MyManObj As New ManagementObject
            If filepath.StartsWithIC("\") Then Return IO.Directory.GetDirectoryRoot(filepath)
            Dim driveLetter As String = GetDriveLetter(filepath)
            MyManObj.Path = New ManagementPath(String.Format("Win32_LogicalDisk='{0}'", driveLetter))
            Dim driveType As UInteger = Convert.ToUInt32(MyManObj("driveType"))
            Dim driveProviderName As String = Convert.ToString(MyManObj("ProviderName"))
            ' DriveType 4 is the Win32_LogicalDisk code for a network drive, mirrored by
            ' DriveTypes.NetworkDrive.
            If driveType = DriveTypes.NetworkDrive Then Return driveProviderName
            Return driveLetter & IO.Path.DirectorySeparatorChar
        End Using
    End Function

    Private Shared Function GetDriveLetter(ByVal filepath As String) As String
        If filepath.StartsWithIC("\") Then Throw New ArgumentException("A Unc path was passed to GetDriveLetter")
        ' The separator is stripped from the root, so "C:\data\x.txt" gives "C:\" and then "C:".
        Return Directory.GetDirectoryRoot(filepath).Replace(Path.DirectorySeparatorChar.ToString(), "")
    End Function

#End Region

    ''' <summary>
    ''' Member order follows the index of the command buttons in MessageBoxCommandLink.
    ''' </summary>
    Public Enum CommandResult
        Cmd1
        Cmd2
        Cmd3
    End Enum

    ''' <summary>
    ''' The values follow the Win32_LogicalDisk DriveType numbering read in ResolveToRootUnc.
    ''' </summary>
    Private Enum DriveTypes
        Unknown = &H0
        NoRootDirectory = &H1
        RemoveableDisk = &H2
        LocalDisk = &H3
        NetworkDrive = &H4
        CompactDisk = &H5
        RamDisk = &H6
    End Enum

#Region "Public Methods"

    ''' <summary>
    ''' UNC input, and local paths already starting with their root, are returned unchanged. For a
    ''' mapped drive the letter is swapped for the share: "Z:\Projects\a.dwg" with Z mapped to
    ''' "\\host\share" becomes "\\host\share\Projects\a.dwg".
    ''' </summary>
    Public Shared Function ResolveToUnc(ByVal filepath As String) As String
        If filepath.StartsWithIC("\") Then Return filepath
        Dim rootUnc As String = ResolveToRootUnc(filepath)
        If filepath.StartsWithIC(rootUnc) Then Return filepath
        Return filepath.Replace(GetDriveLetter(filepath), rootUnc)
    End Function

#End Region

End Class
