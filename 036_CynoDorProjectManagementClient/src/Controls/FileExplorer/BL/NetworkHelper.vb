' Lists machines, domains and shared folders on the Windows network through the Netapi32 functions
' and turns the native result buffers into managed objects. GetEntriesInNetwork and
' GetComputerSharesFromNetwork each call the API once, or twice when a share listing is refused,
' and step through the returned array of fixed-size structures with pointer arithmetic. They copy
' each element with Marshal.PtrToStructure and free the buffer in a Finally block. Server entries
' become NetworkEntryInfo objects that sort by name, and share entries become NetworkShareInfo
' objects kept in a name-keyed sorted list.
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Security

Namespace Controls.FileExplorer.BL
    ''' <summary>
    ''' One server or domain entry copied out of a _SERVER_INFO_101 record; the IComparable
    ''' implementation lets List.Sort order entries by Name.
    ''' </summary>
    Public Class NetworkEntryInfo
        Implements IComparable(Of NetworkEntryInfo)

        Public Property Name As String
        Public Property Description As String
        Public Property PlatformId As Integer
        Public Property Version As Version
        Public Property Type As Integer

        Public Sub New()

        End Sub

        Friend Sub New(item As NetworkHelper._SERVER_INFO_101)
            PlatformId = item.sv101_platform_id
            Name = item.sv101_name
            ' Only major and minor are filled, so the Version has two components, e.g. 10 and 0
            ' give 10.0.
            Version = New Version(item.sv101_version_major, item.sv101_version_minor)
            Type = item.sv101_type
            Description = item.sv101_comment
        End Sub

        Public Function CompareTo(other As NetworkEntryInfo) As Integer _
            Implements IComparable(Of NetworkEntryInfo).CompareTo
            ' Uses the culture-sensitive String.CompareTo, so the order follows the current
            ' culture rather than raw character codes.
            Return Name.CompareTo(other.Name)
        End Function

    End Class

    Public Class NetworkHelper

        Private Const SV_TYPE_WORKSTATION As Integer = &H1

        Private Const SV_TYPE_SERVER As Integer = &H2

        ''' <summary>
        ''' Written as an expression because the literal 2147483648 does not fit in Integer; the
        ''' result is Int32.MinValue, the value with only the top bit set.
        ''' </summary>
        Private Const SV_TYPE_DOMAIN_ENUM As Integer = (-2147483647 - 1)

        Private Const NO_ERROR As Integer = 0

        Private Const ERROR_ACCESS_DENIED As Long = 5

        <DllImport("Netapi32", SetLastError:=True),
         SuppressUnmanagedCodeSecurity>
        Public Shared Function NetApiBufferFree(pBuf As IntPtr) As Integer
        End Function

        <DllImport("Netapi32", SetLastError:=True, CharSet:=CharSet.Auto),
         SuppressUnmanagedCodeSecurity>
        Public Shared Function NetServerEnum(ServerName As String,
                                             dwLevel As Integer,
                                             ByRef pBuf As IntPtr,
                                             dwPrefMaxLen As Integer,
                                             ByRef dwEntriesRead As Integer,
                                             ByRef dwTotalEntries As Integer,
                                             dwServerType As Integer,
                                             domain As String,
                                             ByRef dwResumeHandle As Integer) As Integer
        End Function

        Public Declare Unicode Function NetShareEnum Lib "netapi32.dll" (ServerName As StringBuilder,
                                            level As Integer,
                                            ByRef BufPtr As IntPtr,
                                            prefmaxbufferlen As Integer,
                                            ByRef entriesread As Integer,
                                            ByRef totalentries As Integer,
                                            ByRef resume_handle As Integer) As Integer

        Public Declare Unicode Function NetShareGetInfo Lib "netapi32.dll" (
                      <MarshalAs(UnmanagedType.VBByRefStr)> ByRef ServerName As String,
                      <MarshalAs(UnmanagedType.VBByRefStr)> ByRef ShareName As String,
                      Level As Integer,
                      ByRef BufPtr As IntPtr) As Integer

        ''' <summary>
        ''' Sequential layout mirrors the native record, so field order and the LPWStr marshalling
        ''' must not change; PtrToStructure copies each string pointer into a managed String.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Public Structure SHARE_INFO_1
            <MarshalAs(UnmanagedType.LPWStr)> Public netname As String
            Public ShareType As Integer
            <MarshalAs(UnmanagedType.LPWStr)> Public Remark As String
        End Structure

        <StructLayout(LayoutKind.Sequential)>
        Public Structure SHARE_INFO_2
            <MarshalAs(UnmanagedType.LPWStr)> Public shi2_netname As String
            Public shi2_type As Integer
            <MarshalAs(UnmanagedType.LPWStr)> Public shi2_remark As String
            Public shi2_permissions As Integer
            Public shi2_max_uses As Integer
            Public shi2_current_uses As Integer
            <MarshalAs(UnmanagedType.LPWStr)> Public shi2_path As String
            <MarshalAs(UnmanagedType.LPWStr)> Public shi2_passwd As String
        End Structure

        ''' <summary>
        ''' Read element by element from the NetServerEnum buffer; its marshalled size sets the
        ''' stride between entries and differs between 32-bit and 64-bit processes because of the
        ''' two string pointers.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Friend Structure _SERVER_INFO_101
            Friend sv101_platform_id As Integer
            <MarshalAs(UnmanagedType.LPWStr)>
            Friend sv101_name As String
            Friend sv101_version_major As Integer
            Friend sv101_version_minor As Integer
            Friend sv101_type As Integer
            <MarshalAs(UnmanagedType.LPWStr)>
            Friend sv101_comment As String
        End Structure

        ''' <summary>
        ''' Asks for the list of domains first, then collects the computers of each domain into one
        ''' list and sorts it by name.
        ''' </summary>
        Public Shared Function GetComputersInNetwork() As List(Of NetworkEntryInfo)
            Dim computers = New List(Of NetworkEntryInfo)
            Dim domains = GetDomainsInNetwork()
            For Each domain In domains
                computers.AddRange(GetComputersInNetwork(domain.Name))
            Next
            computers.Sort()
            Return computers
        End Function

        Public Shared Function GetComputersInNetwork(domain As String) As List(Of NetworkEntryInfo)
            ' The two flags combine to 1 Or 2 = 3, so both servers and workstations are returned.
            Return GetEntriesInNetwork(domain, SV_TYPE_SERVER Or SV_TYPE_WORKSTATION)
        End Function

        Public Shared Function GetDomainsInNetwork() As List(Of NetworkEntryInfo)
            ' Passing Nothing as the domain searches without a domain filter while the type flag
            ' asks for domains.
            Return GetEntriesInNetwork(Nothing, SV_TYPE_DOMAIN_ENUM)
        End Function

        Private Shared Function GetEntriesInNetwork(domain As String,
                                                    entryType As Integer) As List(Of NetworkEntryInfo)
            Dim _level As Integer = 101
            Dim _pDetails As IntPtr = IntPtr.Zero
            Dim infoPtr As IntPtr = IntPtr.Zero

            Dim i As Integer = 0
            Dim read As Integer = 0
            Dim total As Integer = 0

            Dim structSize As Integer = Marshal.SizeOf(GetType(_SERVER_INFO_101))

            Dim infos = New List(Of NetworkEntryInfo)
            Try
                Dim nStatus As Integer =
                  NetServerEnum(Nothing, _level, _pDetails, -1, read, total, entryType, domain, i)
                If nStatus = NO_ERROR Then
                    For j = 0 To read - 1
                        ' Entry j starts j struct sizes after the buffer start; with a 24-byte
                        ' struct, entry 2 begins 48 bytes in.
                        infoPtr = New IntPtr(_pDetails.ToInt64() + (j * structSize))
                        Dim info = CType(Marshal.PtrToStructure(infoPtr,
                        GetType(_SERVER_INFO_101)),
                        _SERVER_INFO_101)

                        infos.Add(New NetworkEntryInfo(info))
                    Next
                End If
            Catch ex As Exception
                ' On an exception the error is passed to Fehler.Message.Show, and the entries
                ' added before the failure are still returned.
                CynoDor.Project.Management.Client.Fehler.Message.Show(ex)
            Finally
                ' Releases the buffer NetServerEnum allocated; the Finally block runs whether or
                ' not reading succeeded.
                NetApiBufferFree(_pDetails)
            End Try

            Return infos
        End Function

        Public Shared Function GetComputerSharesFromNetwork(computerName As String) As NetworkShareInfoCollection
            Dim infos = New NetworkShareInfoCollection
            ' Level 2 records include the local path of each share, which level 1 records lack.
            Dim level As Integer = 2 ' Wir wollen für alle Freigaben: PfadInfos ....
            Dim total, read As Integer
            Dim resumehandle As Integer = 0
            Dim returncode As Integer
            Dim BufPtr As IntPtr = IntPtr.Zero

            Try
                returncode = NetShareEnum(New StringBuilder(computerName), level, BufPtr, -1, read, total, resumehandle)
                ' If level 2 is refused, the call is repeated at level 1 so share names and
                ' remarks can still be listed without paths.
                If returncode = ERROR_ACCESS_DENIED Then
                    level = 1
                    ' Wir versuchen es zunächst ohne Pfadinfos (druch Level 1):
                    returncode = NetShareEnum(New StringBuilder(computerName), level, BufPtr, -1, read, total, resumehandle)
                End If
                If returncode = NO_ERROR AndAlso read > 0 Then
                    ' The record type must match the level of the successful call, e.g. after
                    ' falling back to level 1 the stride is the size of SHARE_INFO_1.
                    Dim retType As Type = If(level = 2, GetType(SHARE_INFO_2), GetType(SHARE_INFO_1))
                    Dim offset As Integer = Marshal.SizeOf(retType)
                    Dim i = 0
                    Dim pitr As Long = BufPtr.ToInt64
                    While i < read
                        Dim pcurrent = New IntPtr(pitr)
                        Dim newItem As NetworkShareInfo = Nothing
                        If level = 1 Then
                            newItem = New NetworkShareInfo(CType(Marshal.PtrToStructure(pcurrent, retType), SHARE_INFO_1))
                        Else
                            newItem = New NetworkShareInfo(CType(Marshal.PtrToStructure(pcurrent, retType), SHARE_INFO_2))
                        End If

                        If newItem.IsNotNull Then
                            ' Keeps only shares of type 0 whose names do not end in "$", so hidden
                            ' administrative shares are not listed.
                            If newItem.Type = 0 And Not newItem.Name.EndsWith("$") Then
                                infos.Add(newItem)
                            End If
                        End If
                        i += 1
                        'increment the pointer by the size of the structure to set the pointer to the next structure in the array
                        pitr += offset
                    End While
                End If
            Finally
                ' Only frees when a call has actually allocated a buffer.
                If IntPtr.Zero <> BufPtr Then
                    NetApiBufferFree(BufPtr)
                End If
            End Try
            Return infos
        End Function

    End Class

    ''' <summary>
    ''' Managed copy of one share record; Path stays Nothing when the share came from a level 1
    ''' record.
    ''' </summary>
    Public Class NetworkShareInfo

        Public Sub New(item As NetworkHelper.SHARE_INFO_1)
            Name = item.netname
            Type = item.ShareType
            Description = item.Remark
        End Sub

        Public Sub New(item As NetworkHelper.SHARE_INFO_2)
            Name = item.shi2_netname
            Type = item.shi2_type
            Description = item.shi2_remark
            Path = item.shi2_path
        End Sub

        Public Property Name As String
        Public Property Path As String
        Public Property Type As Integer
        Public Property Description As String
    End Class

    ''' <summary>
    ''' Keyed and ordered by share name; the Add overload takes the key from the item, so adding two
    ''' shares with the same name throws, as SortedList does not accept duplicate keys.
    ''' </summary>
    Public Class NetworkShareInfoCollection
        Inherits SortedList(Of String, NetworkShareInfo)

        Public Overloads Sub Add(newItem As NetworkShareInfo)
            MyBase.Add(newItem.Name, newItem)
        End Sub

    End Class

End Namespace
