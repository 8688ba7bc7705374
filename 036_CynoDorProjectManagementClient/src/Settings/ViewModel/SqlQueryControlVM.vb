' Runs SQL typed by the user or loaded from a script file against the database described by
' CynoDorConfigConnectionInfo, and turns the first result set into plain text. SqlCommandText and
' FileName both feed the private CommandText, so whichever was set last is what RunCommand or the
' F5 handler executes. ExecuteQuery publishes one text line per row plus a row count through
' SqlQueryResult and RecordsAffected.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Windows.Input
Imports CynoDor.Data.SqlServer
Imports CynoDor.Project.ManagementData
Imports CynoDor.SharedUI.Commands
Imports CynoDor.SharedUI.Dialogs
Imports CynoDor.SharedUI.ViewModel
Imports CynoDor.Project.Management.Client.Fehler
Imports System.Windows.Forms

Namespace Settings.ViewModel
Public Class SqlQueryControlVM
    Inherits ViewModelBase
    Private _fileName As String
    ''' <summary>
    ''' FileName of the SQL-Script
    ''' </summary>
    ''' <returns></returns>
    Public Property FileName As String
        Get
            Return _fileName
        End Get
        Set(value As String)
            ' Clearing SqlCommandText first also empties CommandText. The file content, read as
            ' code page 1252, then goes into CommandText only, so SqlCommandText stays empty while
            ' the script is what runs.
            If _fileName <> value Then
                _fileName = value
                SqlCommandText = ""
                CommandText = File.ReadAllText(value, Encoding.GetEncoding(1252))
                RaisePropertyChanged("FileName")
            End If
        End Set
    End Property
    Private _sqlCommandText As String
    Public Property SqlCommandText As String
        Get
            Return _sqlCommandText
        End Get
        Set(value As String)

            ' Typed text replaces CommandText, so after an edit the typed query runs rather than a
            ' previously loaded file.
            If _sqlCommandText <> value Then
                _sqlCommandText = value
                CommandText = value
                RaisePropertyChanged("SqlCommandText")
            End If
        End Set
    End Property


    Private _sqlQueryResult As String
    Public Property SqlQueryResult As String
        Get
            Return _sqlQueryResult
        End Get
        Set(value As String)
            _sqlQueryResult = value
            RaisePropertyChanged("SqlQueryResult")
        End Set
    End Property

    Private _recordsAffected As String
    Public Property RecordsAffected As String
        Get
            Return _recordsAffected
        End Get
        Set(value As String)
            _recordsAffected = value
            RaisePropertyChanged("RecordsAffected")
        End Set
    End Property

    Private _connectioninfo As EntityConnectionInfo

    Private ReadOnly Property ConnectionInfo As EntityConnectionInfo
        Get
            If _connectioninfo Is Nothing Then
                _connectioninfo = ApplicationInfo.GetInfo().CynoDorConfigConnectionInfo
            End If

            Return _connectioninfo
        End Get
    End Property


    Public Sub New()

    End Sub

    Private _runCommand As ICommand

    Public ReadOnly Property RunCommand As ICommand
        Get
            ' Created once. CanExecute is true only while CommandText is non-empty, and query
            ' errors are shown as a message by ExecuteRunCommand.
            If _runCommand.IsNull() Then
                _runCommand = New ViewModelCommand(Of SqlQueryControlVM)(Me,
                    Function(vm) Not String.IsNullOrEmpty(CommandText),
                    Sub(vm) ExecuteRunCommand())
            End If
            Return _runCommand
        End Get
    End Property

    Private Sub ExecuteRunCommand()
        Try
            ExecuteQuery()
        Catch ex As Exception
            Fehler.Message.Show(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Throws on connection or SQL errors, so callers wrap it in a handler that shows the message.
    ''' </summary>
    Public Sub ExecuteQuery()

        Using cnn As New SqlConnection(CType(ConnectionInfo, SqlConnectionInfo).ConnectionString)
            cnn.Open()
            Using cmd As New SqlCommand(CommandText, cnn)
                Using reader = cmd.ExecuteReader
                    Dim counter As Integer = 0

                    ' RecordsAffected is -1 for a SELECT, so the count starts at 0 there and grows
                    ' by one per row read. For example, an UPDATE touching 3 rows gives 3, and a
                    ' SELECT returning 5 rows gives 5.
                    If reader.RecordsAffected >= 0 Then
                        counter = reader.RecordsAffected
                    End If

                    Dim result As New StringBuilder()
                    While reader.Read()
                        counter += 1
                        Dim line As String = ""
                        For ix = 0 To reader.FieldCount - 1
                            Try
                                ' Each value is followed by " | ", and a value that cannot be read
                                ' becomes just the separator, so the columns stay aligned; e.g.
                                ' the row (1, "abc") builds "1 | abc | ".
                                line &= String.Format("{0} | ", reader.GetValue(ix).ToString())
                            Catch ex As Exception
                                line &= " | "
                            End Try
                        Next
                        ' Strips the trailing separator, giving "1 | abc"; the length check skips
                        ' rows with no fields, whose line is empty.
                        If line.Length >= 3 Then
                            line = line.Remove(line.Length - 3)
                        End If
                        result.AppendLine(line)
                    End While
                    SqlQueryResult = result.ToString()
                    RecordsAffected = String.Format("{0} Zeile(n) betroffen", counter)
                End Using
            End Using
        End Using
    End Sub

    Private Property CommandText As String
End Class
End Namespace '.ViewModel
