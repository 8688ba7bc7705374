' Collects a support message, contact details and an optional user file, then emails them to
' support through SmtpClient. When sending, up to three debug logs are copied from the log folder
' into a temp folder and zipped, and the zip is attached. SendAsync passes the MailMessage as its
' user state so that SendenFertig can dispose it, report the result, delete the temp files and
' raise SendComplete. TableInfoClass wraps a Table and lazily finds its file and its sibling files
' by extension to report size, last change date and type, or asks DatabaseInfo for database
' tables. TableListViewItem only carries a Table.
Imports System.ComponentModel
Imports System.Net
Imports System.Net.Mail
Imports System.Windows.Input
Imports CynoDor.Project.ManagementData
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Extensions
Imports CynoDor.Shared.Tools
Imports CynoDor.SharedUI.Windows.TaskDialog

Namespace ViewModel
    ''' <summary>
    ''' Contact fields fall back to the stored customer data when read, so the form opens
    ''' pre-filled. Their setters raise a change for CustomInfos, because that summary is built from
    ''' them.
    ''' </summary>
    Public Class SendErrorReportVM
        Inherits SharedUI.ViewModel.ViewModelBase

        Public Sub New()

        End Sub

        ''' <summary>
        ''' File names looked up in ApplicationInfo.LogPath. The same names are used for the copies
        ''' inside Tmpdebug, which end up in the zip.
        ''' </summary>
        Public Const MapbasicDebugFileName As String = "Mapbasic.Debug.dat"
        Public Const CynoDorDebugFileName As String = "CynoDor.Debug.dat"
        Public Const DebugFileName As String = "Debug.txt"
        ''' <summary>
        ''' Raised at the end of SendenFertig whether or not sending failed, so listeners can close
        ''' the view in both cases.
        ''' </summary>
        Public Event SendComplete()
        ''' <summary>
        ''' Working folder for the log copies. SendenFertig deletes it after each send attempt.
        ''' </summary>
        Private ReadOnly Property Tmpdebug As String
            Get
                Return IO.Path.Combine(Management.Shared.Globals.AppInfo.TempPath, "geoasdebug")
            End Get
        End Property

        ''' <summary>
        ''' Zip file next to Tmpdebug in the temp path, not inside it. Both the attachment and the
        ''' cleanup use this full path.
        ''' </summary>
        Private ReadOnly Property Tmpdebugzip As String
            Get
                Return IO.Path.Combine(Management.Shared.Globals.AppInfo.TempPath, "geoasdebug.zip")
            End Get
        End Property
        ''' <summary>
        ''' Free text typed by the user. It becomes the first part of the mail body.
        ''' </summary>
        Public Property Message As String
        Private _answerEmail As String
        ''' <summary>
        ''' While the backing field is empty, each read fills it with the customer's email. A user
        ''' who clears the field will therefore see the stored address again on the next read.
        ''' </summary>
        Public Property AnswerEmail As String
            Get
                Static def As Boolean

                If Not def Then
                    If String.IsNullOrEmpty(_answerEmail) Then
                        _answerEmail = ApplicationInfo.GetInfo.Customer.EMail
                    End If
                End If
                Return _answerEmail
            End Get

            Set(value As String)
                _answerEmail = value
                RaisePropertyChanged("CustomInfos")
            End Set
        End Property

        Private _customerName As String
        ''' <summary>
        ''' The Static flag lives per instance. The first read always loads the customer name,
        ''' replacing any value set before it. Later reads return the backing field unchanged.
        ''' </summary>
        Public Property CustomerName As String
            Get
                Static def As Boolean

                If Not def Then
                    _customerName = ApplicationInfo.GetInfo.Customer.Name
                End If

                def = True
                Return _customerName
            End Get
            Set(value As String)
                _customerName = value
                RaisePropertyChanged("CustomInfos")
            End Set
        End Property

        Private _telefon As String
        ''' <summary>
        ''' When the backing field is empty, the read fills it from the customer's phone number.
        ''' </summary>
        Public Property Telefon As String
            Get
                Static def As Boolean

                If Not def Then
                    If String.IsNullOrEmpty(_telefon) Then
                        _telefon = ApplicationInfo.GetInfo.Customer.Telefon
                    End If
                    Return _telefon
                End If

                def = True
                Return _telefon
            End Get
            Set(value As String)
                _telefon = value
                RaisePropertyChanged("CustomInfos")
            End Set
        End Property

        ''' <summary>
        ''' Rebuilt on every read from the customer ID and the three contact properties, so reading
        ''' it also triggers their fallbacks. It is appended at the end of the mail body.
        ''' </summary>
        Public ReadOnly Property CustomInfos As String
            Get
                Dim sysinfos = "Kundeninformationen:" & vbCrLf _
                    & " " & "KundenID: " & ApplicationInfo.GetInfo().Customer.ID.ToString() & vbCrLf _
                    & " " & "Kundenname: " & CustomerName & vbCrLf _
                    & " " & "Telefonnummer: " & Telefon & vbCrLf _
                    & " " & "Email: " & AnswerEmail & vbCrLf

                Return sysinfos
            End Get
        End Property

        ''' <summary>
        ''' Appended to the body only when CheckedSendSystemInfo is True.
        ''' </summary>
        Public ReadOnly Property SystemInfos As String
            Get
                Return ApplicationInfo.GetInfo().SystemInfos
            End Get
        End Property

        ''' <summary>
        ''' On by default, so system information is sent unless the user unticks it.
        ''' </summary>
        Public Property CheckedSendSystemInfo As Boolean = True

        Private _attachment As String

        ''' <summary>
        ''' The setter forwards the value to AddedAttachment, which in turn fills AttachmentPath.
        ''' </summary>
        Public Property Attachment As String
            Get
                Return _attachment
            End Get
            Set(ByVal value As String)

                _attachment = value
                AddedAttachment = value
            End Set
        End Property

        Private _addedAttachment As String
        ''' <summary>
        ''' The setter keeps the full path in AttachmentPath and raises changes for the display name
        ''' and HasAttachment. The getter shortens the stored value to a bare file name when that
        ''' file exists, for example "C:\x\shot.png" becomes "shot.png". Only AttachmentPath keeps
        ''' the full path needed to open the file.
        ''' </summary>
        Public Property AddedAttachment As String
            Get

                If Not String.IsNullOrEmpty(_addedAttachment) Then
                    If IO.File.Exists(_addedAttachment) Then
                        _addedAttachment = IO.Path.GetFileName(_addedAttachment)

                    End If
                End If
                Return _addedAttachment
            End Get
            Set(ByVal value As String)
                _addedAttachment = value
                AttachmentPath = value
                RaisePropertyChanged("AddedAttachment")
                RaisePropertyChanged("HasAttachment")
            End Set

        End Property

        ''' <summary>
        ''' Based on AttachmentPath, not the display name, so it still reports True after
        ''' AddedAttachment has been shortened.
        ''' </summary>
        Public ReadOnly Property HasAttachment As Boolean
            Get
                Return AttachmentPath.IsNotEmpty
            End Get
        End Property

        Public Property AttachmentPath As String

        Private _sendEmailCommand As SharedUI.Commands.ViewModelCommand(Of SendErrorReportVM)

        ''' <summary>
        ''' Created once on first access. The can-execute delegate always returns True, so all
        ''' checks happen inside SendEmailExecute.
        ''' </summary>
        Public ReadOnly Property SendEmailCommand As ICommand

            Get
                If _sendEmailCommand.IsNull Then
                    _sendEmailCommand = New SharedUI.Commands.ViewModelCommand(Of SendErrorReportVM)(Me, Function() True, AddressOf SendEmailExecute)
                End If
                Return _sendEmailCommand
            End Get
        End Property

        ''' <summary>
        ''' Builds the mail and starts sending it. Any exception raised before SendAsync returns is
        ''' shown to the user, and SendComplete is then not raised.
        ''' </summary>
        Public Sub SendEmailExecute()
            Try
                ' A missing name stops the send before any files are copied or a mail is created.
                If String.IsNullOrEmpty(CustomerName) Then
                    MsgBox("Bitte zuerst Ihren Namen eingeben.")
                    Exit Sub
                End If

                ' The sender comes from GetFomAddress. The recipient is the fixed support address.
                Dim mailMessage As New MailMessage(New MailAddress(GetFomAddress(), "CynoDor Fehlerreport"), New MailAddress("support@vendor.example"))

                ' Each log file in the log folder is paired with its copy target inside Tmpdebug.
                Dim cynoDorDebugFile = IO.Path.Combine(ApplicationInfo.GetInfo().LogPath, CynoDorDebugFileName)
                Dim cynodorLog = IO.Path.Combine(Tmpdebug, CynoDorDebugFileName)

                Dim mapbasicDebugFile = IO.Path.Combine(ApplicationInfo.GetInfo().LogPath, MapbasicDebugFileName)
                Dim mapbasicLog = IO.Path.Combine(Tmpdebug, MapbasicDebugFileName)

                Dim dbgfile = IO.Path.Combine(ApplicationInfo.GetInfo().LogPath, DebugFileName)
                Dim dbgLog = IO.Path.Combine(Tmpdebug, DebugFileName)


                ' The temp folder and the zip are only made when at least one of the three logs
                ' exists. Otherwise the mail carries no log attachment.
                If IO.File.Exists(cynoDorDebugFile) OrElse
                    IO.File.Exists(mapbasicDebugFile) OrElse
                    IO.File.Exists(dbgfile) Then

                    If Not IO.Directory.Exists(Tmpdebug) Then InOut.CreateDirectory(Tmpdebug)

                    If IO.File.Exists(cynoDorDebugFile) Then InOut.CopyFile(cynoDorDebugFile, cynodorLog, True)
                    If IO.File.Exists(mapbasicDebugFile) Then InOut.CopyFile(mapbasicDebugFile, mapbasicLog, True)
                    If IO.File.Exists(dbgfile) Then InOut.CopyFile(dbgfile, dbgLog, True)

                    ' Checked before zipping, so an existing file at this path is not rebuilt.
                    Dim zipPath = IO.Path.Combine(Tmpdebug, Tmpdebugzip)


                    If IO.File.Exists(zipPath) Then
                    Else
                        Dim cdir As New IO.DirectoryInfo(Tmpdebug)
                        ' Zips the contents of Tmpdebug into Tmpdebugzip.
                        Zip.CreateDirectory(cdir, cdir, Tmpdebugzip, True)


                    End If

                    ' The zip is attached only if it exists after the zip step.
                    If IO.File.Exists(Tmpdebugzip) Then
                        mailMessage.Attachments.Add(New Attachment(Tmpdebugzip))
                    End If

                End If


                ' The test uses the display name, but the file is opened from AttachmentPath,
                ' which holds the full path.
                If Not String.IsNullOrEmpty(AddedAttachment) Then
                    Dim addedattach As New Attachment(AttachmentPath)
                    mailMessage.Attachments.Add(addedattach)
                End If

                mailMessage.Subject = String.Format("[Support] {0} (Fehlerreport)", CustomerName)
                ' Body layout: message, one blank line, the reply contact, two blank lines, then
                ' CustomInfos. For example, Message "Crash" with AnswerEmail "a@b" gives "Crash",
                ' an empty line, " Bitte an folgenden Kontakt antworten: a@b", two empty lines,
                ' then the customer block.
                Dim body As String = String.Format("{0}{1}{2} Bitte an folgenden Kontakt antworten: {3}{4}{5}{6}{7}", Message, Environment.NewLine, Environment.NewLine, AnswerEmail, Environment.NewLine, Environment.NewLine, Environment.NewLine, CustomInfos)
                If CheckedSendSystemInfo Then
                    body &= vbCrLf & SystemInfos
                End If
                mailMessage.Body = body

                ' The reply-to entry is added only when an answer address is set, so replies go to
                ' the user rather than the sender account.
                If AnswerEmail.IsNotEmpty Then
                    mailMessage.ReplyToList.Add(New MailAddress(AnswerEmail))
                End If

                Dim smtp = GetSmtpClient()

                ' The handler is attached before SendAsync, so it also runs when sending fails
                ' quickly. The message is passed as user state so the handler can dispose it after
                ' the send.
                AddHandler smtp.SendCompleted, AddressOf SendenFertig
                smtp.SendAsync(mailMessage, mailMessage)

            Catch ex As Exception
                Fehler.Message.Show(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Runs when the async send ends, with or without an error. It reports the outcome, removes
        ''' the temp files and raises SendComplete.
        ''' </summary>
        Private Sub SendenFertig(sender As Object, e As AsyncCompletedEventArgs)
            ' Disposing the MailMessage first also disposes its attachments, which releases their
            ' file handles before the zip and folder are deleted below.
            CType(e.UserState, MailMessage).Dispose()
            If e.Error IsNot Nothing Then
                Fehler.Message.Show(e.Error)
            Else

                Helper.MessageBoxOk("Ihre Fehlermeldung wurde erfolgreich an das Support Team übermittelt.", TaskDialogIcon.Information)
            End If

            ' Cleanup errors are only written to the protocol and not shown, so the user sees one
            ' result message and SendComplete is still raised.
            Try
                If IO.File.Exists(Tmpdebugzip) Then
                    IO.File.Delete(Tmpdebugzip)
                End If

                If IO.Directory.Exists(Tmpdebug) Then
                    InOut.DeleteDirectory(Tmpdebug, True)
                End If
            Catch ex As Exception
                Fehler.Protocol.Write(ex)
            End Try

            RaiseEvent SendComplete()
        End Sub


        ''' <summary>
        ''' The configured sender address is used only when a mail server is configured as well. It
        ''' therefore matches the server that GetSmtpClient picks; otherwise the support address is
        ''' used.
        ''' </summary>
        Private Function GetFomAddress() As String
            Dim email = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL.GetCynoDorMetaData(CynoDorMetaDataKey.EMailServer)
            Dim myaddress = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL.GetCynoDorMetaData(CynoDorMetaDataKey.EMailFrom)
            If email.IsNotEmpty AndAlso myaddress.IsNotEmpty Then
                Return myaddress
            End If

            Return "support@vendor.example"
        End Function

        ''' <summary>
        ''' Returns a new client on each call. With a configured server, the SSL flag, user name and
        ''' encrypted password come from the metadata store, and the password is decrypted through
        ''' Security.DecryptDbms. Without one, a fixed fallback host and account are used with SSL
        ''' always on.
        ''' </summary>
        Private Function GetSmtpClient() As SmtpClient
            Dim mailserver = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL.GetCynoDorMetaData(CynoDorMetaDataKey.EMailServer)
            If mailserver.IsNotEmpty Then
                Dim smtp = New SmtpClient(mailserver)
                smtp.UseDefaultCredentials = False
                smtp.EnableSsl = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL.GetCynoDorMetaData(CynoDorMetaDataKey.EMailUseSsl).ToBool
                smtp.Credentials = New NetworkCredential With
                    {
                        .UserName = ApplicationInfo.GetInfo.ProjektManagementDataStoreBL.GetCynoDorMetaData(CynoDorMetaDataKey.EMailUser),
                        .Password = Security.DecryptDbms(ApplicationInfo.GetInfo.ProjektManagementDataStoreBL.GetCynoDorMetaData(CynoDorMetaDataKey.EMailPassword))
                    }
                Return smtp
            Else
                Dim smtp = New SmtpClient("smtp.1und1.de")
                smtp.UseDefaultCredentials = False
                smtp.EnableSsl = True
                smtp.Credentials = New NetworkCredential With
                    {
                        .UserName = "supportmail@vendor.example",
                        .Password = Security.DecryptDbms("")
                    }
                Return smtp
            End If


        End Function
    End Class

#Region "Eigenschaften"

    ''' <summary>
    ''' Describes one Table for a list view. Every property is computed on first use and cached, and
    ''' file lookups are based on the file found by FileName.
    ''' </summary>
    Public Class TableInfoClass

        Public Sub New(tbl As Table)
            Table = tbl
        End Sub

        Private Property Table As Table

        Private _fileName As String
        ''' <summary>
        ''' Tries Table.FilePath.GetFullName first. If that file is missing but the local folder
        ''' exists, it uses LocalPath plus the file name instead. The result is cached once found;
        ''' with no FilePath it stays Nothing and is recomputed on each read.
        ''' </summary>
        Private ReadOnly Property FileName As String
            Get
                If _fileName Is Nothing Then
                    If Not Table.FilePath Is Nothing Then
                        _fileName = Table.FilePath.GetFullName(Table.FileName)
                        If Not IO.File.Exists(_fileName) AndAlso IO.Directory.Exists(Table.FilePath.LocalPath) Then
                            _fileName = IO.Path.Combine(Table.FilePath.LocalPath, Table.FileName)
                        End If
                    End If
                End If
                Return _fileName
            End Get
        End Property


        Private _tableFileInfo As IO.FileInfo

        ''' <summary>
        ''' Nothing when FileName is empty or Nothing. All sibling-file lookups below depend on it.
        ''' </summary>
        Private ReadOnly Property TableFileInfo As IO.FileInfo
            Get
                If _tableFileInfo Is Nothing Then
                    If Not String.IsNullOrEmpty(FileName) Then
                        _tableFileInfo = New IO.FileInfo(FileName)
                    End If
                End If
                Return _tableFileInfo
            End Get
        End Property

        Private _tableFileInfoTab As IO.FileInfo
        ''' <summary>
        ''' Swaps the extension of the table file while keeping its folder, for example "roads.dat"
        ''' becomes "roads.tab". Only a file that exists is cached, so a missing one is looked for
        ''' again on the next read.
        ''' </summary>
        Private ReadOnly Property TableFileInfoTab As IO.FileInfo
            Get
                If _tableFileInfoTab Is Nothing Then

                    If Not TableFileInfo Is Nothing Then
                        Dim newFilePath = IO.Path.GetFileNameWithoutExtension(TableFileInfo.Name)

                        newFilePath = IO.Path.Combine(TableFileInfo.DirectoryName, newFilePath & ".tab")
                        If IO.File.Exists(newFilePath) Then
                            _tableFileInfoTab = New IO.FileInfo(newFilePath)
                        End If
                    End If

                End If
                Return _tableFileInfoTab
            End Get
        End Property

        Private _tableFileInfoDat As IO.FileInfo
        ''' <summary>
        ''' Same lookup as the .tab file but with ".dat". An existing .dat file makes Size and
        ''' LastWriteTime treat the table as the multi-file kind.
        ''' </summary>
        Private ReadOnly Property TableFileInfoDat As IO.FileInfo
            Get
                If _tableFileInfoDat Is Nothing Then
                    If Not TableFileInfo Is Nothing Then
                        Dim newFilePath = IO.Path.GetFileNameWithoutExtension(TableFileInfo.Name)

                        newFilePath = IO.Path.Combine(TableFileInfo.DirectoryName, newFilePath & ".dat")
                        If IO.File.Exists(newFilePath) Then
                            _tableFileInfoDat = New IO.FileInfo(newFilePath)
                        End If
                    End If

                End If
                Return _tableFileInfoDat
            End Get
        End Property

        Private _tableFileInfoMap As IO.FileInfo
        ''' <summary>
        ''' Same lookup with ".map". It adds to Size and LastWriteTime only when a .dat file is
        ''' present.
        ''' </summary>
        Private ReadOnly Property TableFileInfoMap As IO.FileInfo
            Get
                If _tableFileInfoMap Is Nothing Then
                    If Not TableFileInfo Is Nothing Then

                        Dim newFilePath = IO.Path.GetFileNameWithoutExtension(TableFileInfo.Name)

                        newFilePath = IO.Path.Combine(TableFileInfo.DirectoryName, newFilePath & ".map")
                        If IO.File.Exists(newFilePath) Then
                            _tableFileInfoMap = New IO.FileInfo(newFilePath)
                        End If
                    End If

                End If
                Return _tableFileInfoMap
            End Get
        End Property

        Private _tableFileInfoInd As IO.FileInfo
        ''' <summary>
        ''' Same lookup with ".ind". It adds to Size and LastWriteTime only when a .dat file is
        ''' present.
        ''' </summary>
        Private ReadOnly Property TableFileInfoInd As IO.FileInfo
            Get
                If _tableFileInfoInd Is Nothing Then
                    If Not TableFileInfo Is Nothing Then

                        Dim newFilePath = IO.Path.GetFileNameWithoutExtension(TableFileInfo.Name)

                        newFilePath = IO.Path.Combine(TableFileInfo.DirectoryName, newFilePath & ".ind")
                        If IO.File.Exists(newFilePath) Then
                            _tableFileInfoInd = New IO.FileInfo(newFilePath)
                        End If

                    End If

                End If
                Return _tableFileInfoInd
            End Get
        End Property

        Private _tableFileInfoXls As IO.FileInfo
        ''' <summary>
        ''' Same lookup with ".xls". It is used only when no .dat file exists.
        ''' </summary>
        Private ReadOnly Property TableFileInfoXls As IO.FileInfo
            Get
                If _tableFileInfoXls Is Nothing Then
                    If Not TableFileInfo Is Nothing Then
                        Dim newFilePath = IO.Path.GetFileNameWithoutExtension(TableFileInfo.Name)
                        newFilePath = IO.Path.Combine(TableFileInfo.DirectoryName, newFilePath & ".xls")
                        If IO.File.Exists(newFilePath) Then
                            _tableFileInfoXls = New IO.FileInfo(newFilePath)
                        End If
                    End If
                End If
                Return _tableFileInfoXls
            End Get
        End Property

        Private _tableFileInfoXlsx As IO.FileInfo
        ''' <summary>
        ''' Same lookup with ".xlsx". It is tried after .xls.
        ''' </summary>
        Private ReadOnly Property TableFileInfoXlsx As IO.FileInfo
            Get
                If _tableFileInfoXlsx Is Nothing Then
                    If Not TableFileInfo Is Nothing Then
                        Dim newFilePath = IO.Path.GetFileNameWithoutExtension(TableFileInfo.Name)
                        newFilePath = IO.Path.Combine(TableFileInfo.DirectoryName, newFilePath & ".xlsx")
                        If IO.File.Exists(newFilePath) Then
                            _tableFileInfoXlsx = New IO.FileInfo(newFilePath)
                        End If
                    End If
                End If
                Return _tableFileInfoXlsx
            End Get
        End Property
        Private _tableFileInfoMdb As IO.FileInfo
        ''' <summary>
        ''' Looks for ".mdb" first and falls back to ".aid" under the same base name. The first one
        ''' that exists is used.
        ''' </summary>
        Private ReadOnly Property TableFileInfoMdb As IO.FileInfo
            Get
                If _tableFileInfoMdb Is Nothing Then
                    If Not TableFileInfo Is Nothing Then
                        Dim newFilePath = IO.Path.GetFileNameWithoutExtension(TableFileInfo.Name)
                        newFilePath = IO.Path.Combine(TableFileInfo.DirectoryName, newFilePath & ".mdb")
                        If IO.File.Exists(newFilePath) Then
                            _tableFileInfoMdb = New IO.FileInfo(newFilePath)
                        Else
                            newFilePath = IO.Path.GetFileNameWithoutExtension(TableFileInfo.Name)
                            newFilePath = IO.Path.Combine(TableFileInfo.DirectoryName, newFilePath & ".aid")
                            If IO.File.Exists(newFilePath) Then
                                _tableFileInfoMdb = New IO.FileInfo(newFilePath)
                            End If
                        End If
                    End If
                End If
                Return _tableFileInfoMdb
            End Get
        End Property

        Private _size As String
        ''' <summary>
        ''' The first match wins, in this order: .dat together with any .map and .ind (the .tab file
        ''' is not counted), then .xls, then .xlsx, then .mdb/.aid, then DatabaseInfo for database
        ''' tables. If nothing matches, the result stays Nothing and is recomputed on each read.
        ''' </summary>
        Public ReadOnly Property Size As String
            Get

                If _size.IsNull Then
                    Dim ls = New List(Of IO.FileInfo)
                    If Table.FilePath.IsNotNull AndAlso TableFileInfoDat.IsNotNull Then
                        If Not TableFileInfoDat Is Nothing Then
                            ls.Add(Me.TableFileInfoDat)
                        End If

                        If Not TableFileInfoMap Is Nothing Then
                            ls.Add(Me.TableFileInfoMap)
                        End If

                        If Not TableFileInfoInd Is Nothing Then
                            ls.Add(Me.TableFileInfoInd)
                        End If

                        _size = InOut.GetFileSize(ls)
                    ElseIf Table.FilePath.IsNotNull AndAlso TableFileInfoXls.IsNotNull Then
                        ls.Add(TableFileInfoXls)
                        _size = InOut.GetFileSize(ls)
                    ElseIf Table.FilePath.IsNotNull AndAlso TableFileInfoXlsx.IsNotNull Then
                        ls.Add(TableFileInfoXlsx)
                        _size = InOut.GetFileSize(ls)
                    ElseIf Table.FilePath.IsNotNull AndAlso TableFileInfoMdb.IsNotNull Then
                        ls.Add(TableFileInfoMdb)
                        _size = InOut.GetFileSize(ls)
                    ElseIf Table.DatabasePath.IsNotNull Then
                        _size = DatabaseInfo.GetTableSize(Table)
                    End If
                End If
                Return _size
            End Get

        End Property

        Private _lastWriteTime As String
        ''' <summary>
        ''' For .dat tables it takes the newest date among .dat, .ind, .map and .tab. For example, a
        ''' .dat file from 1 March and a .map file from 5 March give 5 March. It then uses the same
        ''' order of precedence as Size, and database tables get an empty string.
        ''' </summary>
        Public ReadOnly Property LastWriteTime As String
            Get

                If _lastWriteTime.IsNull Then
                    If Table.FilePath.IsNotNull AndAlso TableFileInfoDat.IsNotNull Then
                        Dim output As Date = TableFileInfoDat.LastWriteTime

                        If TableFileInfoInd.IsNotNull Then
                            If TableFileInfoInd.LastWriteTime > output Then
                                output = TableFileInfoInd.LastWriteTime
                            End If
                        End If

                        If TableFileInfoMap.IsNotNull Then
                            If TableFileInfoMap.LastWriteTime > output Then
                                output = TableFileInfoMap.LastWriteTime
                            End If
                        End If

                        If TableFileInfoTab.IsNotNull Then
                            If TableFileInfoTab.LastWriteTime > output Then
                                output = TableFileInfoTab.LastWriteTime
                            End If
                        End If
                        _lastWriteTime = output.ToShortDateString

                    ElseIf Table.FilePath.IsNotNull AndAlso TableFileInfoXls.IsNotNull Then
                        _lastWriteTime = TableFileInfoXls.LastWriteTime.ToShortDateString
                    ElseIf Table.FilePath.IsNotNull AndAlso TableFileInfoXlsx.IsNotNull Then
                        _lastWriteTime = TableFileInfoXlsx.LastWriteTime.ToShortDateString
                    ElseIf Table.FilePath.IsNotNull AndAlso TableFileInfoMdb.IsNotNull Then
                        _lastWriteTime = TableFileInfoMdb.LastWriteTime.ToShortDateString
                    ElseIf Table.DatabasePath IsNot Nothing Then
                        _lastWriteTime = String.Empty
                    End If
                End If
                Return _lastWriteTime
            End Get
        End Property

        Private _tabletype As String
        ''' <summary>
        ''' A file table's type comes from the description of the type enum for its file name. A
        ''' database table's type comes from DatabaseInfo. The value is recomputed while it is still
        ''' empty.
        ''' </summary>
        Public ReadOnly Property TableType As String
            Get
                If _tabletype.IsEmpty Then
                    If Table.FilePath.IsNotNull Then
                        _tabletype = MITabFileInfo.GetMiTableType(Table.GetFileName).GetEnumDescription
                    ElseIf Table.DatabasePath.IsNotNull Then
                        _tabletype = DatabaseInfo.GetTableTypeDescription(Table)
                    End If
                End If
                Return _tabletype
            End Get
        End Property


    End Class

    ''' <summary>
    ''' Thin wrapper that lets a list bind to a Table. The parameterless constructor leaves Table as
    ''' Nothing.
    ''' </summary>
    Public Class TableListViewItem
        Public Sub New()

        End Sub

        Public Sub New(tbl As Table)
            Table = tbl
        End Sub

        Public Property Table As Table
    End Class

#End Region
End Namespace
