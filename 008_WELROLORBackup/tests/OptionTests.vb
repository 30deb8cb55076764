Imports System.IO
Imports WELROLOR.Backup

Public Class OptionTests
    Public Sub New()
        Umgebung()
    End Sub

    <Fact>
    Public Sub GespeicherteJobdateiGibtDieEinstellungenZurueck()
        Dim sOrdner As String = NeuerOrdner()
        Dim o As New clsOption
        o.FTP = True
        o.OnDisk = False
        o.Encrypt = False
        o.FTPServer = "localhost"
        o.FTPUser = "welrolor"
        o.FTPPasswort = "geheim"
        o.CDRecorder = 2
        o.BackupPath = "/sicherung/dasi_" & Now.Year & "-" & Now.Month & "-" & Now.Day & ".zip"
        o.OtherFolders.Add("/daten")
        o.X5Catalogs.Add("3")
        o.X5KasseDB.Add("7")
        ' Saves to job.buj in the folder. Loading that file into a fresh clsOption must give the
        ' same settings back.
        Assert.True(o.SaveOptions(sOrdner, "job.buj"))

        Dim o2 As New clsOption
        Assert.True(o2.LoadOptions(Path.Combine(sOrdner, "job.buj")))

        Assert.Equal({True, False, False}, {o2.FTP, o2.OnDisk, o2.Encrypt})
        Assert.Equal({"FTP://localhost", "welrolor", "geheim", o.BackupPath}, {o2.FTPServer, o2.FTPUser, o2.FTPPasswort, o2.BackupPath})
        Assert.Equal(2, o2.CDRecorder)
        ' OtherFolders is read back through Ordner.
        Assert.Equal({"/daten"}, o2.Ordner)
        Assert.Equal({"3"}, o2.X5Catalogs.Cast(Of String))
        Assert.Equal({"7"}, o2.X5KasseDB.Cast(Of String))
    End Sub

    <Fact>
    Public Sub LiestDieAlteKonfiguration()
        Dim sDatei As String = Path.Combine(NeuerOrdner(), "alt.bjb")
        AlteKonfiguration(sDatei)
        Dim o As New clsOption

        ' The old keys map as follows: buseFTPAccount to FTP, buseCDR to CD, lDeviceIndex to
        ' CDRecorder and DBName to X5Catalogs. Wahr and Falsch become True and False.
        Assert.True(o.LoadOptions(sDatei))

        Assert.Equal({True, False}, {o.FTP, o.CD})
        Assert.Equal({"FTP://localhost", "altuser", "alt", "/sicherung/alt.zip"}, {o.FTPServer, o.FTPUser, o.FTPPasswort, o.BackupPath})
        Assert.Equal(1, o.CDRecorder)
        Assert.Equal({"X5_Muster"}, o.X5Catalogs.Cast(Of String))
    End Sub

    <Fact>
    Public Sub OhneDateiWirdDieStandardkonfigurationGeschrieben()
        Dim sDefault As String = Path.Combine(WELROLOR.Tools.clsPath.WELROLORGemeinsamConfigFolder, "default.buj")
        ' Removed first, so the final check shows that LoadOptions wrote the file.
        File.Delete(sDefault)
        ' eine andere fehlende Datei lädt nichts und schreibt nichts
        Dim o As New clsOption
        o.X5Catalogs.Add("3")
        ' A missing named file returns False, leaves X5Catalogs as it was and does not write the
        ' default file.
        Assert.False(o.LoadOptions(NeuerOrdner(), "fehlt.buj"))
        Assert.Equal({"3"}, o.X5Catalogs.Cast(Of String))
        Assert.False(File.Exists(sDefault))

        ' Without arguments the default file is loaded, and it is written because it is missing.
        Assert.True(New clsOption().LoadOptions())

        Assert.True(File.Exists(sDefault))
    End Sub
End Class
