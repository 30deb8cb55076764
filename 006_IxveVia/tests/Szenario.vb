Imports System.Reflection
Imports WELROLOR.Tools

''' <summary>
''' The child process of WizardTests: runs the Szenario args(0) and drives frmMain through its controls. Its start
''' folder is the test output folder with the sample install medium. Message boxes and dialogs are answered by timers.
''' </summary>
Public Module Szenario

    ''' <summary>
    ''' This is read once when the module starts. File names are appended with no separator
    ''' throughout this module.
    ''' </summary>
    Private ReadOnly SP As String = Global.IxveVia.Main.StartupPath()

    <STAThread>
    Function Main(ByVal args() As String) As Integer
        Try
            ' args(0) must name a public parameterless Sub of this module. Reflection wraps any
            ' exception thrown inside it, including assertion failures and timeouts, in
            ' TargetInvocationException.
            GetType(Szenario).GetMethod(args(0)).Invoke(Nothing, Nothing)
            Return 0
        Catch ex As TargetInvocationException
            ' The inner exception is the scenario's own failure. It is written to stderr and the
            ' process exits with 1, while success exits with 0.
            Console.Error.WriteLine(ex.InnerException.ToString)
            Return 1
        End Try
    End Function

#Region "Helpers"
    Private Sub Warte(ByVal bedingung As Func(Of Boolean), ByVal strWas As String)
        ' The condition is polled every 20 ms for at most 90 seconds, then a TimeoutException
        ' naming strWas is thrown. DoEvents pumps messages on this thread so that forms, timers
        ' and marshalled callbacks keep running while the test waits.
        Dim dtEnde As Date = Now.AddSeconds(90)
        Do Until bedingung()
            If Now > dtEnde Then Throw New TimeoutException(strWas)
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>Runs aktion on each form of that type that shows up (bImmer) or on the first one.</summary>
    Private Sub Bei(ByVal strForm As String, ByVal aktion As Action(Of Form), Optional ByVal bImmer As Boolean = False)
        Dim erledigt As New HashSet(Of Form)
        ' This is a WinForms timer, so its Tick runs on this thread and only while messages are
        ' pumped, for example by Warte or by a modal dialog's own loop.
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
                                   ' HashSet.Add returns False for a form already handled, so each
                                   ' form is acted on at most once. Only one form is handled per
                                   ' tick.
                                   If f.GetType.Name = strForm AndAlso f.Visible AndAlso erledigt.Add(f) Then
                                       ' For a one-time action, the timer stops before aktion
                                       ' runs. No later form is handled, even while aktion is
                                       ' still blocked in a dialog.
                                       If Not bImmer Then t.Stop()
                                       aktion(f)
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
    End Sub

    ''' <summary>Answers every message box with antwort; returns the list that gets their texts.</summary>
    Private Function Beantworte(ByVal antwort As DialogResult) As List(Of String)
        Dim arTexte As New List(Of String)
        Bei("MessageBoxForm", Sub(f)
                                  ' The box's text is read from its non-public field msgbox_text.
                                  ' Setting DialogResult on the modal box closes it with that
                                  ' answer.
                                  arTexte.Add(CStr(f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                                  f.DialogResult = antwort
                              End Sub, True)
        ' The list fills later, as boxes appear. Callers must check it only after the action that
        ' shows them.
        Return arTexte
    End Function

    Private Sub Ereignis(ByVal c As Control, ByVal strMethode As String, ByVal e As EventArgs)
        ' The method is looked up by name with a parameter of exactly e's runtime type. For
        ' example, LinkLabelLinkClickedEventArgs selects OnLinkClicked. Calling an On method
        ' raises the event as a user action would.
        c.GetType.GetMethod(strMethode, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType}, Nothing).Invoke(c, {e})
    End Sub

    Private Function Zustand(ByVal strDatei As String) As String
        ' The folder comes from WELROLOR_STUBS_STATE. The call waits up to 90 seconds for the file
        ' to appear before reading it.
        Dim strPfad As String = Path.Combine(Environment.GetEnvironmentVariable("WELROLOR_STUBS_STATE"), strDatei)
        Warte(Function() File.Exists(strPfad), strDatei)
        Return File.ReadAllText(strPfad)
    End Function

    Private Function Programme() As String
        ' On a 64-bit system, the expected install locations are under the x86 program folder.
        Return If(clsWindows.Is64BitSystem, clsPath.ProgrammFilesX86, clsPath.ProgrammFiles)
    End Function

    ''' <summary>Opens the wizard on step 0, once the Windows update check has reported.</summary>
    Private Function Oeffne() As frmMain
        Dim f As New frmMain
        ' The form is shown modelessly, and Warte pumps messages until the update check has
        ' written a label text beginning with "Es sind".
        f.Show()
        Warte(Function() f.lblWinUpdateInfo.Text.StartsWith("Es sind"), "Windows Update Prüfung")
        Return f
    End Function

    Private Function BisSchritt1() As frmMain
        Dim f As frmMain = Oeffne()
        ' All three boxes are needed before Forward is enabled, as Schritt0 shows.
        f.chkAntivirusInfoGelesen.Checked = True
        f.chkAGB.Checked = True
        f.CHKEula.Checked = True
        f.TdAssist1.ForwardButton.PerformClick()
        ' After LifeMode moves the controls, Label9's Parent is the wizard panel of step 1. Its
        ' Visible property tells which step is shown.
        Assert.True(f.Label9.Parent.Visible)
        Return f
    End Function

    Private Function BisSchritt2() As frmMain
        Dim f As frmMain = BisSchritt1()
        f.rbLicDemo.Checked = True
        f.TdAssist1.ForwardButton.PerformClick()
        Assert.True(f.GroupBox1.Parent.Visible)
        Return f
    End Function

    ''' <summary>The licence check of step 2 stays closed: the test itself moves on; step 3 goes on to 4 by itself.</summary>
    Private Function BisSchritt4() As frmMain
        Dim f As frmMain = BisSchritt2()
        ' NextStep does not check ForwardEnabled, so it gets past the disabled Forward button of
        ' step 2. One call from step 2 lands on step 4, whose page contains Label3.
        f.TdAssist1.NextStep()
        Assert.True(f.Label3.Parent.Visible)
        Return f
    End Function

    Private Function Mandanten(ByVal f As frmMain) As String
        ' marMandanten is a non-public ArrayList. Its entries are read late-bound.
        Dim arMandanten As ArrayList = GetType(frmMain).GetField("marMandanten", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
        ' The fields of each entry are joined with "|" and the entries with ";". An empty password
        ' gives "||", as in "2|registrymandant|X5REG|sa||regserver\terrax5".
        Return String.Join(";", arMandanten.Cast(Of Object).Select(Function(m) String.Join("|", m.MandantID, m.MandantName, m.DBName, m.DBUser, m.DBPAssword, m.DBServername)))
    End Function
#End Region

    Public Sub Starter()
        ' install.exe on the medium: it is started, the wizard does not open
        File.Copy(SP & "CDTools.exe", SP & "install.exe", True)
        Try
            Global.IxveVia.Main.Run()
            Assert.Contains("install.exe", Zustand("started.txt"))
            Assert.Empty(Application.OpenForms)
        Finally
            File.Delete(SP & "install.exe")
        End Try
        ' otherwise the wizard opens with the title of DVDinfo.xml
        Dim strTitel As String = ""
        ' The timer is started before the second Run, so it can read the title of the wizard that
        ' Run opens and close it.
        Bei("frmMain", Sub(f)
                           strTitel = f.Text
                           f.Close()
                       End Sub)
        Global.IxveVia.Main.Run()
        Assert.Equal("WELROLOR Installation 24.3", strTitel)
    End Sub

    Public Sub OhneCDInfo()
        ' an unreadable DVDinfo.xml: the message is shown and the wizard opens all the same
        Dim strCDInfo As String = SP & "DVDinfo.xml"
        ' The original bytes are kept and written back in Finally, so later scenarios get the real
        ' DVDinfo.xml.
        Dim abCDInfo As Byte() = File.ReadAllBytes(strCDInfo)
        ' The XML is left unclosed, so it cannot be parsed.
        File.WriteAllText(strCDInfo, "<DVDinfo><info>")
        Try
            Dim arMeldungen As List(Of String) = Beantworte(DialogResult.OK)
            Dim f As frmMain = Oeffne()
            Assert.True(f.Visible)
            ' Exactly one message box must have been answered by the time the update check has
            ' reported.
            Assert.Single(arMeldungen)
        Finally
            File.WriteAllBytes(strCDInfo, abCDInfo)
        End Try
    End Sub

    Public Sub DebugLog()
        BisSchritt1()
        ' Single throws unless exactly one debug window is open after step 1.
        Dim dbg As frmDebug = Application.OpenForms.OfType(Of frmDebug).Single
        Assert.Contains("Es wurden keine Installierten Lizenzen gefunden!", dbg.ListBox1.Items.Cast(Of String))
        Dim arMeldungen As List(Of String) = Beantworte(DialogResult.OK)
        ' Button1 is expected to write the log to the desktop and then confirm the path in a
        ' message box, which Beantworte answers.
        dbg.Button1.PerformClick()
        Assert.Contains("Es wurden keine Installierten Lizenzen gefunden!", File.ReadAllText(Path.Combine(clsPath.Desktop, "WELROLOR Installationsprotokoll.txt")))
        Assert.StartsWith("Das Log ist unter", arMeldungen.Single)
    End Sub

    Public Sub Schritt0()
        ' The value is read from the environment by this process, so it is set before the form is
        ' created.
        Environment.SetEnvironmentVariable("WINDOWSUPDATE_PENDING", "2")
        Dim f As frmMain = Oeffne()
        Assert.StartsWith("Es sind Windows Updates verfügbar.", f.lblWinUpdateInfo.Text)
        f.chkAntivirusInfoGelesen.Checked = True
        f.chkAGB.Checked = True
        ' With only two of the three boxes ticked, Forward stays disabled. Unticking any one of
        ' them disables it again.
        Assert.False(f.TdAssist1.ForwardEnabled)
        f.CHKEula.Checked = True
        Assert.True(f.TdAssist1.ForwardEnabled)
        f.chkAGB.Checked = False
        Assert.False(f.TdAssist1.ForwardEnabled)

        Dim strVertrag As String = ""
        ' The watcher is set up before the link click, because the contract dialog may block until
        ' the timer reads its text and closes it.
        Bei("dlgVertrag", Sub(d)
                              strVertrag = CType(d, dlgVertrag).txtVertrag.Text
                              d.Close()
                          End Sub)
        Ereignis(f.LinkLabel2, "OnLinkClicked", New LinkLabelLinkClickedEventArgs(f.LinkLabel2.Links(0)))
        Assert.StartsWith("Lizenzvereinbarung für Endbenutzer", strVertrag)
    End Sub

    Public Sub Schritt0UpdatePruefung()
        ' the Windows Update Agent fails: the check still ends, and its report reaches the controls on the form's thread
        Environment.SetEnvironmentVariable("WINDOWSUPDATE_PENDING", "keine Zahl")
        Dim arThreads As New List(Of Integer)
        Dim f As New frmMain
        ' The handler is attached before Show so that the first text change is caught. Each change
        ' records the thread it ran on, and all of them must be this test's thread, which created
        ' the form.
        AddHandler f.lblWinUpdateInfo.TextChanged, Sub() arThreads.Add(Threading.Thread.CurrentThread.ManagedThreadId)
        f.Show()
        Warte(Function() f.lblWinUpdateInfo.Text.StartsWith("Es sind"), "Windows Update Prüfung")
        Assert.StartsWith("Es sind Windows Updates verfügbar.", f.lblWinUpdateInfo.Text)
        Assert.All(arThreads, Sub(i) Assert.Equal(Threading.Thread.CurrentThread.ManagedThreadId, i))
    End Sub

    Public Sub Schritt1()
        Dim f As frmMain = BisSchritt1()
        ' licence CD: "Abbruch" in the waiting window keeps the wizard on step 1
        f.rbLicFromCD.Checked = True
        ' Button2 is the "Abbruch" button of the waiting window. Clicking it leads to exactly one
        ' message, and the wizard stays on step 1.
        Bei("frmWaitForLicCD", Sub(w) CType(w, frmWaitForLicCD).Button2.PerformClick())
        Dim arMeldungen As List(Of String) = Beantworte(DialogResult.OK)
        f.TdAssist1.ForwardButton.PerformClick()
        Assert.Equal({"Es konnte keine Lizenz von der Lizenz CD installiert werden."}, arMeldungen)
        Assert.True(f.Label9.Parent.Visible)
        ' demo: the licence file of the medium goes into the three licence folders
        f.rbLicDemo.Checked = True
        f.TdAssist1.ForwardButton.PerformClick()
        For Each strOrdner As String In {clsPath.SystemOrdner, clsPath.SystemOrdnerX64, clsPath.WELROLORLicensePath}
            ' The copies are compared by text with the medium's TDCNVDRV.SYS, under the lower-case
            ' name tdcnvdrv.sys.
            Assert.Equal(File.ReadAllText(SP & "TDCNVDRV.SYS"), File.ReadAllText(Path.Combine(strOrdner, "tdcnvdrv.sys")))
        Next
    End Sub

    Public Sub Schritt2()
        Dim f As frmMain = BisSchritt2()
        Assert.Equal("Die Lizenz gilt nicht für dieses Installationsmedium.", f.lblLicFailure.Text)
        Assert.False(f.TdAssist1.ForwardEnabled)
        ' PerformClick on the disabled button raises no Click, so the step-2 page stays visible.
        f.TdAssist1.ForwardButton.PerformClick()
        Assert.True(f.GroupBox1.Parent.Visible)
    End Sub

    Public Sub SpracheUndEnde()
        Dim strEnglisch As String = SP & "language/english.lng"
        ' The English file is a copy of the German one with its language tag renamed and only the
        ' antivirus text translated. A changed checkbox text therefore proves that the language
        ' switch happened.
        File.WriteAllText(strEnglisch, File.ReadAllText(SP & "language/german.lng").Replace("german>", "english>").Replace("Ich habe den Hinweis zu Antivirenprogrammen gelesen.", "I have read the note on antivirus programs."))
        Try
            Dim f As frmMain = Oeffne()
            f.cmbLanguage.SelectedItem = "english"
            Assert.Equal("I have read the note on antivirus programs.", f.chkAntivirusInfoGelesen.Text)
            Dim arMeldungen As List(Of String) = Beantworte(DialogResult.Yes)
            ' Answering Yes to the cancel question must hide the form. Warte then waits for that.
            Ereignis(f.lblEnd, "OnClick", EventArgs.Empty)
            Assert.Equal({"Wollen Sie die Installation wirklich abbrechen?"}, arMeldungen)
            Warte(Function() Not f.Visible, "Ende")
        Finally
            File.Delete(strEnglisch)
        End Try
    End Sub

    Public Sub Schritt3()
        Dim f As frmMain = BisSchritt4()
        ' The top-level nodes must appear in this order: X5, the SQL Server and the backup
        ' assistant. Later scenarios address them by index.
        Assert.Equal({"WELROLOR X5", "MS SQL Server 2008 Express Edition", "WELROLOR Datensicherungsassistent"}, f.trvProgramsToInstall.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        ' the web installation (local web server) has patch level 4, the medium 3
        Assert.True(f.gpInetInstall.Visible)
    End Sub

    Public Sub InstallierteProgramme()
        ' the setups of the medium install X5 and the SQL Server; the program search of step 3 finds both
        For Each strParameter As String In {"""WELROLOR\X5"" WELROLORX5.exe", "/Q /instancename=""TERRAX5"""}
            ' Each setup run is awaited, so both installs are in place before the search runs.
            Process.Start(SP & "install/setup.exe", strParameter).WaitForExit()
        Next
        Dim f As frmMain = Oeffne()
        Dim ds As DataSet = GetType(frmMain).GetMethod("SearchInstalledProgramms", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, Nothing)
        ' Each row becomes "progid IsInstalled", for example "1 True".
        Assert.Equal({"1 True", "2 True", "3 False"}, ds.Tables("programs").Rows.Cast(Of DataRow).Select(Function(r) r("progid") & " " & r("IsInstalled")))
    End Sub

    Public Sub Schritt4()
        Dim f As frmMain = BisSchritt4()
        Dim nodeX5 As TreeNode = f.trvProgramsToInstall.Nodes(0)
        Dim nodeZusatz As TreeNode = nodeX5.Nodes.Add("Zusatz")
        nodeZusatz.Checked = True
        ' The point lies 2 px inside nodeX5's bounds, so the HitTest in the MouseUp handler finds
        ' nodeX5. The same arguments are reused for both calls.
        Dim e As New MouseEventArgs(MouseButtons.Left, 1, nodeX5.Bounds.X + 2, nodeX5.Bounds.Y + 2, 0)
        ' Calling OnMouseUp does not toggle the check box, so the state is set first. Ticking the
        ' parent leaves the child alone, and unticking it clears the child.
        nodeX5.Checked = True
        Ereignis(f.trvProgramsToInstall, "OnMouseUp", e)
        Assert.True(nodeZusatz.Checked)
        nodeX5.Checked = False
        Ereignis(f.trvProgramsToInstall, "OnMouseUp", e)
        Assert.False(nodeZusatz.Checked)
    End Sub

    Public Sub Schritt5und6()
        ' an X5 client in the registry
        Using key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("software\Welrolor Data gmbh\Mandanten\PP32")
            ' Client ID002 is expected to become MandantID 2, with its database settings under
            ' PP32002. The name comes back in lower case.
            key.SetValue("ID002", "Registrymandant")
        End Using
        Using key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("software\Welrolor Data gmbh\PP32002\DBres")
            key.SetValue("DBName", "X5REG")
            key.SetValue("DBUser", "sa")
            key.SetValue("DBServerName", "regserver\terrax5")
        End Using
        Dim f As frmMain = BisSchritt4()
        f.trvProgramsToInstall.Nodes(0).Checked = True
        f.TdAssist1.NextStep()
        Assert.True(f.Label7.Parent.Visible)
        Assert.Equal("2|registrymandant|X5REG|sa||regserver\terrax5", Mandanten(f))
        ' the summary lists X5 with the SQL Server it requires and its add-on
        Assert.Equal("Zu installierende Komponenten:" & vbLf & vbTab & "MS SQL Server 2008 Express Edition" & vbLf & vbLf & "WELROLOR X5" & vbLf & vbTab & "WELROLOR X5 Druckserver" & vbLf, f.txtZusammenfassung.Text.Replace(vbCr, ""))

        ' the config file, as the wizard writes it, comes before the registry; back from 6 lands on 4
        Dim strIni As String = Path.Combine(clsPath.GemeinsameDokumente, "Welrolor", "WELROLORDataConfig.ini")
        Directory.CreateDirectory(Path.GetDirectoryName(strIni))
        File.WriteAllLines(strIni, {"[2147483646]", "software\Welrolor Data gmbh\Mandanten\PP32\ID001=Testmandant",
                                    "software\Welrolor Data gmbh\PP32001\DBres\DBName=X5",
                                    "software\Welrolor Data gmbh\PP32001\DBres\DBUser=sa",
                                    "software\Welrolor Data gmbh\PP32001\DBres\DBPassword=" & Global.IxveVia.Main.Crypt("Geheim", Environment.MachineName, True),
                                    "software\Welrolor Data gmbh\PP32001\DBres\DBServerName=server\terrax5"})
        ' BackStep from step 6 lands on step 4, whose page contains Label3. The NextStep that
        ' follows reads the clients again, and the ini file now wins over the registry.
        f.TdAssist1.BackStep()
        Assert.True(f.Label3.Parent.Visible)
        f.TdAssist1.NextStep()
        Assert.Equal("1|testmandant|X5|sa|Geheim|server\terrax5", Mandanten(f))
    End Sub

    Public Sub ZusatzJeMandant()
        ' X5's print server is installed for each client and once for the server, each once (the program search of a
        ' licensed step 3 is put in by the test)
        Using key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("software\Welrolor Data gmbh\Mandanten\PP32")
            key.SetValue("ID002", "Registrymandant")
        End Using
        Using key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("software\Welrolor Data gmbh\PP32002\DBres")
            key.SetValue("DBName", "X5REG")
        End Using
        Dim f As frmMain = BisSchritt4()
        ' The non-public modsProgrammsCanInstall is filled with the search result, standing in for
        ' the program search of a licensed step 3.
        GetType(frmMain).GetField("modsProgrammsCanInstall", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(f, GetType(frmMain).GetMethod("SearchInstalledProgramms", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, Nothing))
        f.trvProgramsToInstall.Nodes(0).Checked = True
        f.TdAssist1.NextStep()
        Dim dtInstall As DataTable = GetType(frmMain).GetField("modtInstall", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
        ' Two rows are expected for progid 9. The first parameter is a space followed by two quote
        ' characters, and the second is empty.
        Assert.Equal({" """"", ""}, dtInstall.Select("progid = '9'").Select(Function(r) r("parameter")))
    End Sub

    Public Sub FirewallSQLNurX86()
        ' the SQL Server lies only under Program Files (x86): the port rule is made all the same
        Dim f As frmMain = BisSchritt4()
        ' Node 1 is the SQL Server, by the order checked in Schritt3.
        f.trvProgramsToInstall.Nodes(1).Checked = True
        ' the setup stand-in puts the shared SQL Server folder into Program Files too; it goes as soon as it is there
        Dim strGemeinsam As String = Path.Combine(clsPath.ProgrammFiles, "Microsoft SQL Server")
        Dim t As New Timer With {.Interval = 50}
        ' Every 50 ms the shared folder in Program Files is deleted as soon as it exists, so the
        ' SQL Server remains only under the x86 folder.
        AddHandler t.Tick, Sub() If Directory.Exists(strGemeinsam) Then Directory.Delete(strGemeinsam, True)
        t.Start()
        f.TdAssist1.NextStep()
        ' The two steps lead to the page containing Label11, and the install runs on the way
        ' there.
        f.TdAssist1.NextStep()
        Assert.True(f.Label11.Parent.Visible)
        Assert.False(Directory.Exists(strGemeinsam))
        Assert.Contains("localport=11433", Zustand("firewall.txt"))
    End Sub

    Public Sub Verbindungstext()
        ' Windows authentication with a database
        Dim f As New frmMain
        ' The arguments are server, user, an empty password, database and True. The expected
        ' string uses integrated security.
        Assert.Equal("Data Source=server\terrax5; Database=X5; User Id=sa;Integrated Security=SSPI;", GetType(frmMain).GetMethod("GetSQLConnectionstring", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {"server\terrax5", "sa", "", "X5", True}))
    End Sub

    Public Sub Schritt7()
        ' The shared Welrolor folder is created in advance, because the config file is expected to
        ' be written there.
        Directory.CreateDirectory(Path.Combine(clsPath.GemeinsameDokumente, "Welrolor"))
        Dim f As frmMain = BisSchritt4()
        f.trvProgramsToInstall.Nodes(0).Checked = True
        f.trvProgramsToInstall.Nodes(2).Checked = True
        f.TdAssist1.NextStep()
        f.TdAssist1.NextStep()
        Assert.True(f.Label11.Parent.Visible)
        For Each strDatei As String In {"WELROLOR/X5/WELROLORX5.exe", "WELROLOR/Laufzeit/WELROLORLaufzeit.dll",
                                        "WELROLOR/WELROLOR Datensicherungsassistent/WELROLORDatensicherungsassistent.exe",
                                        "Microsoft SQL Server/MSSQL10.TERRAX5/MSSQL/Binn/sqlservr.exe"}
            Assert.True(File.Exists(Path.Combine(Programme, strDatei)), strDatei)
        Next
        ' The server name in the config file is the host name followed by \terrax5.
        Assert.Contains("DBServerName=" & WELROLOR.Network.clsNetwork.GetHostName & "\terrax5", File.ReadAllText(Path.Combine(clsPath.GemeinsameDokumente, "Welrolor", "WELROLORDataConfig.ini")))
        ' X5_MANDANTEN_DATEI names the client file, which must contain the test client.
        Assert.Contains("<MandantenName>X5 Testdaten</MandantenName>", File.ReadAllText(Environment.GetEnvironmentVariable("X5_MANDANTEN_DATEI")))
        Dim strFirewall As String = Zustand("firewall.txt")
        For Each strRegel As String In {"name=WELROLOR SQL Server", "localport=11433", "name=WELROLORDatensicherungsassistent"}
            Assert.Contains(strRegel, strFirewall)
        Next
    End Sub

    Public Sub Schritt7Download()
        Dim f As frmMain = BisSchritt4()
        f.trvProgramsToInstall.Nodes(2).Checked = True
        ' With CheckBox1 ticked, setup.exe is expected in Temp\WELROLORInstall as a byte-for-byte
        ' copy of the medium's setup.
        f.CheckBox1.Checked = True
        f.TdAssist1.NextStep()
        f.TdAssist1.NextStep()
        Assert.Equal(File.ReadAllBytes(SP & "install/setup.exe"), File.ReadAllBytes(Path.Combine(clsPath.Temp, "WELROLORInstall", "setup.exe")))
        Assert.True(File.Exists(Path.Combine(Programme, "WELROLOR/WELROLOR Datensicherungsassistent/WELROLORDatensicherungsassistent.exe")))
    End Sub

    Public Sub Schritt8()
        Dim f As frmMain = BisSchritt4()
        ' With no program ticked, two steps still reach the final page.
        f.TdAssist1.NextStep()
        f.TdAssist1.NextStep()
        Assert.True(f.Label11.Parent.Visible)
        ' cmdTools2 starts CDTools.exe from the start folder, and the stub records that start in
        ' started.txt.
        f.cmdTools2.PerformClick()
        Assert.Contains("CDTools.exe", Zustand("started.txt"))
        f.optEndWithRestart.Checked = True
        f.Button1.PerformClick()
        ' The shutdown command is expected in shutdown.log in the folder named by
        ' WELROLOR_WINDOWS.
        Assert.Contains("shutdown.exe /r /t 0", File.ReadAllText(Path.Combine(Environment.GetEnvironmentVariable("WELROLOR_WINDOWS"), "shutdown.log")))
    End Sub

End Module
