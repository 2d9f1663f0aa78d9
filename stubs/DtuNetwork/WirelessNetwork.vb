' Stand-in for the DTU wireless network, so that DTULogin can be run on a machine that is not on it.
' While it runs: the registry holds the DHCP domain wireless.dtu.dk (as Windows' DHCP client would write it),
' a login page on http://127.0.0.1:8478/index.cgi checks posted credentials against the one account given,
' and after an accepted login "the internet" answers on 127.0.0.1 port 80.
' Usage: mono DtuNetwork.exe username password   (Enter stops it and puts the DHCP domain back)
Public Class WirelessNetwork
    Public Const LoginPrefix As String = "http://127.0.0.1:8478/"
    Public Const ParametersKey As String = "SYSTEM\CurrentControlSet\Services\Tcpip\Parameters"

    Public ReadOnly Attempts As New List(Of String)
    Private ReadOnly username, password As String
    Private ReadOnly login As New HttpListener
    Private internet As TcpListener
    Private previousDomain As String

    Public Sub New(ByVal username As String, ByVal password As String)
        Me.username = username
        Me.password = password
    End Sub

    Public Shared Sub Main(ByVal args() As String)
        Dim network As New WirelessNetwork(args(0), args(1))
        network.Start()
        Console.WriteLine("On the DTU wireless network; login page at " & LoginPrefix & "index.cgi. Enter stops.")
        Console.ReadLine()
        network.Stop()
    End Sub

    Public Sub Start()
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(ParametersKey)
            previousDomain = CStr(key.GetValue("DhcpDomain", ""))
            key.SetValue("DhcpDomain", "wireless.dtu.dk")
            key.Flush()
        End Using
        login.Prefixes.Add(LoginPrefix)
        login.Start()
        login.BeginGetContext(AddressOf Answer, Nothing)
    End Sub

    Public Sub [Stop]()
        login.Close()
        If internet IsNot Nothing Then internet.Stop()
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(ParametersKey)
            key.SetValue("DhcpDomain", previousDomain)
            key.Flush()
        End Using
    End Sub

    Private Sub Answer(ByVal ar As IAsyncResult)
        Dim context As HttpListenerContext
        Try
            context = login.EndGetContext(ar)
        Catch ex As Exception
            Return ' stopped
        End Try
        Dim fields As New Specialized.NameValueCollection
        For Each pair As String In New StreamReader(context.Request.InputStream).ReadToEnd().Split("&"c)
            Dim nameValue() As String = (pair & "=").Split("="c)
            fields(WebUtility.UrlDecode(nameValue(0))) = WebUtility.UrlDecode(nameValue(1))
        Next
        Dim ok As Boolean = context.Request.HttpMethod = "POST" AndAlso fields("user") = username AndAlso fields("passwd") = password
        Dim page() As Byte = Text.Encoding.ASCII.GetBytes(If(ok, "<html>Login accepted</html>", "<html>Wrong username or password</html>"))
        context.Response.OutputStream.Write(page, 0, page.Length)
        context.Response.Close()
        If ok AndAlso internet Is Nothing Then
            internet = New TcpListener(IPAddress.Loopback, 80)
            internet.Start()
            internet.BeginAcceptTcpClient(AddressOf Connected, Nothing)
        End If
        Dim attempt As String = fields("user") & If(ok, " accepted", " refused")
        SyncLock Attempts
            Attempts.Add(attempt)
        End SyncLock
        Console.WriteLine("Login of " & attempt)
        login.BeginGetContext(AddressOf Answer, Nothing)
    End Sub

    Private Sub Connected(ByVal ar As IAsyncResult)
        Try
            internet.EndAcceptTcpClient(ar).Close()
            internet.BeginAcceptTcpClient(AddressOf Connected, Nothing)
        Catch ex As Exception
            ' stopped
        End Try
    End Sub
End Class
