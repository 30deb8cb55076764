' Handles form cleanup, tree checkbox behaviour, launching a companion tools program, and
' detection of system bitness and Windows version. getversion reads the version string through
' ReadReg and falls back to Environment.OSVersion when the value is empty or cannot be parsed.
' ReadReg turns a full registry path into a hive plus subkey and returns the caller's default when
' the hive is unknown, no subkey is given or a read fails.
Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Being in Finally, the base disposal runs even if disposing the components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.

    Private Sub trvProgramsToInstall_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles trvProgramsToInstall.MouseUp

        ' Only unchecking cascades: when the clicked node is unchecked, each direct child is
        ' unchecked, while checking a node leaves its children unchanged. Grandchildren are not
        ' visited.
        If Not IsNothing(trvProgramsToInstall.HitTest(e.X, e.Y)) AndAlso Not IsNothing(trvProgramsToInstall.HitTest(e.X, e.Y).Node) Then
            For Each item As TreeNode In trvProgramsToInstall.HitTest(e.X, e.Y).Node.Nodes
                If Not trvProgramsToInstall.HitTest(e.X, e.Y).Node.Checked Then
                    item.Checked = trvProgramsToInstall.HitTest(e.X, e.Y).Node.Checked
                End If
            Next
        End If

    End Sub

    Private Sub cmdToolsandBooks_Click(sender As Object, e As System.EventArgs) Handles cmdTools2.Click
        Try
            ' The startup path is joined directly to the file name, so it must end with a
            ' separator. A missing file or failed launch stays silent.
            If File.Exists(Main.StartupPath() & "CDTools.exe") Then
                System.Diagnostics.Process.Start(Main.StartupPath() & "CDTools.exe")
            End If
        Catch ex As Exception
            'Probleme treten bei Benutzerdefinierter Installation auf
        End Try
    End Sub

    Private Function Is64BitSystem() As Boolean
        Dim Is64Bit As Boolean = False

        ' A pointer size of 8 means the process is 64-bit, so the OS is too; a 32-bit process asks
        ' Environment about the OS instead.
        Is64Bit = (IntPtr.Size = 8)
        If Not Is64Bit Then
            Is64Bit = Environment.Is64BitOperatingSystem
        End If
        Return Is64Bit

    End Function
    Private Function getversion() As Version
        Dim myVersion As Version = Environment.OSVersion.Version
        Dim myversionstring As String = ""
        Try
            myversionstring = ReadReg("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion", "CurrentVersion", "")
            ' For example, "6.3" becomes Version 6.3. An empty value keeps OSVersion, and a string
            ' Version cannot parse throws so the catch restores OSVersion.
            If myversionstring.Length <> 0 Then myVersion = New Version(myversionstring)
        Catch ex As Exception
            myVersion = Environment.OSVersion.Version
        End Try

        Return myVersion
    End Function
    Private Function ReadReg(ByVal Path As String, ByVal feld As String, ByVal defaultValue As String) As String
        Dim regdir As String = defaultValue
        Dim myreg As Microsoft.Win32.RegistryKey = Nothing
        ' For "HKEY_LOCAL_MACHINE\SOFTWARE\X", the first part picks the hive case-insensitively.
        ' The rest is rebuilt as "\SOFTWARE\X" and trimmed to "SOFTWARE\X".
        Dim Parts() As String = Split(Path, "\")
        Dim subkey As String = ""

        Try
            Select Case Parts(0).ToLower
                Case "hkey_classes_root"
                    myreg = Microsoft.Win32.Registry.ClassesRoot
                Case "hkey_current_user"
                    myreg = Microsoft.Win32.Registry.CurrentUser
                Case "hkey_local_machine"
                    myreg = Microsoft.Win32.Registry.LocalMachine
                Case "hkey_users"
                    myreg = Microsoft.Win32.Registry.Users
                Case "hkey_current_config"
                    myreg = Microsoft.Win32.Registry.CurrentConfig
            End Select

            ' An unrecognised hive leaves myreg Nothing, so the default is returned.
            If Not myreg Is Nothing Then
                For i As Integer = 1 To Parts.Length - 1
                    subkey = subkey & "\" & Parts(i)
                Next

                If subkey.Length <> 0 Then
                    If subkey.StartsWith("\") Then subkey = subkey.Substring(1, subkey.Length - 1)
                    ' If the subkey does not exist, OpenSubKey returns Nothing and GetValue then
                    ' throws. The catch logs this and the default is returned.
                    myreg = myreg.OpenSubKey(subkey)
                    regdir = CStr(myreg.GetValue(feld, defaultValue))
                    myreg.Close()
                End If
            End If
        Catch ex As Exception
            AddLog("Fehler beim ermitteln der Windowsversion")
        End Try

        Return regdir

    End Function

    Private Sub TabPage9_Click(sender As Object, e As System.EventArgs) Handles TabPage9.Click

    End Sub
End Class
