Imports WELROLOR.Network.clsNetwork
Imports System.Net.NetworkInformation
Imports System.IO
Imports System.Security.Cryptography


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Installation"
    ''' <summary>
    ''' Prepares and runs a component installation from the rows of modtFirstInstall and
    ''' modtInstall, then configures what was installed. InstallDVD copies those rows into a table
    ''' bound to dgvInstallation. When CheckBox1 is checked, it first downloads each installer into
    ''' a temp folder and rewrites the row's installer path. It then runs the installers one after
    ''' another and records whether the components with progid 1 and progid 2 or 36 finished without
    ''' an exception. Those two flags decide whether CreateWELROLORDataConfigFile and
    ''' CreateDemoMandant run and whether SQL Server firewall rules are added through
    ''' getSQLServerExeFile and the recursive SearchAndAddFirewallSQLSRVExE. Firewall rules for a
    ''' fixed list of program executables come last, and the grid's status images, lblState,
    ''' prgInstallstate and AddLog report progress throughout.
    ''' </summary>
    Private Sub InstallDVD()
        Dim dtb As New DataTable("2Install")
        Dim newRow As DataRow


        ' Download target folder; it is cleared and refilled only in download mode, and the progid
        ' 36 parameter points into it for its configuration file.
        Dim strTempInstalldir As String = WELROLOR.Tools.clsPath.Temp + "\WELROLORInstall"
        Dim strNewFilename As String = ""
        Dim oHTTP As WELROLOR.Network.clsHTTP
        Dim lastclock As Double
        Dim blInstallx5 As Boolean = False
        Dim blInstallSQL As Boolean = False
        Dim blInstallFirstKasse As Boolean = False

        AddLog("Starte Installationsvorbereitung")

        'Tabelle erstellen
        dtb.Columns.Add("Komponente", GetType(String))
        ' Holds one of the imgState images. Going by how the code uses them, index 0 marks waiting
        ' or downloaded, 3 running, 1 installed and 2 failed.
        dtb.Columns.Add("Status", GetType(Image))
        dtb.Columns.Add("installer", GetType(String))
        dtb.Columns.Add("parameter", GetType(String))
        dtb.Columns.Add("Information", GetType(String))
        ' Column order matters: the grid hides columns 2, 3 and 5 by index, which are installer,
        ' parameter and ProgID.
        dtb.Columns.Add("ProgID", GetType(Integer))

        Try
            ' Rows from modtFirstInstall come first, so their installers run before those from
            ' modtInstall.
            For Each dtw As DataRow In modtFirstInstall.Rows
                newRow = dtb.NewRow
                newRow.Item("Komponente") = dtw.Item("Programmnameteil")
                ' A null or empty Programmnameteil gives an empty string here, so the row falls
                ' back to Programmname as its display name.
                If newRow.Item("Komponente").ToString.Length = 0 Then newRow.Item("Komponente") = dtw.Item("Programmname")
                newRow.Item("Status") = imgState.Images.Item(0)
                newRow.Item("installer") = dtw.Item("installer")
                newRow.Item("parameter") = dtw.Item("parameter")
                newRow.Item("progID") = dtw.Item("progid")
                newRow.Item("Information") = "Warte auf installation..."
                dtb.Rows.Add(newRow)
            Next

            For Each dtw As DataRow In modtInstall.Rows
                newRow = dtb.NewRow
                newRow.Item("Komponente") = dtw.Item("Programmnameteil")
                If newRow.Item("Komponente").ToString.Length = 0 Then newRow.Item("Komponente") = dtw.Item("Programmname")
                newRow.Item("Status") = imgState.Images.Item(0)
                newRow.Item("installer") = dtw.Item("installer")
                newRow.Item("parameter") = dtw.Item("parameter")
                newRow.Item("Information") = "Warte auf installation..."
                newRow.Item("progID") = dtw.Item("progid")
                ' The row is added before its parameter is changed below; the change still shows
                ' because the table holds this same DataRow object.
                dtb.Rows.Add(newRow)
                If mbWebPack And dtw.Item("progid") = 2 Then
                    newRow.Item("parameter") = ""
                End If
                ' For progid 2 in web-pack mode, a companion row is added whose installer is the
                ' same path with every "exe" replaced by "ini". For example, "SQLEXPR_x86_DEU.exe"
                ' becomes "SQLEXPR_x86_DEU.ini". Because that path ends in "ini", the install loop
                ' only downloads it and never starts it.
                If mbWebPack And dtw.Item("progid") = 2 Then

                    newRow = dtb.NewRow
                    newRow.Item("Komponente") = "MSSQL 2008 Express Unterstützungsdateien"
                    newRow.Item("Status") = imgState.Images.Item(0)
                    newRow.Item("installer") = dtw.Item("installer").ToString.Replace("exe", "ini")
                    newRow.Item("parameter") = ""
                    newRow.Item("Information") = "Warte auf Download ..."
                    newRow.Item("progID") = "-1"
                    dtb.Rows.Add(newRow)

                End If

                If mbWebPack And dtw.Item("progid") = 36 Then
                    ' The SQL setup reads the companion .ini from the temp download folder and
                    ' installs the TERRAX5 instance; getSQLServerExeFile and the config file later
                    ' look for that same instance name. Replace collapses a doubled backslash, for
                    ' example when the temp path already ends in one.
                    newRow.Item("parameter") = (" /Q /CONFIGURATIONFILE=""" & strTempInstalldir & "\SQLEXPR_x86_DEU.ini"" /instancename=""TERRAX5"" /sapwd=""CHANGE_ME""").Replace("\\", "\")
                End If
                ' Same companion .ini row as for progid 2, added right after the progid 36 row so
                ' it is downloaded before that installer runs.
                If mbWebPack And dtw.Item("progid") = 36 Then

                    newRow = dtb.NewRow
                    newRow.Item("Komponente") = "MSSQL 2008 Express Unterstützungsdateien"
                    newRow.Item("Status") = imgState.Images.Item(0)
                    newRow.Item("installer") = dtw.Item("installer").ToString.Replace("exe", "ini")
                    newRow.Item("parameter") = ""
                    newRow.Item("Information") = "Warte auf Download ..."
                    newRow.Item("progID") = "-1"
                    dtb.Rows.Add(newRow)

                End If

            Next


            dgvInstallation.DataSource = dtb


            dgvInstallation.Columns(2).Visible = False
            dgvInstallation.Columns(3).Visible = False
            dgvInstallation.Columns(5).Visible = False
            ' Widths are Integers, so the Double results are rounded. With a grid 900 wide: column
            ' 0 is 300, column 1 is 50, and column 4 is 900 - (300 - 50) - 150 = 500.
            dgvInstallation.Columns(0).Width = dgvInstallation.Width / 3
            dgvInstallation.Columns(1).Width = 50
            dgvInstallation.Columns(4).Width = dgvInstallation.Width - (dgvInstallation.Width / 3 - dgvInstallation.Columns(1).Width) - 150

            ' DoEvents lets the form repaint, because the whole installation runs on the UI
            ' thread.
            Me.Refresh() : Application.DoEvents()
            Dim i As Integer = 0
            ' Download mode. Files are deleted one by one and failures are ignored; subfolders are
            ' left alone.
            If Me.CheckBox1.Checked Then
                If System.IO.Directory.Exists(strTempInstalldir) Then
                    Try
                        For Each s As String In System.IO.Directory.GetFiles(strTempInstalldir)

                            Try
                                System.IO.File.Delete(s)
                            Catch ex As Exception

                            End Try
                        Next
                    Catch ex As Exception

                    End Try
                End If
                AddLog("Download Aktueller installationen")
                ' Both i and j start at 0 and grow together, so i addresses the grid row that
                ' shows table row j.
                For j As Integer = 0 To dtb.Rows.Count - 1
                    newRow = dtb.Rows(j)

                    AddLog("Download von " & newRow.Item("Komponente"))
                    If Not System.IO.Directory.Exists(strTempInstalldir) Then
                        AddLog("Erstelle Downloadpfad")
                        System.IO.Directory.CreateDirectory(strTempInstalldir)
                    End If

                    For k As Integer = 0 To dgvInstallation.Rows.Count - 1
                        dgvInstallation.Rows.Item(k).Selected = False
                    Next

                    dgvInstallation.Rows.Item(i).Selected = True
                    newRow.Item("Information") = "Download Installer..."
                    Try
                        dgvInstallation.Item("Status", i).Value = imgState.Images.Item(3)
                        oHTTP = New WELROLOR.Network.clsHTTP
                        AddHandler oHTTP.progress, AddressOf DownloadNotification
                        ' Keeps only the file name. For example, with StartupPath "C:\App", the
                        ' installer "C:\App\Setup\setup.exe" becomes "\Setup\setup.exe" and then
                        ' "setup.exe".
                        strNewFilename = newRow.Item("installer").ToString.Replace(Main.StartupPath, "").Split("\")(newRow.Item("installer").ToString.Replace(Main.StartupPath, "").Split("\").Length - 1)
                        ' A file already present is reused. After the clean-up above, that happens
                        ' when a delete failed or when two rows share a file name, such as the two
                        ' companion .ini rows.
                        If Not System.IO.File.Exists(strTempInstalldir & "\" & strNewFilename) Then
                            ' The remote path is the installer path relative to StartupPath with
                            ' forward slashes, placed under a folder named by the first cell of
                            ' modtCD.
                            oHTTP.DownloadviaHTTP("http://download.example/webinstallation/" & modtCD.Rows(0).Item(0) & "/" & newRow.Item("installer").ToString.Replace(Main.StartupPath, "").Replace("\", "/"), strNewFilename, strTempInstalldir)
                        End If
                        ' This is set only after a successful download. On failure the row keeps
                        ' its original installer path, and the install loop still tries to run it.
                        dtb.Rows(j).Item("installer") = strTempInstalldir & "\" & strNewFilename
                        newRow.Item("Information") = "Download Beendet"
                        dgvInstallation.Item("Status", i).Value = imgState.Images.Item(0)
                        AddLog("Download von " & newRow.Item("Komponente") & " erfolgreich")
                    Catch ex As Exception
                        newRow.Item("Information") = "Fehler: " & ex.Message
                        AddLog("Download von " & newRow.Item("Komponente") & " Fehlgeschlagen: " & Environment.NewLine & ex.Message)
                        dgvInstallation.Item("Status", i).Value = imgState.Images.Item(2)
                    End Try
                    i += 1
                    prgInstallstate.Value = i
                    Me.Refresh() : Application.DoEvents()

                Next
            End If
            ' Resets the bar for the install pass, which has one step per table row.
            prgInstallstate.Maximum = dtb.Rows.Count
            i = 0
            AddLog("Starte Installation der Komponenten")
            For Each dtw As DataRow In dtb.Rows
                newRow = dtw
                Dim ps As New Process
                For j As Integer = 0 To dgvInstallation.Rows.Count - 1
                    dgvInstallation.Rows.Item(j).Selected = False
                Next

                dgvInstallation.Rows.Item(i).Selected = True
                newRow.Item("Information") = "Installation installiere..."
                Try
                    AddLog("Installation Komponente: " & newRow.Item("Komponente") & " Parameter:" & newRow.Item("parameter"))
                    dgvInstallation.Item("Status", i).Value = imgState.Images.Item(3)
                    ' Start time as an OADate. The difference is turned back into a Date and shown
                    ' as a short time, so a 90-second install prints about 00:01.
                    lastclock = Date.Now.ToOADate
                    ' Rows whose installer ends in "ini" are support files. They skip straight to
                    ' "Installation Beendet" and count as installed.
                    If Not newRow.Item("installer").ToString.EndsWith("ini") Then
                        ps = System.Diagnostics.Process.Start(newRow.Item("installer"), newRow.Item("parameter"))
                        ' Blocks until the installer exits. The exit code is never checked, so
                        ' only an exception from starting the process marks a row as failed.
                        ps.WaitForExit()
                        While ps.HasExited = False
                            Application.DoEvents()
                        End While
                    End If
                    newRow.Item("Information") = "Installation Beendet"
                    AddLog("Installation Komponente:" & newRow.Item("Komponente") & " beendet(Zeit:" & Date.FromOADate(Date.Now.ToOADate - lastclock).ToShortTimeString)
                    dgvInstallation.Item("Status", i).Value = imgState.Images.Item(1)
                    ' A flag is set only if no exception occurred for that row. The support rows
                    ' carry progID -1 and set no flag.
                    If newRow.Item("ProgID") = 1 Then
                        blInstallx5 = True
                    End If
                    If newRow.Item("progID") = 2 Or newRow.Item("progID") = 36 Then
                        blInstallSQL = True
                    End If
                Catch ex As Exception
                    AddLog("Fehler bei der Komponente " & newRow.Item("Komponente") & ":" & Environment.NewLine & ex.Message)
                    newRow.Item("Information") = "Fehler: " & ex.Message
                    dgvInstallation.Item("Status", i).Value = imgState.Images.Item(2)
                End Try
                i += 1
                prgInstallstate.Value = i
                Me.Refresh() : Application.DoEvents()
            Next
            'bei der Installation von SQL und X5 eine grundkonfiguration erstellen
            AddLog("X5 installiert:" & blInstallx5 & " SQL Server installiert: " & blInstallSQL)
            ' The configuration and demo data are created only when both the progid 1 component
            ' and a SQL component got through this run. The result of CreateWELROLORDataConfigFile
            ' is not checked before CreateDemoMandant runs.
            If blInstallSQL And blInstallx5 Then
                AddLog("Erstelle X5 Standardkonfiguration")
                Me.lblState.Text = "Erstelle X5 Standardkonfiguration ..."
                AddLog("Erstelle X5 Demo Mandant")
                Me.CreateWELROLORDataConfigFile(blInstallSQL)
                Me.CreateDemoMandant()
                AddLog("Erstelle X5 Demo Mandant Beendet")
            End If
            If blInstallFirstKasse Then
                Me.CreateFirstKasseMandant()
            End If
            Me.lblState.Text = "Erstelle Windows Firewall Regeln ..."
            ' Looks for the TERRAX5 instance binary first under the x86 program folder when that
            ' differs from the regular one, which is the case on 64-bit systems, and then under
            ' the regular folder.
            If blInstallSQL Then
                Dim strSQLServerExe As String = ""
                AddLog("Suche SQL Server")
                If WELROLOR.Tools.clsPath.ProgrammFilesX86 <> WELROLOR.Tools.clsPath.ProgrammFiles Then
                    strSQLServerExe = getSQLServerExeFile(WELROLOR.Tools.clsPath.ProgrammFilesX86)
                    AddLog(" - System ist 64Bit, suche im Programme (x86) Ordner")
                End If
                AddLog(" - SSQLServerExe->" & strSQLServerExe)
                If strSQLServerExe.Length = 0 Then
                    strSQLServerExe = getSQLServerExeFile(WELROLOR.Tools.clsPath.ProgrammFiles)
                End If
                AddLog(" - SSQLServerExe->" & strSQLServerExe)
                ' A nonzero length converts to True, so an empty result takes the Else branch.
                If strSQLServerExe.Length Then
                    AddLog("SQL Server gefunden, gebe diesen in der Firewall Frei (SQLsrv)...")
                    Me.lblState.Text = "Erstelle Windows Firewall Regeln (SQL Server)"
                    WELROLOR.Network.clsNetwork.AddFirewallRuleProgramm(strSQLServerExe, "WELROLOR SQL Server", True)
                    ' SQLAGENT.EXE is assumed to sit in the same Binn folder as sqlservr.exe; only
                    ' the file name is swapped.
                    strSQLServerExe = strSQLServerExe.Replace("sqlservr.exe", "SQLAGENT.EXE")
                    AddLog("SQL Server gefunden, gebe diesen in der Firewall Frei (SQLAgent)...")
                    Me.lblState.Text = "Erstelle Windows Firewall Regeln (SQL Server - )"
                    WELROLOR.Network.clsNetwork.AddFirewallRuleProgramm(strSQLServerExe, "WELROLOR SQL Server", True)
                Else
                    AddLog(" Kein SQL Server gefunden")
                End If
                ' A second, broader pass that adds rules for every matching executable of any
                ' instance under both SQL Server folders, not just TERRAX5.
                Me.SearchAndAddFirewallSQLSRVExE()

                AddLog("Portfreigabe 1433")
                WELROLOR.Network.clsNetwork.AddFirewallRulePort("11433", "WELROLOR SQL Server Port", True)
            End If
            'Firewallregeln einsetzen
            Dim strWelrolorFiles As New ArrayList
            Dim strIndex As String = ""
            Dim strErrorString As String = ""
            ' Same 64-bit test as above: the programs are expected under the x86 program folder
            ' when the two paths differ.
            If WELROLOR.Tools.clsPath.ProgrammFilesX86 <> WELROLOR.Tools.clsPath.ProgrammFiles Then
                strIndex = WELROLOR.Tools.clsPath.ProgrammFilesX86 & "\WELROLOR"
            Else
                strIndex = WELROLOR.Tools.clsPath.ProgrammFiles & "\WELROLOR"
            End If
            strWelrolorFiles.Add(strIndex & "\WELROLOR Datensicherungsassistent\WELROLORDatensicherungsassistent.exe")
            strWelrolorFiles.Add(strIndex & "\WELROLOR ProText X5\WELROLORProTextX5.exe")
            strWelrolorFiles.Add(strIndex & "\WSP32\OnlineUpdate.exe")
            strWelrolorFiles.Add(strIndex & "\X5.Tokas\Onlinekassenabgleich.exe")
            strWelrolorFiles.Add(strIndex & "\X5.Tokas\UpdateTokas.exe")
            strWelrolorFiles.Add(strIndex & "\X5Browser\TERRADBBrowser.exe")
            strWelrolorFiles.Add(strIndex & "\X5Kasse\WELROLORKasseX5.exe")
            strWelrolorFiles.Add(strIndex & "\X5ProPlus\TERAProPlusX5.exe")
            strWelrolorFiles.Add(strIndex & "\WELROLORUpdate.exe")
            prgInstallstate.Value = 0
            ' The bar starts at 1 of Count + 1, so with nine files it reaches its Maximum after
            ' the last one. The guard below keeps Value from going past Maximum, which ProgressBar
            ' rejects.
            prgInstallstate.Maximum = strWelrolorFiles.Count + 1
            prgInstallstate.Value = 1
            ' Reuses strIndex as the loop variable; the base path is no longer needed once the
            ' list is built.
            For Each strIndex In strWelrolorFiles
                Dim curFile As New FileInfo(strIndex)
                System.Windows.Forms.Application.DoEvents()
                lblState.Text = "Erstelle Windows Firewall Regeln (" & curFile.Name.Replace(".exe", "") & ")"
                ' Executables that are not installed are skipped without a message. Rule errors
                ' are collected and shown together in one box after the loop.
                If curFile.Exists Then
                    Try
                        WELROLOR.Network.clsNetwork.AddFirewallRuleProgramm(curFile.FullName, curFile.Name.Replace(".exe", ""), True)
                    Catch ex As Exception
                        strErrorString &= ex.Message & Environment.NewLine
                    End Try
                End If
                If prgInstallstate.Maximum >= prgInstallstate.Value + 1 Then
                    prgInstallstate.Value += 1

                End If
            Next
            If strErrorString.Length Then
                AddLog("Fehler bei der Firewallkonfiguration: " & Environment.NewLine & strErrorString)
                MsgBox(strErrorString)
            End If

            AddLog("Installationen Beendet")
        Catch ex As Exception
            AddLog("Installationen Fehlerbedingt beendet:" & Environment.NewLine & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' With no argument, it scans the "Microsoft SQL Server" folder under both program folders.
    ''' With a path, it scans that folder and recurses into every subfolder. Each executable whose
    ''' full path contains "SQLAGENT.EXE" or "sqlservr.exe" in exactly that case gets a firewall
    ''' rule named after its file name without ".exe". Nothing here catches exceptions, so an
    ''' unreadable folder passes its exception to the caller. The function returns nothing.
    ''' </summary>
    Private Function SearchAndAddFirewallSQLSRVExE(Optional ByVal path As String = "")
        Dim strSQLPath As String = ""
        If path = "" Then
            strSQLPath = WELROLOR.Tools.clsPath.ProgrammFiles & "\Microsoft SQL Server"

            AddLog(" - Suche nach SQL Server Dateien in " & strSQLPath)
            ' A SQL Server may lie under only one of the two program folders.
            If System.IO.Directory.Exists(strSQLPath) Then
                For Each s As String In System.IO.Directory.GetFiles(strSQLPath, "*.exe")
                    If s.Contains("SQLAGENT.EXE") Or s.Contains("sqlservr.exe") Then
                        AddLog(" --- SQL Server Dateien in " & strSQLPath & " gefunden:" & s)
                        Dim fil As New FileInfo(s)
                        WELROLOR.Network.clsNetwork.AddFirewallRuleProgramm(s, fil.Name.Replace(".exe", ""), True)
                    End If
                Next
                For Each strpath As String In System.IO.Directory.GetDirectories(strSQLPath)
                    SearchAndAddFirewallSQLSRVExE(strpath)
                Next
            End If

            ' Skipped when both program folders are the same path, so a 32-bit system is not
            ' scanned twice.
            If WELROLOR.Tools.clsPath.ProgrammFilesX86 <> WELROLOR.Tools.clsPath.ProgrammFiles Then
                strSQLPath = WELROLOR.Tools.clsPath.ProgrammFilesX86 & "\Microsoft SQL Server"

                AddLog(" - Suche nach SQL Server Dateien in " & strSQLPath)
                If System.IO.Directory.Exists(strSQLPath) Then
                    For Each s As String In System.IO.Directory.GetFiles(strSQLPath, "*.exe")
                        If s.Contains("SQLAGENT.EXE") Or s.Contains("sqlservr.exe") Then
                            Dim fil As New FileInfo(s)
                            AddLog(" --- SQL Server Dateien in " & strSQLPath & " gefunden:" & s)
                            WELROLOR.Network.clsNetwork.AddFirewallRuleProgramm(s, fil.Name.Replace(".exe", ""), True)

                        End If
                    Next
                    For Each strpath As String In System.IO.Directory.GetDirectories(strSQLPath)
                        SearchAndAddFirewallSQLSRVExE(strpath)
                    Next
                End If
            End If
        Else
            For Each s As String In System.IO.Directory.GetFiles(path, "*.exe")
                AddLog(" - Suche nach SQL Server Dateien in " & strSQLPath)
                If s.Contains("SQLAGENT.EXE") Or s.Contains("sqlservr.exe") Then
                    Dim fil As New FileInfo(s)
                    AddLog(" --- SQL Server Dateien in " & strSQLPath & " gefunden:" & s)
                    WELROLOR.Network.clsNetwork.AddFirewallRuleProgramm(s, fil.Name.Replace(".exe", ""), True)

                End If
            Next
            For Each strpath As String In System.IO.Directory.GetDirectories(path)
                SearchAndAddFirewallSQLSRVExE(strpath)
            Next
        End If

    End Function

    ''' <summary>
    ''' Returns the full path of the TERRAX5 instance's sqlservr.exe under Path2Search, or "" when
    ''' it is not found. For example, "C:\Programme\Microsoft SQL Server\MSSQL10.TERRAX5" yields
    ''' "...\MSSQL10.TERRAX5\MSSQL\Binn\sqlservr.exe".
    ''' </summary>
    Private Function getSQLServerExeFile(ByVal Path2Search As String) As String
        getSQLServerExeFile = ""
        Try
            If Path2Search.Length Then
                If System.IO.Directory.Exists(Path2Search) Then
                    For Each strPath As String In System.IO.Directory.GetDirectories(Path2Search)
                        ' Only direct subfolders of Path2Search are checked; a match is any folder
                        ' path containing the text "Microsoft SQL Server".
                        If strPath.Contains("Microsoft SQL Server") Then
                            For Each strSQLServerInstPath As String In System.IO.Directory.GetDirectories(strPath)
                                If strSQLServerInstPath.Contains("TERRAX5") Then
                                    getSQLServerExeFile = strSQLServerInstPath & "\MSSQL\Binn\sqlservr.exe"
                                End If
                                ' The first instance folder containing "TERRAX5" wins, and both
                                ' loops stop.
                                If getSQLServerExeFile.Length Then
                                    Exit For
                                End If
                            Next
                        End If
                        If getSQLServerExeFile.Length Then Exit For
                    Next
                End If
            End If
            If getSQLServerExeFile.Length Then
                ' The built path is only a guess from the folder layout, so it is cleared when no
                ' such file exists there.
                If Not System.IO.File.Exists(getSQLServerExeFile) Then
                    getSQLServerExeFile = ""
                End If
            End If


        Catch ex As Exception
            ' Errors while scanning are logged. They can only occur before a match is stored, so
            ' the result stays "".
            AddLog("Fehler beim ermitteln des SQL Servers")
        End Try
    End Function

    Private Function CreateFirstKasseMandant() As Boolean

    End Function

    ''' <summary>
    ''' Writes the data configuration for one client named Testmandant, using the SQL Server user sa
    ''' and the TERRAX5 instance on this host. The {sqlpw} and {hostname} placeholders are filled in
    ''' just before writing. It returns False and shows a message box when writing fails.
    ''' </summary>
    Private Function CreateWELROLORDataConfigFile(ByVal bInstallSQL As Boolean) As Boolean
        Dim strConfigDataText As String = ""
        Dim strDataConfigFilename As String = WELROLOR.Tools.clsPath.GemeinsameDokumente & "\Welrolor\WELROLORDataConfig.ini"
        CreateWELROLORDataConfigFile = True
        strConfigDataText = "[2147483647]" & Environment.NewLine &
                            "software\Welrolor Data gmbh\Mandanten\PP32\Abfrage=0" & Environment.NewLine &
                            "[2147483646]" & Environment.NewLine &
                            "software\Welrolor Data gmbh\Mandanten\PP32\ID001=Testmandant" & Environment.NewLine &
                            "software\Welrolor Data gmbh\PP32001\DBres\DBName=X5" & Environment.NewLine &
                            "software\Welrolor Data gmbh\PP32001\DBres\DBUser=sa" & Environment.NewLine &
                            "software\Welrolor Data gmbh\PP32001\DBres\DBPassword={sqlpw}" & Environment.NewLine &
                            "software\Welrolor Data gmbh\PP32001\DBres\DBServerName={hostname}\terrax5" & Environment.NewLine &
                            "software\Welrolor Data gmbh\PP32001\DBres\DBPath=Leer" & Environment.NewLine &
                            "software\Welrolor Data gmbh\PP32001\DBres\DBType=sqlserver" & Environment.NewLine &
                            "software\Welrolor Data gmbh\Mandanten\PP32\DEFAULT=1" & Environment.NewLine &
                            "software\Welrolor Data gmbh\Mandanten\PP32\COUNT=1" & Environment.NewLine &
                            "software\Welrolor Data gmbh\PP32001\DBres\LastBackupDate="
        Try
            AddLog("    - Konfigurationsdatei " & strDataConfigFilename & " Existiert:" & System.IO.File.Exists(strDataConfigFilename).ToString)
            ' An existing file is never overwritten, so a rerun keeps the earlier configuration.
            If Not System.IO.File.Exists(strDataConfigFilename) Then
                Dim SW As System.IO.StreamWriter
                ' StreamWriter needs the Welrolor folder under the shared documents folder to
                ' exist; otherwise it throws, and the function returns False.
                SW = New System.IO.StreamWriter(strDataConfigFilename)
                AddLog("    - Erstelle Konfigfile:")
                ' The password is masked in the log.
                AddLog("    - PW: ********")
                AddLog("    - Maschinename:" & Environment.MachineName)
                AddLog("    - Hostname:" & GetHostName())
                AddLog("    - Write File")
                ' The stored password is the result of Main.Crypt with the machine name as its
                ' second argument. The server name becomes the host name followed by \terrax5.
                SW.Write(strConfigDataText.Replace("{sqlpw}", Main.Crypt(mstrSQLServerPW, Environment.MachineName, True)).Replace("{hostname}", WELROLOR.Network.clsNetwork.GetHostName()))
                AddLog("    - Write File Success")

                SW.Close()
                AddLog("    - Close File")
            End If
        Catch ex As Exception
            CreateWELROLORDataConfigFile = False
            AddLog("    - Fehler während des schreibens der Konfiguration:" & ex.Message)
            MsgBox("Fehler bei der Erstellung der X5 Grundkonfiguration: " & Environment.NewLine & ex.Message)
        End Try

    End Function

#End Region
End Class
