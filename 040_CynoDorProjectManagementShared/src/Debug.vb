' Writes diagnostic messages either to a Debug table through an entity context or to a
' semicolon-separated text log, depending on the DebugType passed to the constructor. The
' exception overloads turn the exception into a full-detail message via Base.Info and then take
' the same string path, with a Nothing category by default. Any failure while logging is passed to
' the application protocol instead of being thrown to the caller.
Imports CynoDor.[Shared].[Error]
Public Class Debug

    Public Property DebugType As CynoDorIni.DebugTypeEnum
    Public Property InstanceId As String

    Private Property CynoDorConfigEntityConnectionString As String

    Private _debugFile As String
    ''' <summary>
    ''' Resolves to Log\Debug.txt under the application directory, creating the Log folder on first
    ''' access; the path is then cached for the object's lifetime.
    ''' </summary>
    Private ReadOnly Property DebugFile As String
        Get
            If _debugFile Is Nothing Then
                Dim logFolder As String
                logFolder = IO.Path.Combine(My.Application.Info.DirectoryPath, "Log")
                If Not IO.Directory.Exists(logFolder) Then
                    IO.Directory.CreateDirectory(logFolder)
                End If
                _debugFile = IO.Path.Combine(logFolder, "Debug.txt")
            End If
            Return _debugFile
        End Get
    End Property

    Sub New(type As CynoDorIni.DebugTypeEnum, entityConnectionString As String)
        DebugType = type
        CynoDorConfigEntityConnectionString = entityConnectionString
    End Sub

    Public Sub Write(ex As Exception)
        Write(ex, Nothing)
    End Sub
    Public Sub Write(ex As Exception, category As String)
        Dim msg As New Base.Info(ex)
        Write(msg.GetMessage(Base.Info.StackDetail.Full), category)
    End Sub

    Public Sub Write(msg As String)
        Write(msg, Nothing)
    End Sub
    Public Sub Write(message As String, category As String)
        Try
            ' Any DebugType other than Database or File writes nothing.
            Select Case DebugType
                Case CynoDorIni.DebugTypeEnum.Database
                    WriteDatabase(message, category)
                Case CynoDorIni.DebugTypeEnum.File
                    WriteFile(message, category)
            End Select
        Catch ex As Exception
            ApplicationInfo.GetInfo.Protocol.Write(ex)
        End Try
    End Sub

    Private Sub WriteDatabase(message As String, category As String)
        Using context As New CynoDor.Project.ManagementData.CynoDor_ProjektManagementDataStore(CynoDorConfigEntityConnectionString)
            Dim entry As CynoDor.Project.ManagementData.Debug
            entry = CynoDor.Project.ManagementData.Debug.CreateDebug(Guid.NewGuid, message)
            ' A Nothing or empty category leaves the entity's Category at its default.
            If Not String.IsNullOrEmpty(category) Then entry.Category = category
            entry.InstanceID = InstanceId
            entry.HostName = Environment.MachineName
            entry.UserName = Environment.UserName
            entry.Date = Date.Now
            context.AddToDebug(entry)
            context.SaveChanges()
        End Using
    End Sub
    Private Sub WriteFile(message As String, category As String)
        Dim append As Boolean
        ' append stays False when the file is missing or has reached 1,000,000 bytes, so the
        ' StreamWriter overwrites it. A 1,200,000-byte log is truncated and restarted with a fresh
        ' header, while a 999,999-byte log is appended to.
        If IO.File.Exists(DebugFile) Then
            Dim fi As New IO.FileInfo(DebugFile)
            append = fi.Length < 1000000  'Jenachdem ob größer 1MB neue Datei anlegen
        End If
        ' Checked again on each write because the cached path does not re-create the folder if it
        ' was deleted later.
        If Not IO.Directory.Exists(IO.Path.GetDirectoryName(DebugFile)) Then
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(DebugFile))
        End If
        If String.IsNullOrEmpty(category) Then
            category = ""
        End If
        Dim line As String
        line = String.Format("{0};{1};{2};{3};{4};{5};{6}", Date.Now.ToShortDateString, Date.Now.ToString("HH:mm:ss:fff"), Environment.MachineName, Environment.UserName, InstanceId, category, message)
        ' Written in Windows code page 1252, not UTF-8.
        Using datei As New IO.StreamWriter(DebugFile, append, System.Text.Encoding.GetEncoding(1252))
            ' The column header goes only at the top of a new or restarted file.
            If Not append Then
                datei.WriteLine("Date;Time;Client;Username;Instance;Category;Message")
            End If
            datei.WriteLine(line)
        End Using
    End Sub
End Class
