Imports System.IO
Imports WELROLOR.Datensicherungsassistent.X5ClientRestore

''' <summary>
''' Form1 prüft den Client (X5 Programm, td_mandant.dll, welrolorX5Config.xml) und legt mit "Starten"
''' die Mandanten der Datei im X5 Stand-in an und verbindet ihre Netzlaufwerke (Stand-in net).
''' </summary>
Public Class ClientkonfigurationTests
    Implements IDisposable

    ''' <summary>
    ''' Each test object gets its own folder under the temp path, and the N format makes the name a
    ''' GUID without hyphens. Dispose deletes this whole tree.
    ''' </summary>
    Private ReadOnly msStamm As String = Path.Combine(Path.GetTempPath, "x5client-" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' The configuration file lies in the startup folder, not under msStamm, so Dispose has to
    ''' delete it separately.
    ''' </summary>
    Private ReadOnly msKonfig As String = Path.Combine(Application.StartupPath, "welrolorX5Config.xml")

    Public Sub New()
        ' These variables are process-wide and point all paths read during the test at msStamm. A
        ' later constructor, or a test body such as the one for a missing Mandant, overwrites
        ' them.
        Environment.SetEnvironmentVariable("WELROLOR_WINDOWS", msStamm)
        Environment.SetEnvironmentVariable("X5_MANDANTEN_DATEI", Path.Combine(msStamm, "X5Mandanten.xml"))
        Environment.SetEnvironmentVariable("WELROLOR_STUBS_STATE", Path.Combine(msStamm, "stubs"))
        ' das installierte X5 Programm: die Stand-ins an den Orten, die clsPath nennt
        Dim sX5 As String = Path.Combine(msStamm, "Program Files", "WELROLOR", "X5ProPlus")
        Dim sSystem As String = Path.Combine(msStamm, "Windows", "System32")
        Directory.CreateDirectory(sX5)
        Directory.CreateDirectory(sSystem)
        ' File.Copy without overwrite would throw if the target existed, which the fresh msStamm
        ' folder rules out.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WELROLORProPlusX5.exe"), Path.Combine(sX5, "WELROLORProPlusX5.exe"))
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "td_mandant.dll"), Path.Combine(sSystem, "td_mandant.dll"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' File.Delete does not throw for a missing file, so tests that never call SchreibeKonfig
        ' still dispose without error.
        File.Delete(msKonfig)
        Directory.Delete(msStamm, True)
    End Sub

    ''' <summary>
    ''' Die Datei, wie die Rücksicherung sie schreibt (Tabelle ClientConfig), mit zwei Mandanten auf demselben Laufwerk.
    ''' </summary>
    Private Sub SchreibeKonfig()
        Dim dt As New DataTable("ClientConfig")
        ' Rows.Add below fills the columns by position, so the two rows depend on this column
        ' order.
        For Each s As String In {"Mandantname", "SQLServer", "SQLUser", "SQLPW", "DBName", "Laufwerk", "UNCPath"}
            dt.Columns.Add(s, GetType(String))
        Next
        ' Both Mandanten name drive T with the same UNC path. The start test expects only one line
        ' for it in drives.txt.
        dt.Rows.Add("Muster", "server1\terrax5", "sa", "geheim", "X5_Muster", "T", "\\server1\X5Database")
        dt.Rows.Add("Filiale", "server1\terrax5", "sa", "geheim", "X5_Filiale", "T", "\\server1\X5Database")
        Dim ds As New DataSet
        ds.Tables.Add(dt)
        ds.WriteXml(msKonfig)
    End Sub

    Private Shared Function Gruen(ByVal r As DataRow) As Boolean
        ' The check image is in column 0, and a row counts as passed only when pixel (8, 8) has a
        ' green value of exactly 192.
        Return CType(r(0), Bitmap).GetPixel(8, 8).G = 192
    End Function

    <Fact>
    Public Sub StartenLegtDieMandantenAnUndVerbindetDieLaufwerke()
        SchreibeKonfig()
        ImThread(Sub()
                     Dim ofrm As New Form1
                     ofrm.Show()
                     ' The disabled Timer1 marks the end of the checks. Warte stops after 20 s
                     ' without failing, so a slow check shows up as a failed assertion below.
                     Warte(Function() Not CType(Feld(ofrm, "Timer1"), Timer).Enabled)
                     Dim dt As DataTable = Feld(ofrm, "mdt")
                     ' There is one row per check, and row 2 is the configuration file check, as
                     ' the test without a configuration file shows.
                     Assert.Equal(3, dt.Rows.Count)
                     Assert.All(dt.Rows.Cast(Of DataRow), Sub(r) Assert.True(Gruen(r)))
                     Dim cmd As Button = Feld(ofrm, "cmdConfigure")
                     Assert.True(cmd.Enabled)
                     ' Clicking must open exactly one modal dialog. It is answered with OK, and
                     ' the form must then be hidden.
                     Assert.Single(Beantworte(DialogResult.OK, Sub() cmd.PerformClick()))
                     Assert.False(ofrm.Visible)
                 End Sub)
        Dim ds As New DataSet
        ds.ReadXml(Path.Combine(msStamm, "X5Mandanten.xml"))
        ' The first six values of each Mandant row are joined with |, in the order of the rows
        ' written by SchreibeKonfig.
        Assert.Equal({"PP32|Muster|X5_Muster|server1\terrax5|sa|geheim", "PP32|Filiale|X5_Filiale|server1\terrax5|sa|geheim"},
                     ds.Tables("Mandant").Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Take(6))).ToArray)
        ' There is exactly one line: drive letter and colon, a tab, then the UNC path.
        Assert.Equal({"T:" & vbTab & "\\server1\X5Database"}, File.ReadAllLines(Path.Combine(msStamm, "stubs", "drives.txt")))
    End Sub

    <Fact>
    Public Sub OhneKonfigurationsdateiBleibtStartenGesperrt()
        ImThread(Sub()
                     Dim ofrm As New Form1
                     ofrm.Show()
                     Warte(Function() Not CType(Feld(ofrm, "Timer1"), Timer).Enabled)
                     Dim dt As DataTable = Feld(ofrm, "mdt")
                     ' Without the file, only the third check fails, and its message is in column
                     ' 2.
                     Assert.Equal({True, True, False}, dt.Rows.Cast(Of DataRow).Select(AddressOf Gruen).ToArray)
                     Assert.Equal("Konfigurationsdaten konnte nicht gefunden werden", dt.Rows(2)(2))
                     Assert.StartsWith("Ihr System erfüllt nicht", CType(Feld(ofrm, "lblinfo"), Label).Text)
                     Assert.False(CType(Feld(ofrm, "cmdConfigure"), Button).Enabled)
                     ofrm.Close()
                 End Sub)
    End Sub

    <Fact>
    Public Sub MandantNichtAngelegtVerbindetKeinLaufwerkUndMeldetKeinEnde()
        SchreibeKonfig()
        ' die Mandantenliste des X5 Stand-ins liegt in einem fehlenden Ordner: CreateMandant gibt False
        Environment.SetEnvironmentVariable("X5_MANDANTEN_DATEI", Path.Combine(msStamm, "fehlt", "X5Mandanten.xml"))
        ImThread(Sub()
                     Dim ofrm As New Form1
                     ofrm.Show()
                     Warte(Function() Not CType(Feld(ofrm, "Timer1"), Timer).Enabled)
                     Dim cmd As Button = Feld(ofrm, "cmdConfigure")
                     Assert.Single(Beantworte(DialogResult.OK, Sub() cmd.PerformClick()))
                     ' The form stays visible, unlike a successful start.
                     Assert.True(ofrm.Visible)
                     ofrm.Close()
                 End Sub)
        ' No drive list is written when a Mandant could not be created.
        Assert.False(File.Exists(Path.Combine(msStamm, "stubs", "drives.txt")))
    End Sub

    ''' <summary>
    ''' Eine leere Assembly mit der Dateiversion sVersion als Datei sDatei.
    ''' </summary>
    Private Shared Sub SchreibeVersion(ByVal sDatei As String, ByVal sVersion As String)
        ' The assembly takes its name from the file name without extension and is saved into the
        ' file's folder.
        Dim ab = AppDomain.CurrentDomain.DefineDynamicAssembly(New Reflection.AssemblyName(Path.GetFileNameWithoutExtension(sDatei)),
                                                               Reflection.Emit.AssemblyBuilderAccess.Save, Path.GetDirectoryName(sDatei))
        ab.SetCustomAttribute(New Reflection.Emit.CustomAttributeBuilder(GetType(Reflection.AssemblyFileVersionAttribute).GetConstructor({GetType(String)}), {sVersion}))
        ab.DefineDynamicModule(Path.GetFileName(sDatei), Path.GetFileName(sDatei))
        ' This builds the Win32 version resource from the assembly attributes, so the file version
        ' can be read from the saved file.
        ab.DefineVersionInfoResource()
        ' This removes the copy made in New before Save writes the new file under the same name.
        File.Delete(sDatei)
        ab.Save(Path.GetFileName(sDatei))
    End Sub

    <Fact>
    Public Sub NeuereVersionGiltUndAeltereNicht()
        ' X5 4.0.100 gegen mindestens 3.0.510, td_mandant.dll 1.5 gegen mindestens 1.7
        SchreibeVersion(Path.Combine(msStamm, "Program Files", "WELROLOR", "X5ProPlus", "WELROLORProPlusX5.exe"), "4.0.0.100")
        SchreibeVersion(Path.Combine(msStamm, "Windows", "System32", "td_mandant.dll"), "1.5.0.0")
        ImThread(Sub()
                     Dim ofrm As New Form1
                     ofrm.Show()
                     Warte(Function() Not CType(Feld(ofrm, "Timer1"), Timer).Enabled)
                     Dim dt As DataTable = Feld(ofrm, "mdt")
                     ' Only the first two rows are compared, because no configuration file is
                     ' written here.
                     Assert.Equal({True, False}, dt.Rows.Cast(Of DataRow).Take(2).Select(AddressOf Gruen).ToArray)
                     Assert.Equal("WELROLOR X5 ProPlus benötigt ein Update für eine automatisierte Clientkonfiguration", dt.Rows(1)(2))
                     ofrm.Close()
                 End Sub)
    End Sub

    <Fact>
    Public Sub AbbruchFragtUndBeendet()
        ImThread(Sub()
                     Dim ofrm As New Form1
                     ofrm.Show()
                     Dim cmd As Button = Feld(ofrm, "cmdAbort")
                     ' Each click opens exactly one dialog. No keeps the form open, and the Yes
                     ' below closes it.
                     Assert.Single(Beantworte(DialogResult.No, Sub() cmd.PerformClick()))
                     Assert.True(ofrm.Visible)
                     Assert.Single(Beantworte(DialogResult.Yes, Sub() cmd.PerformClick()))
                     Assert.False(ofrm.Visible)
                 End Sub)
    End Sub
End Class
