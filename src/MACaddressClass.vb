Imports System.Runtime.InteropServices
Imports System.Management
Imports System.IO

Public Class MACaddressClass

    Public checkMACAddress As String
    Public cutChar As String = "-"

    ''' <summary>
    ''' An empty or unset checkMACAddress fails at once, before any adapter lookup is made.
    ''' </summary>
    Public Function checkMACAddressResult() As Boolean
        Dim Chad As String = Trim(checkMACAddress) & ""
        If Chad = "" Then
            Return False
        End If
        Dim clientmac As String = Trim(FindMacAddress()) & ""
        ' A client value of exactly "True" counts as a match without any comparison.
        If clientmac = "True" Then
            Return True
        Else
            Chad = Chad.Replace("-", cutChar)
            clientmac = clientmac.Replace("-", cutChar)
            clientmac = clientmac.Replace(":", cutChar)
            ' The client string holds every adapter address joined by ";", so one matching adapter
            ' is enough; "AA-BB" inside "11-22;AA-BB-CC;" passes.
            If InStr(clientmac, Chad) > 0 Then
                Return True
            Else
                Return False
            End If
        End If

    End Function


    '====================================================================================================
    ' Check a registered MAC address against a given client MAC address
    '====================================================================================================
    Public Function checkMACAddressResult(ByVal chad As String, ByVal clientmac As String) As Boolean
        Try
            ' The fixed value "99-99-99-99-99-99" skips the comparison and always passes.
            If Trim(chad) = "99-99-99-99-99-99" Then Return True
            chad = Trim(chad) & ""
            chad = chad.Replace("-", cutChar)
            chad = chad.Replace(":", cutChar)
            ' The empty check runs after trimming, so an all-blank registered value fails.
            If chad = "" Then Return False
            clientmac = Trim(clientmac) & ""
            clientmac = clientmac.Replace("-", cutChar)
            clientmac = clientmac.Replace(":", cutChar)
            ' A client value of exactly "Error", which FindMacAddress returns when both lookups
            ' throw, counts as a pass, as does any exception caught below.
            If clientmac = "Error" Then Return True
            If (InStr(clientmac, chad) > 0) Then Return True
            Return False

        Catch ex As Exception
            Return True

        End Try

    End Function

    ''' <summary>
    ''' Follows the same rules as the two-argument overload, but takes the client addresses from
    ''' FindMacAddress on this machine.
    ''' </summary>
    Public Function checkMACAddressResult(ByVal chad As String) As Boolean
        Try
            If Trim(chad) = "99-99-99-99-99-99" Then Return True
            chad = Trim(chad) & ""
            chad = chad.Replace("-", cutChar)
            chad = chad.Replace(":", cutChar)
            If chad = "" Then Return False
            Dim clientmac As String = Trim(FindMacAddress()) & ""
            clientmac = clientmac.Replace("-", cutChar)
            clientmac = clientmac.Replace(":", cutChar)
            If clientmac = "Error" Then Return True
            If (InStr(clientmac, chad) > 0) Then Return True
            Return False

        Catch ex As Exception
            Return True

        End Try
    End Function

    '====================================================================================================
    ' Function Get MacAddress
    '====================================================================================================
    Public ReadOnly Property getMacAddress() As String
        Get
            Dim ss As String = FindMacAddress()
            ' Rewrites "_", "-" and ":" to cutChar so callers see a single separator style.
            ss = ss.Replace("_", cutChar)
            ss = ss.Replace("-", cutChar)
            ss = ss.Replace(":", cutChar)
            Return ss
        End Get
    End Property

    Public Function FindMacAddress() As String
        '****************************************************************
        'First try GetMACAdapters.exe, which needs no administrator rights.
        'If it reports an error, fall back to WMI (FindMacAddressMS).
        '****************************************************************

        Dim mMacAddress = ""

        Try
            Dim GetMACAdaptersA As New GetMACAdaptersExe
            mMacAddress = GetMACAdaptersA.getMACAddress

            ' Any output containing "Error", in any letter case, including the missing-file
            ' message from the helper, triggers the WMI fallback.
            If InStr(mMacAddress, "Error", CompareMethod.Text) > 0 Then
                mMacAddress = FindMacAddressMS()
            End If

        Catch ex As Exception
            ' If the helper program throws, WMI is tried next. Only when that also throws does the
            ' method return the literal "Error" that the check overloads treat as a pass.
            Try
                mMacAddress = FindMacAddressMS()
            Catch ex1 As Exception
                Return "Error"
            End Try
        End Try
        Return mMacAddress
    End Function

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'FindMACAddressMS METHOD
    ': Lib: System.Management
    Private Function FindMacAddressMS() As String
        Dim mMacaddress As String = ""
        Dim moReturn As ManagementObject
        Dim moReturnCollection As ManagementObjectCollection
        ' Every Win32_NetworkAdapter is listed, including adapters without an address. For those,
        ' Item returns Nothing and only ";" is appended, so the result can contain empty entries.
        Dim moSearch As New ManagementObjectSearcher("Select * From Win32_NetworkAdapter")
        moReturnCollection = moSearch.Get()
        For Each moReturn In moReturnCollection
            mMacaddress &= moReturn.Item("MACAddress") & ";"
        Next
        moSearch.Dispose()
        moSearch = Nothing
        moReturn.Dispose()
        moReturn = Nothing
        Return mMacaddress
    End Function

    Public Class GetMACAdaptersExe
        ''' <summary>
        ''' The path comes from the entry assembly's folder, so the helper program has to sit beside
        ''' the running executable.
        ''' </summary>
        Public mPath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().Location) + "\GetMACAdapters.exe"

        Public ReadOnly Property getMACAddress()
            Get
                If Not System.IO.File.Exists(mPath) Then
                    Return "Error =>no GetMACAdapters.exe file"
                Else
                    Return doGetMACAdaptersExe()
                End If
            End Get
        End Property

        Private Function doGetMACAdaptersExe() As String
            Dim myProc As New Process()
            myProc.StartInfo.FileName = mPath
            myProc.StartInfo.CreateNoWindow = False
            ' UseShellExecute has to be False for RedirectStandardOutput to take effect.
            myProc.StartInfo.UseShellExecute = False
            myProc.StartInfo.RedirectStandardOutput = True
            myProc.StartInfo.CreateNoWindow = True
            myProc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            myProc.Start()
            Dim myOutput As StreamReader = myProc.StandardOutput
            ' ReadToEnd blocks until the program closes its output, so this call waits for the
            ' helper to finish printing.
            Dim mAddress As String = myOutput.ReadToEnd()
            ' Each output line becomes a ";"-terminated entry and the "MAC Address:" label is
            ' stripped, matching the ";"-joined shape of the WMI path, though entries may keep
            ' surrounding spaces.
            mAddress = Replace(mAddress, vbCrLf, ";")
            mAddress = Replace(mAddress, "MAC Address:", "")
            Return mAddress
        End Function

    End Class

End Class
