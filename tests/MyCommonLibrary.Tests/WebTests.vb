Imports System.Net
Imports Xunit
Imports MyCommonLibrary

''' <summary>
''' Fetches from the ShowClientIP stand-in, started per test as the page alone and as the page
''' behind a proxy that wants user "u" with password "p".
''' </summary>
Public Class WebTests
    Implements IDisposable

    ''' <summary>
    ''' StartShowClientIP fills these ports by reference as the field initializers below run.
    ''' </summary>
    Private mPort, mProxyPort As Integer
    Private ReadOnly mPage As Process = StartShowClientIP(mPort)
    Private ReadOnly mProxy As Process = StartShowClientIP(mProxyPort, "u p")
    ''' <summary>
    ''' A .test name never resolves in public DNS, so this page is reached only through the proxy.
    ''' </summary>
    Private Const cBehindProxy As String = "http://showclientip.test/"

    Public Sub Dispose() Implements IDisposable.Dispose
        mPage.Kill()
        mProxy.Kill()
        ' Tests change the process-wide default proxy, so it is reset after each one.
        WebRequest.DefaultWebProxy = New WebProxy()
    End Sub

    <Fact>
    Public Sub PageBodyIsTheClientIP()
        Dim mUrl As String = "http://127.0.0.1:" & mPort & "/"
        ' Element 0 holds the error text and element 1 the IP. Empty credentials act like none.
        Assert.Equal({"", "127.0.0.1"}, New ClassGetIPFromShowClientIP(mUrl).GetIPFromShowClientIP("", ""))
        Assert.Equal({"", "127.0.0.1"}, New ClassGetIPFromShowClientIP(mUrl).GetIPFromShowClientIP())
        Assert.Equal({"", "127.0.0.1"}, New ClassGetIPFromShowClientIP(WebRequest.Create(mUrl)).GetIPFromShowClientIP())
    End Sub

    <Fact>
    Public Sub MissingUrlAndClosedPortAreReported()
        ' Without a URL the message comes in element 1, not element 0.
        Assert.Equal({"", "WebURL is Null"}, New ClassGetIPFromShowClientIP().GetIPFromShowClientIP("", ""))
        Assert.Equal({"", "WebURL is Null"}, New ClassGetIPFromShowClientIP().GetIPFromShowClientIP())
        ' The port was freed again, so nothing listens there and the connection fails.
        Dim mUrl As String = "http://127.0.0.1:" & FreePort() & "/"
        Dim mResult As String() = New ClassGetIPFromShowClientIP(mUrl).GetIPFromShowClientIP("", "")
        ' The error text is a message line followed by the URL line, and element 1 stays Nothing.
        Assert.Matches(".+\r?\n" & mUrl.Replace(".", "\.") & "\r?\n$", mResult(0))
        Assert.Null(mResult(1))
    End Sub

    <Fact>
    Public Sub ProxyWithCredentialsPassesOrNames407()
        Dim mFetch As New ClassGetIPFromShowClientIP(cBehindProxy)
        ' The proxy's host and port are passed explicitly. A wrong password comes back as a 407
        ' error.
        Assert.Equal({"", "127.0.0.1"}, mFetch.GetIPFromShowClientIP("u", "p", "127.0.0.1", mProxyPort))
        Dim mResult As String() = mFetch.GetIPFromShowClientIP("u", "wrong", "127.0.0.1", mProxyPort)
        Assert.Contains("407", mResult(0))
        Assert.Null(mResult(1))
    End Sub

    <Fact>
    Public Sub DefaultProxyAsking407RetriesWithNtlmCredentials()
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", mProxyPort)
        ' The request goes through the default proxy, which answers 407. The NTLM settings then
        ' drive a retry with these credentials.
        Dim mFetch As New ClassGetIPFromShowClientIP(cBehindProxy) With {.mIsNeedSetNTLM = True, .mProxyIP = "127.0.0.1", .mProxyPort = mProxyPort, .mProxyUserID = "u", .mProxyUserPWD = "p"}
        Dim mResult As String() = mFetch.GetIPFromShowClientIP()
        ' The retry stores the user under NTLM for the proxy's address in the default proxy's
        ' credential cache.
        Dim mCredentials As CredentialCache = WebRequest.DefaultWebProxy.Credentials
        Assert.Equal("u", mCredentials.GetCredential(New Uri("http://127.0.0.1:" & mProxyPort), "NTLM").UserName)
        ' Mono looks the NTLM credential up by the page's address, not the proxy's, so the retry is
        ' refused too; only the retry's failure is reported.
        Assert.Matches("^[^\n]*407[^\n]*\r?\n" & cBehindProxy.Replace(".", "\.") & "\r?\n$", mResult(0))
    End Sub
End Class
