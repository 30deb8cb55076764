Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip
Imports WELROLOR.Backup
Imports WELROLOR.Datensicherungsassistent

''' <summary>
''' Die Fenster des Datensicherungsassistenten mit den Stand-ins: X5 Mandanten aus der Datei des X5
''' Stand-ins, Kassen aus Monos Registry, WELROLOR Ordner unter WELROLOR_WINDOWS.
''' </summary>
Public Class AssistentTests
    Implements IDisposable

    Private ReadOnly msStamm As String = Path.Combine(Path.GetTempPath, "assistent-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly msDaten As String = Path.Combine(msStamm, "daten")
    Private ReadOnly msZiel As String = Path.Combine(msStamm, "ziel", "dasi.zip")

    Public Sub New()
        Directory.CreateDirectory(msDaten)
        Directory.CreateDirectory(Path.GetDirectoryName(msZiel))
        File.WriteAllText(Path.Combine(msDaten, "brief.txt"), "Hallo")
        Environment.SetEnvironmentVariable("WELROLOR_WINDOWS", msStamm)
        Environment.SetEnvironmentVariable("X5_MANDANTEN_DATEI", Path.Combine(msStamm, "X5Mandanten.xml"))
        File.WriteAllText(Path.Combine(msStamm, "X5Mandanten.xml"), "<X5>" & Mandant("Muster") & Mandant("Beispiel") & "</X5>")
        ' wie modMain beim Start
        WELROLOR.Tools.clsPath.CheckWELROLORPath()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(msStamm, True)
    End Sub

    Private Shared Function Mandant(ByVal Name As String) As String
        Return "<Mandant><Gruppe>PP32</Gruppe><MandantenName>" & Name & "</MandantenName><DBName>X5_" & Name &
               "</DBName><DBServerName>localhost\terrax5</DBServerName><DBUser>sa</DBUser><DBPassword>pw</DBPassword><DBPath /></Mandant>"
    End Function

    Private ReadOnly Property LogDateien() As String()
        Get
            Dim s As String = Path.Combine(msStamm, "ProgramData", "WELROLOR", "Log", "DaSi")
            Return If(Directory.Exists(s), Directory.GetFiles(s), New String() {})
        End Get
    End Property

    <Fact>
    Public Sub Sicherung_InEineDatei_AuftragSpeichernUndLaden()
        Dim sAuftrag As String = Path.Combine(msStamm, "auftrag.buj")
        ImThread(Sub()
                     Dim ofrm As New frmBackup
                     ofrm.Show()
                     CType(Feld(ofrm, "lstOrdner"), ListBox).Items.Add(msDaten)
                     CType(Feld(ofrm, "chkEncrypt"), CheckBox).Checked = False
                     CType(Feld(ofrm, "rbDisk"), RadioButton).Checked = True
                     CType(Feld(ofrm, "txtPfad"), TextBox).Text = msZiel
                     Assert.Single(Beantworte(DialogResult.OK, Sub() CType(Feld(ofrm, "cmdStart"), Button).PerformClick()))
                     Assert.Equal("Die Datensicherung wurde erfolgreich beendet.", CType(Feld(ofrm, "lblStatus"), Label).Text)
                     Assert.True(ofrm.SpeichereAuftrag(sAuftrag))
                     ofrm.Close()

                     ofrm = New frmBackup
                     ofrm.Show()
                     Assert.True(ofrm.LadeAuftrag(sAuftrag))
                     Assert.Equal({msDaten}, CType(Feld(ofrm, "lstOrdner"), ListBox).Items.Cast(Of String))
                     Assert.Equal(msZiel, CType(Feld(ofrm, "txtPfad"), TextBox).Text)
                     Assert.True(CType(Feld(ofrm, "rbDisk"), RadioButton).Checked)
                     Assert.False(CType(Feld(ofrm, "chkEncrypt"), CheckBox).Checked)
                     ofrm.Close()
                 End Sub)
        Using z As New ZipFile(msZiel)
            Assert.Contains("OF.zip", z.Cast(Of ZipEntry).Select(Function(e) e.Name))
        End Using
        Assert.Single(LogDateien)
    End Sub

    <Fact>
    Public Sub SetMandanten_WaehltNurDieseMandantenAus()
        ImThread(Sub()
                     Dim ofrm As New frmBackup
                     ofrm.SetMandanten(New clsBackup("").GetX5Mandanten(New ArrayList From {"2"}))
                     ofrm.Show()
                     Assert.Equal({"Beispiel"}, CType(Feld(ofrm, "clbMandanten"), CheckedListBox).CheckedItems.Cast(Of String))
                     Assert.Equal({"2"}, CType(Feld(ofrm, "moBackup"), clsBackup).Config.X5Catalogs.Cast(Of Object).Select(Function(o) CStr(o)))
                     ofrm.Close()
                 End Sub)
    End Sub

    <Fact>
    Public Sub Ruecksicherung_EinerKasse()
        Const sSchluessel As String = "SOFTWARE\WELROLOR Data GmbH\Kasse\7"
        Dim sMdb As String = Path.Combine(msStamm, "kasse.mdb")
        File.WriteAllText(sMdb, "alt")
        Using k = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(sSchluessel)
            k.SetValue("Name", "Filiale")
            k.SetValue("DBPath", sMdb)
        End Using
        ' das Archiv, wie BackupX5POS es schreibt: POS<Name>.zip und <Name>.conf
        Dim sInhalt As String = Directory.CreateDirectory(Path.Combine(msStamm, "inhalt")).FullName
        Dim sPos As String = Directory.CreateDirectory(Path.Combine(msStamm, "pos")).FullName
        File.WriteAllText(Path.Combine(sPos, "kasse.mdb"), "neu")
        Dim oFast As New FastZip
        oFast.CreateZip(Path.Combine(sInhalt, "POSFiliale.zip"), sPos, False, "")
        Dim oSatz As New clsSicherungsSatzConfig
        oSatz.Mandantenname = "Filiale"
        oSatz.Backupname = "Filiale.zip"
        oSatz.Backuptype = clsSicherungsSatzConfig.eType.Kasse
        oSatz.save(Path.Combine(sInhalt, "Filiale.conf"))
        oFast.CreateZip(msZiel, sInhalt, False, "")
        Try
            ImThread(Sub()
                         Dim ofrm As New frmRestore
                         ofrm.Show()
                         CType(Feld(ofrm, "txtArchiv"), TextBox).Text = msZiel
                         CType(Feld(ofrm, "chkEncrypt"), CheckBox).Checked = False
                         Assert.True(ofrm.LeseArchiv())
                         Assert.Equal({"Filiale (Kasse)"}, CType(Feld(ofrm, "clbSaetze"), CheckedListBox).CheckedItems.Cast(Of String))
                         Dim cbo As ComboBox = Feld(ofrm, "cboKasse")
                         Assert.Contains("Filiale", cbo.Items.Cast(Of String))
                         cbo.Text = "Filiale"
                         Assert.Single(Beantworte(DialogResult.OK, Sub() CType(Feld(ofrm, "cmdStart"), Button).PerformClick()))
                         ofrm.Close()
                     End Sub)
            Assert.Equal("neu", File.ReadAllText(sMdb))
            Assert.Single(LogDateien)
        Finally
            Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(sSchluessel)
        End Try
    End Sub

End Class
