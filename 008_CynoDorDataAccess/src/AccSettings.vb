' Holds the settings for opening an Access database file through an OLE DB provider and exposes
' them through the IDbSettings contract. The provider is kept as an "engine" entry in the
' additional parameter list, which UseJet, UseAce and Engine all read and write. GetHashCode folds
' every exposed setting into one value, and AutoId reuses it as an identity.
Imports System.Runtime.InteropServices
Imports CynoDor.Contracts.Data

<Serializable()>
Public Class AccSettings
    Implements Contracts.Data.IDbSettings

    Private Const JetProvider As String = "Microsoft.Jet.OLEDB.4.0"
    Private Const AceProvider As String = "Microsoft.ACE.OLEDB.12.0"

    Private ReadOnly _pwd As String
    Private ReadOnly _pathMdb As String
    Private ReadOnly _additionalParameters As List(Of Contracts.Data.IDbSettings.DbParameter)

    ''' <summary>
    ''' Both public constructors chain here, so the list always starts with the ACE provider; in a
    ''' 64-bit process (pointer size 8) ACE is set again through UseAce.
    ''' </summary>
    Private Sub New()
        _additionalParameters = New List(Of Contracts.Data.IDbSettings.DbParameter) From {
            New Contracts.Data.IDbSettings.DbParameter("engine", AceProvider)}
        If IntPtr.Size > 4 Then UseAce = True
    End Sub

    Public Sub New(dbPath As String, pwd As String)
        Me.New()
        _pathMdb = dbPath
        _pwd = pwd
    End Sub

    Public Sub New(dbPath As String)
        Me.New(dbPath, "")
    End Sub

    Public ReadOnly Property Password As String Implements Contracts.Data.IDbSettings.Password
        Get
            Return _pwd.ConvertTo(Of String)("")
        End Get
    End Property

    Public ReadOnly Property Database As String Implements Contracts.Data.IDbSettings.Database
        Get
            Return _pathMdb.ConvertTo(Of String)("")
        End Get
    End Property

    Public ReadOnly Property UserName As String Implements Contracts.Data.IDbSettings.UserName
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property IntegratedSecurity As Boolean Implements Contracts.Data.IDbSettings.IntegratedSecurity
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property Server As String Implements Contracts.Data.IDbSettings.Server
        Get
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' UseJet and UseAce are two views of the same Engine value. Setting either one to False
    ''' selects the other provider.
    ''' </summary>
    Public Property UseJet As Boolean
        Get
            Return Engine.IsEqual(JetProvider, True)
        End Get
        Set(value As Boolean)
            Engine = If(value, JetProvider, AceProvider)
        End Set
    End Property

    Public Property UseAce As Boolean
        Get
            Return Engine.IsEqual(AceProvider, True)
        End Get
        Set(value As Boolean)
            Engine = If(value, AceProvider, JetProvider)
        End Set
    End Property

    Public Property Engine As String
        Get
            ' Jet is the fallback here if no "engine" value can be read, although the constructors
            ' always add ACE first.
            Return Me.GetParameter("engine").ConvertTo(Of String)(JetProvider)
        End Get
        Private Set(value As String)
            Me.SetParameter("engine", value.ToString)
        End Set
    End Property

    Public ReadOnly Property AdditionalParameters As List(Of Contracts.Data.IDbSettings.DbParameter) Implements Contracts.Data.IDbSettings.AdditionalParameters
        Get
            Return _additionalParameters
        End Get
    End Property

    ''' <summary>
    ''' Settings with the same path, password and engine give the same id. Switching the engine
    ''' after construction changes the id.
    ''' </summary>
    Public ReadOnly Property AutoId As Integer Implements Contracts.Data.IDbSettings.AutoId
        Get
            Return GetHashCode()
        End Get
    End Property


#Region "Hash Methods for identify"

    ''' <summary>
    ''' Both fields share offset 0, so reading Int32 after writing Int64 yields the low 32 bits on
    ''' little-endian hardware. This lets each step multiply in 64 bits and then truncate instead of
    ''' overflowing.
    ''' </summary>
    <StructLayout(LayoutKind.Explicit)>
    Private Structure HashCodeNoOverflow
        <FieldOffset(0)> Public Int64 As Int64
        <FieldOffset(0)> Public Int32 As Int32
    End Structure

    Public Overrides Function GetHashCode() As Integer
        Dim hash As HashCodeNoOverflow
        hash.Int32 = 17
        ' The first step is 17 * 23 = 391 plus the server hash. Only the low half of that sum goes
        ' into the next step.
        hash.Int64 = hash.Int32 * 23L + Server.GetHashCode
        hash.Int64 = hash.Int32 * 23L + UserName.GetHashCode
        hash.Int64 = hash.Int32 * 23L + Password.GetHashCode
        hash.Int64 = hash.Int32 * 23L + Database.GetHashCode
        hash.Int64 = hash.Int32 * 23L +
                    IntegratedSecurity.GetHashCode()
        hash.Int64 = hash.Int32 * 23L + Engine.GetHashCode
        Return Math.Abs(hash.Int32)
    End Function

#End Region

End Class
