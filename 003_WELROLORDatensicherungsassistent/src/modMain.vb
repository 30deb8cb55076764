''' <summary>
''' Entry point of the backup assistant. Main reads the command line once through ParseCommands into
''' module flags, then opens the restore, file manager or backup window, the check dialog, or runs
''' an unattended backup through VerboseBackup. The backup object raises events that the handlers
''' below turn into progress on the verbose window. StartBackup sets mblnOnBackup and EndBackup
''' clears it, and VerboseBackup pumps messages until that happens. GetCommand reads name=value
''' options again on demand and falls back to the job file found by ParseCommands. Diagnostics go to
''' the debug window, which exists only with /debug, while results and failures go to the Windows
''' event log or a text file.
''' </summary>
Module modMain

    ''' <summary>
    ''' OBJECT Variable für Vernügung gestellt durch eine Fremsoftware
    ''' </summary>
    Private WithEvents moBackup As WELROLOR.Backup.clsBackup
    ''' <summary>
    ''' Progress window for verbose mode, created only by VerboseBackup; the event handlers check it
    ''' for Nothing, except EndBackup.
    ''' </summary>
    Private ofrmVerbose As frmVerbose
    ''' <summary>
    ''' Stays Nothing unless at least one /mandant argument with a value was given; Main uses
    ''' Nothing to mean "no preselected clients".
    ''' </summary>
    Private marMandantToSave As ArrayList
    ''' <summary>
    ''' Created during ParseCommands when /debug is present, so AddDebug output before that point is
    ''' lost.
    ''' </summary>
    Private mofrmDebug As frmDebug

    ''' <summary>
    ''' Flag ob Restore durchgeführt werden soll
    ''' </summary>
    Private mblnRestore As Boolean = False
    Private mblnVerbose As Boolean = False
    Private mblnShutdown As Boolean = False
    Private mblnFileManager As Boolean = False

    ''' <summary>
    ''' Nur eine bestimme Mandanten ID zum sichern
    ''' </summary>
    Private mintMandantID As Integer = -1
    ''' <summary>
    ''' Path of an existing .buj or .bjb file passed on the command line; GetCommand returns it for
    ''' "config" when no /config= option exists.
    ''' </summary>
    Private mstrJobFile As String = ""

    ''' <summary>
    ''' Written by ZipProgress and read by ZipFileProgress, so the second progress bar is labelled
    ''' with the last file reported.
    ''' </summary>
    Private mstrLastFileToCompress As String = ""

    Private mblnCheck As Boolean = False
    ''' <summary>
    ''' True between the StartBackup and EndBackup events; VerboseBackup busy-waits on it.
    ''' </summary>
    Private mblnOnBackup As Boolean = False

    ''' <summary>
    ''' Event log source name used by AddToEventLog for every entry.
    ''' </summary>
    Public pstrLogSource As String = "WELROLOR Data Datensicherungsassistent"

    ''' <summary>
    ''' SUB Einstiegsfunktion
    ''' </summary>
    <STAThread()>
    Public Sub Main()
        ' Declared outside Try so Finally can dispose whichever form was created, even one that
        ' was never shown in verbose or check mode.
        Dim ofrm As Windows.Forms.Form = Nothing
        Try
            Application.EnableVisualStyles()
            'Netzwerkhandling global aktivieren
            Tools.clsPath.CheckWELROLORPath()
            ' Must run before any AddDebug call here, because it creates the debug window and sets
            ' the flags read below.
            ParseCommands()

            AddDebug("Start des Datensicherungsassistenten")
            AddDebug("Startparameter:" & Environment.CommandLine)

            AddDebug("Prüfe Dateiverknüpfung...")
            CheckFileAssociation()
            AddDebug("Prüfe Dateiverknüpfung...beendet")

            AddDebug("TD Backup Version: " & Application.ProductVersion)

            AddDebug("Prüfe auf Mindestkomponenten des X5 Systems")

            If mblnRestore = True Then
                AddDebug("Erstelle GUI Restore")
                ofrm = New frmRestore()
            Else
                If mblnFileManager Then
                    AddDebug("Erstelle File Manager GUI")
                    ofrm = New frmFileManager
                Else
                    AddDebug("Erstelle GUI Backup")
                    ofrm = New frmBackup()
                End If
            End If

            'Wurde ein Mandant geliefert?
            If marMandantToSave IsNot Nothing Then
                AddDebug("Es sind Mandanten zum Speichern angegeben worden")

                'Laden des Backupsystems
                If moBackup Is Nothing Then
                    AddDebug("Laden des Backupsystems")
                    moBackup = New Backup.clsBackup(Application.StartupPath)
                End If
                AddDebug("Ermitteln der zu sichernden Mandanten")
                Dim otable As DataTable = moBackup.GetX5Mandanten(marMandantToSave)
                CType(ofrm, frmBackup).SetMandanten(otable)
            End If

            If mblnCheck = False Then
                If Not ofrm Is Nothing Then
                    AddDebug("Öffnen des GUI")
                    If mblnVerbose = False Then
                        ' Without a debug window the form is modal; with one, the form is shown
                        ' modeless and messages are pumped until it hides, so both windows stay
                        ' usable.
                        If mofrmDebug Is Nothing Then
                            ofrm.ShowDialog()
                        Else
                            ofrm.Visible = True
                            While ofrm.Visible = True
                                Application.DoEvents()
                            End While
                        End If
                    Else
                        ' Verbose mode never shows ofrm; the backup runs from the config file with
                        ' its own progress window.
                        VerboseBackup()
                    End If
                End If
            Else
                Dim ofrmCheck As New CheckFunctionality
                ofrmCheck.ShowDialog()
            End If
        Catch ex As Exception
            Call New brabeDex.clsErrorHandler().ShowError(Nothing, ex, 0L, 0L, MsgBoxStyle.OkOnly)
        Finally
            If Not ofrm Is Nothing Then ofrm.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Registers the .buj extension for this executable. A failure, typically from missing rights,
    ''' is only written to the debug window; the user-facing message is built as an exception text
    ''' for that log and is not shown.
    ''' </summary>
    Private Sub CheckFileAssociation()
        Dim ostart As New WELROLOR.Tools.clsWindows()
        Try
            ostart.AssoziateFileTypeWithProgramm("tdDatensicherungsassistent", "WELROLOR Data Datensicherungsassistent",
                                           Application.ExecutablePath, ".buj")
        Catch ex As Exception
            AddDebug("Fehler: " & ex.Message)
            AddDebug("  Benutzer erhält folgende Meldung:")
            AddDebug(New Exception("Fehler beim Assoziieren der Datensicherungsassistent Projektdateien. Starten Sie bitte den Datensicherungsassistenten einmal als Administrator!", New Exception("102100002")).Message)
        End Try

    End Sub

    ''' <summary>
    ''' Unattended backup. The config comes from /config=path or from a job file given as an
    ''' argument; with neither, GetCommand returns "" and the Else branch writes an error entry and
    ''' throws. The text collected in strLogToWrite is written to the event log in Finally, whether
    ''' the backup succeeded or failed.
    ''' </summary>
    Private Sub VerboseBackup()
        Dim strLogToWrite As String = ""
        Try
            ofrmVerbose = New frmVerbose
            moBackup = New Backup.clsBackup(Application.StartupPath)
            ofrmVerbose.Visible = True
            If GetCommand("config").ToString.Length <> 0 Then
                strLogToWrite = "Der WELROLOR Data Datensicherungsassistent wird im Verbose Mode ausgeführt." & Environment.NewLine
                strLogToWrite &= Environment.NewLine
                moBackup.Config.LoadOptions(GetCommand("config").ToString)
                strLogToWrite &= "Konfiguration: " & Environment.NewLine
                ' Only the first medium flag that is set is reported, in the order CD, FTP, local
                ' disk, vault.
                If moBackup.Config.CD = True Then
                    strLogToWrite &= "Sicherungsmedium CD" & Environment.NewLine
                ElseIf moBackup.Config.FTP = True Then
                    strLogToWrite &= "Sicherungsmedium FTP Server" & Environment.NewLine
                ElseIf moBackup.Config.OnDisk = True Then
                    strLogToWrite &= "Sicherungsmedium auf Lokalen Datenträger" & Environment.NewLine
                ElseIf moBackup.Config.WELROLORTresor = True Then
                    strLogToWrite &= "Sicherungsmedium WELROLOR Tresor" & Environment.NewLine
                End If
                strLogToWrite &= Environment.NewLine
                strLogToWrite &= "Start Backup" & Environment.NewLine
                moBackup.BackItUp()
                ' Waits only while StartBackup has set the flag and EndBackup has not yet cleared
                ' it; DoEvents lets those event handlers and the progress window run.
                While mblnOnBackup = True
                    Application.DoEvents()
                End While
                WriteLog(moBackup.Log)

            Else
                AddToEventLog(" ERR Code: 101600000001" & Environment.NewLine & "Es wurde keine Datei angegeben um den Verbosemode nutzen zu können." &
                              Environment.NewLine & "Programm wird beendet", EventLogEntryType.Error)
                Throw New Exception("Sie müssen eine Backupkonfigurationsdatei angeben, um den Verbosemodus zu nutzen!", New Exception("101600000002"))
            End If
        Catch ex As Exception
            Dim za As String
            For Each za In moBackup.Log
                strLogToWrite &= za & Environment.NewLine
            Next
            Call New brabeDex.clsErrorHandler().ShowError(Nothing, ex, 0L, 0L, MsgBoxStyle.OkOnly)
        Finally
            If strLogToWrite.Length <> 0 Then
                AddToEventLog(strLogToWrite, EventLogEntryType.Information)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Writes each array element as one line to a new file in the DaSi subfolder of the log
    ''' directory. Nothing is written if the path check fails or the log directory is missing;
    ''' errors go to the event log instead of propagating.
    ''' </summary>
    Public Sub WriteLog(ByVal ar() As String)
        Try
            If Tools.clsPath.CheckWELROLORPath() Then
                If System.IO.Directory.Exists(Tools.clsPath.WELROLORLog) Then
                    If Not System.IO.Directory.Exists(Tools.clsPath.WELROLORLog & "\DaSi") Then
                        System.IO.Directory.CreateDirectory(Tools.clsPath.WELROLORLog & "\DaSi")
                    End If
                    If System.IO.Directory.Exists(Tools.clsPath.WELROLORLog & "\DaSi") Then
                        ' Dots and colons in the current time string are replaced by underscores
                        ' to form a unique-per-second file name.
                        Dim ow As New System.IO.StreamWriter(Tools.clsPath.WELROLORLog & "\DaSi\DatenruecksicherungLog_" & _
                                                            DateTime.Now.ToString.Replace(".", "_").Replace(":", "_") & ".txt")
                        Dim z As String
                        For Each z In ar
                            ow.WriteLine(z)
                        Next
                        ow.Close()
                    Else
                        AddToEventLog("Konnte Logdatei des Datensicherungsassistenten nicht schreiben!" & Environment.NewLine & "Log Ordner konnte nicht erstellt werden", EventLogEntryType.Error)
                    End If
                End If
            End If
        Catch ex As Exception
            AddToEventLog("Konnte Logdatei des Datensicherungsassistenten nicht schreiben!" & Environment.NewLine &
                          ex.Message & Environment.NewLine & "Trace: " & Environment.NewLine & ex.StackTrace, EventLogEntryType.Error)
        End Try
    End Sub

    ''' <summary>
    ''' On Error Resume Next makes any failure while creating, writing or closing the entry, such as
    ''' an unregistered source, silently skipped.
    ''' </summary>
    Public Sub AddToEventLog(ByVal txt As String, Optional ByVal type As EventLogEntryType = EventLogEntryType.Information)
        On Error Resume Next

        Dim log As EventLog
        log = New EventLog
        log.EnableRaisingEvents = True
        log.Source = pstrLogSource
        log.WriteEntry(txt, type)
        log.Close()
    End Sub

    ''' <summary>
    ''' Each argument is matched by the first branch whose test succeeds. Contains matches
    ''' substrings, so "/register" sets the /reg branch and opens Form1 modally during parsing.
    ''' "/mandant=12" adds "12"; "/mandant=abc" creates the list but adds nothing.
    ''' </summary>
    Private Sub ParseCommands()
        Dim astr As String
        For Each astr In Environment.GetCommandLineArgs()
            If astr.ToLower.Contains("/restore") Then
                mblnRestore = True
            ElseIf astr.ToLower.Contains("/reg") Then
                Dim ofrm As Form1 = New Form1
                ofrm.ShowDialog()
            ElseIf astr.ToLower.Contains("/verbose") Or astr.ToLower.Contains("/run") Then
                mblnVerbose = True
            ElseIf astr.ToLower.Contains("/mandant") Then
                If astr.Split("=").Length > 1 Then
                    If astr.Split("=")(1).Length >= 1 Then
                        If marMandantToSave Is Nothing Then marMandantToSave = New ArrayList
                        If Tools.clsVB6.IsNumeric(astr.Split("=")(1)) Then
                            marMandantToSave.Add(astr.Split("=")(1))
                        End If
                    End If
                End If
            ElseIf astr.ToLower.Contains("/debug") Then
                mofrmDebug = New frmDebug
                mofrmDebug.Visible = True
            ElseIf astr.ToLower.Contains("/manager") Then
                mblnFileManager = True
            ElseIf astr.ToLower.Contains("/check") Then
                mblnCheck = True
            ElseIf astr.EndsWith("buj") Or astr.EndsWith("bjb") Then
                If System.IO.File.Exists(astr) Then mstrJobFile = astr
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the text after "=" for a matching name=value argument, True for a bare /name, the
    ''' job file for "config" when nothing matched, -1 if an error occurred before a match, and
    ''' Nothing otherwise. Example: "/Config=a.buj" with Paramname "config" gives "a.buj", because
    ''' slashes are stripped and both sides lowercased.
    ''' </summary>
    Public Function GetCommand(ByVal Paramname As String) As Object
        Dim ostr As Object = Nothing
        Dim oblnFound As Boolean = False
        Try
            Dim astr As String
            For Each astr In Environment.GetCommandLineArgs()
                'Suche nach Name=Value
                If astr.Contains("=") Then
                    If astr.Split("=")(0).Replace("/", "").ToLower = Paramname.ToLower Then
                        ostr = astr.Split("=")(1)
                        oblnFound = True
                        Exit For
                    End If
                ElseIf astr.Contains("/") Then
                    If astr.Replace("/", "").ToLower = Paramname.ToLower Then
                        ostr = True
                        oblnFound = True
                        Exit For
                    End If
                End If
            Next
            'Übergebene Dateien analysieren, falls kein /config gefunden wurde
            If oblnFound = False Then
                If Paramname = "config" Then
                    ostr = mstrJobFile
                End If
            End If
        Catch ex As Exception
            If ostr Is Nothing Then ostr = -1
        End Try

        Return ostr
    End Function

#Region "Backup Event"

    ''' <summary>
    ''' Sets both bars to full, and on failure joins the backup log into one text, writes its
    ''' non-empty lines to the log file and shows it. Clearing mblnOnBackup last ends
    ''' VerboseBackup's wait loop.
    ''' </summary>
    Private Sub moBackup_EndBackup(ByVal Succefull As Boolean) Handles moBackup.EndBackup
        Dim strLog As String = ""
        ofrmVerbose.SetStat1(10, 10, "Backup beendet")
        ofrmVerbose.SetStat2(10, 10, "")
        If Succefull = False Then
            Dim oerr As brabeDex.clsErrorHandler = New brabeDex.clsErrorHandler()
            For Each z In moBackup.Log
                strLog &= z & Environment.NewLine
            Next
            Try
                WriteLog(strLog.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries))
            Catch ex As Exception
            End Try
            oerr.ShowError(Nothing, New Exception("Beim Backup ist ein Fehler aufgetreten!" & Environment.NewLine & "Log der Datensicherung: " & strLog), 0L, 0L, MsgBoxStyle.OkOnly)
        End If
        Application.DoEvents()
        mblnOnBackup = False
    End Sub

    Private Sub moBackup_Progress(ByVal value As Integer, ByVal Maximum As Integer, ByVal statustext As String) Handles moBackup.Progress
        If Not ofrmVerbose Is Nothing Then ofrmVerbose.SetStat1(value, Maximum, statustext)
        Application.DoEvents()
    End Sub

    Private Sub moBackup_StartBackup() Handles moBackup.StartBackup
        If Not ofrmVerbose Is Nothing Then
            ofrmVerbose.SetStat1(0, 10, "Starte Backup")
            ofrmVerbose.SetStat2(0, 10, "")
        End If
        Application.DoEvents()
        mblnOnBackup = True
    End Sub

    ''' <summary>
    ''' Reports the current file's percent on the second bar, rounded by CInt, labelled with the
    ''' file name stored by ZipProgress.
    ''' </summary>
    Private Sub moBackup_ZipFileProgress(ByVal percent As Double, ByVal speed As Integer) Handles moBackup.ZipFileProgress
        If Not ofrmVerbose Is Nothing Then
            ofrmVerbose.SetStat2(CInt(percent), 100, mstrLastFileToCompress)
        End If
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Abort is ByRef but never set here, so compression always continues.
    ''' </summary>
    Private Sub moBackup_ZipProgress(ByVal percent As Double, ByVal FileToCompress As String, ByVal CompressedFile As String, ByVal FileSize As Long, ByVal CompressedFileSize As Long,
                                     ByVal Method As Zip.clsZip.eZipMethod, ByRef Abort As Boolean) Handles moBackup.ZipProgress
        If Not ofrmVerbose Is Nothing Then
            ofrmVerbose.SetStat2(CInt(percent), 100, FileToCompress)
        End If
        Application.DoEvents()
        mstrLastFileToCompress = FileToCompress
    End Sub

#End Region

    ''' <summary>
    ''' Does nothing unless /debug created the debug window.
    ''' </summary>
    Public Sub AddDebug(ByVal txt As String)
        If Not mofrmDebug Is Nothing Then
            mofrmDebug.AddDebug(txt)
        End If
    End Sub

    Public Sub AddLifeProtokoll(ByVal txt As String)
        If Not mofrmDebug Is Nothing Then
            mofrmDebug.AddLifeProt(txt)
        End If
    End Sub

    ''' <summary>
    ''' Setzt einen Fortschrittsbalken der Fenster frmBackup und frmRestore; value wird in 0..max gehalten.
    ''' </summary>
    Public Sub SetBalken(ByVal prg As ProgressBar, ByVal value As Integer, ByVal max As Integer)
        ' Maximum is at least 1 and value is clamped into 0..Maximum, so value 15 with max 10
        ' shows 10, value -3 shows 0, and max 0 becomes 1.
        prg.Maximum = Math.Max(max, 1)
        prg.Value = Math.Max(0, Math.Min(value, prg.Maximum))
    End Sub

    ''' <summary>
    ''' True only if both required components report the exact expected file version. Each component
    ''' is looked for in two locations, the x86 program folder or the 64-bit system folder first;
    ''' exceptions are rethrown to the caller.
    ''' </summary>
    Private Function CheckSystem() As Boolean
        Dim blnx5 As Boolean = False
        Dim blntd_mandant As Boolean = False
        Try
            blnx5 = WELROLOR.Tools.clsPath.CheckFileVersion(WELROLOR.Tools.clsPath.ProgrammFilesX86 & "\WELROLOR\X5ProPlus\WELROLORProPlusX5.exe", 3, 0, 510, 0) = WELROLOR.Tools.clsPath.eFileState.Equal
            If blnx5 = False Then blnx5 = WELROLOR.Tools.clsPath.CheckFileVersion(WELROLOR.Tools.clsPath.ProgrammFiles & "\WELROLOR\X5ProPlus\WELROLORProPlusX5.exe", 3, 0, 510, 0) = WELROLOR.Tools.clsPath.eFileState.Equal
            blntd_mandant = WELROLOR.Tools.clsPath.CheckFileVersion(WELROLOR.Tools.clsPath.SystemOrdnerX64 & "\td_mandant.dll", 1, 7, 0, 0) = WELROLOR.Tools.clsPath.eFileState.Equal
            If blntd_mandant = False Then blntd_mandant = WELROLOR.Tools.clsPath.CheckFileVersion(WELROLOR.Tools.clsPath.SystemOrdner & "\td_mandant.dll", 1, 7, 0, 0) = WELROLOR.Tools.clsPath.eFileState.Equal

        Catch ex As Exception
            Throw ex
        End Try

        Return blnx5 And blntd_mandant
    End Function

End Module
