Imports System.IO
Imports WELROLOR.Network.FTP

' Against the vsftpd that .ci/servers.sh starts (user welrolor, password welrolor, see README).
Public Class FtpTests
    Implements IDisposable
    ''' <summary>
    ''' A new temp folder and file name per test instance, since xUnit builds a fresh instance for
    ''' each test, so no two tests share local or server files.
    ''' </summary>
    Private ReadOnly msOrdner As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString)
    Private ReadOnly msName As String = Guid.NewGuid.ToString("N") & ".zip"

    Public Sub New()
        Directory.CreateDirectory(msOrdner)
        ' Without an encoding WriteAllText writes UTF-8 without a byte order mark, so 3000 "x"
        ' characters are exactly 3000 bytes, the length the listing tests expect.
        File.WriteAllText(Path.Combine(msOrdner, msName), New String("x"c, 3000))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Removes the uploaded copy straight from the server's folder on this machine; File.Delete
        ' does not fail when a test never uploaded it.
        File.Delete("/srv/welrolor-ftp/users/welrolor/" & msName)
        Directory.Delete(msOrdner, True)
    End Sub

    Private Function Neu() As clsFTP
        Return New clsFTP("localhost", "welrolor", "welrolor", 21, "/")
    End Function

    Private Function Hochladen() As clsFTP
        Dim ftp As clsFTP = Neu()
        ' The upload is only queued here; DoFileEvents carries out the queued actions and must
        ' report Erfolgreich, or the calling test fails inside this helper.
        ftp.AddFileToUpload(msName, msName, "/users/welrolor/", msOrdner)
        Assert.Equal(clsFTP.FTPResults.Erfolgreich, ftp.DoFileEvents())
        Return ftp
    End Function

    Private Function Eintrag(ftp As clsFTP, sName As String) As DataRow
        ' Lists the user folder afresh and gives Nothing when no entry has that name, which the
        ' delete tests check with Assert.Null.
        Return ftp.List("/users/welrolor").Rows.Cast(Of DataRow).FirstOrDefault(Function(r) CStr(r("name")) = sName)
    End Function

    <Fact>
    Public Sub UploadUnterDemNamen_ListZeigtDateiMitGroesse()
        Dim dr As DataRow = Eintrag(Hochladen(), msName)
        Assert.NotNull(dr)
        Assert.Equal(3000L, CLng(dr("length")))
        Assert.Equal("file", dr("type"))
    End Sub

    <Fact>
    Public Sub UploadEinerAnderswoGeoeffnetenDatei()
        ' A second handle that allows only other readers stays open during the upload, so the
        ' upload has to read a file another handle holds.
        Using New FileStream(Path.Combine(msOrdner, msName), FileMode.Open, FileAccess.Read, FileShare.Read)
            Assert.Equal(3000L, CLng(Eintrag(Hochladen(), msName)("length")))
        End Using
    End Sub

    <Fact>
    Public Sub UploadEinerLeerenDatei()
        ' Overwrites the 3000 byte file with an empty one before the upload, so the listing must
        ' report length 0.
        File.WriteAllText(Path.Combine(msOrdner, msName), "")
        Assert.Equal(0L, CLng(Eintrag(Hochladen(), msName)("length")))
    End Sub

    <Fact>
    Public Sub ListZeigtNamenMitPlusUndUmlaut()
        Dim sName As String = "Müller+Co_" & msName
        ' Written straight into the server folder instead of uploaded, so only how List parses a
        ' name with "+" and an umlaut is tested.
        File.WriteAllText("/srv/welrolor-ftp/users/welrolor/" & sName, "x")
        Try
            Assert.NotNull(Eintrag(Neu(), sName))
        Finally
            File.Delete("/srv/welrolor-ftp/users/welrolor/" & sName)
        End Try
    End Sub

    <Fact>
    Public Sub OhnePfadGiltDerOrdnerDesServers()
        Dim ftp As New clsFTP("localhost", "welrolor", "welrolor", 21, "/users/welrolor/")
        Dim sOrdner As String = Guid.NewGuid.ToString("N")
        ' The start path already points at the user folder, so an empty folder argument makes the
        ' actions work there.
        ftp.AddFolderToCreate(sOrdner, "")
        Assert.Equal(clsFTP.FTPResults.Erfolgreich, ftp.DoFileEvents())
        Assert.Equal("directory", Eintrag(ftp, sOrdner)("type"))
        ftp.AddFolderToDelete(sOrdner, "")
        ftp.AddFileToDelete(msName, "")
        ' A separate client uploads the file first, so the delete queued above has a file to
        ' remove when this client's queue runs.
        Hochladen()
        Assert.Equal(clsFTP.FTPResults.Erfolgreich, ftp.DoFileEvents())
        Assert.Null(Eintrag(ftp, sOrdner))
        Assert.Null(Eintrag(ftp, msName))
    End Sub

    <Fact>
    Public Sub DownloadGleicherInhaltOhneFehler()
        Dim ftp As clsFTP = Hochladen()
        ftp.AddFileToDownload(msName, "zurueck.zip", "/users/welrolor", msOrdner)
        Assert.Equal(clsFTP.FTPResults.Erfolgreich, ftp.DoFileEvents())
        Assert.Equal(File.ReadAllBytes(Path.Combine(msOrdner, msName)), File.ReadAllBytes(Path.Combine(msOrdner, "zurueck.zip")))
        ' A successful download must also leave no entry in Errors.
        Assert.Empty(ftp.Errors)
    End Sub

    <Fact>
    Public Sub DeleteEntferntDatei()
        Dim ftp As clsFTP = Hochladen()
        ftp.AddFileToDelete(msName, "/users/welrolor")
        Assert.Equal(clsFTP.FTPResults.Erfolgreich, ftp.DoFileEvents())
        Assert.Null(Eintrag(ftp, msName))
    End Sub

    <Fact>
    Public Sub OrdnerAnlegenUndEntfernen()
        Dim ftp As clsFTP = Neu()
        Dim sOrdner As String = Guid.NewGuid.ToString("N")
        ftp.AddFolderToCreate(sOrdner, "/users/welrolor")
        Assert.Equal(clsFTP.FTPResults.Erfolgreich, ftp.DoFileEvents())
        Assert.Equal("directory", Eintrag(ftp, sOrdner)("type"))
        ftp.AddFolderToDelete(sOrdner, "/users/welrolor")
        Assert.Equal(clsFTP.FTPResults.Erfolgreich, ftp.DoFileEvents())
        Assert.Null(Eintrag(ftp, sOrdner))
    End Sub

    <Fact>
    Public Sub CheckConnection_TresorBenutzerJa_FalschesPasswortNein()
        ' The right password connects; for a wrong one CheckConnection must return False rather
        ' than throw.
        Assert.True(New clsFTP("backup3.datentresor.example", "welrolor", "welrolor", 21, "/").CheckConnection())
        Assert.False(New clsFTP("backup3.datentresor.example", "welrolor", "falsch", 21, "/").CheckConnection())
    End Sub
End Class
