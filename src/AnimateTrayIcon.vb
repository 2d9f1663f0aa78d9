Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' Tray component that runs its own loop from Main. Each second it checks the machine's DHCP domain
''' and probes a TCP port. When the probe fails, it posts the stored credentials to a configured
''' login URL and shows the outcome through one of three tray icons.
''' </summary>
Public Class AnimateTrayIcon
    Inherits System.ComponentModel.Component

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Chains to the parameterless constructor, then registers with the container so that disposing
    ''' the container also disposes this component.
    ''' </summary>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()
        ' The ImageList order sets the meaning: image 1 is the connected icon, 0 the error icon
        ' and 2 the in-between icon, so reordering the images changes which state each icon shows.
        iiconok = Icon.FromHandle(CType(Me.imlIcons.Images(1), Bitmap).GetHicon)
        iiconerr = Icon.FromHandle(CType(Me.imlIcons.Images(0), Bitmap).GetHicon)
        iiconsoso = Icon.FromHandle(CType(Me.imlIcons.Images(2), Bitmap).GetHicon)
        ' The path ends with a backslash because the file name is appended directly here and in
        ' Form1, which copies this value.
        path = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\"
        Dim filestream As FileStream = Nothing
        ' Any failure here, such as a missing file, bad XML or a blob that will not unprotect for
        ' this Windows account, leaves username and password Nothing; doConnect then treats
        ' Nothing as equal to "" and opens the settings form.
        Try
            ''''''''LOAD SETTINGS''''''''
            filestream = New FileStream(path + "dtulogin.dat", FileMode.Open)
            Dim formatter As New XmlSerializer(GetType(Csettings))
            Dim readerSettings As New XmlReaderSettings
            ' With DTDs prohibited and no resolver, reading the file cannot pull in external
            ' entities.
            readerSettings.DtdProcessing = DtdProcessing.Prohibit
            readerSettings.XmlResolver = Nothing
            Dim settings As Csettings = CType(formatter.Deserialize(XmlReader.Create(filestream, readerSettings)), Csettings)
            Me.username = settings.username
            ' The file holds the password as Base64 of a DPAPI blob in CurrentUser scope, the same
            ' format Form1.Button1_Click writes, so only the same Windows account can decrypt it.
            Me.password = System.Text.Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(settings.password), Nothing, DataProtectionScope.CurrentUser))
            filestream.Close()
            filestream.dispose()
            formatter = Nothing
        Catch ex As Exception
            If filestream IsNot Nothing Then filestream.Close()

        End Try


    End Sub

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    Friend WithEvents mnuOptions As System.Windows.Forms.ContextMenu
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(AnimateTrayIcon))
        Me.tryIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.mnuOptions = New System.Windows.Forms.ContextMenu
        Me.imlIcons = New System.Windows.Forms.ImageList(Me.components)
        '
        'tryIcon
        '
        Me.tryIcon.Text = "NotifyIcon1"
        Me.tryIcon.Visible = True
        '
        'imlIcons
        '
        Me.imlIcons.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imlIcons.ImageSize = New System.Drawing.Size(16, 16)
        Me.imlIcons.ImageStream = CType(resources.GetObject("imlIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlIcons.TransparentColor = System.Drawing.Color.Transparent

    End Sub

#End Region

#Region " Methods and Events "
    Friend WithEvents imlIcons As System.Windows.Forms.ImageList
    Friend WithEvents tryIcon As System.Windows.Forms.NotifyIcon

    Public password As String
    Public username As String
    ''' <summary>
    ''' Blocks inside Run until mnuExit clears mbRunning, then disposes the NotifyIcon so the icon
    ''' leaves the tray.
    ''' </summary>
    <STAThread()> Public Shared Sub Main()
        Dim trayApp As New AnimateTrayIcon
        trayApp.Run()
        trayApp.tryIcon.Dispose()
    End Sub
    Public iiconok As System.Drawing.Icon
    Dim iiconerr As System.Drawing.Icon
    Public iiconsoso As System.Drawing.Icon
    Public web As New System.Net.WebClient
    ''''''''''''
    Public postData() As Byte
    Public response() As Byte
    Public result As String
    Public path As String

    Public Sub Run()
        MyClass.mnuOptions.MenuItems.Add("Exit", New EventHandler(AddressOf mnuExit))
        MyClass.mnuOptions.MenuItems.Add("Settings", New EventHandler(AddressOf Me.mnusettings))

        With MyClass.tryIcon
            .Text = "DTU Autologin (right-click for menu)"
            .ContextMenu = MyClass.mnuOptions
        End With

        ''''''''''
        Dim wshshell As Object
        Dim dhcpDomain As String
        Dim interval As Integer
        Dim visible As Boolean

        wshshell = CreateObject("WScript.Shell")

        interval = 1000

        ' Application.DoEvents between sleeps pumps messages on this thread, so menu clicks and
        ' double-clicks run here, and mbRunning cleared by Exit ends the loop on the next check.
        While (MyClass.mbRunning)
            'Program runs here
            System.Threading.Thread.Sleep(interval)
            Application.DoEvents()
            Try
                ' settingsform stays Nothing until a form is first opened; reading Visible then
                ' throws, and the catch treats that as not visible.
                Try
                    visible = settingsform.Visible
                Catch
                    visible = False
                End Try
                ' RegRead throws when the value does not exist, and the outer catch shows the
                ' in-between icon.
                dhcpDomain = wshshell.RegRead("HKLM\SYSTEM\CurrentControlSet\Services\Tcpip\Parameters\DhcpDomain") 'dhcp check
                ' LCase makes the domain match case-insensitive; a probe and login happen only
                ' when it matches and no settings form is visible.
                If visible = False And LCase(dhcpDomain) = "wireless.dtu.dk" Then
                    Debug.WriteLine("alive...")
                    ' doConnect's result is ignored; the icon turns to connected only on a later
                    ' tick whose probe succeeds.
                    If Not checkConnect() Then
                        doConnect()
                    Else
                        IconOK()
                    End If
                Else
                    IconSoso()
                    tryIcon.Text = "Not connected to the DTU Wireless net"

                End If
            Catch ex As Exception

                IconSoso()
            End Try



        End While
    End Sub

    Private Sub IconOK()
        tryIcon.Icon = iiconok
        tryIcon.Text = "Connected to DTU Wireless network"

    End Sub
    Private Sub IconErr()
        tryIcon.Icon = iiconerr
        tryIcon.Text = "Problems connecting to the DTU Wireless network"
    End Sub
    Private Sub IconSoso()
        tryIcon.Icon = iiconsoso
        tryIcon.Text = "Trying to re-connect to the DTU Wireless network"
    End Sub

    Private Sub mnuExit(ByVal sender As Object, ByVal e As EventArgs)
        Me.mbRunning = False
    End Sub

    Private Sub mnusettings(ByVal sender As Object, ByVal e As EventArgs)
        settingsform = New Form1(Me)
        settingsform.ShowDialog()
    End Sub
#End Region

#Region " Private Methods and Events "

    Private mbRunning As Boolean = True
    Private settingsform As Form1
    ''' <summary>
    ''' Returns True only if a TCP connection to the configured address on port 80 succeeds. The
    ''' setting must be an IP literal, because IPAddress.Parse throws on a host name and that counts
    ''' as not connected. The timeouts apply to send and receive, not to Connect.
    ''' </summary>
    Private Function checkConnect()
        Dim client As New System.Net.Sockets.TcpClient
        client.ReceiveTimeout = 500
        client.SendTimeout = 500
        Try
            client.Connect(System.Net.IPAddress.Parse(ConfigurationManager.AppSettings("checkConnectAddress")), 80) ' google, as shipped in App.config

        Catch e As Exception

            client.Close()
            Return False
        End Try
        client.Close()
        Return True

    End Function

    Private Function doConnect()
        ' With no username, the modal settings form runs first and fills username and password
        ' through Form1.Button1_Click.
        If username = "" Then
            settingsform = New Form1(Me)
            settingsform.ShowDialog()
        End If

        web.Headers.Add("Content-Type", "application/x-www-form-urlencoded")

        ' "" & turns Nothing into an empty string before escaping; for example, username "a b" is
        ' sent as "user=a%20b". The escaped output is plain ASCII, so ASCII encoding loses
        ' nothing.
        postData = System.Text.Encoding.ASCII.GetBytes("user=" & Uri.EscapeDataString("" & username) & "&passwd=" & Uri.EscapeDataString("" & password) & "&.submit=Validate")

        Try

            response = web.UploadData(ConfigurationManager.AppSettings("loginUrl"), "POST", postData)

            result = System.Text.Encoding.ASCII.GetString(response)

            ' Success is a substring test: InStr returns the 1-based position of "accepted", and
            ' any nonzero position converts to True. Any other reply reopens the settings form for
            ' new credentials.
            If InStr(result, "accepted") Then
                result = ""
                response = Nothing
                postData = Nothing
                Return True
            Else
                settingsform = New Form1(Me)
                settingsform.ShowDialog()
                IconSoso()
                Return False

            End If


        Catch ex As Exception
            ' Network or HTTP failures from UploadData end here: the error icon shows and the
            ' request and response buffers are cleared.
            IconErr()
            result = ""
            response = Nothing
            postData = Nothing

            Return False

        End Try


    End Function
    Private Sub tryIcon_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tryIcon.DoubleClick
        settingsform = New Form1(Me)
        settingsform.ShowDialog()
    End Sub
#End Region

End Class
''' <summary>
''' Shape of the settings file; password holds the Base64 DPAPI blob, not plain text.
''' </summary>
<Serializable()> _
Public Class Csettings
    Public username As String
    Public password As String
End Class
