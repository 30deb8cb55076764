Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip

Module Hilfen
    ''' <summary>
    ''' A fixed root shared by all test classes. Each test works in its own GUID folder below it.
    ''' </summary>
    Private ReadOnly mstrStamm As String = Path.Combine(Path.GetTempPath, "welrolor-backup-tests")

    ''' <summary>Windows-Ordner und Zustand der Stand-ins unter dem Testordner, die WELROLOR Ordner angelegt.</summary>
    Sub Umgebung()
        Environment.SetEnvironmentVariable("WELROLOR_WINDOWS", Path.Combine(mstrStamm, "windows"))
        Environment.SetEnvironmentVariable("WELROLOR_STUBS_STATE", Path.Combine(mstrStamm, "stubs"))
        ' Creates the program folders below the windows root just set. Every test class calls this
        ' in its constructor.
        WELROLOR.Tools.clsPath.CheckWELROLORPath()
    End Sub

    Function NeuerOrdner() As String
        ' CreateDirectory also creates the root on first use.
        Dim s As String = Path.Combine(mstrStamm, Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(s)
        Return s
    End Function

    Function Eintraege(ByVal sZip As String, Optional ByRef Verschluesselt As Boolean = False) As String()
        Using z As New ZipFile(sZip)
            ' All returns True for an archive with no entries, so an empty zip counts as
            ' encrypted.
            Verschluesselt = z.Cast(Of ZipEntry).All(Function(e) e.IsCrypted)
            Return z.Cast(Of ZipEntry).Select(Function(e) e.Name).ToArray
        End Using
    End Function

    Sub Packen(ByVal sZip As String, ByVal ParamArray arDateien As String())
        Dim z As New WELROLOR.Zip.clsZip
        z.Files.AddRange(arDateien)
        ' ZipFile must be set before Compress, which writes the listed files into it.
        z.ZipFile = sZip
        z.Compress()
    End Sub

    ''' <summary>Eine Konfiguration im Format des Datensicherungsassistenten 1.0 (.bjb/.job): je Wert eine Tabelle mit zwei Spalten.</summary>
    Sub AlteKonfiguration(ByVal sDatei As String)
        Dim x As New XElement("Datensicherung")
        ' Each Name=Wert pair becomes an element named after the key. For example, lDeviceIndex=1
        ' gives an element lDeviceIndex with children Name holding lDeviceIndex and Wert holding
        ' 1. Booleans are written as Wahr and Falsch.
        For Each w As String() In From s In ("Version=2|sFTPPasswort=alt|sFTPPath=/alt/|sFTPServer=localhost|sFTPUserName=altuser|" &
                                             "buseCDR=Falsch|lDeviceIndex=1|buseFTPAccount=Wahr|sTargetPath=/sicherung/alt.zip|" &
                                             "bBackupDatabases=Wahr|DBName=X5_Muster|ClientName=Muster|bbackupOtherData=Falsch").Split("|"c)
                                   Select s.Split("="c)
            x.Add(New XElement(w(0), New XElement("Name", w(0)), New XElement("Wert", w(1))))
        Next
        x.Save(sDatei)
    End Sub
End Module
