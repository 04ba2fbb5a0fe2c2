' Lists the machine's IPv4 TCP sockets together with the id of the process that holds each one. On
' Windows, GetTcpConnections calls the IP helper library twice, first for the buffer size and then
' for the table, and copies each native row into MIB_TCPROW_OWNER_PID. On Unix it builds the same
' rows from /proc, matching the socket inodes in /proc/net/tcp against every process's open file
' descriptors. The row properties turn the raw address and port fields into an IPAddress and a
' port number. Both sources store those fields in the same byte layout, so the properties work for
' rows from either.
Imports System.Runtime.InteropServices
Imports System.Net

Public NotInheritable Class TcpTable

#Region "P/Invoke"

    ''' <summary>
    ''' The return value is a Win32 error code, 0 on success. dwOutBufLen is ByRef, so the call
    ''' writes back the buffer size it needs.
    ''' </summary>
    <DllImport("iphlpapi.dll", EntryPoint:="GetExtendedTcpTable", SetLastError:=True)>
    Private Shared Function GetExtendedTcpTable(ByVal pTcpTable As IntPtr, ByRef dwOutBufLen As Integer, ByVal sort As Boolean, ByVal ipVersion As Integer, ByVal tblClass As TCP_TABLE_CLASS, Optional ByVal reserved As UInteger = 0) As UInteger
    End Function

    <DllImport("libc", EntryPoint:="readlink", SetLastError:=True)>
    Private Shared Function ReadLink(ByVal path As String, ByVal buffer As Byte(), ByVal size As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' Only the count is read from this structure. Rows are read separately, starting 4 bytes into
    ''' the buffer.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure MIB_TCPTABLE_OWNER_PID
        Public dwNumEntries As UInteger
        Private table As MIB_TCPROW_OWNER_PID
    End Structure

    <StructLayout(LayoutKind.Sequential)>
    Public Structure MIB_TCPROW_OWNER_PID
        ''' <summary>
        ''' The field order and widths mirror the native row: six 4-byte fields, 24 bytes in all,
        ''' with each port marshalled as a 4-byte array.
        ''' </summary>
        Public state As UInteger
        Public localAddr As UInteger
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)>
        Public localPort As Byte()
        Public remoteAddr As UInteger
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)>
        Public remotePort As Byte()
        Public owningPid As UInteger
        Public ReadOnly Property LocalAddress As IPAddress
            Get
                Return New IPAddress(CLng(localAddr))
            End Get
        End Property
        Public ReadOnly Property LocalPortNumber As UShort
            Get
                ' The empty row that FirstOrDefault gives when no row was found has no port.
                If localPort Is Nothing Then Return 0
                ' The first two bytes hold the port big-endian, and swapping them suits a
                ' little-endian host. For example, 443 is stored as {0x01,0xBB}, becomes
                ' {0xBB,0x01}, and reads as 0x01BB = 443.
                Return BitConverter.ToUInt16(New Byte() {localPort(1), localPort(0)}, 0)
            End Get
        End Property
        Public ReadOnly Property RemoteAddress As IPAddress
            Get
                Return New IPAddress(CLng(remoteAddr))
            End Get
        End Property
        Public ReadOnly Property RemotePortNumber As UShort
            Get
                Return BitConverter.ToUInt16(New Byte() {remotePort(1), remotePort(0)}, 0)
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' The members take the implicit values 0 to 8 in this order, and the native function receives
    ''' that number as the table class. Reordering them changes which table comes back.
    ''' </summary>
    Private Enum TCP_TABLE_CLASS
        TCP_TABLE_BASIC_LISTENER
        TCP_TABLE_BASIC_CONNECTIONS
        TCP_TABLE_BASIC_ALL
        TCP_TABLE_OWNER_PID_LISTENER
        TCP_TABLE_OWNER_PID_CONNECTIONS
        TCP_TABLE_OWNER_PID_ALL
        TCP_TABLE_OWNER_MODULE_LISTENER
        TCP_TABLE_OWNER_MODULE_CONNECTIONS
        TCP_TABLE_OWNER_MODULE_ALL
    End Enum

    ''' <summary>
    ''' The private constructor means no instances can be created; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

#End Region

    Public Shared Function GetTcpConnections() As MIB_TCPROW_OWNER_PID()
        ' There is no IP helper library on Linux: the kernel's own table stands in.
        If Environment.OSVersion.Platform = PlatformID.Unix Then Return GetProcTcpConnections()
        Dim tTable As MIB_TCPROW_OWNER_PID()
        ' Value 2 is AF_INET, so only IPv4 sockets are listed.
        Dim AF_INET As Integer = 2
        Dim buffSize As Integer = 0

        ' Called with a null buffer and a size of 0, this call only writes the required size into
        ' buffSize.
        Dim ret As UInteger = GetExtendedTcpTable(IntPtr.Zero, buffSize, True, AF_INET, TCP_TABLE_CLASS.TCP_TABLE_OWNER_PID_ALL, 0)
        Dim buffTable As IntPtr = Marshal.AllocHGlobal(buffSize)

        Try
            ret = GetExtendedTcpTable(buffTable, buffSize, True, AF_INET, TCP_TABLE_CLASS.TCP_TABLE_OWNER_PID_ALL, 0)
            ' A non-zero result returns Nothing, for example when connections opened between the
            ' two calls make the table larger than the buffer. The Finally block still frees the
            ' buffer.
            If ret <> 0 Then
                Return Nothing
            End If

            Dim tab As MIB_TCPTABLE_OWNER_PID = CType(Marshal.PtrToStructure(buffTable, GetType(MIB_TCPTABLE_OWNER_PID)), MIB_TCPTABLE_OWNER_PID)
            ' Rows follow immediately after the 4-byte entry count.
            Dim rowPtr As IntPtr = New IntPtr(buffTable.ToInt64() + Marshal.SizeOf(tab.dwNumEntries))
            tTable = New MIB_TCPROW_OWNER_PID(CInt(tab.dwNumEntries - 1)) {}

            For i As Integer = 0 To CInt(tab.dwNumEntries - 1)
                Dim tcpRow As MIB_TCPROW_OWNER_PID = CType(Marshal.PtrToStructure(rowPtr, GetType(MIB_TCPROW_OWNER_PID)), MIB_TCPROW_OWNER_PID)
                tTable(i) = tcpRow
                ' Each step advances by one row size, 24 bytes.
                rowPtr = New IntPtr(rowPtr.ToInt64() + Marshal.SizeOf(tcpRow))
            Next
        Finally
            ' Runs on every exit path. The rows have already been copied into managed structures,
            ' so freeing the buffer here is sufficient.
            Marshal.FreeHGlobal(buffTable)
        End Try

        Return tTable
    End Function

    ''' <summary>
    ''' The IPv4 sockets of /proc/net/tcp, each with the process that holds it open (found by the socket's inode among
    ''' the processes' open files). A socket that no process holds, such as one in TIME_WAIT, has no owner and is left out.
    ''' </summary>
    Private Shared Function GetProcTcpConnections() As MIB_TCPROW_OWNER_PID()
        Dim owners As New Dictionary(Of String, UInteger)
        ' readlink does not add a terminator, so only the returned length of the 256-byte buffer
        ' is decoded.
        Dim buffer(255) As Byte
        For Each processDir In IO.Directory.GetDirectories("/proc")
            Dim pid As UInteger
            ' Only directories whose names are numbers are processes.
            If Not UInteger.TryParse(IO.Path.GetFileName(processDir), pid) Then Continue For
            Try
                For Each fd In IO.Directory.GetFiles(IO.Path.Combine(processDir, "fd"))
                    Dim length = ReadLink(fd, buffer, New IntPtr(buffer.Length)).ToInt32()
                    ' If several processes hold the same socket, the one enumerated last becomes
                    ' the owner.
                    If length > 0 Then owners(Text.Encoding.ASCII.GetString(buffer, 0, length)) = pid
                Next
            Catch ex As Exception
                ' A process that has ended, or whose files may not be read, holds none of the sockets listed.
            End Try
        Next

        Dim rows As New List(Of MIB_TCPROW_OWNER_PID)
        ' Skip(1) drops the column header line.
        For Each line In IO.File.ReadAllLines("/proc/net/tcp").Skip(1)
            ' sl local_address rem_address st ... inode: addresses as hex address:port, the address in network byte order.
            Dim fields = line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim owner As UInteger
            ' Field 9 is the inode column. The key is built in the same socket:[inode] form that
            ' readlink returns for a socket descriptor.
            If Not owners.TryGetValue("socket:[" & fields(9) & "]", owner) Then Continue For
            Dim local = fields(1).Split(":"c)
            Dim port = Convert.ToUInt16(local(1), 16)
            rows.Add(New MIB_TCPROW_OWNER_PID With {.localAddr = Convert.ToUInt32(local(0), 16), .localPort = {CByte(port >> 8), CByte(port And &HFF), 0, 0}, .owningPid = owner})
        Next
        Return rows.ToArray()
    End Function

End Class
