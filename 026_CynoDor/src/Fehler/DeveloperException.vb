' Wraps an error with context about the control or dialog where it occurred. Each constructor
' builds its message from the inner exception's message plus identifying data, and passes the
' inner exception on to the base class. Only the GcfControlInfo constructor fills ControlInfo; the
' ID and KarteiBL constructors leave it Nothing.
Option Explicit On
Option Strict On

Imports CynoDor.Resources

Namespace Fehler

    Public Class DeveloperException
        Inherits Exception

#Region "Public Properties"

        ''' <summary>
        ''' Is Nothing unless the instance was built with the GcfControlInfo constructor.
        ''' </summary>
        Public Property ControlInfo() As Developer.GcfControlInfo

#End Region

#Region "Constructors"

        Public Sub New(ByVal ctlInfo As Developer.GcfControlInfo, ByVal innerException As Exception)
            MyBase.New(String.Format("(Control Type: {0} Control_ID: {1}) --> {2}",
                                     ctlInfo.Typ, ctlInfo.Id, innerException.Message),
                       innerException)
            ControlInfo = ctlInfo
        End Sub

        ''' <summary>
        ''' Used when only a numeric control ID is known; the resulting message has no type part.
        ''' </summary>
        Public Sub New(ByVal ctlId As Long, ByVal innerException As Exception)
            MyBase.New(String.Format("(Control_ID: {0}) --> {1}", ctlId, innerException.Message),
                       innerException)
        End Sub

        Public Sub New(ByVal bl As Developer.KarteiBL, ByVal innerException As Exception)
            MyBase.New(GetMessage(bl, innerException), innerException)
        End Sub

        ''' <summary>
        ''' Starts from the inner exception's message. When the dialog info is present, it builds a
        ''' text with the dialog ID, table, key column and, if available, the current key value,
        ''' such as "Tabelle Parcels mit KeyCol Nr=42". A failure anywhere in that lookup is caught,
        ''' and the message built so far is kept.
        ''' </summary>
        Private Shared Function GetMessage(bl As Developer.KarteiBL, innerException As Exception) As String
            Dim res As String = innerException.Message
            Try
                If bl.DlgInfo IsNot Nothing Then
                    Dim strKeyValue As String = String.Empty
                    Try
                        If bl.MainGis IsNot Nothing Then
                            Dim sSelectionName = bl.GetSelectionNameMain()
                            ' Selects the key column from the main selection and converts the
                            ' scalar result with CStr. If this fails, strKeyValue stays empty and
                            ' the text simply omits the value.
                            Dim select1 As String = String.Format("SELECT {0}.{1} FROM {0}", sSelectionName, bl.DlgInfo.Schluesselspalte)
                            Dim keyValue = CStr(bl.MainGis.GisData.Table(sSelectionName).ExecuteScalar(select1))
                            strKeyValue = "=" & keyValue
                        End If
                    Catch ex As Exception
                    End Try
                    res = String.Format("Fehler im Dialog ID={0} (Tabelle {1} mit KeyCol {2}{3}) -> {4}",
                                        bl.DlgInfo.Id, bl.DlgInfo.Tabelle, bl.DlgInfo.Schluesselspalte, strKeyValue, innerException.Message)
                End If
            Catch ex As Exception

            End Try
            Return res
        End Function

#End Region

    End Class

End Namespace
