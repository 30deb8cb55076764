Imports WELROLOR.Registry
Imports Microsoft.Win32

Public Class RegistryTests
    ''' <summary>
    ''' Every test works below this key under HKEY_CURRENT_USER and deletes the whole tree in
    ''' Finally, so a failed assertion leaves no keys behind.
    ''' </summary>
    Private Const Pfad As String = "software\WELROLOR Registry Tests"

    <Fact>
    Public Sub LoadKeyByPathReadsSubkeysAndValues()
        ' CreateSubKey also creates the intermediate key Mandanten, which gives LoadKey exactly
        ' one subkey to list.
        Dim k = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Pfad & "\Mandanten\PP32")
        k.SetValue("BackupPath", "/tmp/dasi")
        Try
            Dim oReg As New clsRegistry
            Assert.True(oReg.LoadKey("HKEY_CURRENT_USER\" & Pfad & "\Mandanten"))
            ' The names are compared in lower case, so the assertion does not depend on the case
            ' in which Subkeys returns them.
            Assert.Equal({"pp32"}, oReg.Subkeys.Select(Function(s) s.ToLower).ToArray)
            ' Indexing with a subkey name returns an object for that subkey, and the test checks
            ' its value names and its value.
            Dim oSub = oReg("PP32")
            Assert.Contains("BackupPath", oSub.Values)
            Assert.Equal("/tmp/dasi", oSub.Value("BackupPath"))
            ' ein fehlender Schlüssel gibt False und lässt keinen Schlüssel stehen
            Assert.False(oReg.LoadKey("HKEY_CURRENT_USER\" & Pfad & "\gibtsnicht"))
            Assert.Empty(oReg.Subkeys)
        Finally
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(Pfad)
        End Try
    End Sub

    <Fact>
    Public Sub ValueSetsAValueOfTheLoadedKey()
        ' Close releases the handle from CreateSubKey, because the test only needs the key to
        ' exist.
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Pfad).Close()
        Try
            Dim oReg As New clsRegistry
            Assert.True(oReg.LoadKey("HKEY_CURRENT_USER\" & Pfad))
            oReg.Value("BackupPath") = "/tmp/dasi"
            Assert.Equal("/tmp/dasi", oReg.Value("BackupPath"))
            ' The value is read back through Microsoft.Win32 directly, which shows that setting
            ' Value writes to the registry and not only to the object.
            Assert.Equal("/tmp/dasi", Microsoft.Win32.Registry.CurrentUser.OpenSubKey(Pfad).GetValue("BackupPath"))
        Finally
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(Pfad)
        End Try
    End Sub

    <Fact>
    Public Sub LoadKeyByHiveOpensTheRoot()
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Pfad).Close()
        Try
            Dim oReg As New clsRegistry
            ' Given only a hive, LoadKey opens its root, so Name starts with the hive name and the
            ' subkeys include software, which the test's own key makes sure exists.
            Assert.True(oReg.LoadKey(clsRegistry.Registry.HKey_Current_User))
            Assert.StartsWith("HKEY_CURRENT_USER", oReg.Name)
            Assert.Contains("software", oReg.Subkeys.Select(Function(s) s.ToLower))
        Finally
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(Pfad)
        End Try
    End Sub
End Class
