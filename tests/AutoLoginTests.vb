' Runs the tray's loop against the stand-in network; App.config points the two outside addresses at it.
Public Class AutoLoginTests
    Inherits ConfigFolderTest
    ''' <summary>
    ''' The tooltip the tray shows once it has logged in; the tests wait for it and compare against
    ''' it.
    ''' </summary>
    Private Const Connected As String = "Connected to DTU Wireless network"
    ''' <summary>
    ''' One account, s123456 with password secret; tests save either these credentials or a wrong
    ''' password.
    ''' </summary>
    Private ReadOnly network As New WirelessNetwork("s123456", "secret")

    Public Sub New()
        ' xUnit makes a new instance per test, so each test starts with DhcpDomain set to
        ' wireless.dtu.dk, a live login page and an empty Attempts list.
        network.Start()
    End Sub

    Public Overrides Sub Dispose()
        ' Stop writes the DhcpDomain saved by Start back, which also undoes the example.org
        ' written by the off-network test.
        network.Stop()
        MyBase.Dispose()
    End Sub

    ' Runs the tray as Main does and returns its last tooltip. A timer ticking in Run's DoEvents hands an open
    ' settings dialog to onDialog, and clicks the menu's Exit once done holds or 20 seconds have passed.
    Private Function RunTray(ByVal done As Func(Of AnimateTrayIcon, Boolean), Optional ByVal onDialog As Action(Of Form1) = Nothing) As String
        ' Once exited is set, Exit is not clicked again, and any dialog still open is closed
        ' instead of being handed to onDialog.
        Dim exited As Boolean = False
        Dim deadline As Date = Now.AddSeconds(20)
        Using tray As New AnimateTrayIcon, timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       Dim dialog As Form1 = Application.OpenForms.OfType(Of Form1).FirstOrDefault()
                                       ' The timer ticks every 100 ms, so onDialog runs again on
                                       ' each tick for as long as the dialog stays open.
                                       If dialog IsNot Nothing Then If exited OrElse onDialog Is Nothing Then dialog.Close() Else onDialog(dialog)
                                       If Not exited AndAlso (done(tray) OrElse Now > deadline) Then
                                           exited = True
                                           tray.mnuOptions.MenuItems(0).PerformClick()
                                       End If
                                   End Sub
            timer.Start()
            tray.Run()
            tray.tryIcon.Dispose()
            Return tray.tryIcon.Text
        End Using
    End Function

    <Fact>
    Public Sub SavedCredentialsLogInAndConnect()
        SaveCredentials("s123456", "secret")
        Assert.Equal(Connected, RunTray(Function(tray) tray.tryIcon.Text = Connected))
        Assert.Equal({"s123456 accepted"}, network.Attempts)
    End Sub

    <Fact>
    Public Sub WrongPasswordOpensSettingsWhoseNewCredentialsConnect()
        ' With the wrong saved password, the first post is refused and the tray opens the settings
        ' dialog, where the right password is typed in and saved.
        SaveCredentials("s123456", "wrong")
        Assert.Equal(Connected, RunTray(Function(tray) tray.tryIcon.Text = Connected,
                                        Sub(dialog)
                                            dialog.pwd.Text = "secret"
                                            dialog.Button1.PerformClick()
                                        End Sub))
        ' The order shows that the refused login came first and the retry used the dialog's
        ' credentials.
        Assert.Equal({"s123456 refused", "s123456 accepted"}, network.Attempts)
    End Sub

    <Fact>
    Public Sub NoSavedUsernameOpensSettingsBeforePosting()
        ' -1 means no dialog yet; if none opens within 20 seconds it stays -1 and the assert
        ' fails.
        Dim postedBeforeDialog As Integer = -1
        RunTray(Function(tray) postedBeforeDialog >= 0, Sub(dialog) postedBeforeDialog = network.Attempts.Count)
        Assert.Equal(0, postedBeforeDialog)
    End Sub

    <Fact>
    Public Sub OffTheNetworkSaysNotConnectedAndPostsNothing()
        SaveCredentials("s123456", "secret")
        ' Overrides the domain set by network.Start, so the tray finds itself off the network.
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(WirelessNetwork.ParametersKey)
            key.SetValue("DhcpDomain", "example.org")
        End Using
        ' Waits until the tooltip no longer starts with "DTU Autologin".
        Assert.Equal("Not connected to the DTU Wireless net", RunTray(Function(tray) Not tray.tryIcon.Text.StartsWith("DTU Autologin")))
        Assert.Empty(network.Attempts)
    End Sub

    <Fact>
    Public Sub ExitFromTheMenuEndsRun()
        Dim clock As Stopwatch = Stopwatch.StartNew()
        ' Exit is clicked on the first tick, so a run near the 20-second deadline would mean Exit
        ' did not end Run.
        RunTray(Function(tray) True)
        Assert.InRange(clock.Elapsed.TotalSeconds, 0, 5)
    End Sub
End Class
