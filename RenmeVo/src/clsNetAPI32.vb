Imports System.Runtime.InteropServices

Public Class clsNetAPI32

    ''' <summary>
    ''' The server type filter limits the list to hosts that announce SQL Server.
    ''' </summary>
    Private Const SV_TYPE_SQLSERVER As Short = &H4
    Private Const ERR_SUCCESS As Integer = 0
    Private Const ERROR_MORE_DATA As Integer = 234
    Private Const ERROR_NO_BROWSER_SERVERS_FOUND As Integer = 6118

    Private Structure SERVER_INFO_100
        Dim sv100_platform_id As Integer
        ''' <summary>
        ''' Holds a pointer as an IntPtr, so the structure size and the arithmetic below fit a
        ''' 32-bit and a 64-bit process.
        ''' </summary>
        Dim sv100_name As IntPtr   'Pointer to a String
    End Structure

    ' WinNT definition
    Private Declare Unicode Function NetServerEnum Lib "netapi32" (ByVal servername As IntPtr, ByVal level As Integer, ByRef bufptr As IntPtr, ByVal prefmaxlen As Integer, ByRef entriesread As Integer, ByRef totalentries As Integer, ByVal servertype As Integer, ByVal domain As IntPtr, ByRef resume_handle As Integer) As Integer
    Private Declare Function NetApiBufferFree Lib "netapi32" (ByVal BufPtr As IntPtr) As Integer

    Public Function GetListOfServers(ByRef colSQLServers As Collection) As Boolean

        Dim servername As IntPtr = IntPtr.Zero
        Dim bufptr As IntPtr
        Dim level As Integer = 100         'SERVER_INFO_100
        ' &HFFFFFFFF is -1, which lets the API allocate one buffer for all entries.
        Dim prefmaxlen As Integer = &HFFFFFFFF
        Dim domain As IntPtr = IntPtr.Zero
        Dim resume_handle As Integer = 0
        Dim pEntry As IntPtr
        Dim total_read As Integer
        Dim total_avail As Integer
        Dim intPos As Integer
        Dim error_code As Integer
        Dim SERVER_INFO_100Size As Integer
        Dim ServerInfo As SERVER_INFO_100
        Dim myCollection As Specialized.StringCollection
        Dim saServer() As String

        ' Get the number of bytes of one array element
        SERVER_INFO_100Size = Marshal.SizeOf(ServerInfo)

        ' Create array for the server names
        myCollection = New Specialized.StringCollection
        colSQLServers = New Collection

        ' Get the list of servers
        error_code = NetServerEnum(servername, level, bufptr, prefmaxlen, total_read, total_avail, SV_TYPE_SQLSERVER, domain, resume_handle)

        ' Check result of method call
        If error_code = ERR_SUCCESS Then

            For intPos = 0 To total_read - 1

                ' Entries are contiguous, one entry size apart: 8 bytes in a 32-bit process and 16
                ' in a 64-bit one, so entry 2 sits at base + 16 or base + 32.
                pEntry = New IntPtr(bufptr.ToInt64() + SERVER_INFO_100Size * intPos)
                ServerInfo = CType(Marshal.PtrToStructure(pEntry, GetType(SERVER_INFO_100)), SERVER_INFO_100)
                pEntry = ServerInfo.sv100_name

                myCollection.Add(Marshal.PtrToStringUni(pEntry))

            Next

        End If

        ' Names were already copied into managed strings, so freeing the buffer here is safe for
        ' them.
        NetApiBufferFree(bufptr)

        ' With no names, ReDim to -1 yields an empty array. An API error also ends with an empty
        ' collection and True.
        ReDim saServer(myCollection.Count - 1)

        myCollection.CopyTo(saServer, 0)

        For intPos = 0 To saServer.GetUpperBound(0)
            colSQLServers.Add(saServer(intPos))
        Next intPos

        Return True

    End Function

End Class
