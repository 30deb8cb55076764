''' <summary>
''' Funktionen des Betriebssystems
''' </summary>
<System.ComponentModel.Description("Funktionen des Betriebssystems")> _
Public Class clsWindows

    ''' <summary>
    ''' Art des Beendens (Werte wie ExitWindowsEx)
    ''' </summary>
    Public Enum ExitWindows
        LogOff = 0
        ShutDown = 1
        Reboot = 2
    End Enum

    ''' <summary>
    ''' Grund des Beendens (Werte wie SHTDN_REASON: Hauptgrund * &amp;H10000 + Nebengrund)
    ''' </summary>
    Public Enum ShutdownReason
        SoftwareInstallation = &H40002
    End Enum

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Verknüpft eine Dateiendung mit einem Programm (HKEY_CLASSES_ROOT).
    ''' </summary>
    ''' <param name="ProgID">Programm-ID, z.B. tdDatensicherungsassistent</param>
    ''' <param name="Description">Beschreibung des Dateityps</param>
    ''' <param name="ExePath">Pfad des Programms</param>
    ''' <param name="Extension">Dateiendung mit Punkt, z.B. .buj</param>
    Public Sub AssoziateFileTypeWithProgramm(ByVal ProgID As String, ByVal Description As String, _
                                             ByVal ExePath As String, ByVal Extension As String)
        Using oKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(Extension)
            oKey.SetValue("", ProgID)
        End Using
        Using oKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(ProgID)
            oKey.SetValue("", Description)
        End Using
        Using oKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(ProgID & "\shell\open\command")
            oKey.SetValue("", """" & ExePath & """ ""%1""")
        End Using
    End Sub

    ''' <summary>
    ''' True auf einem 64-Bit Betriebssystem
    ''' </summary>
    Public Shared Function Is64BitSystem() As Boolean
        Return Environment.Is64BitOperatingSystem
    End Function

    ''' <summary>
    ''' Beendet Windows über shutdown.exe.
    ''' </summary>
    Public Sub Shutdown(ByVal Art As ExitWindows, ByVal Grund As ShutdownReason)
        Dim strArt As String = "/l"
        Select Case Art
            Case ExitWindows.ShutDown
                strArt = "/s /t 0"
            Case ExitWindows.Reboot
                strArt = "/r /t 0"
        End Select
        Dim psi As New ProcessStartInfo("shutdown.exe", strArt & " /d p:" & (Grund \ &H10000) & ":" & (Grund And &HFFFF))
        psi.UseShellExecute = False
        Process.Start(psi).WaitForExit()
    End Sub
End Class
