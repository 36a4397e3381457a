Imports MyCommonLibrary

' The entry program that the tests run with mono: the classes that read the entry assembly need one.
' It runs the case named by its first argument and prints the results, one a line.
Module Program
    Sub Main(ByVal args As String())
        Select Case args(0)
            Case "config"
                Dim mConfig As New ClassConfiguration2
                Console.WriteLine(mConfig.ReadUserSetting("Color") & "," & mConfig.ReadApplicationSetting("Server"))
                Console.WriteLine(mConfig.WriteUserSetting("Color", "blue") & "," & mConfig.WriteApplicationSetting("Server", "db2") & "," & mConfig.WriteUserSetting("Missing", "x"))
                Console.WriteLine(mConfig.ReadUserSetting("Color") & "," & mConfig.ReadApplicationSetting("Server"))
            Case "resource"
                Console.WriteLine(New ClassResourceManager("Strings").GetLocalString("Greeting", args(1), args(2)))
            Case "mac"
                Dim mMac As New MACaddressClass
                Console.WriteLine(mMac.getMacAddress)
                For Each mAddress As String In args.Skip(1)
                    mMac.checkMACAddress = mAddress
                    Console.WriteLine(mMac.checkMACAddressResult() & "," & mMac.checkMACAddressResult(mAddress) & "," & mMac.checkMACAddressResult(mAddress, mMac.getMacAddress))
                Next
        End Select
    End Sub
End Module
