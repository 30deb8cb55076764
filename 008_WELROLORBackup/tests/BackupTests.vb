Imports System.IO
Imports WELROLOR.Backup
Imports Microsoft.Win32

''' <summary>
''' xUnit creates a new instance per test, so the counters and the last message start fresh for each
''' test.
''' </summary>
Public Class BackupTests
    Private mstrMeldung As String = ""
    ''' <summary>
    ''' Nullable so that "EndBackup not raised yet" (Nothing) differs from a failed backup (False).
    ''' Tests reset it before a further run on the same object.
    ''' </summary>
    Private mblnEnde As Boolean?
    Private mintStart As Integer
    Private mintProgress As Integer

    Public Sub New()
        ' Every test needs the environment variables and folders that Umgebung prepares.
        Umgebung()
    End Sub

    ''' <summary>
    ''' Records the last message and leaves Answer as the caller passed it, so no question is
    ''' answered with Retry.
    ''' </summary>
    Private Sub Meldung(ByVal txt As String, ByRef Answer As Object)
        mstrMeldung = txt
    End Sub

    ''' <summary>Ein Backup wie es der Datensicherungsassistent anlegt, mit einem weiteren Ordner.</summary>
    Private Function NeuesBackup() As clsBackup
        Dim b As New clsBackup("WELROLOR X5")
        Dim sQuelle As String = NeuerOrdner()
        File.WriteAllText(Path.Combine(sQuelle, "brief.txt"), "Hallo")
        ' The data to back up is one extra folder holding a single file.
        b.Config.OtherFolders.Add(sQuelle)
        AddHandler b.StartBackup, Sub() mintStart += 1
        AddHandler b.EndBackup, Sub(ok As Boolean) mblnEnde = ok
        AddHandler b.Progress, Sub(v As Integer, m As Integer, t As String) mintProgress += 1
        AddHandler b.Message, AddressOf Meldung
        Return b
    End Function

    <Fact>
    Public Sub SichertWeitereOrdnerNummeriertAufDisk()
        Dim sZiel As String = NeuerOrdner()
        ' An older sicherung.zip already sits in the target, so the backup must be written as
        ' sicherung_1.zip while BackupPath keeps its original value.
        File.WriteAllText(Path.Combine(sZiel, "sicherung.zip"), "alt")
        Dim b As clsBackup = NeuesBackup()
        b.Config.OnDisk = True
        b.Config.BackupPath = Path.Combine(sZiel, "sicherung.zip")

        b.BackItUp()

        Dim blnVerschluesselt As Boolean
        ' Sorted ordinally because archive order is not fixed. Uppercase O (0x4F) sorts before
        ' lowercase o (0x6F), so OF.zip comes first.
        Assert.Equal({"OF.zip", "of.conf"}, Eintraege(Path.Combine(sZiel, "sicherung_1.zip"), blnVerschluesselt).OrderBy(Function(s) s, StringComparer.Ordinal).ToArray)
        ' Eintraege reports encrypted only if every entry is encrypted.
        Assert.True(blnVerschluesselt)
        Assert.Equal(Path.Combine(sZiel, "sicherung.zip"), b.Config.BackupPath)
        Assert.Equal(1, mintStart)
        Assert.True(mintProgress > 0)
        Assert.True(mblnEnde)
        Assert.NotEmpty(b.Log)
    End Sub

    <Fact>
    Public Sub KopiertDieSicherungVollstaendigAufDiskWennDieBloeckeSchnellerWerden()
        Dim b As clsBackup = NeuesBackup()
        ' The 20000 random bytes come from seed 22, so the content is the same on every run, and
        ' random data hardly compresses, which keeps the archive large.
        Dim arZufall(19999) As Byte
        Call New Random(22).NextBytes(arZufall)
        File.WriteAllBytes(Path.Combine(CStr(b.Config.OtherFolders(0)), "zufall.bin"), arZufall)
        b.Config.BackupPath = Path.Combine(NeuerOrdner(), "sicherung.zip")
        ' jeder Kopierblock meldet Fortschritt ohne Text; jeder dauert hier kürzer als der vorige
        Dim intBlock As Integer = 0
        ' A Progress event with empty text counts as one copy block. Block n sleeps max(0, 600 -
        ' 100n) ms: 500, 400, 300, 200, 100 and then 0, so each block finishes faster than the one
        ' before.
        AddHandler b.Progress, Sub(v As Integer, m As Integer, t As String)
                                   If t = "" Then
                                       intBlock += 1
                                       Threading.Thread.Sleep(Math.Max(0, 600 - 100 * intBlock))
                                   End If
                               End Sub

        b.BackItUp()

        Assert.True(mblnEnde)
        ' The whole archive must still arrive at BackupPath with both entries.
        Assert.Equal({"OF.zip", "of.conf"}, Eintraege(b.Config.BackupPath).OrderBy(Function(s) s, StringComparer.Ordinal).ToArray)
    End Sub

    <Fact>
    Public Sub OhnePfadOderZielBrichtMitDemFehlercodeAb()
        Dim b As clsBackup = NeuesBackup()
        b.Config.BackupPath = ""
        ' BackItUp wraps the failure, and the code is in the inner exception's message.
        Assert.Equal("101610000001", Assert.Throws(Of Exception)(Sub() b.BackItUp()).InnerException.Message)
        b.Config.BackupPath = Path.Combine(NeuerOrdner(), "sicherung.zip")
        b.Config.OnDisk = False
        ' With a path set but OnDisk off and no other destination chosen, a second code follows.
        Assert.Equal("101610000002", Assert.Throws(Of Exception)(Sub() b.BackItUp()).InnerException.Message)
    End Sub

    <Fact>
    Public Sub SichertPerFTPUndVerwaltetDieDateienDort()
        Dim b As clsBackup = NeuesBackup()
        b.Config.OnDisk = False
        b.Config.FTP = True
        b.Config.FTPServer = "localhost"
        b.Config.FTPUser = "welrolor"
        b.Config.FTPPasswort = "welrolor"
        ' For FTP, BackupPath is the remote folder.
        b.Config.BackupPath = "/"
        ' The uploaded file is named from today's date as day_month_year, and the listing below
        ' must contain that name.
        Dim sName As String = "Datensicherung_von__" & Today.ToString("dd_MM_yyyy") & ".zip"

        b.BackItUp()

        Assert.True(mblnEnde)
        ' CheckFTP returns True here and, as the end of the test shows, False for a bad password
        ' rather than throwing.
        Assert.True(b.CheckFTP())
        Assert.Contains(sName, b.getFTPDirectorys("/").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("name"))))
        ' After FTPDeleteFile the listing no longer contains the file.
        Assert.True(b.FTPDeleteFile(sName))
        Assert.DoesNotContain(sName, b.getFTPDirectorys("/").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("name"))))
        b.Config.FTPPasswort = "falsch"
        Assert.False(b.CheckFTP())
    End Sub

    <Fact>
    Public Sub SichertInDenWELROLORTresor()
        Dim b As clsBackup = NeuesBackup()
        b.Config.FTPUser = "welrolor"
        b.Config.FTPPasswort = "falsch"
        ' Unlike CheckFTP, CheckWELROLORTresor throws on a bad password.
        Assert.Throws(Of Exception)(Function() b.CheckWELROLORTresor())
        b.Config.FTPPasswort = "welrolor"
        Assert.True(b.CheckWELROLORTresor())
        ' A successful check also sets FTPServer.
        Assert.Equal("ftp://backup3.datentresor.example", b.Config.FTPServer)
        b.Config.OnDisk = False
        b.Config.WELROLORTresor = True

        b.BackItUp()

        Assert.True(mblnEnde)
        Assert.Contains("Datensicherung_von__" & Today.ToString("dd_MM_yyyy") & ".zip",
                        b.getFTPDirectorys("/users/welrolor/").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("name"))))

        ' ein Fehler beim Hochladen (hier die Anmeldung) endet erfolglos
        b.Config.FTPPasswort = "falsch"
        mblnEnde = Nothing
        ' Here BackItUp does not throw. The failed upload ends the backup with EndBackup(False)
        ' and a log line.
        b.BackItUp()
        Assert.False(mblnEnde)
        Assert.Contains(b.Log, Function(s) s.EndsWith("Hochladen fehlgeschlagen"))
    End Sub

    <Fact>
    Public Sub BrenntAufCD()
        Dim sAbbild As String = Path.Combine(NeuerOrdner(), "brenner.iso")
        ' The image file is not created yet, so there is no medium.
        Environment.SetEnvironmentVariable("WELROLOR_BRENNER", sAbbild)
        Dim b As clsBackup = NeuesBackup()
        b.Config.OnDisk = False
        b.Config.CD = True

        ' ohne Medium wird gefragt; ohne "Wiederholen" endet die Sicherung erfolglos
        b.BackItUp()
        Assert.StartsWith("Bitte legen Sie ein beschreibbares Medium", mstrMeldung)
        Assert.False(mblnEnde)

        ' ein leeres Medium wird beschrieben
        File.WriteAllBytes(sAbbild, {})
        mblnEnde = Nothing
        ' Burning continues after BackItUp returns, so the test polls for up to 60 seconds until
        ' EndBackup sets mblnEnde.
        b.BackItUp()
        Dim dEnde As Date = Now.AddSeconds(60)
        While mblnEnde Is Nothing AndAlso Now < dEnde
            Threading.Thread.Sleep(100)
        End While
        Assert.True(mblnEnde)
        ' Writing the medium grows the image beyond the empty file created above.
        Assert.True(New FileInfo(sAbbild).Length > 0)

        ' nach dem Brennen meldet auch die nächste Sicherung desselben Objektes ihr Ende
        mblnEnde = Nothing
        ' mblnEnde was reset to Nothing, so the assertion only passes if this disk run raises
        ' EndBackup again.
        b.Config.CD = False
        b.Config.OnDisk = True
        b.Config.BackupPath = Path.Combine(NeuerOrdner(), "sicherung.zip")
        b.BackItUp()
        Assert.True(mblnEnde)
    End Sub

    ''' <summary>Legt das Medium ein, nimmt xorriso aus dem Suchpfad und wiederholt.</summary>
    Private Sub MediumOhneXorriso(ByVal txt As String, ByRef Answer As Object)
        ' Creates the empty medium, then breaks PATH so xorriso cannot start, and answers Retry so
        ' the backup tries again with a medium present.
        File.WriteAllBytes(Environment.GetEnvironmentVariable("WELROLOR_BRENNER"), {})
        Environment.SetEnvironmentVariable("PATH", "/nicht/vorhanden")
        Answer = MsgBoxResult.Retry
    End Sub

    <Fact>
    Public Sub BrennfehlerOhneCodeBrichtDieSicherungAb()
        Environment.SetEnvironmentVariable("WELROLOR_BRENNER", Path.Combine(NeuerOrdner(), "brenner.iso"))
        ' MediumOhneXorriso overwrites the process PATH, so the old value is restored in Finally
        ' even when the assertion fails.
        Dim sPfad As String = Environment.GetEnvironmentVariable("PATH")
        Dim b As clsBackup = NeuesBackup()
        b.Config.OnDisk = False
        b.Config.CD = True
        ' Added after Meldung. Handlers run in the order they were added, so this one's Retry is
        ' the answer the backup sees.
        AddHandler b.Message, AddressOf MediumOhneXorriso
        Try
            ' This error is thrown directly, so the text is in Message rather than in an inner
            ' exception.
            Assert.StartsWith("Unbekannter Fehler beim Starten des Brennvorganges", Assert.Throws(Of Exception)(Sub() b.BackItUp()).Message)
        Finally
            Environment.SetEnvironmentVariable("PATH", sPfad)
        End Try

        ' die nächste Sicherung desselben Objektes meldet ihr Ende
        b.Config.CD = False
        b.Config.OnDisk = True
        b.Config.BackupPath = Path.Combine(NeuerOrdner(), "sicherung.zip")
        b.BackItUp()
        Assert.True(mblnEnde)
    End Sub

    <Fact>
    Public Sub OhneLizenzWerdenKeineDatenbankenGesichert()
        Dim b As clsBackup = NeuesBackup()
        b.Config.BackupPath = Path.Combine(NeuerOrdner(), "sicherung.zip")
        ' Entries in both database lists need a licence that this environment lacks.
        b.Config.X5KasseDB.Add(1)
        b.Config.X5Catalogs.Add(1)

        Assert.Equal("Fehler bei der Sicherung der X5 Daten!", Assert.Throws(Of Exception)(Sub() b.BackItUp()).Message)

        Assert.Contains("nicht über die erforderliche Lizenz verfügen", mstrMeldung)
        Assert.False(mblnEnde)
        Assert.Contains(b.Log, Function(s) s.EndsWith("Lizenz nicht vorhanden."))
        ' Nothing is left behind: there is no archive at BackupPath and no .mdb in the temporary
        ' Dasi folder.
        Assert.False(File.Exists(b.Config.BackupPath))
        Assert.Empty(Directory.GetFiles(WELROLOR.Tools.clsPath.Temp & "\WELROLOR\Dasi", "*.mdb"))
        ' The licence check for the product reports Demo.
        Assert.Equal(eLizenzDemo, b.CheckBackupAssistLizenz("WELROLOR X5"))
    End Sub

    ''' <summary>
    ''' Declared after its use. Field initializers run before the constructor body regardless of
    ''' their position.
    ''' </summary>
    Private ReadOnly eLizenzDemo As clsBackup.eLizenz = clsBackup.eLizenz.Demo

    <Fact>
    Public Sub ListetDieKassenUndLaedtEine()
        Const Schluessel As String = "SOFTWARE\WELROLOR Data GmbH\Kasse\9"
        Dim sMdb As String = Path.Combine(NeuerOrdner(), "kasse9.mdb")
        ' Registers cash register 9 under HKLM with a name and a database path. Finally removes
        ' the whole key even if an assertion fails.
        Using k As RegistryKey = Registry.LocalMachine.CreateSubKey(Schluessel)
            k.SetValue("Name", "Laden")
            k.SetValue("DBPath", sMdb)
        End Using
        Try
            ' GetPosSystems returns a table with an ID column, where column 0 holds the name and
            ' column 2 the database path.
            Dim r As DataRow = NeuesBackup().GetPosSystems().Select("ID = 9").Single
            Assert.Equal("Laden", r(0))
            Assert.Equal(sMdb, r(2))
            Dim oPos As New WELROLOR.Backup.X5POSBackup.X5PosInfo
            Assert.Equal(sMdb, oPos.LoadPosMandant(9).DBPath)
            ' An ID without a registry key throws.
            Assert.Throws(Of Exception)(Function() oPos.LoadPosMandant(8))
        Finally
            Registry.LocalMachine.DeleteSubKeyTree(Schluessel)
        End Try
    End Sub
End Class
