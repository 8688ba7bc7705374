''' <summary>
''' Lists domains, computers and shares on the local network through the Windows netapi32 functions
''' NetServerEnum and NetShareEnum, copying native records into managed NetworkEntryInfo and
''' NetworkShareInfo objects. Domain and computer queries go through one private routine that varies
''' only the server-type flag and the domain name. The parameterless computer query first lists
''' domains and then asks each one for its computers. Share enumeration tries the detailed level 2
''' first and falls back to level 1 when access is denied. Native buffers are released with
''' NetApiBufferFree in Finally blocks.
''' </summary>
Public Class NetworkHelper

#Region "Variables"

    ''' <summary>
    ''' Server-type bit flags passed as NetServerEnum's dwServerType; they combine with Or, so 1 Or
    ''' 2 = 3 requests both workstations and servers.
    ''' </summary>
    Const SV_TYPE_WORKSTATION = 1
    Const SV_TYPE_SERVER = 2
    Const SV_TYPE_DOMAIN_ENUM = &H80000000
    ''' <summary>
    ''' Status codes compared against the Integer results of the native calls.
    ''' </summary>
    Const NO_ERROR = 0
    Const ERROR_ACCESS_DENIED As Long = 5

#End Region

#Region "API Calls"

    ''' <summary>
    ''' Managed mirrors of native share and server records. PtrToStructure fills the fields in
    ''' declaration order, and Marshal.SizeOf gives the stride between records, so fields must not
    ''' be reordered, added or retyped. LPWStr marks string fields as pointers to Unicode strings.
    ''' </summary>
    Public Structure SHARE_INFO_2
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPWStr)>
        Public shi2_netname As String
        Public shi2_type As Integer
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPWStr)>
        Public shi2_remark As String
        Public shi2_permissions As Integer
        Public shi2_max_uses As Integer
        Public shi2_current_uses As Integer
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPWStr)>
        Public shi2_path As String
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPWStr)>
        Public shi2_passwd As String
    End Structure

    Public Structure SHARE_INFO_1
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPWStr)>
        Public netname As String
        Public ShareType As Integer
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPWStr)>
        Public Remark As String
    End Structure

    Friend Structure _SERVER_INFO_101
        Friend sv101_platform_id As Integer
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPWStr)>
        Friend sv101_name As String
        Friend sv101_version_major As Integer
        Friend sv101_version_minor As Integer
        Friend sv101_type As Integer
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPWStr)>
        Friend sv101_comment As String
    End Structure

    ''' <summary>
    ''' Declared Unicode so the server name and returned strings are wide characters, matching the
    ''' LPWStr fields of the share structures.
    ''' </summary>
    Public Declare Unicode Function NetShareEnum Lib "netapi32.dll" _
         (ByVal ServerName As System.Text.StringBuilder,
         ByVal level As Integer, ByRef BufPtr As IntPtr, ByVal prefmaxbufferlen As Integer,
         ByRef entriesread As Integer, ByRef totalentries As Integer,
         ByRef resume_handle As Integer) As Integer

    Public Declare Unicode Function NetShareGetInfo Lib "netapi32.dll" _
         (ByVal ServerName As String, ByVal ShareName As String,
         ByVal Level As Integer, ByRef BufPtr As IntPtr) As Integer

    ''' <summary>
    ''' Releases buffers allocated by the enumeration calls.
    ''' </summary>
    <Runtime.InteropServices.DllImport("Netapi32", SetLastError:=True), _
    Security.SuppressUnmanagedCodeSecurity()> _
    Public Shared Function NetApiBufferFree(ByVal pBuf As IntPtr) As Integer
    End Function
    <Runtime.InteropServices.DllImport("Netapi32", CharSet:=Runtime.InteropServices.CharSet.Auto, _
     SetLastError:=True), Security.SuppressUnmanagedCodeSecurity()> _
    Public Shared Function NetServerEnum(ByVal ServerName As String, ByVal dwLevel As Integer, ByRef pBuf As IntPtr, ByVal dwPrefMaxLen As Integer, ByRef dwEntriesRead As Integer, ByRef dwTotalEntries As Integer, ByVal dwServerType As Integer, ByVal domain As String, ByRef dwResumeHandle As Integer) As Integer
    End Function
#End Region

#Region "Public Methods"
    ''' <summary> 
    ''' gibt eine Liste aller Computer, die im Netzwerk angezeigt werden, zurück
    ''' </summary> 
    Public Shared Function GetComputersInNetwork() As List(Of NetworkEntryInfo)
        ' Collects computers domain by domain, then sorts them by name using
        ' NetworkEntryInfo.CompareTo; a computer reported by two domains would be listed twice.
        Dim entries As New List(Of NetworkEntryInfo)

        Dim domains = GetDomainsInNetwork()

        For Each domain In domains
            entries.AddRange(GetComputersInNetwork(domain.Name))
        Next

        entries.Sort()

        Return entries
    End Function

    ''' <summary> 
    ''' gibt eine Liste aller Computer, die im Netzwerk angezeigt werden, zurück
    ''' </summary> 
    Public Shared Function GetComputersInNetwork(domain As String) As List(Of NetworkEntryInfo)
        Return GetEntriesInNetwork(domain, SV_TYPE_WORKSTATION Or SV_TYPE_SERVER)
    End Function

    ''' <summary> 
    ''' gibt eine Liste aller Domains, die im Netzwerk angezeigt werden, zurück
    ''' </summary> 
    Public Shared Function GetDomainsInNetwork() As List(Of NetworkEntryInfo)
        Return GetEntriesInNetwork(Nothing, SV_TYPE_DOMAIN_ENUM)
    End Function

    ''' <summary>
    ''' gibt eine Liste aller Einträge im Netzwerk zurück.
    ''' </summary>
    ''' <param name="entryType">Art der gesuchten Einträge (API 1.x)</param>
    Private Shared Function GetEntriesInNetwork(domain As String, entryType As Integer) As List(Of NetworkEntryInfo)
        Dim pBuf As IntPtr = IntPtr.Zero
        Dim entriesread As Integer = Nothing, totalentries As Integer = Nothing
        Dim resume_handle As Integer = Nothing
        Dim structSize As Integer = Nothing

        ' The record size is the step from one entry to the next in the returned array.
        structSize = System.Runtime.InteropServices.Marshal.SizeOf(GetType(_SERVER_INFO_101))
        Dim entries As New List(Of NetworkEntryInfo)
        Try

            ' Level 101 matches _SERVER_INFO_101, and a preferred length of -1 lets the API
            ' allocate a buffer large enough for all entries; a Nothing server name queries the
            ' local machine. If the status is not NO_ERROR, the list stays empty.
            If NetServerEnum(Nothing, 101, pBuf, -1, entriesread, totalentries, entryType, domain, resume_handle) = NO_ERROR Then
                For i As Integer = 0 To entriesread - 1
                    ' Entry i starts at pBuf plus i times the record size; for example, with
                    ' records of 40 bytes, entry 2 begins 80 bytes after pBuf.
                    Dim item = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(New IntPtr(pBuf.ToInt64() + i * structSize), GetType(_SERVER_INFO_101)), _SERVER_INFO_101)
                    entries.Add(New NetworkEntryInfo(item))
                Next
            End If
        Catch ex As Exception
            ' Errors are shown to the user instead of being thrown, and the entries read so far
            ' are still returned.
            Fehler.Message.Show(ex)
        Finally
            NetApiBufferFree(pBuf)
        End Try
        Return entries
    End Function

    Public Shared Function GetComputerSharesFromNetwork(computerName As String) As NetworkShareInfoCollection

        Dim shares As New NetworkShareInfoCollection
        Dim total_entries, entries_read As Integer
        Dim resume_handle As Integer = 0
        Dim level As Integer = 2

        Dim lngRet As Integer

        Dim pBuf As IntPtr = IntPtr.Zero

        Try
            ' Level 2 adds each share's path; when that call is denied access, the enumeration is
            ' repeated at level 1, which has no path.
            lngRet = NetShareEnum(New System.Text.StringBuilder(computerName), level, _
                                  pBuf, -1, entries_read, total_entries, resume_handle)

            If ERROR_ACCESS_DENIED = lngRet Then
                level = 1
                lngRet = NetShareEnum(New System.Text.StringBuilder(computerName), level, _
                     pBuf, -1, entries_read, total_entries, resume_handle)
            End If

            ' The record type and stride follow whichever level the last call used.
            If lngRet = NO_ERROR AndAlso entries_read > 0 Then
                Dim t As Type = If(2 = level, GetType(SHARE_INFO_2), GetType(SHARE_INFO_1))
                Dim offset As Integer = System.Runtime.InteropServices.Marshal.SizeOf(t)
                Dim i As Integer = 0
                Dim itemOffset As Long = pBuf.ToInt64

                While i < entries_read
                    Dim item As New IntPtr(itemOffset)
                    Dim _item As NetworkShareInfo = Nothing
                    If 1 = level Then
                        _item = New NetworkShareInfo(CType(System.Runtime.InteropServices.Marshal.PtrToStructure(item, t), SHARE_INFO_1))
                    Else
                        _item = New NetworkShareInfo(CType(System.Runtime.InteropServices.Marshal.PtrToStructure(item, t), SHARE_INFO_2))
                    End If

                    ' Keeps only shares of type 0 whose names do not end in $, the suffix Windows
                    ' uses for hidden shares.
                    If _item.IsNotNull AndAlso (_item.Type = 0 And (Not _item.Name.EndsWith("$"))) Then
                        shares.Add(_item)
                    End If

                    i += 1
                    itemOffset += offset
                End While
            End If
        Finally
            ' The buffer is freed only when one was allocated.
            If System.IntPtr.Zero <> pBuf Then NetApiBufferFree(pBuf)
        End Try
        Return shares
    End Function


#End Region

End Class

''' <summary>
''' Managed copy of one server record; Version is built from the major and minor numbers.
''' </summary>
Public Class NetworkEntryInfo
    Implements IComparable(Of NetworkEntryInfo)

    Public Sub New()

    End Sub

    Friend Sub New(item As NetworkHelper._SERVER_INFO_101)
        PlatformId = item.sv101_platform_id
        Name = item.sv101_name
        Version = New System.Version(item.sv101_version_major, item.sv101_version_minor)
        Type = item.sv101_type
        Description = item.sv101_comment
    End Sub

    Public Property Name As String
    Public Property Description As String
    Public Property PlatformId As Integer
    Public Property Version As System.Version
    Public Property Type As Integer

    ''' <summary>
    ''' Orders entries by Name with culture-sensitive string comparison, which List.Sort relies on
    ''' in GetComputersInNetwork.
    ''' </summary>
    Public Function CompareTo(other As NetworkEntryInfo) As Integer Implements IComparable(Of NetworkEntryInfo).CompareTo
        Return Name.CompareTo(other.Name)
    End Function
End Class

''' <summary>
''' Holds one share; Path is set only by the level 2 constructor and stays Nothing for level 1
''' records.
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
''' Keeps shares sorted by name; the name is the key, so SortedList.Add throws an ArgumentException
''' when two shares have the same name.
''' </summary>
Public Class NetworkShareInfoCollection
    Inherits System.Collections.Generic.SortedList(Of String, NetworkShareInfo)

    Public Overloads Sub Add(newItem As NetworkShareInfo)
        MyBase.Add(newItem.Name, newItem)
    End Sub
End Class
