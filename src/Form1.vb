Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Keeps the owner so credentials can be handed back to it, and reuses its settings folder.
    ''' </summary>
    Public Sub New(ByVal owner As AnimateTrayIcon)
        MyBase.New()
        InitializeComponent()
        trayicon = owner
        path = owner.path
    End Sub

    Dim password As String
    Dim username As String
    Dim path As String

    Dim trayicon As AnimateTrayIcon
    Public Sub run()

    End Sub
    ''' <summary>
    ''' Prefills the boxes from the same file format the tray constructor reads; any failure is only
    ''' logged, and the boxes stay empty.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim filestream As FileStream = Nothing
        Try

            ''''''''LOAD SETTINGS''''''''
            filestream = New FileStream(path + "dtulogin.dat", FileMode.Open)
            Dim formatter As New XmlSerializer(GetType(Csettings))
            Dim readerSettings As New XmlReaderSettings
            readerSettings.DtdProcessing = DtdProcessing.Prohibit
            readerSettings.XmlResolver = Nothing
            Dim settings As Csettings = CType(formatter.Deserialize(XmlReader.Create(filestream, readerSettings)), Csettings)
            Me.username = settings.username
            Me.password = System.Text.Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(settings.password), Nothing, DataProtectionScope.CurrentUser))
            Me.Uname.Text = Me.username
            Me.pwd.Text = Me.password
            filestream.close()
            Debug.WriteLine(Me.username)
        Catch ex As Exception
            Debug.WriteLine(ex.Message)
            If filestream IsNot Nothing Then filestream.close()
        End Try
    End Sub
    ''' <summary>
    ''' The file is written only when CheckBox1 is ticked, and FileMode.Create replaces an old file.
    ''' The owner always gets the entered values, and closing the form returns control from
    ''' ShowDialog in the tray.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If Me.CheckBox1.Checked Then
            Dim filestream As FileStream
            filestream = New FileStream(path + "dtulogin.dat", FileMode.Create)
            Dim formatter As New XmlSerializer(GetType(Csettings))
            Dim settings As New Csettings

            ' UTF-8 bytes are protected for the current user and Base64-encoded, which mirrors the
            ' reader in the tray constructor and in Form1_Load.
            settings.password = Convert.ToBase64String(ProtectedData.Protect(System.Text.Encoding.UTF8.GetBytes(Me.pwd.Text), Nothing, DataProtectionScope.CurrentUser))
            settings.username = Me.Uname.Text

            formatter.Serialize(filestream, settings)
            filestream.Close()
        End If
        Me.trayicon.username = Me.Uname.Text
        Me.trayicon.password = Me.pwd.Text
        Me.Close()


    End Sub


    ''' <summary>
    ''' Opens the default mail client through a mailto URI.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Process.Start("mailto:feedback@mail.example?subject=DTU Wireless login")
    End Sub
End Class
