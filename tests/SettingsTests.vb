<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Each test gets its own application-data folder (Mono takes it from XDG_CONFIG_HOME), away from the user's dtulogin.dat.
Public MustInherit Class ConfigFolderTest
    Implements IDisposable
    ''' <summary>
    ''' A random name under the temp folder keeps each test's files apart.
    ''' </summary>
    Protected ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Protected ReadOnly datFile As String = Path.Combine(folder, "dtulogin.dat")

    Protected Sub New()
        Directory.CreateDirectory(folder)
        ' The variable is process-wide, and the network writes the shared registry, so parallel
        ' tests are turned off for the assembly.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", folder)
    End Sub

    Protected Sub SaveCredentials(ByVal username As String, ByVal password As String)
        ' Only the password is protected, with DPAPI for the current user and no extra entropy,
        ' then Base64-encoded inside the Csettings XML; the username stays plain text.
        File.WriteAllText(datFile, "<Csettings><username>" & username & "</username><password>" &
                          Convert.ToBase64String(ProtectedData.Protect(Text.Encoding.UTF8.GetBytes(password), Nothing, DataProtectionScope.CurrentUser)) & "</password></Csettings>")
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        ' Recursive, so dtulogin.dat and anything else written there go too.
        Directory.Delete(folder, True)
    End Sub
End Class

Public Class SettingsTests
    Inherits ConfigFolderTest

    <Fact>
    Public Sub TrayLoadsSavedCredentialsAtStart()
        SaveCredentials("s123456", "secret")
        Using tray As New AnimateTrayIcon
            Assert.Equal("s123456", tray.username)
            Assert.Equal("secret", tray.password)
        End Using
    End Sub

    <Fact>
    Public Sub SettingsDialogShowsSavedCredentials()
        SaveCredentials("s123456", "secret")
        ' The dialog is given the tray; the fields are checked after Show.
        Using tray As New AnimateTrayIcon, dialog As New Form1(tray)
            dialog.Show()
            Assert.Equal("s123456", dialog.Uname.Text)
            Assert.Equal("secret", dialog.pwd.Text)
        End Using
    End Sub

    <Theory, InlineData(True), InlineData(False)>
    Public Sub SaveHandsCredentialsToTrayAndWritesFileOnlyWhenTicked(ByVal saveTicked As Boolean)
        Using tray As New AnimateTrayIcon, dialog As New Form1(tray)
            dialog.Show()
            dialog.Uname.Text = "s123456"
            dialog.pwd.Text = "secret"
            dialog.CheckBox1.Checked = saveTicked
            dialog.Button1.PerformClick()
            Assert.Equal("s123456", tray.username)
            Assert.Equal("secret", tray.password)
            ' A saved file must hold the password only in protected form.
            If saveTicked Then Assert.DoesNotContain("secret", File.ReadAllText(datFile))
        End Using
        ' A fresh tray reads the file again; when the box was unticked no file exists, so its
        ' password is Nothing.
        Using restarted As New AnimateTrayIcon
            Assert.Equal(If(saveTicked, "secret", Nothing), restarted.password)
        End Using
    End Sub

    <Theory, InlineData(Nothing), InlineData("not settings")>
    Public Sub MissingOrUnreadableFileLeavesFieldsEmpty(ByVal content As String)
        ' Nothing leaves no file at all, and the other case is text that is not XML; neither may
        ' throw.
        If content IsNot Nothing Then File.WriteAllText(datFile, content)
        Using tray As New AnimateTrayIcon, dialog As New Form1(tray)
            dialog.Show()
            ' The tray's username stays Nothing while the dialog's boxes show empty text.
            Assert.Null(tray.username)
            Assert.Equal("", dialog.Uname.Text)
            Assert.Equal("", dialog.pwd.Text)
        End Using
    End Sub
End Class
