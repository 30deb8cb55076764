Imports System.IO
Imports WELROLOR.Backup
Imports WELROLOR.Backup.X5Backup
Imports Microsoft.Win32

' Die Mandanten und Datenbanken des X5 liegen in der Datei des X5 Stand-ins (X5_MANDANTEN_DATEI).
' Einen SQL Server gibt es hier nicht: die Anmeldung von RestoreX5DB schlägt fehl.
Public Class RestoreTests
    Private ReadOnly msOrdner As String
    ''' <summary>
    ''' The answer given to every question raised through Message.
    ''' </summary>
    Private mAntwort As MsgBoxResult
    Private mintFragen As Integer
    Private mblnEnde As Boolean?

    Public Sub New()
        Umgebung()
        msOrdner = NeuerOrdner()
        ' Points the X5 environment at an XML file holding one client, Muster, with database
        ' X5_Muster and Objektpfad01 set to this test's folder.
        Environment.SetEnvironmentVariable("X5_MANDANTEN_DATEI", Path.Combine(msOrdner, "X5Mandanten.xml"))
        File.WriteAllText(Path.Combine(msOrdner, "X5Mandanten.xml"),
            "<X5><Mandant><Gruppe>PP32</Gruppe><MandantenName>Muster</MandantenName><DBName>X5_Muster</DBName>" &
            "<DBServerName>localhost\terrax5</DBServerName><DBUser>sa</DBUser><DBPassword>pw</DBPassword><DBPath /></Mandant>" &
            "<X5_Muster.Mandanten><Objektpfad01>" & msOrdner & "</Objektpfad01></X5_Muster.Mandanten></X5>")
        ' Ensures the shared documents folder exists before restores write below it.
        Directory.CreateDirectory(Path.Combine(WELROLOR.Tools.clsPath.GemeinsameDokumente, "WELROLOR"))
    End Sub

    Private Sub Frage(ByVal txt As String, ByRef Answer As Object)
        mintFragen += 1
        ' Counts each question and answers it with mAntwort.
        Answer = mAntwort
    End Sub

    Private Function NeueRuecksicherung(ByVal sArchiv As String) As clsBackup
        Dim b As New clsBackup("WELROLOR X5")
        ' Packen writes unencrypted archives, so decryption is turned off.
        b.Config.Encrypt = False
        b.Config.BackupPath = sArchiv
        AddHandler b.Message, AddressOf Frage
        AddHandler b.EndBackup, Sub(ok As Boolean) mblnEnde = ok
        ' GetConfigFromFile reads the archive at BackupPath, so BackupPath must be set first. The
        ' sets it returns become the ones to restore.
        b.RestoreConfig.FilesToRestore.AddRange(b.GetConfigFromFile(NeuerOrdner()))
        Return b
    End Function

    ''' <summary>
    ''' Builds a set description for client 1. Backupname is the name plus .zip, and Printserver
    ''' names the documents archive.
    ''' </summary>
    Private Shared Function Satz(ByVal sName As String, ByVal eTyp As clsSicherungsSatzConfig.eType, ByVal sPrintserver As String) As clsSicherungsSatzConfig
        Dim conf As New clsSicherungsSatzConfig
        conf.MandantID = 1
        conf.Mandantenname = sName
        conf.Backupname = sName & ".zip"
        conf.Printserver = sPrintserver
        conf.Backuptype = eTyp
        Return conf
    End Function

    ''' <summary>Ein Archiv wie es BackupX5 anlegt: DB&lt;Name&gt;.zip mit der .bak, PS&lt;Name&gt;.zip mit den Dokumenten, &lt;Name&gt;.conf.</summary>
    Private Function X5Archiv() As String
        Dim s As String = NeuerOrdner()
        ' SaveX5DB writes a .bak of client 1 into s, which is then packed as DBMuster.zip.
        Assert.True(clsX5MandantenInfo.SaveX5DB(1, s))
        Packen(Path.Combine(s, "DBMuster.zip"), Directory.GetFiles(s, "*.bak"))
        Dim sPS As String = Directory.CreateDirectory(Path.Combine(s, "ps")).FullName
        File.WriteAllText(Path.Combine(sPS, "rechnung.lst"), "Formular")
        Dim z As New WELROLOR.Zip.clsZip
        z.AddDirectory(sPS, True, True)
        z.ZipFile = Path.Combine(s, "PSMuster.zip")
        z.Compress()
        Satz("Muster", clsSicherungsSatzConfig.eType.X5, "PSMuster.zip").save(Path.Combine(s, "Muster.conf"))
        ' The outer archive holds the database zip, the documents zip and the .conf.
        Packen(Path.Combine(s, "dasi.zip"), Path.Combine(s, "DBMuster.zip"), Path.Combine(s, "PSMuster.zip"), Path.Combine(s, "Muster.conf"))
        Return Path.Combine(s, "dasi.zip")
    End Function

    <Fact>
    Public Sub ListetDieX5Mandanten()
        Dim dt As DataTable = New clsBackup("WELROLOR X5").GetX5Mandanten()
        ' The client list comes from the XML file set up in the constructor.
        Assert.Equal({"Muster"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Mandantenname"))))
    End Sub

    <Fact>
    Public Sub ErkenntSicherungenUndListetIhreSaetze()
        Dim sArchiv As String = X5Archiv()
        Dim b As clsBackup = NeueRuecksicherung(sArchiv)
        Assert.True(b.CheckBackupFile(sArchiv))
        Dim conf As clsSicherungsSatzConfig = b.RestoreConfig.FilesToRestore.Cast(Of clsSicherungsSatzConfig).Single
        Assert.Equal({"Muster", "PSMuster.zip"}, {conf.Mandantenname, conf.Printserver})
        Assert.Equal(clsSicherungsSatzConfig.eType.X5, conf.Backuptype)
        ' An archive with a .conf is not an old archive.
        Assert.False(conf.OldArchive)

        ' ein Archiv des Datensicherungsassistenten 1.0: die .job wird ein Satz
        Dim s As String = NeuerOrdner()
        AlteKonfiguration(Path.Combine(s, "dasi.job"))
        File.WriteAllText(Path.Combine(s, "X5_Formulare.zip"), "")
        Packen(Path.Combine(s, "alt.zip"), Path.Combine(s, "dasi.job"), Path.Combine(s, "X5_Formulare.zip"))
        b.Config.BackupPath = Path.Combine(s, "alt.zip")
        ' From the .job the set takes the client name, the documents zip, and the archive path
        ' itself as Backupname.
        conf = b.GetConfigFromFile(NeuerOrdner()).Single
        Assert.True(conf.OldArchive)
        Assert.Equal({"Muster", "X5_Formulare.zip", b.Config.BackupPath}, {conf.Mandantenname, conf.Printserver, conf.Backupname})

        ' ohne .conf oder .job ist ein Archiv keine Sicherung
        Packen(Path.Combine(s, "fremd.zip"), Path.Combine(s, "X5_Formulare.zip"))
        ' Without a .conf or .job, CheckBackupFile returns False and GetConfigFromFile throws with
        ' a code in the inner message.
        Assert.False(b.CheckBackupFile(Path.Combine(s, "fremd.zip")))
        b.Config.BackupPath = Path.Combine(s, "fremd.zip")
        Assert.Equal("101600003003", Assert.Throws(Of Exception)(Function() b.GetConfigFromFile(NeuerOrdner())).InnerException.Message)
    End Sub

    <Fact>
    Public Sub StelltEinenX5MandantenWiederHer()
        Dim b As clsBackup = NeueRuecksicherung(X5Archiv())
        ' With automatic client configuration, welrolorX5Config.xml is written into
        ' AutoConfigPath.
        b.Config.AutoClientKonfiguration = True
        b.Config.AutoConfigPath = msOrdner
        mAntwort = MsgBoxResult.Yes
        Dim sDokumente As String = Path.Combine(WELROLOR.Tools.clsPath.GemeinsameDokumente, "Welrolor")
        ' Removes an earlier result, so the document check below proves this run.
        If Directory.Exists(Path.Combine(sDokumente, "X5PrintServer-Muster1")) Then Directory.Delete(Path.Combine(sDokumente, "X5PrintServer-Muster1"), True)

        b.RestoreIt()

        ' Only that EndBackup fired is checked, because the database login fails without a SQL
        ' server.
        Assert.True(mblnEnde.HasValue)
        ' Restoring onto the existing client asks once, and Yes creates a second client, Muster1.
        Assert.Equal(1, mintFragen)
        Assert.Contains(b.Log, Function(s) s.EndsWith("Name des zu erstellenden Mandanten: Muster1"))
        ' Ja: die Dokumente gehören dem zweiten Mandanten
        Assert.True(File.Exists(Path.Combine(sDokumente, "X5PrintServer-Muster1", "rechnung.lst")))
        ' so liest die Clientkonfiguration (005) die Datei
        Dim ds As New DataSet
        ' Read as a DataSet, the way the client configuration reads it. The file must hold one row
        ' with at least seven columns.
        ds.ReadXml(Path.Combine(msOrdner, "welrolorX5Config.xml"))
        Dim dr As DataRow = ds.Tables(0).Rows.Cast(Of DataRow).Single
        Assert.True(dr.Table.Columns.Count >= 7)
        Dim sHost As String = WELROLOR.Network.clsNetwork.GetHostName
        ' The server localhost from the client file appears under this host's name.
        Assert.Equal({"Muster1", sHost & "\terrax5", "sa", "<DB_PASSWORD>", "T", "\\" & sHost & "\X5Database"},
                     {dr("Mandantname"), dr("sqlserver"), dr("sqluser"), dr("sqlpw"), dr("Laufwerk"), dr("UNCPath")})

        ' Nein: der vorhandene Mandant wird überschrieben
        mAntwort = MsgBoxResult.No
        ' No answers the second question by overwriting Muster, so the documents go to
        ' X5PrintServer-Muster.
        b.RestoreIt()
        Assert.Equal(2, mintFragen)
        Assert.Contains(b.Log, Function(s) s.EndsWith("Name des zu erstellenden Mandanten: Muster"))
        Assert.True(File.Exists(Path.Combine(sDokumente, "X5PrintServer-Muster", "rechnung.lst")))
    End Sub

    <Fact>
    Public Sub StelltDieDokumenteEinesAltenArchivsWiederHer()
        Dim s As String = NeuerOrdner()
        AlteKonfiguration(Path.Combine(s, "dasi.job"))
        File.WriteAllText(Path.Combine(s, "leer.txt"), "")
        Packen(Path.Combine(s, "X5_Backup.zip"), Path.Combine(s, "leer.txt"))
        ' die Dokumente liegen unter ihrem alten Pfad, der Ordner mit den Formularen zwischen anderen Ordnern
        Dim sDaten As String = Path.Combine(s, "ps", "Daten")
        ' The Formulare folder lies among other folders with their own files.
        For Each sOrdner As String In {"A", "B", "Formulare", "C", "D"}
            Directory.CreateDirectory(Path.Combine(sDaten, sOrdner))
            File.WriteAllText(Path.Combine(sDaten, sOrdner, "info.txt"), sOrdner)
        Next
        For i As Integer = 1 To 5
            File.WriteAllText(Path.Combine(sDaten, "Formulare", "formular" & i & ".lst"), "Formular")
        Next
        Dim z As New WELROLOR.Zip.clsZip
        z.AddDirectory(Path.Combine(s, "ps"), True, True)
        z.ZipFile = Path.Combine(s, "X5_Formulare.zip")
        z.Compress()
        ' The old archive holds the .job, X5_Backup.zip and X5_Formulare.zip. The client name
        ' Muster comes from ClientName in the .job.
        Packen(Path.Combine(s, "alt.zip"), Path.Combine(s, "dasi.job"), Path.Combine(s, "X5_Backup.zip"), Path.Combine(s, "X5_Formulare.zip"))
        Dim sZiel As String = Path.Combine(WELROLOR.Tools.clsPath.GemeinsameDokumente, "Welrolor", "X5PrintServer-Muster")
        ' Removes an earlier result, so the check below proves this run.
        If Directory.Exists(sZiel) Then Directory.Delete(sZiel, True)

        NeueRuecksicherung(Path.Combine(s, "alt.zip")).RestoreIt()

        ' The form files must land directly in X5PrintServer-Muster, not below Daten/Formulare.
        Assert.True(File.Exists(Path.Combine(sZiel, "formular1.lst")))
    End Sub

    <Fact>
    Public Sub StelltEineKasseWiederHer()
        Const Schluessel As String = "SOFTWARE\WELROLOR Data GmbH\Kasse\9"
        Dim sMdb As String = Path.Combine(NeuerOrdner(), "kasse9.mdb")
        ' The registered database holds "alt", so the overwrite is visible.
        File.WriteAllText(sMdb, "alt")
        Using k As RegistryKey = Registry.LocalMachine.CreateSubKey(Schluessel)
            k.SetValue("Name", "Laden")
            k.SetValue("DBPath", sMdb)
        End Using
        Try
            Dim s As String = NeuerOrdner()
            File.WriteAllText(Path.Combine(s, "kasse.mdb"), "gesichert")
            Packen(Path.Combine(s, "POSLaden.zip"), Path.Combine(s, "kasse.mdb"))
            ' A Kasse set named Laden, the same as the Name in the registry.
            Assert.True(Satz("Laden", clsSicherungsSatzConfig.eType.Kasse, "").save(Path.Combine(s, "Laden.conf")))
            Packen(Path.Combine(s, "dasi.zip"), Path.Combine(s, "POSLaden.zip"), Path.Combine(s, "Laden.conf"))
            Dim b As clsBackup = NeueRuecksicherung(Path.Combine(s, "dasi.zip"))

            ' Restores only the set named Laden. The test expects the saved kasse.mdb to replace
            ' the file at the registered DBPath.
            b.RestoreIt("Laden")

            Assert.Equal("gesichert", File.ReadAllText(sMdb))
            Assert.True(mblnEnde)
        Finally
            ' Removes the key even if an assertion fails.
            Registry.LocalMachine.DeleteSubKeyTree(Schluessel)
        End Try
    End Sub

    <Fact>
    Public Sub OhneSQLServerFindetSichKeinServer()
        ' Without a SQL server the search returns False instead of throwing.
        Assert.False(New clsBackup("WELROLOR X5").SearchForRestoreServer(New clsRestoreConfig))
    End Sub
End Class
