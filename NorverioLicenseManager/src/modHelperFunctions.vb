' Resolves a host name to its IPv4 addresses and returns a hardware address string for each.
' GetMAC takes the list from GetIP, passes each address to the Windows SendARP call with a byte
' buffer, and formats the filled bytes as hex text.
Imports System.Runtime.InteropServices
Imports System.Net.Sockets
Imports System.Net


Module modHelperFunctions

    <DllImport("iphlpapi.dll", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function SendARP(ByVal DestIP As UInt32, ByVal SrcIP As UInt32, ByVal pMacAddr As Byte(), ByRef PhyAddrLen As Integer) As Integer

    End Function

    Private Function GetIP(HostName As String) As List(Of String)
        Dim IPList As New List(Of String)
        Try
            Dim aEntries As IPHostEntry = Dns.GetHostEntry(HostName)
            If Not aEntries Is Nothing And aEntries.AddressList.Length > 0 Then
                For Each anIPAddress In aEntries.AddressList
                    ' Only IPv4 entries are kept, because SendARP takes a 32-bit address.
                    If anIPAddress.AddressFamily = AddressFamily.InterNetwork Then
                        IPList.Add(anIPAddress.ToString)
                    End If
                Next
            End If
        Catch ex As SocketException
        End Try
        Return IPList
    End Function

    Friend Function GetMAC(HostName As String) As List(Of String)
        Dim MacList As New List(Of String)
        Dim IPList As List(Of String) = GetIP(HostName)
        Dim macAddr As String

        For Each aIPAddress In IPList
            Dim ip As IPAddress = IPAddress.Parse(aIPAddress)
            ' The buffer has seven bytes, indices 0 to 6. SendARP overwrites PhyAddrLen with the
            ' number of bytes it wrote.
            Dim pMacAddr(6) As Byte
            Dim PhyAddrLen As Integer = pMacAddr.Length
            SendARP(ip.Address, 0, pMacAddr, PhyAddrLen)
            ' Six bytes format as, for example, "00-1A-2B-3C-4D-5E".
            macAddr = BitConverter.ToString(pMacAddr, 0, PhyAddrLen)
            MacList.Add(Trim(macAddr))
        Next

        Return MacList
    End Function

End Module
