Imports WELROLOR.Tools

Public Class ToolsTests

    <Fact>
    Public Sub IsNumericNimmtNurZiffernKommaUndMinus()
        ' Only digits, a comma as decimal separator and a leading minus count. A trailing minus, a
        ' dot, a bare comma and the empty string are all rejected.
        Assert.True(clsVB6.IsNumeric("-1,5"))
        Assert.False(clsVB6.IsNumeric("5-"))
        Assert.False(clsVB6.IsNumeric("1.5"))
        Assert.False(clsVB6.IsNumeric(","))
        Assert.False(clsVB6.IsNumeric(""))
    End Sub

    <Fact>
    Public Sub EnumtoolsFindetWertUndNamen()
        ' The first argument only supplies the enum type. The name lookup is case-sensitive, so
        ' "friday" throws ArgumentException below.
        Assert.Equal(DayOfWeek.Friday, Enumtools.GetEnumValue(DayOfWeek.Monday, "Friday"))
        ' The names must come back in the same order as Enum.GetNames gives them.
        Assert.Equal([Enum].GetNames(GetType(DayOfWeek)), Enumtools.GetEnumnames(DayOfWeek.Monday))
        Assert.Throws(Of ArgumentException)(Function() Enumtools.GetEnumValue(DayOfWeek.Monday, "friday"))
    End Sub

    <Fact>
    Public Sub ShowInputGibtDieEingabeZurueckOKErstMitEingabe()
        Dim dlg As New dlgInput(False)
        ' Find also searches nested controls. Indexing (0) throws if the control is missing, so a
        ' renamed control fails the test here.
        Dim txt = CType(dlg.Controls.Find("txtEingabe", True)(0), TextBox)
        Dim ok = CType(dlg.Controls.Find("cmdOK", True)(0), Button)
        Dim bedienbar, okLeer, okGefuellt As Boolean
        ' läuft in der Nachrichtenschleife von ShowDialog, sobald der Dialog modal offen ist
        Dim Bediene As EventHandler = Sub()
                                          ' Idle can fire before the dialog is shown modally, and
                                          ' such calls are ignored.
                                          If Not dlg.Modal Then Return
                                          ' Removing the handler first makes it run once, so later
                                          ' idle events neither click again nor keep this closure
                                          ' on the shared static event.
                                          RemoveHandler Application.Idle, Bediene
                                          bedienbar = dlg.Enabled
                                          dlg.Enabled = True ' ein gesperrter Dialog hielte den Test sonst auf
                                          ' With an empty default text OK must still be disabled,
                                          ' and after the text is set it must be enabled, so the
                                          ' dialog has to react to text changes.
                                          okLeer = ok.Enabled
                                          txt.Text = "Sicherung Montag"
                                          okGefuellt = ok.Enabled
                                          ' If OK stays disabled, closing the dialog ends
                                          ' ShowInput, so the assertions below fail instead of the
                                          ' test waiting forever.
                                          If ok.Enabled Then ok.PerformClick() Else dlg.Close()
                                      End Sub
        ' Registered before ShowInput because that call returns only after the dialog closes.
        AddHandler Application.Idle, Bediene
        ' The second argument becomes the window title, as checked below.
        Dim strEingabe = dlg.ShowInput("Name der Sicherung", "Titel", "", Nothing, True)
        Assert.True(bedienbar)
        Assert.False(okLeer)
        Assert.True(okGefuellt)
        Assert.Equal(DialogResult.OK, dlg.DialogResult)
        Assert.Equal("Titel", dlg.Text)
        Assert.Equal("Sicherung Montag", strEingabe)
    End Sub

    <Fact>
    Public Sub ShowInputNimmtDenVorgabetextMitOK()
        Dim dlg As New dlgInput(False)
        Dim ok = CType(dlg.Controls.Find("cmdOK", True)(0), Button)
        Dim okVorgabe As Boolean
        Dim Bediene As EventHandler = Sub()
                                          If Not dlg.Modal Then Return
                                          RemoveHandler Application.Idle, Bediene
                                          dlg.Enabled = True
                                          okVorgabe = ok.Enabled
                                          If ok.Enabled Then ok.PerformClick() Else dlg.Close()
                                      End Sub
        AddHandler Application.Idle, Bediene
        ' A non-empty default text enables OK without any typing, and OK returns that text
        ' unchanged.
        Dim strEingabe = dlg.ShowInput("Name der Sicherung", "Titel", "Sicherung Montag", Nothing, True)
        Assert.True(okVorgabe)
        Assert.Equal(DialogResult.OK, dlg.DialogResult)
        Assert.Equal("Sicherung Montag", strEingabe)
    End Sub

    <Fact>
    Public Sub GetReadableSizeWaehltDasPraefix()
        ' German culture makes the decimal separator a comma, so 1536 / 1024 = 1.5 is shown as
        ' "1,5 KB".
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Assert.Equal("1,5 KB", clsMath.GetReadableSize(1536, 1024, clsMath.eUmwandlungspraefix.Automatisch))
        ' With divisor 1000, 999 stays below one unit and is shown in bytes.
        Assert.Equal("999 Byte", clsMath.GetReadableSize(999, 1000, clsMath.eUmwandlungspraefix.Automatisch))
    End Sub

    <Fact>
    Public Sub CheckFileVersionVergleichtMitDerDateiversion()
        Dim strDatei = GetType(clsPath).Assembly.Location
        Dim v = FileVersionInfo.GetVersionInfo(strDatei)
        ' Pruefe compares the assembly's own file version with one that differs only in the
        ' revision passed in.
        Dim Pruefe = Function(rev As Integer) clsPath.CheckFileVersion(strDatei, v.FileMajorPart, v.FileMinorPart, v.FileBuildPart, rev)
        Assert.Equal(clsPath.eFileState.Equal, Pruefe(v.FilePrivatePart))
        Assert.Equal(clsPath.eFileState.Aelter, Pruefe(v.FilePrivatePart + 1))
        Assert.Equal(clsPath.eFileState.Neuer, clsPath.CheckFileVersion(strDatei, v.FileMajorPart - 1, 99, 0, 0))
        ' A path that does not exist yields NichtVorhanden rather than an exception.
        Assert.Equal(clsPath.eFileState.NichtVorhanden, clsPath.CheckFileVersion(strDatei & ".fehlt", 1, 0, 0, 0))
    End Sub

    <Fact>
    Public Sub DateiendungBujWirdMitDemProgrammVerknuepft()
        Dim oWin As New clsWindows()
        ' The arguments are the program id, a description, the executable and the extension to
        ' register.
        oWin.AssoziateFileTypeWithProgramm("tdDatensicherungsassistent", "WELROLOR Data Datensicherungsassistent", "/opt/WELROLOR/Datensicherungsassistent.exe", ".buj")
        Dim oReg As New WELROLOR.Registry.clsRegistry
        ' The test reads the keys back: the extension's default value ("") must name the program
        ' id, and the open command must quote both the executable and %1.
        Assert.True(oReg.LoadKey("HKEY_CLASSES_ROOT\.buj"))
        Assert.Equal("tdDatensicherungsassistent", oReg.Value(""))
        Assert.True(oReg.LoadKey("HKEY_CLASSES_ROOT\tdDatensicherungsassistent\shell\open\command"))
        Assert.Equal("""/opt/WELROLOR/Datensicherungsassistent.exe"" ""%1""", oReg.Value(""))
    End Sub
End Class

''' <summary>
''' Tests, die den Stammordner (WELROLOR_WINDOWS) und den PATH des Prozesses setzen.
''' </summary>
Public Class StammordnerTests
    Implements IDisposable

    ''' <summary>
    ''' Only a path is built here. The folder appears once code under test creates it.
    ''' </summary>
    Private ReadOnly mstrStamm As String = IO.Path.Combine(IO.Path.GetTempPath, "WELROLORTools.Tests." & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' The previous value is kept so that Dispose can restore it.
    ''' </summary>
    Private ReadOnly mstrAlt As String = Environment.GetEnvironmentVariable("WELROLOR_WINDOWS")

    Public Sub New()
        Environment.SetEnvironmentVariable("WELROLOR_WINDOWS", mstrStamm)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("WELROLOR_WINDOWS", mstrAlt)
        ' Deleted only if it exists, because a test may never have created the root.
        If IO.Directory.Exists(mstrStamm) Then IO.Directory.Delete(mstrStamm, True)
    End Sub

    <Fact>
    Public Sub CheckWELROLORPathLegtDieOrdnerAn()
        ' CheckWELROLORPath creates the folders below the root named by WELROLOR_WINDOWS. Each of
        ' the three folders must lie under mstrStamm and exist.
        Assert.True(clsPath.CheckWELROLORPath())
        For Each strOrdner In {clsPath.WELROLORLog, clsPath.WELROLORLicensePath, clsPath.WELROLORGemeinsamConfigFolder}
            Assert.StartsWith(mstrStamm, strOrdner)
            Assert.True(IO.Directory.Exists(strOrdner), strOrdner)
        Next
    End Sub

    <Fact>
    Public Sub ShutdownGehtAnDenStellvertreter()
        ' stubs/bin mit dem Stellvertreter für shutdown.exe vor den PATH
        Dim di As New IO.DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        ' Walks up from the test output folder until an ancestor contains stubs/bin/shutdown.exe.
        ' If none does, di becomes Nothing and the loop throws.
        While Not IO.File.Exists(IO.Path.Combine(di.FullName, "stubs", "bin", "shutdown.exe"))
            di = di.Parent
        End While
        ' Prepending makes this executable the first one found on PATH.
        Environment.SetEnvironmentVariable("PATH", IO.Path.Combine(di.FullName, "stubs", "bin") & IO.Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))

        ' Call New … invokes the method on a fresh instance without needing a variable.
        Call New clsWindows().Shutdown(clsWindows.ExitWindows.Reboot, clsWindows.ShutdownReason.SoftwareInstallation)

        ' The test expects the command line at the end of shutdown.log in the root folder. Trim
        ' drops the trailing line break, and EndsWith ignores anything written before the command.
        Assert.EndsWith("shutdown.exe /r /t 0 /d p:4:2", IO.File.ReadAllText(IO.Path.Combine(mstrStamm, "shutdown.log")).Trim)
    End Sub
End Class
