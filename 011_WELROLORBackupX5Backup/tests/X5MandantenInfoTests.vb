Imports System.IO
Imports WELROLOR.Backup.X5Backup

' Die Mandanten und Datenbanken liegen in der Datei des X5 Stand-ins (stubs/TD_Mandant), die
' X5_MANDANTEN_DATEI nennt; jeder Test legt sie in einem eigenen Ordner an.
Public Class X5MandantenInfoTests
    ''' <summary>
    ''' Each test has its own folder, which also serves as the WELROLOR_WINDOWS root.
    ''' </summary>
    Private ReadOnly msOrdner As String = Path.Combine(Path.GetTempPath, "x5test_" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        ' Only "ps" is created, so the first client's print server folder exists and the second
        ' client's folder "fehlt" does not.
        Directory.CreateDirectory(Path.Combine(msOrdner, "ps"))
        Environment.SetEnvironmentVariable("X5_MANDANTEN_DATEI", Path.Combine(msOrdner, "X5Mandanten.xml"))
        ' The Windows folders resolve below the test folder, which the restore test relies on.
        Environment.SetEnvironmentVariable("WELROLOR_WINDOWS", msOrdner)
        ' The file has three clients: two in group PP32 and one in group dasi. The tests show only
        ' the PP32 clients returned, numbered by their order in the group.
        File.WriteAllText(Path.Combine(msOrdner, "X5Mandanten.xml"),
            "<X5>" &
            Mandant("PP32", "Muster", "X5_Muster") & Mandant("dasi", "DasiTest", "master") & Mandant("PP32", "Beispiel", "X5_Beispiel") &
            "<X5_Muster.Mandanten><Objektpfad01>" & Path.Combine(msOrdner, "ps") & "</Objektpfad01></X5_Muster.Mandanten>" &
            "<X5_Beispiel.Mandanten><Objektpfad01>" & Path.Combine(msOrdner, "fehlt") & "</Objektpfad01></X5_Beispiel.Mandanten>" &
            "<X5_Beispiel.Parameter><schluessel>FormularOrdner.UNC</schluessel><Wert>\\server\formulare</Wert></X5_Beispiel.Parameter>" &
            "</X5>")
    End Sub

    ''' <summary>
    ''' All clients share the same server, user and password, and their DBPath is empty.
    ''' </summary>
    Private Shared Function Mandant(ByVal Gruppe As String, ByVal Name As String, ByVal DB As String) As String
        Return "<Mandant><Gruppe>" & Gruppe & "</Gruppe><MandantenName>" & Name & "</MandantenName><DBName>" & DB &
               "</DBName><DBServerName>localhost\terrax5</DBServerName><DBUser>sa</DBUser><DBPassword>pw</DBPassword><DBPath /></Mandant>"
    End Function

    <Fact>
    Public Sub GetX5Mandanten_AlleUndNachIDs()
        Dim dt As DataTable = clsX5MandantenInfo.GetX5Mandanten()
        Assert.Equal("Mandantendaten", dt.TableName)
        ' The dasi client is left out, and the two PP32 clients keep their file order.
        Assert.Equal({"Muster", "Beispiel"}, dt.Rows.Cast(Of DataRow).Select(Function(r) r("Mandantenname").ToString))
        Assert.Equal({"1", "2"}, dt.Rows.Cast(Of DataRow).Select(Function(r) r("ID").ToString))
        Assert.Equal("X5_Muster", dt.Rows(0)("catalog"))
        Assert.Equal("X5", dt.Rows(0)("Type"))
        ' The server name localhost\terrax5 is reported as local.
        Assert.True(CBool(dt.Rows(0)("DBServerIsLocal")))
        ' Objektpfad01 des Mandanten, oder der UNC Pfad der Parameter, wenn der Ordner fehlt
        Assert.Equal(Path.Combine(msOrdner, "ps"), dt.Rows(0)("PrintserverPath"))
        Assert.True(CBool(dt.Rows(0)("PrintserverReachable")))
        Assert.Equal("\\server\formulare", dt.Rows(1)("PrintserverPath"))
        ' The second client's folder does not exist, so its path falls back to the parameter
        ' FormularOrdner.UNC and is reported unreachable.
        Assert.False(CBool(dt.Rows(1)("PrintserverReachable")))

        ' The list filters by ID, and ID 2 is the second PP32 client, Beispiel.
        dt = clsX5MandantenInfo.GetX5Mandanten(New ArrayList From {2})
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal("Beispiel", dt.Rows(0)("Mandantenname"))
    End Sub

    <Fact>
    Public Sub SaveX5DB_LegtBakImOrdnerAb()
        Dim sZiel As String = Directory.CreateDirectory(Path.Combine(msOrdner, "ziel")).FullName
        Assert.True(clsX5MandantenInfo.SaveX5DB(1, sZiel))
        ' The file name is the catalog, an underscore, today's date as yyyyMMdd, then .bak.
        Dim sBak As String = Path.Combine(sZiel, "X5_Muster_" & Now.ToString("yyyyMMdd") & ".bak")
        Dim ds As New DataSet
        ' The backup is written as XML with its schema, so it can be read as a DataSet.
        ds.ReadXml(sBak)
        Assert.Equal(Path.Combine(msOrdner, "ps"), ds.Tables("Mandanten").Rows(0)("Objektpfad01"))
    End Sub

    <Fact>
    Public Sub SaveX5DB_ZweiteSicherungAmTagErsetztDieErste()
        Dim sZiel As String = Directory.CreateDirectory(Path.Combine(msOrdner, "ziel")).FullName
        Assert.True(clsX5MandantenInfo.SaveX5DB(1, sZiel))
        ' Changing Objektpfad01 makes the second backup differ, and on the same day it carries the
        ' same file name.
        Assert.True(clsX5MandantenInfo.SetPrintserverPathFromMandant(1, msOrdner))
        Assert.True(clsX5MandantenInfo.SaveX5DB(1, sZiel))
        Dim ds As New DataSet
        ds.ReadXml(Path.Combine(sZiel, "X5_Muster_" & Now.ToString("yyyyMMdd") & ".bak"))
        ' The new path found in the file shows that the second backup replaced the first.
        Assert.Equal(msOrdner, ds.Tables("Mandanten").Rows(0)("Objektpfad01"))
    End Sub

    <Fact>
    Public Sub SaveX5DB_FehlgeschlagenesBackupGibtNichtDieFruehereDateiWeiter()
        Assert.True(clsX5MandantenInfo.SaveX5DB(1, Directory.CreateDirectory(Path.Combine(msOrdner, "ziel1")).FullName))
        ' Die Datenbank des Mandanten fehlt nun, BACKUP DATABASE schlägt fehl
        Dim sDatei As String = Environment.GetEnvironmentVariable("X5_MANDANTEN_DATEI")
        Dim ds As New DataSet
        ds.ReadXml(sDatei)
        ' Removing its only table leaves X5_Muster with no tables, so the backup of it fails.
        ds.Tables.Remove("X5_Muster.Mandanten")
        ds.WriteXml(sDatei)
        Dim sZiel As String = Directory.CreateDirectory(Path.Combine(msOrdner, "ziel2")).FullName
        ' SaveX5DB throws instead of returning True with the file of the earlier backup.
        Assert.ThrowsAny(Of Exception)(Function() clsX5MandantenInfo.SaveX5DB(1, sZiel))
        Assert.Empty(Directory.GetFiles(sZiel))
    End Sub

    <Fact>
    Public Sub SetPrintserverPathFromMandant_WirdGelesen()
        ' The test folder exists, so the set path is reported as reachable and takes the place of
        ' the UNC path.
        Assert.True(clsX5MandantenInfo.SetPrintserverPathFromMandant(2, msOrdner))
        Dim dt As DataTable = clsX5MandantenInfo.GetX5Mandanten(New ArrayList From {2})
        Assert.Equal(msOrdner, dt.Rows(0)("PrintserverPath"))
        Assert.True(CBool(dt.Rows(0)("PrintserverReachable")))
    End Sub

    <Fact>
    Public Sub OhneSQLServer_KeineAnmeldungUndKeineRuecksicherung()
        ' No SQL Server answers at this name, so CheckServer returns False.
        Assert.False(clsServerInfo.CheckServer("localhost\terrax5", "sa", "pw"))

        ' This folder below the WELROLOR_WINDOWS root exists before RestoreX5DB runs.
        Directory.CreateDirectory(Path.Combine(msOrdner, "Users", "Public", "Documents", "WELROLOR"))
        Dim sBak As String = Path.Combine(msOrdner, "X5_Muster.bak")
        File.WriteAllText(sBak, "<X5_Muster><Mandanten><Objektpfad01>x</Objektpfad01></Mandanten></X5_Muster>")
        Assert.ThrowsAny(Of Exception)(Function() clsX5MandantenInfo.RestoreX5DB(sBak, "Kopie", "localhost\terrax5", "sa", "pw"))
        ' After the failed restore no client Kopie is registered and no X5_Kopie database is
        ' written to the file.
        Assert.DoesNotContain("Kopie", clsX5MandantenInfo.GetX5Mandanten().Rows.Cast(Of DataRow).Select(Function(r) r("Mandantenname").ToString))
        Assert.DoesNotContain("X5_Kopie.Mandanten", File.ReadAllText(Environment.GetEnvironmentVariable("X5_MANDANTEN_DATEI")))
    End Sub
End Class
