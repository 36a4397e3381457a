' Stand-in for the ShowClientIP web page that ClassGetIPFromShowClientIP fetches, and for the company
' proxy in front of it. Usage: ShowClientIP.exe port [user password]. It listens on 127.0.0.1 only
' and answers each GET with the client's IP address as the body. Given a user and password it is
' the proxy too: a request without a matching Basic Proxy-Authorization gets 407, and an accepted
' request for any absolute URL is answered here, with no name lookup.
Imports System.Net
Imports System.Net.Sockets
Imports System.IO
Imports System.Text

Module Program
    Private mExpected As String = Nothing

    Sub Main(ByVal args As String())
        Dim mListener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        If args.Length >= 3 Then
            mExpected = "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes(args(1) & ":" & args(2)))
        End If
        mListener.Start()
        Do
            Dim mClient As TcpClient = mListener.AcceptTcpClient()
            Dim mThread As New Threading.Thread(Sub() Serve(mClient))
            mThread.IsBackground = True
            mThread.Start()
        Loop
    End Sub

    ' Answers the requests of one connection one after another, as HTTP/1.1 keeps it open, until
    ' the client closes it. A client that closes its connection early ends only that connection.
    Private Sub Serve(ByVal mClient As TcpClient)
        Try
            Using mClient
                Dim mStream As NetworkStream = mClient.GetStream()
                Dim mReader As New StreamReader(mStream, Encoding.ASCII)
                Dim mLine As String = mReader.ReadLine()
                Do While mLine IsNot Nothing
                    Dim mAuthorized As Boolean = mExpected Is Nothing
                    mLine = mReader.ReadLine()
                    Do While Not String.IsNullOrEmpty(mLine)
                        If mLine.StartsWith("Proxy-Authorization:", StringComparison.OrdinalIgnoreCase) Then
                            mAuthorized = mAuthorized Or mLine.Substring(20).Trim() = mExpected
                        End If
                        mLine = mReader.ReadLine()
                    Loop
                    Dim mBody As String = CType(mClient.Client.RemoteEndPoint, IPEndPoint).Address.ToString()
                    Dim mHead As String = "HTTP/1.1 200 OK" & vbCrLf & "Content-Type: text/plain"
                    If Not mAuthorized Then
                        mBody = ""
                        mHead = "HTTP/1.1 407 Proxy Authentication Required" & vbCrLf & "Proxy-Authenticate: Basic realm=""ShowClientIP"""
                    End If
                    Dim mBytes As Byte() = Encoding.UTF8.GetBytes(mHead & vbCrLf & "Content-Length: " & Encoding.UTF8.GetByteCount(mBody) & vbCrLf & vbCrLf & mBody)
                    mStream.Write(mBytes, 0, mBytes.Length)
                    mLine = mReader.ReadLine()
                Loop
            End Using
        Catch ex As IOException
        End Try
    End Sub
End Module
