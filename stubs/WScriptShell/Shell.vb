' Stand-in for the Windows Script Host's WScript.Shell object, which has no COM server here:
' CreateObject("WScript.Shell") finds this class by its ProgId in the program's folder.
' It holds the one member DTULogin calls, RegRead, reading Mono's own registry.
<ProgId("WScript.Shell")>
Public Class Shell
    ' name is "HIVE\key\path\value"; HKLM or HKEY_LOCAL_MACHINE is the machine's hive, anything else the user's
    Public Function RegRead(ByVal name As String) As Object
        Dim hive As String = name.Substring(0, name.IndexOf("\"c))
        Dim root As RegistryKey = If(hive = "HKLM" OrElse hive = "HKEY_LOCAL_MACHINE", Registry.LocalMachine, Registry.CurrentUser)
        Dim value As Object = Nothing
        Using key As RegistryKey = root.OpenSubKey(name.Substring(hive.Length + 1, name.LastIndexOf("\"c) - hive.Length - 1))
            If key IsNot Nothing Then value = key.GetValue(name.Substring(name.LastIndexOf("\"c) + 1))
        End Using
        If value Is Nothing Then Throw New ArgumentException("Unable to open registry key """ & name & """ for reading.")
        Return value
    End Function
End Class
