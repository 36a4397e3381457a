Imports System.IO
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Runs the programs that the tests need beside them (the entry program, the ShowClientIP
''' stand-in) with mono, from this test assembly's folder or a copy of it.
''' </summary>
Public Module Programs
    Public ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory

    Public Function Start(ByVal mFolder As String, ByVal mProgram As String, ByVal mArguments As String) As Process
        Return Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(mFolder, mProgram) & """ " & mArguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
    End Function

    ''' <summary>
    ''' Runs the entry program to its end and returns the lines it printed.
    ''' </summary>
    Public Function RunEntry(ByVal mFolder As String, ByVal mArguments As String) As String()
        Dim mProcess As Process = Start(mFolder, "EntryProgram.exe", mArguments)
        Dim mOutput As String = mProcess.StandardOutput.ReadToEnd()
        mProcess.WaitForExit()
        Return mOutput.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Public Function CopyOfFolder() As String
        Dim mCopy As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(mCopy)
        For Each mFile As String In Directory.GetFiles(Folder)
            File.Copy(mFile, Path.Combine(mCopy, Path.GetFileName(mFile)))
        Next
        Return mCopy
    End Function

    Public Function FreePort() As Integer
        Dim mListener As New TcpListener(IPAddress.Loopback, 0)
        mListener.Start()
        FreePort = CType(mListener.LocalEndpoint, IPEndPoint).Port
        mListener.Stop()
    End Function

    ''' <summary>
    ''' Starts the ShowClientIP stand-in at a free port and waits until it listens.
    ''' </summary>
    Public Function StartShowClientIP(ByRef mPort As Integer, Optional ByVal mCredentials As String = "") As Process
        mPort = FreePort()
        StartShowClientIP = Start(Folder, "ShowClientIP.exe", mPort & " " & mCredentials)
        For i As Integer = 1 To 100
            Try
                Using mClient As New TcpClient("127.0.0.1", mPort)
                End Using
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Function
End Module
