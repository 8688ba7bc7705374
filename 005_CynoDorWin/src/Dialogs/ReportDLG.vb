' Shows a Crystal Reports document in a viewer form, reached three ways: a parameterless
' constructor that reads the report folder, report file, database and optional parameters from the
' process command line; a constructor taking a file name; and one taking a ReportDocument that has
' already been built. Only the command-line path creates indexes in the Access database and loads
' the report in the Load event; the other paths rely on the caller calling InitReport. LoadReport
' either applies ODBC logon data when the database string begins with "dsn", or fills the report
' from an Access DataSet and sets its parameters. The document is closed when another report is
' picked or the form closes.
Imports CynoDor.Win.Fehler
Imports CynoDor.Data
Imports CynoDor.Data.Access
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports CynoDor.Shared

Namespace Dialogs
Public Class ReportDLG

    Private _ReportPath As String
    Private Property ReportPath As String
        Get
            Return _ReportPath
        End Get
        Set(value As String)
            _ReportPath = value
            ' Everything up to and including "report.exe" (10 characters) is cut off, so
            ' "C:\app\report.exe C:\rep" is stored as " C:\rep", leading space included.
            If _ReportPath IsNot Nothing AndAlso _ReportPath.Contains("report.exe") Then
                _ReportPath = _ReportPath.Substring(_ReportPath.IndexOf("report.exe") + 10)
            End If
        End Set
    End Property
    Private Property ReportFile As String
    ''' <summary>
    ''' Holds either an Access file name, absolute or relative to ReportPath, or an ODBC string
    ''' starting with "dsn"; for non-DSN reports LoadReport overwrites it with the last database
    ''' path it checked.
    ''' </summary>
    Private Property DBName As String
    ''' <summary>
    ''' Set only from the fourth command-line part; when True, no parameters are collected and no
    ''' indexes are created.
    ''' </summary>
    Private Property Weinbau As Boolean

    Private Property Doc As ReportDocument
    Private Property Params As Dictionary(Of String, String)
    ''' <summary>
    ''' True only if the parameterless constructor finishes without an exception, and only then does
    ''' the Load event load the report on its own.
    ''' </summary>
    Private Property IsReportExe As Boolean

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Try
            ' CommandLineArgs must run first because CreateIndizes reads the DBName, ReportPath
            ' and Weinbau values it sets; Init then falls back to the temp folder if ReportPath is
            ' still empty.
            CommandLineArgs()
            CreateIndizes()
            Init()
            IsReportExe = True
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' ReportPath stays empty until Init sets the temp folder, so the database check in LoadReport
    ''' looks there.
    ''' </summary>
    Friend Sub New(fName As String)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Try
            ReportFile = fName
            Init()
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Public Sub New(repDoc As ReportDocument)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Try
            ' With Doc already set, InitReport shows no picker and LoadReport only binds the
            ' viewer; a Nothing argument fails at FilePath and is shown by the handler.
            Doc = repDoc
            ReportFile = Doc.FilePath
            Init()
        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Private Sub Init()
        If String.IsNullOrEmpty(ReportPath) Then
            ReportPath = IO.Path.GetTempPath
        End If

        'Maximal so hoch wie der Bildschirm des Benutzers
        Me.Height = Screen.PrimaryScreen.Bounds.Height - 100
        ' The form gets the screen height minus 100 and a width of 66 percent of that, e.g. 1080
        ' gives 980 high and CInt(646.8) = 647 wide.
        Me.Width = CInt(Me.Height * 0.66)
    End Sub

    Private Sub CommandLineArgs()
        Try
            ' Element 0 is the program path, so the remaining arguments are joined with spaces,
            ' the leading space removed and the result split on "*", e.g.
            ' C:\rep*a.rpt*db.mdb*Titel=X gives folder, file, database and parameter Titel = X.
            Dim args As String() = Environment.GetCommandLineArgs
            If args.Length > 1 Then
                Dim all As String = ""
                Dim parts As String()
                For i As Integer = 1 To args.Length - 1
                    all += " " & args(i)
                Next
                all = all.Remove(0, 1)
                parts = all.Split("*"c)
                ReportPath = parts(0).Trim(""""c)
                ' Fewer than three parts throws here, and the handler below wraps the error with
                ' the values read so far.
                ReportFile = parts(1).Trim(""""c)
                DBName = parts(2).Trim(""""c)
                If ReportFile IsNot Nothing AndAlso Not IO.File.Exists(ReportFile) Then
                    ' A report file not found as given is looked up inside the report folder.
                    ReportFile = IO.Path.Combine(ReportPath, ReportFile)
                End If

                ' At least four parts are needed before any key=value pairs are read.
                If parts.Length - 1 > 2 Then
                    Dim keyValue As String()
                    ' Only the fourth part is tested for "weinbau", case-insensitively; a value
                    ' TryParse cannot read leaves Weinbau False.
                    keyValue = parts(3).Trim.Split("="c)
                    If keyValue(0).ToLower = "weinbau" Then
                        Boolean.TryParse(keyValue(1), Weinbau)
                    End If

                    If Not Weinbau Then
                        Params = New Dictionary(Of String, String)
                        ' The loop starts at the fourth part again, so that pair is also passed as
                        ' a report parameter; a duplicate key or a part without "=" throws and
                        ' ends in the wrapped exception.
                        For i As Integer = 3 To parts.Length - 1
                            keyValue = parts(i).Split("="c)
                            Params.Add(keyValue(0), keyValue(1))
                        Next
                    End If
                End If
            End If
        Catch e As Exception
            ' The message lists ReportPath, ReportFile, DBName and the raw arguments, and the
            ' original error is kept as the inner exception for the constructor to show.
            Dim sb As New Text.StringBuilder
            sb.Append(String.Format("ReportPath:{0};", ReportPath))
            sb.Append(String.Format("ReportFile:{0};", ReportFile))
            sb.Append(String.Format("DBName:{0};", DBName))
            sb.Append("CommandLineArgs:")
            For Each ar As String In Environment.GetCommandLineArgs()
                sb.Append(ar)
            Next
            Throw New Exception(sb.ToString, e)
        End Try
    End Sub

    Private Sub CreateIndizes()
        Try
            If Not Weinbau Then
                Dim tmpDB As String = DBName
                If Not IO.File.Exists(DBName) Then
                    tmpDB = IO.Path.Combine(ReportPath, DBName)
                End If
                Dim db As New AccDatabase(New AccSettings(tmpDB))
                Dim dt As DataTable = db.GetDataTable("Indizes")
                ' A row with Tabelle = Kunden and IndexFeld = Nr runs CREATE INDEX [ix_Nr] ON
                ' [Kunden] ([Nr]); any exception ends the loop quietly and the rows after it are
                ' not processed.
                Dim sql As String = "CREATE INDEX [{0}] ON [{1}] ([{2}])"

                For Each row As DataRow In dt.Rows
                    Dim tab As String = row("Tabelle").ToString
                    Dim idx As String = row("IndexFeld").ToString
                    db.ExecuteNonQuery(String.Format(sql, "ix_" & idx, tab, idx))
                Next
            End If

        Catch e As Exception

        End Try
    End Sub

    Private Sub ReportDLG_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        Try
            If IsReportExe Then
                InitReport()

            End If

        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' With a file already given the menu is hidden, so no other report can be opened; a cancelled
    ''' picker leaves ReportFile empty and LoadReport returns at its file check.
    ''' </summary>
    Public Sub InitReport()
        If Doc Is Nothing Then
            If String.IsNullOrEmpty(ReportFile) Then
                ChooseReportDlg()
            Else
                MenuStrip1.Visible = False
            End If
        End If
        LoadReport()
    End Sub


    Private Sub LoadReport()
        If Doc Is Nothing Then
            ' A missing report file returns before the viewer is touched, so whatever is shown
            ' stays on screen.
            If Not IO.File.Exists(ReportFile) Then
                Exit Sub
            End If
            Doc = New ReportDocument()

            ' InStr counts from 1, so this holds only when DBName begins with "dsn".
            If InStr(1, DBName, "dsn") = 1 Then
                Dim ci As ConnectionInfo = GetConnectionInfo(DBName)
                ' ApplyLogon works on the report's tables, so the report is loaded first; it is
                ' not loaded again afterwards, which would drop the logon.
                Doc.Load(ReportFile)
                Application.DoEvents()
                If ApplyLogon(Doc, ci) Then
                    Application.DoEvents()
                End If
            Else
                ' Reports outside the temp folder are opened through a temporary copy; files
                ' already in the temp folder are loaded directly.
                If Not ReportFile.StartsWith(IO.Path.GetTempPath) Then
                    Doc.Load(ReportFile, OpenReportMethod.OpenReportByTempCopy)
                Else
                    Doc.Load(ReportFile)
                End If

                Try
                    ' The Access file is looked for next to the report file, not in ReportPath,
                    ' and the whole DataSet is handed to the report; if this fails, the code waits
                    ' one second and the report keeps its own data connection.
                    Dim db As New AccDatabase(New AccSettings(IO.Path.Combine(IO.Path.GetDirectoryName(ReportFile), DBName)))
                    Dim ds As DataSet = db.GetDataSet
                    Doc.SetDataSource(ds)
                Catch ex As Exception
                    Threading.Thread.Sleep(1000)
                End Try

                If Params IsNot Nothing Then
                    For Each param As String In Params.Keys
                        Doc.SetParameterValue(param, Params(param))
                    Next
                End If
            End If


        End If

        ' Reached for documents passed to the constructor as well as freshly loaded ones.
        CrystalReportViewer1.ReportSource = Doc
        CrystalReportViewer1.Zoom(1)

        If InStr(1, DBName, "dsn") <> 1 Then
            ' Each logon server name in the viewer is resolved against ReportPath; if that file is
            ' missing, a warning names both the report and the missing file, and loading goes on.
            For i = 0 To CrystalReportViewer1.LogOnInfo.Count - 1
                Dim dbFile As String = IO.Path.Combine(ReportPath, CrystalReportViewer1.LogOnInfo(i).ConnectionInfo.ServerName)
                If Not IO.File.Exists(dbFile) Then
                    Dim fi As New IO.FileInfo(ReportFile)
                    Dim msg As String = "Der ausgewählt Report " & fi.Name & " kann nicht geladen werden." & vbNewLine
                    fi = New IO.FileInfo(dbFile)
                    msg &= "Die benötigte Datei " & fi.Name & " ist nicht vorhanden." & vbNewLine & vbNewLine
                    msg &= "Bitte öffnen Sie einen gültigen Report."
                    MessageBox.ShowWarning(msg)
                End If
                DBName = dbFile
            Next
        End If

    End Sub


    Private Sub ChooseReportDlg()
        ' A cancelled dialog leaves ReportFile and Doc unchanged.
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            ReportFile = OpenFileDialog1.FileName
            ' The old report is let go, so LoadReport builds the chosen one.
            CleanUp()
            Doc = Nothing
        End If
    End Sub

    Private Sub ÖffnenToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ÖffnenToolStripMenuItem.Click
        Try
            ChooseReportDlg()
            ' A cancelled picker leaves the shown report as it is.
            LoadReport()

        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Private Sub BeendenToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles BeendenToolStripMenuItem.Click
        Try

            Me.Close()

        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

    Private Function GetConnectionInfo(dbName As String) As ConnectionInfo
        Dim ci As New ConnectionInfo
        ' Parts are split on ";" and trimmed, keys are matched in any case and unknown keys
        ' ignored, e.g. "dsn=Lager;uid= adm;pwd=x" gives ServerName "Lager", UserID " adm" (the
        ' uid value is not trimmed) and Password "x".
        For Each s As String In dbName.Split(";"c)
            s = s.Trim
            If s.ToLower.StartsWith("dsn=") Then
                ci.ServerName = s.Substring(4).Trim
            ElseIf s.ToLower.StartsWith("pwd=") Then
                ci.Password = s.Substring(4).Trim
            ElseIf s.ToLower.StartsWith("dsq=") Then
                ci.DatabaseName = s.Substring(4).Trim
            ElseIf s.ToLower.StartsWith("uid=") Then
                ci.UserID = s.Substring(4)
            End If
        Next
        ci.Type = ConnectionInfoType.CRQE
        Return ci
    End Function

    Private Sub CleanUp()
        If Doc IsNot Nothing Then
            ' Doc is only closed here; callers that load a new report set it to Nothing
            ' themselves.
            Doc.Close()
        End If
    End Sub

    Private Sub ReportDLG_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            CleanUp()


        Catch ex As Exception
            Message.Show(ex)
        End Try
    End Sub

#Region "dsn connection"
    ''' <summary>
    ''' Set the database logon information for tables in the Crystal Report.
    ''' </summary>
    ''' <param name="cr">ReportDocument</param>
    ''' <param name="ci">ConnectionInfo</param>
    ''' <returns>bool</returns>
    Public Function ApplyLogon(cr As ReportDocument, ci As ConnectionInfo) As Boolean
        ' Tables are processed in order, and the first one that fails its connectivity test
        ' returns False, leaving the earlier tables already changed.
        For Each tbl As Table In cr.Database.Tables
            Dim logOnInfo As TableLogOnInfo = tbl.LogOnInfo
            logOnInfo.ConnectionInfo = ci
            tbl.ApplyLogOnInfo(logOnInfo)
            If tbl.TestConnectivity() Then
                ' After a successful test the location keeps only the text after its last dot, so
                ' "db.dbo.Kunden" becomes "Kunden"; a location with no dot, or whose first dot is
                ' its first character, is left unchanged.
                If tbl.Location.IndexOf(".") > 0 Then
                    tbl.Location = tbl.Location.Substring(tbl.Location.LastIndexOf(".") + 1)
                End If
            Else
                Return False
            End If
        Next
        Return True

    End Function
    ''' <summary>
    ''' Logon to the specified ODBC dsn/database using the supplied userID/password
    ''' </summary>
    ''' <param name="cr">ReportDocument</param>
    ''' <param name="server">DSN</param>
    ''' <param name="db">Database</param>
    ''' <param name="id">userid</param>
    ''' <param name="pass">password</param>
    ''' <returns>bool</returns>
    Public Function Logon(cr As ReportDocument, server As String, db As String, _
        id As String, pass As String) As Boolean

        Dim ci As New ConnectionInfo()
        ci.ServerName = server
        ci.DatabaseName = db
        ci.UserID = id
        ci.Password = pass
        If Not ApplyLogon(cr, ci) Then
            Return False
        End If

        ' The main report's tables are logged on first, then each subreport, opened by name; the
        ' first failure stops the loop and returns False.
        For Each reportobj As ReportObject In cr.ReportDefinition.ReportObjects
            If reportobj.Kind = ReportObjectKind.SubreportObject Then
                Dim subobj As SubreportObject = CType(reportobj, SubreportObject)
                If Not ApplyLogon(cr.OpenSubreport(subobj.SubreportName), ci) Then
                    Return False
                End If
            End If
        Next

        Return True
    End Function
#End Region

End Class
End Namespace
