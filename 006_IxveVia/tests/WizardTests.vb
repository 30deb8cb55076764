''' <summary>
''' Each test runs one Szenario in a child process of this assembly, started from the test output folder, which holds
''' the sample install medium (stubs/InstallMedium): the wizard then sees the medium as its start folder, as on the DVD.
''' The child gets its own Windows folders (WELROLOR_WINDOWS), home, temp and stand-in state.
''' </summary>
Public Class WizardTests

    Private Shared Sub Lauf(ByVal strSzenario As String, Optional ByVal strSchalter As String = "")
        Dim strTemp As String = Path.Combine(Path.GetTempPath, "ixvevia-" & Guid.NewGuid.ToString("N"))
        For Each strOrdner As String In {"win/Windows/System32", "win/Windows/SysWOW64", "win/Users/Public/Documents", "home/Desktop", "tmp"}
            Directory.CreateDirectory(Path.Combine(strTemp, strOrdner))
        Next
        Dim strExe As String = New Uri(GetType(WizardTests).Assembly.CodeBase).LocalPath
        Dim psi As New ProcessStartInfo("mono", """" & strExe & """ " & strSzenario & " " & strSchalter)
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        psi.EnvironmentVariables("WELROLOR_WINDOWS") = Path.Combine(strTemp, "win")
        psi.EnvironmentVariables("WELROLOR_STUBS_STATE") = Path.Combine(strTemp, "state")
        psi.EnvironmentVariables("HOME") = Path.Combine(strTemp, "home")
        psi.EnvironmentVariables("TMPDIR") = Path.Combine(strTemp, "tmp")
        psi.EnvironmentVariables("X5_MANDANTEN_DATEI") = Path.Combine(strTemp, "X5Mandanten.xml")
        Try
            ' Mono's child sometimes fails to open the X display before any code of the wizard runs (seen about once
            ' in fifty starts under dotnet test); such a start is made once more.
            For iVersuch As Integer = 1 To 2
                Using p As Process = Process.Start(psi)
                    Dim tAusgabe = p.StandardOutput.ReadToEndAsync
                    Dim tFehler = p.StandardError.ReadToEndAsync
                    If Not p.WaitForExit(240000) Then p.Kill()
                    p.WaitForExit()
                    If p.ExitCode <> 0 AndAlso iVersuch = 1 AndAlso tFehler.Result.Contains("Could not open display") Then Continue For
                    Assert.True(p.ExitCode = 0, strSzenario & ":" & Environment.NewLine & tFehler.Result & tAusgabe.Result)
                    Exit For
                End Using
            Next
        Finally
            Directory.Delete(strTemp, True)
        End Try
    End Sub

    <Fact>
    Sub Start_InstallExeOderAssistent()
        Lauf(NameOf(Szenario.Starter))
    End Sub

    <Fact>
    Sub Start_OhneLesbareCDInfo()
        Lauf(NameOf(Szenario.OhneCDInfo))
    End Sub

    <Fact>
    Sub Debug_LogFensterUndSpeichern()
        Lauf(NameOf(Szenario.DebugLog), "/debug")
    End Sub

    <Fact>
    Sub Schritt0_WeiterNurMitDenDreiHaken()
        Lauf(NameOf(Szenario.Schritt0))
    End Sub

    <Fact>
    Sub Schritt0_UpdatePruefungEndetImFormularThread()
        Lauf(NameOf(Szenario.Schritt0UpdatePruefung))
    End Sub

    <Fact>
    Sub Schritt1_LizenzQuellen()
        Lauf(NameOf(Szenario.Schritt1))
    End Sub

    <Fact>
    Sub Schritt2_OhneLizenzBleibtDerAssistentStehen()
        Lauf(NameOf(Szenario.Schritt2))
    End Sub

    <Fact>
    Sub Sprache_UndEnde()
        Lauf(NameOf(Szenario.SpracheUndEnde))
    End Sub

    <Fact>
    Sub Schritt3_ProgrammeUndInternetVersion()
        Lauf(NameOf(Szenario.Schritt3))
    End Sub

    <Fact>
    Sub Schritt3_InstallierteProgrammeGefunden()
        Lauf(NameOf(Szenario.InstallierteProgramme))
    End Sub

    <Fact>
    Sub Schritt4_KinderFolgenDemHaken()
        Lauf(NameOf(Szenario.Schritt4))
    End Sub

    <Fact>
    Sub Schritt5und6_MandantenUndInstallationsliste()
        Lauf(NameOf(Szenario.Schritt5und6))
    End Sub

    <Fact>
    Sub Schritt5und6_ZusatzJeMandantEinmal()
        Lauf(NameOf(Szenario.ZusatzJeMandant))
    End Sub

    <Fact>
    Sub Schritt5_VerbindungstextMitWindowsAnmeldung()
        Lauf(NameOf(Szenario.Verbindungstext))
    End Sub

    <Fact>
    Sub Schritt7_Installation()
        Lauf(NameOf(Szenario.Schritt7))
    End Sub

    <Fact>
    Sub Schritt7_NeuereInstallerHerunterladen()
        Lauf(NameOf(Szenario.Schritt7Download))
    End Sub

    <Fact>
    Sub Schritt7_FirewallMitSQLServerNurUnterX86()
        Lauf(NameOf(Szenario.FirewallSQLNurX86))
    End Sub

    <Fact>
    Sub Schritt8_NeustartUndCDTools()
        Lauf(NameOf(Szenario.Schritt8))
    End Sub

End Class
