''' <summary>
''' This machine's ID: the hash of the physical addresses of its network adapters, loopback left
''' out, sorted so that every call gives the same value.
''' </summary>
Friend Class HardwareFingerprint

    Friend Shared Function Value() As String
        Dim lAddresses As New List(Of String)
        For Each lAdapter As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
            If lAdapter.NetworkInterfaceType <> NetworkInterfaceType.Loopback Then
                lAddresses.Add(lAdapter.GetPhysicalAddress().ToString())
            End If
        Next
        lAddresses.Sort()
        Return New CryptoService().StringToHash(String.Join(";", lAddresses))
    End Function

End Class
