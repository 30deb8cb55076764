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

    ''' <summary>
    ''' xUnit creates a new instance for each test, so every test gets its own unique temp root;
    ''' Dispose deletes the whole tree, together with the log, eventlog and prog folders the tests
    ''' create below it.
    ''' </summary>
    Private ReadOnly msStamm As String = Path.Combine(Path.GetTempPath, "assistent-" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' The one folder the backup tests put into the folder list; the constructor writes a small
    ''' text file into it so the backup has content.
    ''' </summary>
    Private ReadOnly msDaten As String = Path.Combine(msStamm, "daten")
    ''' <summary>
    ''' Serves both as the target of the disk backups and as the archive the restore test reads; the
    ''' constructor creates its parent folder so the path is usable before anything writes the file.
    ''' </summary>
    Private ReadOnly msZiel As String = Path.Combine(msStamm, "ziel", "dasi.zip")

    ''' <summary>
    ''' The folders and the Mandanten file are prepared and both environment variables are set
    ''' before CheckWELROLORPath is called, so that call already sees the temp root.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(msDaten)
        Directory.CreateDirectory(Path.GetDirectoryName(msZiel))
        File.WriteAllText(Path.Combine(msDaten, "brief.txt"), "Hallo")
        ' LogDateien looks for the DaSi logs under msStamm\ProgramData, so the log assertions
        ' depend on this variable pointing at the temp root.
        Environment.SetEnvironmentVariable("WELROLOR_WINDOWS", msStamm)
        Environment.SetEnvironmentVariable("X5_MANDANTEN_DATEI", Path.Combine(msStamm, "X5Mandanten.xml"))
        ' Order matters: Muster is the first Mandant and Beispiel the second, and
        ' SetMandanten_WaehltNurDieseMandantenAus expects "2" to select Beispiel.
        File.WriteAllText(Path.Combine(msStamm, "X5Mandanten.xml"), "<X5>" & Mandant("Muster") & Mandant("Beispiel") & "</X5>")
        ' wie modMain beim Start
        WELROLOR.Tools.clsPath.CheckWELROLORPath()
    End Sub

    ''' <summary>
    ''' Only msStamm is removed here; registry keys and files in the FTP folder lie outside it, so
    ''' each test that creates them deletes them in its own Finally block.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(msStamm, True)
    End Sub

    ''' <summary>
    ''' Builds one Mandant element of the XML file; for Name "Muster" the database name becomes
    ''' X5_Muster.
    ''' </summary>
    Private Shared Function Mandant(ByVal Name As String) As String
        Return "<Mandant><Gruppe>PP32</Gruppe><MandantenName>" & Name & "</MandantenName><DBName>X5_" & Name &
               "</DBName><DBServerName>localhost\terrax5</DBServerName><DBUser>sa</DBUser><DBPassword>pw</DBPassword><DBPath /></Mandant>"
    End Function

    ''' <summary>
    ''' Returns an empty array while the log folder does not exist, so Assert.Single fails with a
    ''' count of zero instead of a DirectoryNotFoundException.
    ''' </summary>
    Private ReadOnly Property LogDateien() As String()
        Get
            Dim s As String = Path.Combine(msStamm, "ProgramData", "WELROLOR", "Log", "DaSi")
            Return If(Directory.Exists(s), Directory.GetFiles(s), New String() {})
        End Get
    End Property

    <Fact>
    Public Sub Sicherung_InEineDatei_AuftragSpeichernUndLaden()
        ' The job is saved by the first form and loaded by a second one, so the settings must
        ' survive a round trip through the file.
        Dim sAuftrag As String = Path.Combine(msStamm, "auftrag.buj")
        ImThread(Sub()
                     Dim ofrm As New frmBackup
                     ofrm.Show()
                     ' The controls are private and are reached by name through Feld; the test
                     ' fills the form the way a user would before pressing Start.
                     CType(Feld(ofrm, "lstOrdner"), ListBox).Items.Add(msDaten)
                     CType(Feld(ofrm, "chkEncrypt"), CheckBox).Checked = False
                     CType(Feld(ofrm, "rbDisk"), RadioButton).Checked = True
                     CType(Feld(ofrm, "txtPfad"), TextBox).Text = msZiel
                     ' Pressing Start must yield exactly one item from Beantworte, which is
                     ' answered with OK.
                     Assert.Single(Beantworte(DialogResult.OK, Sub() CType(Feld(ofrm, "cmdStart"), Button).PerformClick()))
                     Assert.Equal("Die Datensicherung wurde erfolgreich beendet.", CType(Feld(ofrm, "lblStatus"), Label).Text)
                     ' The job is saved after the backup, so it holds the form's state as set
                     ' above.
                     Assert.True(ofrm.SpeichereAuftrag(sAuftrag))
                     ofrm.Close()

                     ' A fresh form reads the file, so the checks below can't pass because of
                     ' state left in the first form.
                     ofrm = New frmBackup
                     ofrm.Show()
                     Assert.True(ofrm.LadeAuftrag(sAuftrag))
                     Assert.Equal({msDaten}, CType(Feld(ofrm, "lstOrdner"), ListBox).Items.Cast(Of String))
                     Assert.Equal(msZiel, CType(Feld(ofrm, "txtPfad"), TextBox).Text)
                     Assert.True(CType(Feld(ofrm, "rbDisk"), RadioButton).Checked)
                     Assert.False(CType(Feld(ofrm, "chkEncrypt"), CheckBox).Checked)
                     ofrm.Close()
                 End Sub)
        ' The archive is opened only after the UI thread has finished; it must contain an entry
        ' named OF.zip.
        Using z As New ZipFile(msZiel)
            Assert.Contains("OF.zip", z.Cast(Of ZipEntry).Select(Function(e) e.Name))
        End Using
        ' Backup, saving and loading together must leave exactly one log file.
        Assert.Single(LogDateien)
    End Sub

    <Fact>
    Public Sub SetMandanten_WaehltNurDieseMandantenAus()
        ImThread(Sub()
                     Dim ofrm As New frmBackup
                     ' GetX5Mandanten reads the two Mandanten from the constructor's XML file, and
                     ' SetMandanten is called before Show, so the form opens with the selection
                     ' already applied.
                     ofrm.SetMandanten(New clsBackup("").GetX5Mandanten(New ArrayList From {"2"}))
                     ofrm.Show()
                     Assert.Equal({"Beispiel"}, CType(Feld(ofrm, "clbMandanten"), CheckedListBox).CheckedItems.Cast(Of String))
                     ' moBackup is the form's own clsBackup; X5Catalogs holds Objects, so each one
                     ' goes through CStr and the list must be exactly {"2"}.
                     Assert.Equal({"2"}, CType(Feld(ofrm, "moBackup"), clsBackup).Config.X5Catalogs.Cast(Of Object).Select(Function(o) CStr(o)))
                     ofrm.Close()
                 End Sub)
    End Sub

    <Fact>
    Public Sub Ruecksicherung_EinerKasse()
        ' A register entry under HKLM with a Name and a database path; the Finally block deletes
        ' the key tree again.
        Const sSchluessel As String = "SOFTWARE\WELROLOR Data GmbH\Kasse\7"
        Dim sMdb As String = Path.Combine(msStamm, "kasse.mdb")
        ' The old content "alt" must be replaced by "neu" from the archive, which is checked at
        ' the end.
        File.WriteAllText(sMdb, "alt")
        Using k = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(sSchluessel)
            k.SetValue("Name", "Filiale")
            k.SetValue("DBPath", sMdb)
        End Using
        ' das Archiv, wie BackupX5POS es schreibt: POS<Name>.zip und <Name>.conf
        Dim sInhalt As String = Directory.CreateDirectory(Path.Combine(msStamm, "inhalt")).FullName
        Dim sPos As String = Directory.CreateDirectory(Path.Combine(msStamm, "pos")).FullName
        ' The new database content that the inner archive carries.
        File.WriteAllText(Path.Combine(sPos, "kasse.mdb"), "neu")
        Dim oFast As New FastZip
        ' With Name Filiale the inner archive is POSFiliale.zip, which follows the naming scheme
        ' in the comment above.
        oFast.CreateZip(Path.Combine(sInhalt, "POSFiliale.zip"), sPos, False, "")
        ' The record config says the entry is of type Kasse; the restore form is expected to list
        ' it as "Filiale (Kasse)".
        Dim oSatz As New clsSicherungsSatzConfig
        oSatz.Mandantenname = "Filiale"
        oSatz.Backupname = "Filiale.zip"
        oSatz.Backuptype = clsSicherungsSatzConfig.eType.Kasse
        oSatz.save(Path.Combine(sInhalt, "Filiale.conf"))
        ' The outer archive at msZiel then holds POSFiliale.zip and Filiale.conf, without a
        ' password.
        oFast.CreateZip(msZiel, sInhalt, False, "")
        ' wie der Benutzer: Main öffnet das Fenster wie beim Start mit /restore
        Dim oMain As Type = GetType(frmRestore).Assembly.GetType("WELROLOR.Datensicherungsassistent.modMain")
        ' mblnRestore and Main are non-public shared members of modMain, so reflection needs
        ' Static together with NonPublic.
        Const f As Reflection.BindingFlags = Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic
        ' Both are set by the timer handler on the UI thread and read after ImThread returns.
        Dim ofrm As frmRestore = Nothing
        Dim oFehler As Exception = Nothing
        Try
            ' With mblnRestore set, Main opens the restore window, as /restore would; the Finally
            ' block resets it so later runs of Main are not affected.
            oMain.GetField("mblnRestore", f).SetValue(Nothing, True)
            ImThread(Sub()
                         ' Main blocks while its window is open, so the window is driven by a
                         ' WinForms timer whose ticks run every 200 ms on that same thread.
                         Dim t As New Windows.Forms.Timer With {.Interval = 200}
                         AddHandler t.Tick, Sub()
                                                ofrm = Application.OpenForms.OfType(Of frmRestore).FirstOrDefault
                                                ' erst nach Load: es pumpt Nachrichten (moBackup_Progress), bevor es die Kassen listet
                                                If ofrm Is Nothing OrElse CType(Feld(ofrm, "cboKasse"), ComboBox).Items.Count = 0 Then Exit Sub
                                                ' Stopping first keeps the message boxes shown below
                                                ' from letting a new tick enter the handler again
                                                ' while their loops pump messages.
                                                t.Stop()
                                                Try
                                                    CType(Feld(ofrm, "txtArchiv"), TextBox).Text = msZiel
                                                    CType(Feld(ofrm, "chkEncrypt"), CheckBox).Checked = False
                                                    Assert.True(ofrm.LeseArchiv())
                                                    Assert.Equal({"Filiale (Kasse)"}, CType(Feld(ofrm, "clbSaetze"), CheckedListBox).CheckedItems.Cast(Of String))
                                                    Dim cbo As ComboBox = Feld(ofrm, "cboKasse")
                                                    Assert.Contains("Filiale", cbo.Items.Cast(Of String))
                                                    ' The register entry is chosen by the Name value
                                                    ' written to the registry above.
                                                    cbo.Text = "Filiale"
                                                    Assert.Single(Beantworte(DialogResult.OK, Sub() CType(Feld(ofrm, "cmdStart"), Button).PerformClick()))
                                                    Assert.Equal("Die Rücksicherung wurde erfolgreich beendet.", CType(Feld(ofrm, "lblStatus"), Label).Text)
                                                Catch ex As Exception
                                                    ' An exception thrown here would end up in Main's
                                                    ' message loop, so it is stored and thrown again
                                                    ' after ImThread returns.
                                                    oFehler = ex
                                                End Try
                                                ' Close is pressed even after a failure, so Main
                                                ' returns and the test can't hang.
                                                CType(Feld(ofrm, "cmdClose"), Button).PerformClick()
                                            End Sub
                         t.Start()
                         oMain.GetMethod("Main").Invoke(Nothing, Nothing)
                     End Sub)
            ' The new exception keeps the stored one as its inner exception, so its stack trace is
            ' not lost.
            If oFehler IsNot Nothing Then Throw New Exception(oFehler.Message, oFehler)
            ' nach "Schließen" gibt Main das Fenster frei; sonst räumt es Monos Finalizer beim Beenden ab (Exitcode 255)
            Assert.True(ofrm.IsDisposed)
            ' The file at the registry's DBPath must now hold the archive's content.
            Assert.Equal("neu", File.ReadAllText(sMdb))
            Assert.Single(LogDateien)
        Finally
            oMain.GetField("mblnRestore", f).SetValue(Nothing, False)
            Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(sSchluessel)
        End Try
    End Sub

    ''' <summary>
    ''' Startet das Programm wie ein Benutzer (mono exe Schalter) aus einer Kopie ohne Schalter im Pfad.
    ''' </summary>
    Private Function Starte(ByVal Parameter As String) As Process
        ' Every .dll and .exe from the test's base directory is copied to msStamm\prog, and the
        ' file association check looks for that path; overwriting lets the same test call this
        ' twice.
        Dim sProg As String = Directory.CreateDirectory(Path.Combine(msStamm, "prog")).FullName
        For Each f As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            If f.EndsWith(".dll") OrElse f.EndsWith(".exe") Then File.Copy(f, Path.Combine(sProg, Path.GetFileName(f)), True)
        Next
        ' The exe path is quoted because the temp path may contain spaces; Parameter is appended
        ' unquoted so it can carry several switches.
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(sProg, "WELROLORDatensicherungsassistent.exe") & """ " & Parameter)
        ' EnvironmentVariables can only be set when UseShellExecute is False.
        psi.UseShellExecute = False
        ' Sends Mono's event log to a folder under msStamm, where Ereignisse reads it.
        psi.EnvironmentVariables("MONO_EVENTLOG_TYPE") = "local:" & Path.Combine(msStamm, "eventlog")
        Return Process.Start(psi)
    End Function

    ''' <summary>
    ''' Joins all .log files below the event log folder; it returns "" while nothing has been
    ''' logged, so Contains checks fail instead of throwing.
    ''' </summary>
    Private Function Ereignisse() As String
        Dim s As String = Path.Combine(msStamm, "eventlog")
        If Not Directory.Exists(s) Then Return ""
        Return String.Join("", Directory.GetFiles(s, "*.log", SearchOption.AllDirectories).Select(AddressOf File.ReadAllText))
    End Function

    <Fact>
    Public Sub Run_SichertNachAuftrag_MitLogEreignisUndDateiverknuepfung()
        ' A job with the one data folder, no encryption and the disk target, saved as
        ' msStamm\auftrag.buj for /config.
        Dim oAuftrag As New clsOption
        oAuftrag.OtherFolders.Add(msDaten)
        oAuftrag.Encrypt = False
        oAuftrag.BackupPath = msZiel
        oAuftrag.SaveOptions(msStamm, "auftrag.buj")
        ' With /run the job must finish unattended, within 60 seconds and with exit code 0.
        Using p As Process = Starte("/run /config=" & Path.Combine(msStamm, "auftrag.buj"))
            Assert.True(p.WaitForExit(60000))
            Assert.Equal(0, p.ExitCode)
        End Using
        Assert.True(File.Exists(msZiel))
        Assert.Single(LogDateien)
        Assert.Contains("im Verbose Mode ausgeführt", Ereignisse)
        ' jeder Start verknüpft .buj mit diesem Programm
        Assert.Equal("tdDatensicherungsassistent", Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(".buj").GetValue(""))
        ' The open command must point into the prog copy, so the association follows the location
        ' of the started exe.
        Assert.Contains(Path.Combine(msStamm, "prog"), Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("tdDatensicherungsassistent\shell\open\command").GetValue("").ToString)

        ' ohne Auftrag: Eintrag im Ereignisprotokoll, dann die Fehlermeldung
        Using p As Process = Starte("/verbose")
            ' Fenster.Warte waits for this entry; the process must still be running afterwards
            ' because the error message is waiting for an answer, so it is killed.
            Fenster.Warte(Function() Ereignisse.Contains("101600000001"))
            Assert.False(p.HasExited)
            p.Kill()
        End Using
        ' The event log must also hold the error text.
        Assert.Contains("Es wurde keine Datei angegeben", Ereignisse)
    End Sub

    <Fact>
    Public Sub Tresor_SichertListetUndLoeschtEineSicherung()
        ' The file name the backup is expected to produce: the fixed prefix plus today's date as
        ' dd_MM_yyyy.
        Dim sName As String = "Datensicherung_von__" & Today.ToString("dd_MM_yyyy") & ".zip"
        ' The local folder behind the FTP user's directory; the file is deleted before and after
        ' the test so a leftover from an earlier run can't mask the result.
        Dim sDatei As String = Path.Combine("/srv/welrolor-ftp/users/welrolor", sName)
        Dim sAuftrag As String = Path.Combine(msStamm, "tresor.buj")
        File.Delete(sDatei)
        Try
            ImThread(Sub()
                         ' ohne "...": Starten und Speichern melden sich selbst am Tresor an
                         Dim ofrmBackup As New frmBackup
                         ofrmBackup.Show()
                         CType(Feld(ofrmBackup, "lstOrdner"), ListBox).Items.Add(msDaten)
                         CType(Feld(ofrmBackup, "rbTresor"), RadioButton).Checked = True
                         CType(Feld(ofrmBackup, "txtUser"), TextBox).Text = "welrolor"
                         ' First a wrong password: exactly one message, and no file may appear on
                         ' the server.
                         CType(Feld(ofrmBackup, "txtPasswort"), TextBox).Text = "falsch"
                         Assert.Single(Beantworte(DialogResult.OK, Sub() CType(Feld(ofrmBackup, "cmdStart"), Button).PerformClick()))
                         Assert.False(File.Exists(sDatei))
                         ' Then the right password, so the backup must now succeed.
                         CType(Feld(ofrmBackup, "txtPasswort"), TextBox).Text = "welrolor"
                         Assert.Single(Beantworte(DialogResult.OK, Sub() CType(Feld(ofrmBackup, "cmdStart"), Button).PerformClick()))
                         Assert.Equal("Die Datensicherung wurde erfolgreich beendet.", CType(Feld(ofrmBackup, "lblStatus"), Label).Text)
                         ' The saved job is loaded at the end to check which server address it
                         ' stores.
                         Assert.True(ofrmBackup.SpeichereAuftrag(sAuftrag))
                         ofrmBackup.Close()

                         Dim ofrm As New frmFileManager
                         ofrm.Show()
                         CType(Feld(ofrm, "txtUser"), TextBox).Text = "welrolor"
                         CType(Feld(ofrm, "txtPassword"), TextBox).Text = "welrolor"
                         ' Button1 logs in and fills dgvData with the user's backups.
                         CType(Feld(ofrm, "Button1"), Button).PerformClick()
                         Dim dgv As DataGridView = Feld(ofrm, "dgvData")
                         ' Single requires exactly one row whose first cell is today's file name.
                         Dim oZeile As DataGridViewRow = dgv.Rows.Cast(Of DataGridViewRow).Single(Function(r) CStr(r.Cells(0).Value) = sName)
                         ' The selection is cleared first so that the delete acts on this row
                         ' only.
                         dgv.ClearSelection()
                         oZeile.Selected = True
                         Assert.Single(Beantworte(DialogResult.Yes, Sub() CType(Feld(ofrm, "SicherungEntfernenToolStripMenuItem"), ToolStripMenuItem).PerformClick()))
                         Assert.DoesNotContain(sName, dgv.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)))
                         ofrm.Close()
                     End Sub)
            ' Deleting in the file manager must also remove the file from the server folder.
            Assert.False(File.Exists(sDatei))
            Dim oAuftrag As New clsOption
            oAuftrag.LoadOptions(sAuftrag)
            ' The job must store this fixed server address even though no server was typed into
            ' the form.
            Assert.Equal("ftp://backup3.datentresor.example", oAuftrag.FTPServer)
        Finally
            ' Also runs after a failed assertion, so the file never stays on the server.
            File.Delete(sDatei)
        End Try
    End Sub

    <Fact>
    Public Sub Check_PrueftDieFTPVerbindung()
        ImThread(Sub()
                     Dim ofrm As New CheckFunctionality
                     ofrm.Show()
                     CType(Feld(ofrm, "txtFTPServer"), TextBox).Text = "localhost"
                     CType(Feld(ofrm, "txtFTPUser"), TextBox).Text = "welrolor"
                     CType(Feld(ofrm, "txtFTPPW"), TextBox).Text = "falsch"
                     Dim cmd As Button = Feld(ofrm, "cmdCheckFTP")
                     ' With a wrong password at least one message must appear, and the path box
                     ' stays disabled.
                     Assert.NotEmpty(Beantworte(DialogResult.OK, Sub() cmd.PerformClick()))
                     Assert.False(CType(Feld(ofrm, "txtFTPPath"), TextBox).Enabled)
                     CType(Feld(ofrm, "txtFTPPW"), TextBox).Text = "welrolor"
                     ' With the right password no message may appear at all, and the path box is
                     ' enabled and set to the root "/".
                     Assert.Empty(Beantworte(DialogResult.OK, Sub() cmd.PerformClick()))
                     Assert.True(CType(Feld(ofrm, "txtFTPPath"), TextBox).Enabled)
                     Assert.Equal("/", CType(Feld(ofrm, "txtFTPPath"), TextBox).Text)
                     ofrm.Close()
                 End Sub)
    End Sub

    <Fact>
    Public Sub Check_FTPTestOhneBenutzer_LaesstKeineTestdateiZurueck()
        ' die Dateien von GetTempFileName
        Dim vorher As String() = Directory.GetFiles(Path.GetTempPath, "tmp*.tmp")
        ' Nothing else may create tmp*.tmp files while this test runs, or the comparison at the
        ' end fails.
        ImThread(Sub()
                     Dim ofrm As New CheckFunctionality
                     ofrm.Show()
                     CType(Feld(ofrm, "txtFTPServer"), TextBox).Text = "localhost"
                     ' ohne Benutzername bricht schon der erste Upload ab: Fehlermeldungen, dann "Abbruch Fehler"
                     Assert.NotEmpty(Beantworte(DialogResult.OK, Sub() CType(Feld(ofrm, "Button1"), Button).PerformClick()))
                     ofrm.Close()
                 End Sub)
        ' The list of temp files must be exactly the same as before, so a test file created for
        ' the upload must be deleted even when the upload aborts.
        Assert.Equal(vorher, Directory.GetFiles(Path.GetTempPath, "tmp*.tmp"))
    End Sub

    <Fact>
    Public Sub FTPBrowser_MitDateien_WaehltUndLoeschtDieZweiteSicherung()
        ' zwei Sicherungen im Ordner des FTP Benutzers
        Const sOrdner As String = "/users/welrolor"
        ' Random names keep runs apart; the a/b suffix tells the two files apart.
        Dim sA As String = Guid.NewGuid.ToString("N") & "a.zip"
        Dim sB As String = Guid.NewGuid.ToString("N") & "b.zip"
        For Each s As String In {sA, sB}
            ' The files are written directly into the folder the FTP server serves for the user,
            ' each with its own name as content.
            File.WriteAllText("/srv/welrolor-ftp" & sOrdner & "/" & s, s)
        Next
        Try
            ImThread(Sub()
                         Dim oBackup As New clsBackup("")
                         ' Only FTP is enabled, with a valid login; the browser gets this
                         ' clsBackup as its connection settings.
                         oBackup.Config.OnDisk = False
                         oBackup.Config.FTP = True
                         oBackup.Config.FTPServer = "localhost"
                         oBackup.Config.FTPUser = "welrolor"
                         oBackup.Config.FTPPasswort = "welrolor"
                         ' A visible owner for ShowDialog.
                         Dim oEltern As New Form
                         oEltern.Show()
                         Dim oFehler As Exception = Nothing
                         ' ShowDialog blocks, so, as in the restore test, the dialog is driven by
                         ' a timer on the same thread.
                         Dim t As New Windows.Forms.Timer With {.Interval = 200}
                         AddHandler t.Tick, Sub()
                                                Dim ofrm As frmftpBrowser = Application.OpenForms.OfType(Of frmftpBrowser).FirstOrDefault
                                                ' Waits until the dialog is visible and so can take
                                                ' input.
                                                If ofrm Is Nothing OrElse Not ofrm.Visible Then Exit Sub
                                                t.Stop()
                                                Try
                                                    Dim lst As ListBox = Feld(ofrm, "lstDirectorys")
                                                    ' wie der Benutzer: ein Klick auf jeden Ordner, dann auf beide Sicherungen
                                                    For Each sEintrag As String In {"users", "welrolor", sA, sB}
                                                        lst.SelectedItem = sEintrag
                                                    Next
                                                    ' txtPath holds the full path of the last selected
                                                    ' file.
                                                    Assert.Equal(sOrdner & "/" & sB, CType(Feld(ofrm, "txtPath"), TextBox).Text)
                                                    ' Doppelklick auf die gewählte Sicherung
                                                    GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(lst, {EventArgs.Empty})
                                                    Assert.Equal(sOrdner & "/" & sB, CType(Feld(ofrm, "txtPath"), TextBox).Text)
                                                    ' Deletes sB after the confirmation is answered with
                                                    ' Yes.
                                                    Assert.Single(Beantworte(DialogResult.Yes, Sub() CType(Feld(ofrm, "DatensicherungEntfernenToolStripMenuItem"), ToolStripMenuItem).PerformClick()))
                                                    ' sA is selected last, so OK must return its path.
                                                    lst.SelectedItem = sA
                                                Catch ex As Exception
                                                    oFehler = ex
                                                End Try
                                                ' OK is pressed even after a failure, so ShowDialog
                                                ' returns.
                                                CType(Feld(ofrm, "cmdOK"), Button).PerformClick()
                                            End Sub
                         t.Start()
                         ' This ShowDialog takes the owner, the clsBackup and a flag, and returns
                         ' the chosen path.
                         Dim sGewaehlt As String = New frmftpBrowser().ShowDialog(oEltern, oBackup, True)
                         oEltern.Close()
                         If oFehler IsNot Nothing Then Throw New Exception(oFehler.Message, oFehler)
                         Assert.Equal(sOrdner & "/" & sA, sGewaehlt)
                     End Sub)
            ' Only the deleted file is gone; the other one must still be on the server.
            Assert.False(File.Exists("/srv/welrolor-ftp" & sOrdner & "/" & sB))
            Assert.True(File.Exists("/srv/welrolor-ftp" & sOrdner & "/" & sA))
        Finally
            ' Deleting a file that no longer exists does not throw, so both names can simply be
            ' deleted.
            For Each s As String In {sA, sB}
                File.Delete("/srv/welrolor-ftp" & sOrdner & "/" & s)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub Registryleser_ZeigtDieWerteEinesSchluessels()
        ' A test key under HKCU with the subkey Einstellungen, which holds one value.
        Const sPfad As String = "Software\WELROLOR Assistent Test"
        Using k = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(sPfad & "\Einstellungen")
            k.SetValue("Sprache", "Deutsch")
        End Using
        Try
            ImThread(Sub()
                         Dim ofrm As New Form1
                         ofrm.Show()
                         Dim tv As TreeView = Feld(ofrm, "tvRegistry")
                         ' The tree must have five root nodes; the walk below starts at index 1,
                         ' so that node must be the one that holds HKCU's subkeys.
                         Assert.Equal(5, tv.Nodes.Count)
                         Dim oKnoten As TreeNode = tv.Nodes(1)
                         ' The walk takes Software, then "WELROLOR Assistent Test", then
                         ' Einstellungen; each step finds the child case-insensitively and calls
                         ' LoadKey on it, because First finds a child only once its parent has
                         ' been loaded.
                         For Each sTeil As String In sPfad.Split("\"c).Concat({"Einstellungen"})
                            oKnoten = oKnoten.Nodes.Cast(Of TreeNode).First(Function(n) String.Equals(n.Text, sTeil, StringComparison.OrdinalIgnoreCase))
                            ofrm.GetType.GetMethod("LoadKey", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(ofrm, {oKnoten})
                         Next
                         ' The value is listed as one item whose text is name and value joined by
                         ' a space.
                         Assert.Equal({"Sprache Deutsch"}, CType(Feld(ofrm, "lstView"), ListView).Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
                         ' Beenden must close the form and also dispose it.
                         CType(Feld(ofrm, "BeendenToolStripMenuItem"), ToolStripMenuItem).PerformClick()
                         Assert.True(ofrm.IsDisposed)
                     End Sub)
        Finally
            ' Removes the whole test key, together with its subkey.
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(sPfad)
        End Try
    End Sub

End Class
