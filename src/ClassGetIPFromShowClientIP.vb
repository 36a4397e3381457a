''' <summary>
''' Requests the page at WebURL and returns a two-element array: element 0 gathers error text and is
''' empty on success, and element 1 holds the response body read as UTF-8. The first overload may
''' install a process-wide default proxy and proxy credentials from its arguments, and it waits 10
''' seconds. The parameterless one uses the existing default proxy and waits 30 seconds; after a 407
''' failure with mIsNeedSetNTLM set, it installs NTLM credentials from the mProxy* fields and
''' retries once. On socket error 10060 both probe the URL directly, bypassing the proxy, to report
''' whether the proxy or the server timed out.
''' </summary>
Public Class ClassGetIPFromShowClientIP
    ''' <summary>
    ''' Target address for both GetIPFromShowClientIP overloads. An empty value makes them return at
    ''' once with "WebURL is Null" in element 1.
    ''' </summary>
    Public WebURL As String = ""
    ''' <summary>
    ''' The mProxy* fields and mIsNeedSetNTLM are read only by the parameterless overload, which
    ''' uses them to build NTLM proxy credentials after a 407 failure.
    ''' </summary>
    Public mProxyIP As String = ""
    Public mProxyPort As Integer = 0
    Public mProxyUserID As String = ""
    Public mProxyUserPWD As String = ""
    Public mProxyUserDomain As String = ""
    Public mIsNeedSetNTLM As Boolean = False
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Keeps only the request's absolute URI; the passed request is not used afterwards.
    ''' </summary>
    Public Sub New(ByRef objWebReques As System.Net.WebRequest)
        WebURL = objWebReques.RequestUri.AbsoluteUri
    End Sub
    Public Sub New(strWebReques As String)
        WebURL = strWebReques
    End Sub
    ''' <summary>
    ''' Builds a credential cache holding one NTLM entry for the given URL, so these credentials are
    ''' offered only for that URI prefix under the NTLM scheme.
    ''' </summary>
    Private Function GetCredentials(ByVal url As String, ByVal userName As String, ByVal password As String, ByVal domainName As String) As System.Net.CredentialCache
        Dim networkCredential As New System.Net.NetworkCredential(userName, password, domainName)
        Dim credentials As New System.Net.CredentialCache
        credentials.Add(New System.Uri(url), "NTLM", networkCredential)
        Return credentials
    End Function

    ''' <summary>
    ''' A proxy is installed only when both proxyip and a positive proxyport are given, and
    ''' credentials only when both proxyid and proxypwd are given. Credentials go on whichever
    ''' default proxy is current, so they also apply to later requests in the process.
    ''' </summary>
    Public Function GetIPFromShowClientIP(ByVal proxyid As String, ByVal proxypwd As String, Optional proxyip As String = "", Optional proxyport As Integer = 0) As String()
        Dim objShowClientIP As Object
        Dim responseShowClientIP As System.Net.HttpWebResponse
        Dim myStringBuilder As New Text.StringBuilder
        Dim strIP(1) As String
        If WebURL = "" Then '輸入IP
            strIP(0) = ""
            strIP(1) = "WebURL is Null"
            Return strIP
        End If
        If proxyip <> "" And proxyport > 0 Then System.Net.WebRequest.DefaultWebProxy = New System.Net.WebProxy(proxyip, proxyport)
        If proxyid <> "" And proxypwd <> "" Then System.Net.WebRequest.DefaultWebProxy.Credentials = New System.Net.NetworkCredential(proxyid, proxypwd)

        objShowClientIP = System.Net.WebRequest.Create(WebURL)
        ' objShowClientIP is declared Object, so Timeout and the calls below bind late. A value of
        ' 10000 ms gives the server ten seconds.
        objShowClientIP.Timeout = 10000
        Try
            responseShowClientIP = objShowClientIP.GetResponse
        Catch ex As System.Exception
            ' Any text in the builder marks the call as failed at the check after the Try, which
            ' skips reading the body.
            myStringBuilder.AppendLine(ex.Message) '回傳連線有問題 (10060:WebSvr), 回傳(0:Proxy) 
            myStringBuilder.AppendLine(objShowClientIP.RequestUri.AbsoluteUri)
            If ex.InnerException IsNot Nothing Then '確認10060 timeout是Proxy還是web svr
                Dim nSocksErr As Integer = 0
                Try
                    ' If the inner exception is not a SocketException, the cast throws, nSocksErr
                    ' stays 0 and no timeout diagnosis is made.
                    nSocksErr = CType(ex.InnerException, System.Net.Sockets.SocketException).ErrorCode
                Catch ex3 As System.Exception

                End Try
                If nSocksErr = 10060 Then
                    ' With no proxy in the path, the timeout can only be the server's. Otherwise a
                    ' 5-second direct request without a proxy decides: if it succeeds the proxy is
                    ' blamed, and if it throws the server is.
                    If objShowClientIP.Proxy Is Nothing Then
                        myStringBuilder.AppendLine("JALVITRO Web Server Timeout")
                    Else
                        Dim testproxy As System.Net.WebRequest = System.Net.WebRequest.Create(WebURL)
                        testproxy.Timeout = 5000
                        testproxy.Proxy = Nothing
                        Dim testproxyresponse As System.Net.HttpWebResponse
                        Try
                            testproxyresponse = testproxy.GetResponse
                            If testproxyresponse.StatusCode = System.Net.HttpStatusCode.OK Then
                                myStringBuilder.AppendLine("Proxy Server Timeout")
                            End If
                            testproxyresponse.Close()
                        Catch ex2 As System.Exception '如果proxyer掛掉
                            myStringBuilder.AppendLine("JALVITRO Web Server Timeout")
                            'Proxy有問題
                        End Try
                    End If
                End If
            End If
        End Try
        ' An empty builder means the request succeeded; on errors, control skips straight to
        ' filling element 0.
        If myStringBuilder.ToString <> "" Then
            '連線若有問題直接跳出
        ElseIf responseShowClientIP.StatusCode = Net.HttpStatusCode.OK Then
            Dim mystream As System.IO.Stream = responseShowClientIP.GetResponseStream
            Dim mystringbuilder2 As New System.Text.StringBuilder
            Dim myencoding As System.Text.Encoding = System.Text.Encoding.GetEncoding("utf-8")
            Dim streamreader As New System.IO.StreamReader(mystream, myencoding)
            ' VB sizes arrays by upper bound, so c holds 257 chars while each Read fills at most
            ' 256. Read returns 0 at the end of the stream, which ends the loop.
            Dim c(256) As Char
            Dim nread As Integer = streamreader.Read(c, 0, 256)
            Do While nread > 0
                mystringbuilder2.Append(New String(c, 0, nread))
                nread = streamreader.Read(c, 0, 256)
            Loop
            ' Element 1 is assigned only here, so on any failure it stays Nothing.
            strIP(1) = mystringbuilder2.ToString()
        Else
            ' Description and numeric code are joined with no separator; for example, "Accepted"
            ' and 202 give "Accepted202".
            myStringBuilder.AppendLine(responseShowClientIP.StatusDescription & CType(responseShowClientIP.StatusCode, Integer))
        End If
        strIP(0) = myStringBuilder.ToString
        If Not responseShowClientIP Is Nothing Then
            responseShowClientIP.Close()
            responseShowClientIP = Nothing
        End If
        ' Abort is late-bound on the Object-typed request and runs even after the response has
        ' been closed.
        objShowClientIP.Abort()
        Return strIP
    End Function

    ''' <summary>
    ''' Follows the same flow as the overload above, but it leaves the default proxy as found, waits
    ''' 30 seconds and can retry once with NTLM proxy credentials.
    ''' </summary>
    Public Function GetIPFromShowClientIP() As String()
        Dim objShowClientIP As Object
        Dim responseShowClientIP As System.Net.HttpWebResponse
        Dim myStringBuilder As New Text.StringBuilder
        Dim strIP(1) As String
        Dim isneedntlmauth As Boolean = False
        If WebURL = "" Then '輸入IP
            strIP(0) = ""
            strIP(1) = "WebURL is Null"
            Return strIP
        End If
        objShowClientIP = System.Net.WebRequest.Create(WebURL)
        objShowClientIP.Timeout = 30000
        Try
            responseShowClientIP = objShowClientIP.GetResponse
        Catch ex As System.Exception
            ' Taken only when the message contains "407" past its first character and
            ' mIsNeedSetNTLM is set. Nothing is logged here, so the retry's outcome alone decides
            ' the result.
            If ex.Message.IndexOf("407") > 0 And mIsNeedSetNTLM = True Then '需輸入id,pwd(ntlm authentication)
                CType(System.Net.WebRequest.DefaultWebProxy, System.Net.WebProxy).Credentials = GetCredentials("Http://" & mProxyIP & ":" & mProxyPort, mProxyUserID, mProxyUserPWD, mProxyUserDomain)
                isneedntlmauth = True
                GoTo RetryWithNtlm
            End If
            myStringBuilder.AppendLine(ex.Message) '回傳連線有問題 (10060:WebSvr), 回傳(0:Proxy) 
            myStringBuilder.AppendLine(objShowClientIP.RequestUri.AbsoluteUri)
            If ex.InnerException IsNot Nothing Then '確認10060 timeout是Proxy還是web svr
                Dim nSocksErr As Integer = 0
                Try
                    nSocksErr = CType(ex.InnerException, System.Net.Sockets.SocketException).ErrorCode
                Catch ex3 As System.Exception

                End Try

                If nSocksErr = 10060 Then
                    If objShowClientIP.Proxy Is Nothing Then
                        myStringBuilder.AppendLine("JALVITRO Web Server Timeout")
                    Else
                        Dim testproxy As System.Net.WebRequest = System.Net.WebRequest.Create(WebURL)
                        testproxy.Timeout = 5000
                        testproxy.Proxy = Nothing
                        Dim testproxyresponse As System.Net.HttpWebResponse
                        Try
                            testproxyresponse = testproxy.GetResponse
                            If testproxyresponse.StatusCode = System.Net.HttpStatusCode.OK Then
                                myStringBuilder.AppendLine("Proxy Server Timeout")
                            End If
                            testproxyresponse.Close()
                        Catch ex2 As System.Exception '如果proxyer掛掉
                            myStringBuilder.AppendLine("JALVITRO Web Server Timeout")
                            'Proxy有問題
                        End Try
                    End If
                End If
            End If
        End Try
' Reached either by falling out of the Try or by the jump from the 407 branch; isneedntlmauth is
' True only in the latter case.
RetryWithNtlm:
        If isneedntlmauth Then '需輸入id,pwd(ntlm authentication)
            Try
                ' The retry request gets no explicit Timeout, so it uses the WebRequest default
                ' rather than 30 seconds. A second failure is reported with the same timeout
                ' diagnosis as above.
                objShowClientIP = System.Net.WebRequest.Create(WebURL)
                responseShowClientIP = objShowClientIP.GetResponse

            Catch ex As System.Exception
                myStringBuilder.AppendLine(ex.Message) '回傳連線有問題 (10060:WebSvr), 回傳(0:Proxy) 
                myStringBuilder.AppendLine(objShowClientIP.RequestUri.AbsoluteUri)
                If ex.InnerException IsNot Nothing Then '確認10060 timeout是Proxy還是web svr
                    Dim nSocksErr As Integer = 0
                    Try
                        nSocksErr = CType(ex.InnerException, System.Net.Sockets.SocketException).ErrorCode
                    Catch ex1 As System.Exception

                    End Try

                    If nSocksErr = 10060 Then
                        If objShowClientIP.Proxy Is Nothing Then
                            myStringBuilder.AppendLine("JALVITRO Web Server Timeout")
                        Else
                            Dim testproxy As System.Net.WebRequest = System.Net.WebRequest.Create(WebURL)
                            testproxy.Timeout = 5000
                            testproxy.Proxy = Nothing
                            Dim testproxyresponse As System.Net.HttpWebResponse
                            Try
                                testproxyresponse = testproxy.GetResponse
                                If testproxyresponse.StatusCode = System.Net.HttpStatusCode.OK Then
                                    myStringBuilder.AppendLine("Proxy Server Timeout")
                                End If
                                testproxyresponse.Close()
                            Catch ex2 As System.Exception '如果proxyer掛掉
                                myStringBuilder.AppendLine("JALVITRO Web Server Timeout")
                                'Proxy有問題
                            End Try
                        End If
                    End If
                End If
            End Try
        End If

        If myStringBuilder.ToString <> "" Then
            '連線若有問題直接跳出
        ElseIf responseShowClientIP.StatusCode = Net.HttpStatusCode.OK Then
            Dim mystream As System.IO.Stream = responseShowClientIP.GetResponseStream
            Dim mystringbuilder2 As New System.Text.StringBuilder
            Dim myencoding As System.Text.Encoding = System.Text.Encoding.GetEncoding("utf-8")
            Dim streamreader As New System.IO.StreamReader(mystream, myencoding)
            Dim c(256) As Char
            Dim nread As Integer = streamreader.Read(c, 0, 256)
            Do While nread > 0
                mystringbuilder2.Append(New String(c, 0, nread))
                nread = streamreader.Read(c, 0, 256)
            Loop
            strIP(1) = mystringbuilder2.ToString()
        Else
            myStringBuilder.AppendLine(responseShowClientIP.StatusDescription & CType(responseShowClientIP.StatusCode, Integer))
        End If
        strIP(0) = myStringBuilder.ToString
        If Not responseShowClientIP Is Nothing Then
            responseShowClientIP.Close()
            responseShowClientIP = Nothing
        End If
        objShowClientIP.Abort()
        objShowClientIP = Nothing

        Return strIP
    End Function

End Class
