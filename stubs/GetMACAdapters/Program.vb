' Stand-in for GetMACAdapters.exe, the outside program that MACaddressClass runs from the calling
' program's folder. It prints one "MAC Address: XX-XX-XX-XX-XX-XX" line, CR LF ended, for each
' network adapter of this machine that has a hardware address.
Imports System.Net.NetworkInformation

Module Program
    Sub Main()
        For Each mAdapter As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces()
            Dim mBytes As Byte() = mAdapter.GetPhysicalAddress().GetAddressBytes()
            If mBytes.Length > 0 AndAlso mBytes.Any(Function(b) b <> 0) Then
                Console.Write("MAC Address: " & String.Join("-", mBytes.Select(Function(b) b.ToString("X2"))) & vbCrLf)
            End If
        Next
    End Sub
End Module
