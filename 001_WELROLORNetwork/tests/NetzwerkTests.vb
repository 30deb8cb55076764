Imports System.IO
Imports WELROLOR.Network

' HTTP against the python3 http.server of .ci/servers.sh (download.example -> 127.0.0.1, folder /srv/welrolor-www);
' firewall, shares and drives through the stand-ins in stubs/bin (on the PATH), which keep their files in WELROLOR_STUBS_STATE.
Public Class NetzwerkTests
    Implements IDisposable
    Private ReadOnly msName As String = Guid.NewGuid.ToString("N") & ".xml"
    ''' <summary>
    ''' 9 + 60 × 45 + 10 = 2719 characters of XML with no line break, so joining the lines
    ''' GetHTTPSite returns gives the content back unchanged.
    ''' </summary>
    Private ReadOnly msInhalt As String = "<DVDinfo>" & String.Concat(Enumerable.Repeat("<Version><Patchlevel>7</Patchlevel></Version>", 60)) & "</DVDinfo>"

    Public Sub New()
        File.WriteAllText("/srv/welrolor-www/" & msName, msInhalt)
        ' Set in the constructor, before any test runs an external command; environment variables
        ' are process-wide, so all tests of the run use the same folder.
        Environment.SetEnvironmentVariable("WELROLOR_STUBS_STATE", Path.Combine(Path.GetTempPath, "welrolor-stubs-tests"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete("/srv/welrolor-www/" & msName)
    End Sub

    <Fact>
    Public Sub DownloadviaHTTP_SchreibtDatei()
        Dim sOrdner As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString)).FullName
        ' DownloadviaHTTP returns the full path of the written file, which is read back and
        ' compared.
        Dim sDatei As String = New clsHTTP().DownloadviaHTTP("http://download.example/" & msName, "setup.xml", sOrdner)
        Assert.Equal(msInhalt, File.ReadAllText(sDatei))
    End Sub

    <Fact>
    Public Sub GetHTTPSite_GibtInhaltEinmalZurueck()
        Dim http As New clsHTTP
        ' With True the page comes back as lines, turned into an array here; without it as one
        ' string. Both calls on one instance must give the content exactly once.
        Assert.Equal(msInhalt, String.Concat(http.GetHTTPSite("http://download2.installer.example/" & msName, New ArrayList, True).ToArray))
        Assert.Equal(msInhalt, http.GetHTTPSite("http://download2.installer.example/" & msName, New ArrayList))
    End Sub

    <Fact>
    Public Sub DownloadviaHTTP_FehlenderOrdnerGibtDieVerbindungFrei()
        ' Three failing downloads in a row on a worker task; if a failure kept its connection, a
        ' later request could wait for a free one, and the 30 second bound turns that into a
        ' failed assertion instead of a hung run.
        Dim oDownloads As Task = Task.Run(Sub()
                                              For i As Integer = 1 To 3
                                                  Assert.ThrowsAny(Of Exception)(Function() New clsHTTP().DownloadviaHTTP("http://127.0.0.1/" & msName, "setup.xml", "/fehlt"))
                                              Next
                                          End Sub)
        Assert.True(oDownloads.Wait(TimeSpan.FromSeconds(30)))
    End Sub

    <Fact>
    Public Sub GetHTTPSite_Lesbar_GibtJedeZeileOhneZeilenende()
        ' Overwrites the page with three CRLF separated lines; each returned line must come
        ' without its CR and LF.
        File.WriteAllText("/srv/welrolor-www/" & msName, "<a>" & vbCrLf & "<b />" & vbCrLf & "</a>")
        Assert.Equal({"<a>", "<b />", "</a>"}, New clsHTTP().GetHTTPSite("http://download2.installer.example/" & msName, New ArrayList, True).ToArray)
    End Sub

    <Fact>
    Public Sub GetHTTPSite_FehlendeSeiteIstEinFehler()
        Assert.ThrowsAny(Of Exception)(Function() New clsHTTP().GetHTTPSite("http://download2.installer.example/fehlt-" & msName, New ArrayList, True))
    End Sub

    <Fact>
    Public Sub Freigabe_AnlegenAuflistenEntfernen()
        ' "T" plus eight hex digits gives a name unique per run that needs no quote escaping in
        ' the Select filter below.
        Dim sName As String = "T" & Guid.NewGuid.ToString("N").Substring(0, 8)
        clsNetwork.ShareFolder("C:\Daten\X5", sName, "")
        ' Single fails unless exactly one share of that name is listed.
        Dim dr As DataRow = clsNetwork.GetShared(clsNetwork.GetHostName).Select("Name = '" & sName & "'").Single
        Assert.Equal("C:\Daten\X5", dr("Path"))
        clsNetwork.DeleteShare(sName)
        Assert.Empty(clsNetwork.GetShared(clsNetwork.GetHostName).Select("Name = '" & sName & "'"))
    End Sub

    <Fact>
    Public Sub Netzlaufwerk_DerselbePfadGiltAlsVerbundenEinAndererNicht()
        Dim sDatei As String = Path.Combine(Environment.GetEnvironmentVariable("WELROLOR_STUBS_STATE"), "drives.txt")
        File.Delete(sDatei)
        ' The first call maps the drive; the second, with a colon and other case, must count as
        ' already connected and do nothing, while a third to another path must throw with error
        ' 85.
        clsNetwork.MapNetworkDevice("X", "\\server1\X5Database")
        clsNetwork.MapNetworkDevice("X:", "\\SERVER1\X5Database")
        Assert.Contains("System error 85", Assert.Throws(Of Exception)(Sub() clsNetwork.MapNetworkDevice("X", "\\server1\X5Filiale")).Message)
        ' Exactly one mapping line remains, so the second call made no new mapping.
        Assert.Equal({"X:" & vbTab & "\\server1\X5Database"}, File.ReadAllLines(sDatei))
    End Sub

    <Fact>
    Public Sub FirewallRegel_WirdEingetragen()
        clsNetwork.AddFirewallRulePort("11433", "WELROLOR SQL Server Port", True)
        ' The rule name arrives without the quotes AddFirewallRulePort puts around it, and passing
        ' True gives enable=yes.
        Assert.Contains("name=WELROLOR SQL Server Port" & vbTab & "dir=in" & vbTab & "action=allow" & vbTab & "protocol=TCP" & vbTab & "localport=11433" & vbTab & "enable=yes",
                        File.ReadAllLines(Path.Combine(Environment.GetEnvironmentVariable("WELROLOR_STUBS_STATE"), "firewall.txt")))
    End Sub
End Class
