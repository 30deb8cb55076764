' Backs up and restores client databases, document folders, POS databases and extra folders, and
' reports to a host through events. BackItUp checks moConfig and empties a staging folder under
' Tools.clsPath.Temp. BackupX5POS, SaveOtherFiles and BackupX5 then leave inner archives and .conf
' descriptors there, which are bundled into dasi.zip and sent to one target: CD, FTP, disk copy or
' Tresor upload. RestoreIt goes the other way, extracting each entry of RestoreConfig from the
' archive at Config.BackupPath into the same folder. State shared across calls is moConfig,
' moRestorConfig, the log and mblnIsBurning, which hands the end of a CD backup to the burner's
' handlers.
Imports System.IO
Imports System.ComponentModel

Public Class clsBackup
    ''' <summary>
    ''' WithEvents lets the Handles methods in the CD/Burner region receive this burner's
    ''' StartProgress, Progressing and EndProgress events. CDRecorders creates it on demand to list
    ''' devices, BackItUp replaces it with a new instance for each CD backup, and
    ''' moBurner_EndProgress releases it when a burn ends.
    ''' </summary>
    Private WithEvents moBurner As Tools.Burner.clsBurner

#Region "Events"

    ''' <summary>
    ''' Overall progress as value of Maximum with a status line. It is raised directly, through
    ''' SendProgress, through Underprogress with empty text and through FTPAction for transfers. The
    ''' maximum changes between steps, for example 4 during BackupX5 and FilesToRestore.Count * 3
    ''' during RestoreIt.
    ''' </summary>
    Public Event Progress(ByVal value As Integer, ByVal Maximum As Integer, ByVal statustext As String)
    ''' <summary>
    ''' Asks the host a question. Answer is passed ByRef and read back after the event returns:
    ''' callers compare it with MsgBoxResult.Retry, or with Yes and No in RestoreDB. A handler that
    ''' leaves Answer unchanged makes the retry prompts in BackItUp cancel, because the variable
    ''' passed there starts at 0.
    ''' </summary>
    Public Event Message(ByVal txt As String, ByRef Answer As Object)
    ''' <summary>
    ''' Per-file zip progress, forwarded unchanged from every zip object that has
    ''' sendZipFileProgress attached.
    ''' </summary>
    Public Event ZipFileProgress(ByVal percent As Double, ByVal speed As Integer)
    ''' <summary>
    ''' Forwarded from the zip objects by sendZipProgress with Abort passed ByRef, so a value set by
    ''' a handler goes back to the zip object. The burner handler also raises it, with fixed texts
    ''' and zero sizes.
    ''' </summary>
    Public Event ZipProgress(ByVal percent As Double, ByVal FileToCompress As String, ByVal CompressedFile As String, ByVal FileSize As Long, ByVal CompressedFileSize As Long, ByVal Method As Zip.clsZip.eZipMethod, ByRef Abort As Boolean)
    ''' <summary>
    ''' Raised at the start of both BackItUp and RestoreIt, so the event alone doesn't tell the host
    ''' which of the two began.
    ''' </summary>
    Public Event StartBackup()
    ''' <summary>
    ''' RestoreIt raises it from its Finally block on every exit. BackItUp raises it at its end only
    ''' when no burn is pending and nothing was thrown. For a CD backup moBurner_EndProgress raises
    ''' it, and BackupX5 raises it with False when the licence check fails.
    ''' </summary>
    Public Event EndBackup(ByVal Succefull As Boolean)

#End Region

#Region "Declarations"


    ''' <summary>
    ''' Options for both directions: backup targets, catalogs and folders to save, FTP credentials,
    ''' Encrypt, and BackupPath. BackupPath is the target file when backing up and the archive to
    ''' read when restoring.
    ''' </summary>
    Private moConfig As clsOption
    ''' <summary>
    ''' Log lines collected by AddLog, each prefixed with the time, and read through Log. It grows
    ''' over the object's lifetime; nothing in this class clears it.
    ''' </summary>
    Private marLog As ArrayList
    ''' <summary>
    ''' Restore settings filled by the host: the entries in FilesToRestore and the database server
    ''' credentials that RestoreDB and the client configuration table use.
    ''' </summary>
    Private moRestorConfig As clsRestoreConfig
    ''' <summary>
    ''' True while a CD burn is in progress. moBurner_StartProgress sets it, and so does BackItUp
    ''' after Burn returns; moBurner_EndProgress clears it. While it is set, BackItUp leaves the
    ''' staging folder and the EndBackup event to that handler.
    ''' </summary>
    Private mblnIsBurning As Boolean = False
    Private mstrApplicationPath As String = ""
    ''' <summary>
    ''' Password set on every zip object, for writing and reading, whenever moConfig.Encrypt is
    ''' True. Restores set it only when Encrypt is on at restore time, so an encrypted archive is
    ''' read with the password only while that setting is on.
    ''' </summary>
    Private Const CRYPPWD As String = "<BACKUP_ARCHIVE_PASSWORD>"

#End Region

#Region "Properties"

    ''' <summary>
    ''' Loads the options at once, so Config and the backup methods work on the stored settings
    ''' without another load call. The restore configuration starts empty.
    ''' </summary>
    Public Sub New(ByVal strApplicationFolder As String)
        moConfig = New clsOption
        moRestorConfig = New clsRestoreConfig
        mstrApplicationPath = strApplicationFolder
        moConfig.LoadOptions()
    End Sub

    ''' <summary>
    ''' Same instance as moConfig, so changes made elsewhere, such as CheckWELROLORTresor setting
    ''' FTPServer, are what BackItUp reads. The Nothing branch only runs if the field has been
    ''' cleared.
    ''' </summary>
    Public ReadOnly Property Config() As clsOption
        Get
            If moConfig Is Nothing Then
                moConfig = New clsOption
                moConfig.LoadOptions()
            End If
            Return moConfig
        End Get
    End Property

    ''' <summary>
    ''' ToArray copies the entries, so the returned array is a snapshot that later AddLog calls
    ''' don't change. Reading it never returns Nothing.
    ''' </summary>
    Public ReadOnly Property Log() As String()
        Get
            If marLog Is Nothing Then
                marLog = New ArrayList
            End If
            Return marLog.ToArray(GetType(String))
        End Get
    End Property
    ''' <summary>
    ''' Returns the live object. The host sets FilesToRestore, DBServer, DBUser and DBPasswort on it
    ''' before calling RestoreIt.
    ''' </summary>
    ReadOnly Property RestoreConfig() As clsRestoreConfig
        Get
            Return moRestorConfig
        End Get
    End Property


    ''' <summary>
    ''' Recorder list from the burner. BackItUp uses moConfig.CDRecorder as an index into this list,
    ''' so the stored setting is a position in it.
    ''' </summary>
    ReadOnly Property CDRecorders() As ArrayList

        Get

            If moBurner Is Nothing Then
                moBurner = New Tools.Burner.clsBurner
            End If

            Return moBurner.Recorders

        End Get

    End Property

#End Region

#Region "Functions"

#Region "Backup Lister Funtions"

    ''' <summary>
    ''' Returns the installed clients as a table from X5Backup.clsX5MandantenInfo, optionally
    ''' limited by arMandant. Failures don't propagate: a message box is shown, the exception and
    ''' the library's Errors list are logged, and an empty DataTable comes back. Callers therefore
    ''' can't tell an error from having no clients.
    ''' </summary>
    <Description("Erhalten der installierten X5 Mandanten, Funktion prüft direkt auf Existent des Printserver Lokalität des SQL Servers")>
    Function GetX5Mandanten(Optional ByVal arMandant As ArrayList = Nothing) As DataTable
        Dim dt As DataTable = Nothing

        Try
            ' Progress from the shared library goes to Underprogress, which raises Progress with
            ' an empty status text.
            AddHandler X5Backup.clsX5MandantenInfo.Progress, AddressOf Underprogress

            dt = X5Backup.clsX5MandantenInfo.GetX5Mandanten(arMandant)
        Catch ex As Exception
            MsgBox("Fehler bei der ermittlung der Mandanten" & ex.Message)
            AddLog(ex.Message)

            For Each Fehler As String In X5Backup.clsX5MandantenInfo.Errors
                AddLog(Fehler)
            Next
            AddLog("---")
        Finally
            ' The Finally step guarantees a non-Nothing table on both the normal and the error
            ' path.
            If dt Is Nothing Then
                dt = New DataTable
            End If
            GC.Collect()
        End Try

        Return dt

    End Function

    ''' <summary>
    ''' Lists installed POS systems through X5POSBackup.X5PosInfo. Unlike GetX5Mandanten it rethrows
    ''' after logging, and it logs the object's Messages on success as well. RestoreIt reads column
    ''' 0 of the result as the POS name and column 2 as the database path to overwrite.
    ''' </summary>
    Public Function GetPosSystems(Optional ByVal arPosSystem As ArrayList = Nothing) As DataTable

        Dim posInfo As X5POSBackup.X5PosInfo
        Dim dt As DataTable = Nothing

        posInfo = New X5POSBackup.X5PosInfo

        AddHandler posInfo.Progress, AddressOf Underprogress

        Try
            dt = posInfo.GetInstalledPos()
            For Each Fehler As String In posInfo.Messages
                AddLog(Fehler)
            Next
        Catch ex As Exception
            AddLog(ex.Message)
            For Each Fehler As String In posInfo.Messages
                AddLog(Fehler)
            Next
            AddLog("---")
            Throw ex
        Finally
            If dt Is Nothing Then
                dt = New DataTable
            End If
            posInfo = Nothing
            GC.Collect()
        End Try

        Return dt


    End Function


    ''' <summary>
    ''' Returns the full paths of the direct subfolders of sDirectory as an ArrayList, empty when
    ''' there are none. With no As clause, the return type is Object. Errors from
    ''' Directory.GetDirectories, such as a missing folder or denied access, reach the caller.
    ''' </summary>
    Function BrowseFolders(ByVal sDirectory As String)

        Dim arDirectories As ArrayList = Nothing

        Try
            Dim directories() As String = Directory.GetDirectories(sDirectory)
            For Each dirname As String In directories
                If arDirectories Is Nothing Then
                    arDirectories = New ArrayList
                End If
                arDirectories.Add(dirname)
            Next
        Catch ex As Exception
            Throw ex
        Finally
            If arDirectories Is Nothing Then
                arDirectories = New ArrayList
            End If
        End Try

        Return arDirectories


    End Function

    ''' <summary>
    ''' Lists root names such as C:\ of fixed and network drives; removable, optical and RAM drives
    ''' are left out. A machine with no drives of those kinds yields an empty list.
    ''' </summary>
    Function BrowseDrive() As ArrayList

        Dim arDrives As ArrayList = Nothing

        Try
            For Each di As DriveInfo In DriveInfo.GetDrives
                If arDrives Is Nothing Then
                    arDrives = New ArrayList
                End If

                If (di.DriveType = DriveType.Fixed) Or (di.DriveType = DriveType.Network) Then
                    arDrives.Add(di.Name)
                End If
            Next
        Catch ex As Exception
            Throw ex
        Finally
            If arDrives Is Nothing Then
                arDrives = New ArrayList
            End If
        End Try

        Return arDrives

    End Function

#End Region

#Region "Backupfunctions"

    ''' <summary>
    ''' Runs a full backup. It checks the settings, prepares the staging folder, writes the POS,
    ''' extra-folder and database archives, bundles them into dasi.zip and delivers it to the first
    ''' enabled target in the order CD, FTP, disk, Tresor. Most failures are thrown; a failed POS
    ''' backup is only logged. The host learns the outcome through EndBackup, which for a CD is
    ''' raised later by moBurner_EndProgress.
    ''' </summary>
    Public Function BackItUp() As Boolean

        Dim blnDone As Boolean = False
        ' Receives the host's answer from the Message events. It is compared with
        ' MsgBoxResult.Retry to choose between another attempt and cancelling.
        Dim lngRNr As Integer = 0

        Dim AKFile As FileInfo

        ' Base name of the disk target before a counter is appended. It is put back into
        ' moConfig.BackupPath after the disk copy.
        Dim strBaseBackupPath As String = ""

        Dim blnKasseSuccess As Boolean = False
        Dim blnX5DBSuccess As Boolean = False
        Dim blnOFSuccess As Boolean = False

        Dim strSicherungsName As String = ""


        Try
            ' StartBackup comes before any check, so a host sees it even when the settings are
            ' rejected right after and no EndBackup follows.
            RaiseEvent StartBackup()

            SendProgress(0, 100, "Prüfe Einstellungen")

            ' Configuration errors are thrown as an exception whose inner exception's message
            ' holds the numeric error code, the same code written to the log.
            If moConfig.BackupPath.Length = 0 Then
                Dim ex = New Exception("Es wurde kein Speicherpfad angegeben!", New Exception(CStr(TDBACKUP_ERR_CONFIG_NOSAVEPATH)))
                AddLog("Es wurde kein Speicherpfad angegeben! ERRCode: " & TDBACKUP_ERR_CONFIG_NOSAVEPATH)
                Throw ex
            End If

            ' At least one target must be chosen. When several are, the ElseIf chain further down
            ' uses only the first of CD, FTP, OnDisk and WELROLORTresor.
            If (moConfig.CD = False And moConfig.FTP = False And moConfig.OnDisk = False And moConfig.WELROLORTresor = False) Then
                Dim ex = New Exception("Es wurde keine Art der Sicherung ausgewählt!", New Exception(CStr(TDBACKUP_ERR_CONFIG_NOBACKUPMEDIUM)))
                AddLog("Es wurde keine Art der Sicherung ausgewählt! ERRCode:" & TDBACKUP_ERR_CONFIG_NOBACKUPMEDIUM)
                Throw ex
            End If

            ' Numbers the disk target so earlier backups aren't overwritten. With BackupPath
            ' D:\Sich\dasi.zip and both dasi.zip and dasi_1.zip already in that folder, the
            ' pattern dasi*.zip matches 2 files and the target becomes D:\Sich\dasi_2.zip. Every
            ' matching file is counted, including unrelated ones that start with the same name.
            If moConfig.OnDisk Then
                strBaseBackupPath = moConfig.BackupPath
                Dim fiTemp As New FileInfo(moConfig.BackupPath)
                Dim intTemp As Integer = 0
                intTemp = fiTemp.Directory.GetFiles(fiTemp.Name.Replace(".zip", "*.zip")).Length
                If intTemp > 0 Then
                    moConfig.BackupPath = moConfig.BackupPath.Replace(".zip", "") & "_" & intTemp & ".zip"
                End If
            End If

            ' Taken after numbering, so the disk copy writes to the numbered file; the Tresor
            ' branch reads only its Name.
            AKFile = New FileInfo(moConfig.BackupPath)


            ' Staging folder shared by every backup and restore step. Only files are deleted from
            ' it, so leftovers from an earlier run aren't picked up when dasi.zip is built from
            ' its *.zip and *.conf files.
            Dim TempP As New DirectoryInfo(Tools.clsPath.Temp & "\WELROLOR\Dasi")

            If TempP.Exists = False Then
                AddLog("Erstelle temporären Pfad")
                TempP.Create()
            Else
                AddLog("Temporärer Pfad ist vorhanden")
                For Each sFile As String In Directory.GetFiles(TempP.FullName)
                    If File.Exists(sFile) Then
                        AddLog(" Entferne vorhandene Datei" & sFile)
                        File.Delete(sFile)
                    End If
                Next
            End If

            ' A failed POS backup is logged and then counted as success, so it never stops the
            ' run.
            If Config.X5KasseDB.Count <> 0 Then

                blnKasseSuccess = BackupX5POS(Tools.clsPath.Temp & "\WELROLOR\Dasi")

                If blnKasseSuccess = False Then
                    AddLog("Fehler bei der Sicherung von Kassendaten!")
                    blnKasseSuccess = True
                End If
            Else
                blnKasseSuccess = True
            End If

            ' SaveOtherFiles throws on failure, which ends BackItUp here. When no extra folders
            ' are configured it writes nothing and returns True.
            blnOFSuccess = SaveOtherFiles(TempP.FullName)


            ' BackupX5 also writes dasi.zip, collecting every .zip and .conf in the staging
            ' folder, including the POS and OF archives written above. A False result stops the
            ' backup.
            If Config.X5Catalogs.Count <> 0 Then
                blnX5DBSuccess = BackupX5(Tools.clsPath.Temp & "\WELROLOR\Dasi")
                If blnX5DBSuccess = False Then
                    Throw New Exception("Fehler bei der Sicherung der X5 Daten!")
                End If
            End If

            ' Without catalogs, dasi.zip is built here from whatever .conf and .zip files the POS
            ' and extra-folder steps left.
            If Config.X5Catalogs.Count = 0 Then

                Dim zCOllect As New Zip.clsZip

                RaiseEvent Progress(3, 4, "Zusammenfassen aller Daten")
                AddLog("Zusammenfassung der Datensicherung:")

                For Each sFile As String In Directory.GetFiles(Tools.clsPath.Temp & "\WELROLOR\Dasi")
                    Dim fiTemp As New FileInfo(sFile)
                    ' The extension comparison is case-sensitive, so only lower-case .conf and
                    ' .zip files are collected.
                    If fiTemp.Extension = ".conf" Or fiTemp.Extension = ".zip" Then
                        zCOllect.Files.Add(fiTemp.FullName)
                        AddLog("    - " & fiTemp.FullName)
                    End If
                Next

                AddLog("  Starte Zusammenfassung")

                ' dasi.zip is written into the folder it was collected from; the file list was
                ' fixed beforehand, so the bundle doesn't contain itself. Every target branch
                ' sends this file.
                zCOllect.ZipFile = Tools.clsPath.Temp & "\WELROLOR\Dasi\dasi.zip"

                If moConfig.Encrypt Then
                    zCOllect.Password = CRYPPWD
                End If

                zCOllect.CompressionLevel = 1

                Try
                    zCOllect.Compress()
                Catch ex As Exception
                    ' Compression errors are rethrown with the original message outside and an
                    ' inner exception whose message is the code 102100004, with the zip exception
                    ' beneath it. BackupX5 wraps its bundling step the same way.
                    Dim iEx As New Exception("102100004", ex)
                    Throw New Exception(ex.Message, iEx)
                End Try

                For Each strTemp As String In zCOllect.LogFile
                    AddLog("    " & strTemp)
                Next

                AddLog("  Ende der Zusammenfassung")

                blnX5DBSuccess = True

            End If

            ' The flags are added as numbers. True converts to -1 in VB, so the sum is non-zero,
            ' and blnDone True, as soon as one flag is True.
            blnDone = (blnKasseSuccess + blnOFSuccess + blnX5DBSuccess) <> 0


            ' Name used in the uploaded file names. Three catalogs give
            ' X5_Sicherungen_von_3_Mandanten, and one gives that client's name from
            ' GetMandantenName. None leaves it empty, so the upload is named Datensicherung_von__
            ' followed by the date.
            If moConfig.X5Catalogs.Count > 1 Then
                strSicherungsName = "X5_Sicherungen_von_" & moConfig.X5Catalogs.Count & "_Mandanten"
            Else
                For Each strName In moConfig.X5Catalogs
                    strSicherungsName = X5Backup.clsX5MandantenInfo.GetMandantenName(strName)
                Next
            End If

            If blnDone Then
                If moConfig.CD Then

                    ' A new burner for each CD backup; assigning the WithEvents field moves the
                    ' Handles subscriptions to it.
                    moBurner = New Tools.Burner.clsBurner
                    AddLog("Wähle CD Recorder")

                    Try
                        ' An index no longer in the recorder list, for example after an external
                        ' drive was disconnected, throws. It is reported with inner code
                        ' 101500000013.
                        moBurner.Recorder() = moBurner.Recorders(moConfig.CDRecorder)
                        moBurner.setRecorder(moConfig.CDRecorder)
                    Catch ex As Exception
                        Dim iEx As New Exception("In der Konfiguration wurde ein Rekorder angegeben der z.Zt. nicht mehr mit dem PC verbunden ist." & Environment.NewLine & "Wenn es sich um einen externen Rekorder handelt, prüfen Sie bitte ob dieser mit dem PC verbunden ist, bzw. eingeschaltet ist!", New Exception("101500000013"))
                        blnDone = False
                        Throw iEx
                    End Try

                    AddLog("Sicherung wird auf CD gebrannt")

                    ' Makes a dated copy named X5_Datensicherung_ plus year, month and day without
                    ' zero padding. Only dasi.zip is queued for the disc, and the copy is deleted
                    ' with the rest of the staging folder when the burn ends. File.Copy without
                    ' overwrite would throw if that name existed; the folder was emptied at the
                    ' start.
                    If System.IO.File.Exists(Tools.clsPath.Temp & "\WELROLOR\Dasi\dasi.zip") Then
                        IO.File.Copy(Tools.clsPath.Temp & "\WELROLOR\Dasi\dasi.zip", Tools.clsPath.Temp & "\WELROLOR\Dasi\X5_Datensicherung_" & Now.Year & "-" & Now.Month & "-" & Now.Day & ".zip")
                    End If

                    ' Queued for the root of the disc.
                    moBurner.AddFile(Tools.clsPath.Temp & "\WELROLOR\Dasi\dasi.zip", "\")

                    Try
                        moBurner.ShowError = True
                        ' Each pass either burns, or asks the host and goes round again on Retry,
                        ' or leaves through Exit Do or a throw. Only Retry answers repeat the
                        ' loop.
                        Do While True
                            If moBurner.DiscInserted Then

                                Try
                                    moBurner.FinalizeDisc = False
                                    moBurner.Burn()
                                Catch ex As Exception
                                    blnDone = False
                                    ' The burner reports known conditions through the message
                                    ' of the inner exception. Each of the three codes below
                                    ' offers a retry; any other code, or no inner exception, is
                                    ' rethrown.
                                    If Not ex.InnerException Is Nothing Then
                                        If ex.InnerException.Message = "101500000011" Then
                                            RaiseEvent Message(ex.Message & System.Environment.NewLine & "Bitte legen Sie ein beschreibbares Medium in das Laufwerk(" & moBurner.Recorders(moConfig.CDRecorder) & ") ", lngRNr)
                                            If lngRNr = MsgBoxResult.Retry Then
                                                AddLog(" USER: wiederholt den Vorgang")
                                                Continue Do
                                            Else
                                                AddLog(" USER: " & lngRNr)
                                                Throw New Exception("Vorgang vom Benutzer abgebrochen!")
                                            End If
                                        ElseIf ex.InnerException.Message = "101500000012" Then
                                            RaiseEvent Message(ex.Message & System.Environment.NewLine & "Bitte legen Sie in beschreibbares Medium in das Laufwerk(" & moBurner.Recorders(moConfig.CDRecorder) & ") ", lngRNr)
                                            If lngRNr = MsgBoxResult.Retry Then
                                                AddLog(" USER: wiederholt den Vorgang")
                                                Continue Do
                                            Else
                                                AddLog(" USER: " & lngRNr)
                                                Throw New Exception("Vorgang vom Benutzer abgebrochen!")
                                            End If
                                        ElseIf ex.InnerException.Message = "101560000011" Then
                                            RaiseEvent Message(ex.Message & System.Environment.NewLine & "Das Medium welches eingelegt ist, ist nicht beschreibbar (" & moBurner.Recorders(moConfig.CDRecorder) & "), welchseln Sie dieses bitte und klicken auf 'Wiederholen'." & System.Environment.NewLine, lngRNr)
                                            If lngRNr = MsgBoxResult.Retry Then
                                                AddLog(" USER: wiederholt den Vorgang")
                                                Continue Do
                                            Else
                                                AddLog(" USER: " & lngRNr)
                                                Throw New Exception("Vorgang vom Benutzer abgebrochen!")
                                            End If
                                        Else
                                            Throw ex
                                        End If
                                    Else
                                        Throw ex
                                    End If
                                End Try

                                ' Burn has returned. Marking the burn as pending makes the code
                                ' below leave the staging folder alone and skip EndBackup, which
                                ' moBurner_EndProgress raises instead.
                                mblnIsBurning = True
                            Else
                                ' No disc: the tray is opened and the host is asked to insert one.
                                ' Any answer other than Retry ends the loop with blnDone False and
                                ' no exception, so EndBackup reports failure.
                                AddLog("Kein Medium im CD Recorder ERRCode: " & TDBACKUP_ERR_CONFIG_INSERTOPTICALDISC)
                                moBurner.OpenRecorder()
                                RaiseEvent Message("Bitte legen Sie ein beschreibbares Medium in das Laufwerk(" & moBurner.Recorders(moConfig.CDRecorder) & ") ", lngRNr)
                                If lngRNr = MsgBoxResult.Retry Then
                                    AddLog(" USER: wiederholt den Vorgang")
                                    Continue Do
                                Else
                                    AddLog(" USER: " & lngRNr)
                                    blnDone = False
                                End If
                            End If
                            Exit Do
                        Loop

                    Catch ex As Exception
                        ' Everything thrown inside the loop, including the user cancellations
                        ' above, reaches the caller with the prefix Unbekannter Fehler beim
                        ' Starten des Brennvorganges: before the original message.
                        blnDone = False
                        Throw New Exception("Unbekannter Fehler beim Starten des Brennvorganges: " & ex.Message)

                    End Try

                ElseIf moConfig.FTP Then

                    ' Connects on port 21 with the start folder /, using the FTP fields of
                    ' moConfig.
                    Dim ftp As New Network.FTP.clsFTP(moConfig.FTPServer, moConfig.FTPUser, moConfig.FTPPasswort, 21, "/")

                    ftp.KeepAlive = False

                    AddHandler ftp.progress, AddressOf FTPAction

                    ' The upload is queued again at the start of each pass and then run with
                    ' DoFileEvents.
                    Do While True
                        AddLog("Lade Backup per FTP hoch")


                        ' The remote name is Datensicherung_von_, the backup name, an underscore
                        ' and today's date as ToString prints it, with dots turned into
                        ' underscores and the midnight time and spaces removed. With a
                        ' day.month.year culture that leaves day_month_year. The local source is
                        ' dasi.zip in the staging folder. The third argument is \ when BackupPath
                        ' is empty and BackupPath otherwise.
                        If moConfig.BackupPath.Length = 0 Then
                            ftp.AddFileToUpload("Datensicherung_von_" & strSicherungsName & "_" & Now.Date.ToString.Replace(".", "_").Replace("00:00:00", "").Replace(" ", "") & ".zip", "dasi.zip", "\" & "", Tools.clsPath.Temp & "\WELROLOR\Dasi\")
                        Else
                            ftp.AddFileToUpload("Datensicherung_von_" & strSicherungsName & "_" & Now.Date.ToString.Replace(".", "_").Replace("00:00:00", "").Replace(" ", "") & ".zip", "dasi.zip", moConfig.BackupPath, Tools.clsPath.Temp & "\WELROLOR\Dasi\")
                        End If

                        ' CBool turns any non-zero result into True.
                        blnDone = CBool(ftp.DoFileEvents(False))
                        If blnDone Then
                            ' Jumps past the loop to the label, the same place Exit Do would
                            ' reach.
                            GoTo FTPSuccess
                        Else
                            AddLog("Fehler bei FTP Upload: ")
                            For Each sTemp As String In ftp.Errors
                                AddLog("  " & sTemp)
                            Next
                            ' Retry repeats the whole upload. Any other answer throws, which
                            ' leaves the staging folder in place and skips EndBackup.
                            RaiseEvent Message("Daten konnten nicht per FTP hochgeladen werden, klicken Sie auf 'OK' um den Vorgang zu wiederholen.", lngRNr)
                            If lngRNr = MsgBoxResult.Retry Then
                                AddLog(" USER: wiederholt den Vorgang (FTPUpload)")
                                Continue Do
                            Else
                                AddLog(" USER: " & lngRNr)
                                Throw New Exception("Vorgang (FTPUpload) vom Benutzer abgebrochen!")
                            End If
                        End If
                        Exit Do
                    Loop
FTPSuccess:
                    ' Errors collected by the FTP object are logged after a successful upload too.
                    For Each sTemp As String In ftp.Errors
                        AddLog("  " & sTemp)
                    Next

                    If blnDone Then
                        AddLog("Hochladen erfolgreich beendet")
                    Else
                        blnDone = False
                        AddLog("Hochladen fehlgeschlagen")
                    End If

                ElseIf moConfig.OnDisk Then

                    'Datenkopieren
                    blnDone = CopyFile(Tools.clsPath.Temp & "\WELROLOR\Dasi\dasi.zip", AKFile.FullName)
                    ' Puts the unnumbered path back into moConfig. Otherwise the next run would
                    ' count files matching the numbered name, such as dasi_2*.zip, and append a
                    ' second counter.
                    If strBaseBackupPath.Length <> 0 Then
                        moConfig.BackupPath = strBaseBackupPath
                    End If
#Region "welrolor tresor"

                ElseIf moConfig.WELROLORTresor Then

                    ' Counts uploads that failed with a 503 message.
                    Dim intFTPTryAgain As Integer = 0

                    ' The Tresor upload reuses the FTP server, user and password fields;
                    ' CheckWELROLORTresor sets the server field.
                    Dim ftp As New Network.FTP.clsFTP(moConfig.FTPServer, moConfig.FTPUser, moConfig.FTPPasswort, 21, "/")
                    AddHandler ftp.progress, AddressOf FTPAction

                    AddLog("Lade Backup per FTP hoch")

                    ' With WELROLORTresorIntern False, the remote folder is /users/ followed by
                    ' the FTP user name. Otherwise AKFile.Name, the file part of the configured
                    ' backup path, is passed in that position.
                    If moConfig.WELROLORTresorIntern = False Then

                        If AKFile.Name.Length = 0 Then
                            ftp.AddFileToUpload("Datensicherung_von_" & strSicherungsName & "_" & Now.Date.ToString.Replace(".", "_").Replace("00:00:00", "").Replace(" ", "") & ".zip", "dasi.zip", "/users/" & ftp.User & "/", Tools.clsPath.Temp & "\WELROLOR\Dasi\")

                        Else
                            ftp.AddFileToUpload("Datensicherung_von_" & strSicherungsName & "_" & Now.Date.ToString.Replace(".", "_").Replace("00:00:00", "").Replace(" ", "") & ".zip", "dasi.zip", "/users/" & ftp.User & "/", Tools.clsPath.Temp & "\WELROLOR\Dasi\")

                        End If

                    Else

                        If AKFile.Name.Length = 0 Then

                            ftp.AddFileToUpload("Datensicherung_von_" & strSicherungsName & "_" & Now.Date.ToString.Replace(".", "_").Replace("00:00:00", "").Replace(" ", "") & ".zip", "dasi.zip", AKFile.Name, Tools.clsPath.Temp & "\WELROLOR\Dasi\")

                        Else
                            ftp.AddFileToUpload("Datensicherung_von_" & strSicherungsName & "_" & Now.Date.ToString.Replace(".", "_").Replace("00:00:00", "").Replace(" ", "") & ".zip", "dasi.zip", AKFile.Name, Tools.clsPath.Temp & "\WELROLOR\Dasi\")


                        End If
                    End If

' Retry point: the upload queued above runs again with the toggled KeepAlive.
Wiederholung:

                    Try

                        blnDone = CBool(ftp.DoFileEvents(False))

                    Catch ex As Exception
                        ' Only errors whose message contains "503" are retried. That gives at
                        ' most four attempts in all, with KeepAlive toggled before each retry.
                        ' Any other error, or the fourth 503, leaves the upload failed.
                        blnDone = False
                        If ex.Message.Contains("503") Then
                            intFTPTryAgain += 1
                            If intFTPTryAgain < 4 Then
                                ftp.KeepAlive = Not ftp.KeepAlive
                                GoTo Wiederholung
                            End If
                        End If
                    End Try


                    For Each sTemp As String In ftp.Errors
                        AddLog("  " & sTemp)
                    Next

                    If blnDone Then
                        AddLog("Hochladen erfolgreich beendet")
                    Else
                        blnDone = False
                        AddLog("Hochladen fehlgeschlagen")
                    End If

#End Region
                End If

                ' Cleans the staging folder unless a burn is still running. Directory.Delete
                ' without the recursive flag also needs any subfolders to be gone.
                If mblnIsBurning = False Then
                    For Each sFile As String In Directory.GetFiles(Tools.clsPath.Temp & "\WELROLOR\Dasi")
                        If File.Exists(sFile) Then File.Delete(sFile)
                    Next
                    Directory.Delete(Tools.clsPath.Temp & "\WELROLOR\Dasi")
                End If

            End If
        Catch ex As Exception
            Throw ex
        End Try

        ' Skipped when a burn is pending, and on any exception, since the Catch above leaves with
        ' a throw.
        If mblnIsBurning = False Then RaiseEvent EndBackup(blnDone)

    End Function

    ''' <summary>
    ''' Restores every entry of RestoreConfig.FilesToRestore from the archive at Config.BackupPath.
    ''' X5 entries extract and restore the database archive, then the documents archive, then set up
    ''' the share and drive mapping. Kasse entries extract the POS archive and copy its .mdb over
    ''' the database of the POS system named PosName. With AutoClientKonfiguration, connection data
    ''' is written as XML at the end. EndBackup receives bSuccess, which holds the last
    ''' decompression result.
    ''' </summary>
    Function RestoreIt(Optional ByVal PosName As String = "") As Boolean

        Dim zRestore As Zip.clsZip = Nothing
        Dim bSuccess As Boolean = False
        Dim iCount As Integer = 0
        Dim sTargetDB As String = ""
        Dim strX5PrSv As String = ""
        Dim arZipFiles As ArrayList = Nothing
        Dim dtClientConfig As DataTable = Nothing

        AddLog("Start der Rücksicherung")

        Try
            RaiseEvent StartBackup()


            RaiseEvent Progress(1, 2, "Prüfen der Wiederherstellungseinstellungen")
            AddLog("  Prüfen der Wiederherstellungseinstellungen")

            ' Config.BackupPath names the archive to read; if that file is missing, the restore
            ' stops before any entry is touched.
            If Not File.Exists(Config.BackupPath) Then
                AddLog("    Datei zur Wiederherstellung ist nicht vorhanden")
                Throw New Exception("Datei zur Wiederherstellung ist nicht vorhanden!")
            Else
                AddLog("    Datei zur Wiederherstellung gefunden")
            End If

            'prüfen ob die vorhanden Daten mit dem Lizenzen kompatibel sind

            AddLog("")
            AddLog("  Prüfe wiederherzustellende Dateien")


            ' Starts at -1 so the first increment gives 0. Each entry advances it by at most
            ' three, matching the Progress maximum of Count * 3: two X5 entries that restore fully
            ' report 0, 1, 2 and then 3, 4, 5 of 6.
            Dim iCounterBackupFiles As Integer = -1


            ' Entries are handled in list order, and an exception in one stops the rest.
            For Each sichSatz As clsSicherungsSatzConfig In moRestorConfig.FilesToRestore

                iCount += 1
                Dim strMandant As String = ""
                Dim strBackup As String = ""
                Dim strDokuBackup As String = ""


                strMandant = sichSatz.Mandantenname
                strBackup = sichSatz.Backupname
                strDokuBackup = sichSatz.Printserver


                ' Shows the checking step as complete before each entry's own progress starts.
                RaiseEvent Progress(2, 2, "Prüfen der Wiederherstellungseinstellungen")
                If sichSatz.Backuptype = clsSicherungsSatzConfig.eType.X5 Then

                    AddLog("    Datenblock (X5)" & iCount & ": ")
                    AddLog("      Mandantname: " & strMandant)
                    AddLog("      DB Backup:" & strBackup)
                    AddLog("      Dokumente Backup" & strDokuBackup)
                    AddLog("    -------------")
                    AddLog("Wiederherstellungsvorgang Mandant: " & strMandant)
                    iCounterBackupFiles += 1

                    RaiseEvent Progress(iCounterBackupFiles, moRestorConfig.FilesToRestore.Count * 3, "Wiederherstellungsvorgang Mandant: " & strMandant)


                    ' A fresh zip object for each entry, with the progress handlers attached
                    ' before extraction.
                    zRestore = New Zip.clsZip

                    AddHandler zRestore.StartProgress, AddressOf ZipStart
                    AddHandler zRestore.EndProgress, AddressOf ZipEnd
                    AddHandler zRestore.Progress, AddressOf sendZipProgress
                    AddHandler zRestore.FileProgress, AddressOf sendZipFileProgress

                    'Daten entpacken
                    'Wenn zip
                    arZipFiles = New ArrayList

                    ' Old archives keep the database archive as X5_Backup.zip. Newer ones use DB
                    ' plus Mandantenname, the name BackupX5 gives it when writing.
                    If sichSatz.OldArchive Then
                        arZipFiles.Add("X5_Backup.zip")
                    Else
                        arZipFiles.Add("DB" & sichSatz.Mandantenname & ".zip")
                    End If

                    AddLog("  Dekomprimierung Datenbank (DB" & sichSatz.Mandantenname & ")")
                    iCounterBackupFiles += 1
                    RaiseEvent Progress(iCounterBackupFiles, moRestorConfig.FilesToRestore.Count * 3, "Wiederherstellungsvorgang Mandant: " & strMandant & "(Datenbank)")

                    bSuccess = False

                    If moConfig.Encrypt Then
                        zRestore.Password = CRYPPWD
                    End If

                    ' Extracts only the listed inner archive from the outer backup into the
                    ' staging folder.
                    If zRestore.DeCompressFiles(moConfig.BackupPath, Tools.clsPath.Temp & "\WELROLOR\Dasi", arZipFiles) Then
                        AddLog("    Erfolgreiche Dekomprimierung der Datenbank (DB" & sichSatz.Mandantenname & ".zip)")


                        bSuccess = True

                    Else
                        AddLog("    Fehlgeschlagene Dekomprimierung der Datenbank (DB" & sichSatz.Mandantenname & ".zip)")
                        AddLog("        Log:")

                        For Each logtext As String In zRestore.LogFile
                            AddLog("          " & logtext)
                        Next

                        AddLog("        Log Ende---")
                        bSuccess = False
                    End If

                    ' Cleared for each entry so a failed restore doesn't carry the previous
                    ' entry's database name into the client configuration row.
                    sTargetDB = ""

                    If bSuccess Then

                        'Entpacken der zwischenarchive war erfolgreich, prüfen ob die Daten in dem Archiv in einen unterordner entpackte worden


                        If sichSatz.OldArchive Then
                            AddLog("    Es handelt sich um eine alte Datensicherung, ein Zwischenschritt ist erforderlich.")

                            ' For old archives, the extracted X5_Backup.zip must be in the staging
                            ' folder; otherwise the restore stops with inner code 101610000006.
                            If File.Exists(Tools.clsPath.Temp & "\WELROLOR\Dasi\X5_Backup.zip") Then
                            Else
                                AddLog("    Fehler: die Daten aus dem alten Archiv konnten nicht dekomprimiert werden.")
                                Throw New Exception("    Fehler: die Daten aus dem alten Archiv konnten nicht dekomprimiert werden.", New Exception("101610000006"))
                            End If

                            'dort soll X5_Backup.zip archiv entpackt und als DB weiter verarbeitet werden
                            arZipFiles(0) = "X5_Backup.zip"
                        End If
                        ' RestoreDB returns an empty string on failure. The restore then
                        ' continues with the documents. strMandant comes back as the name of
                        ' the client restored, "Muster1" when a second client is created.
                        sTargetDB = RestoreDB(CStr(arZipFiles(0)), strMandant)


                        ' A failed database restore is only logged. The documents are still
                        ' restored, but the share and drive mapping below are skipped.
                        If sTargetDB.Length = 0 Then
                            AddLog("    Die Datenbank konnte nicht wieder hergestellt werden, prüfen Sie das Protokoll!")
                        End If

                        iCounterBackupFiles = iCounterBackupFiles + 1
                        ' Entries without a documents archive skip the documents, share and
                        ' mapping steps.
                        If sichSatz.Printserver.Length > 0 Then

                            RaiseEvent Progress(iCounterBackupFiles, moRestorConfig.FilesToRestore.Count * 3, "Wiederherstellungsvorgang Mandant: " & strMandant & "(X5 Dokumente)")


                            If sichSatz.OldArchive = False Then
                                ' The archive name is rebuilt as "PS" plus Mandantenname; the
                                ' stored Printserver value is ignored. It matches the backup
                                ' only when the MandantName in the printserver row equals the
                                ' client name in the .conf. The documents go to the folder of
                                ' the client restored.
                                strX5PrSv = RestoreX5PrintServer(sichSatz.Printserver, strMandant, "PS" & sichSatz.Mandantenname & ".zip")

                            Else

                                ' For old archives, the stored Printserver value
                                ' (X5_Formulare.zip, as set by GetConfigFromFile) is extracted
                                ' into the client's document folder. Its contents may sit several
                                ' levels down, so the steps below find that level and move it up.
                                strX5PrSv = RestoreX5PrintServer(sichSatz.Printserver, strMandant, sichSatz.Printserver)

                                Dim sPsRoot As String = ""

                                ' The level whose folder directly holds at least five .lst files;
                                ' see GetPrintserverRoot.
                                sPsRoot = GetPrintserverRoot(strX5PrSv)

                                RepairNames(sPsRoot)

                                'wiederhergestellter Dokumentenpfad muss neu benannt werden

                                Dim counterS As Integer = 0
                                ' Counts used as the Progress maximum while the subfolders, and
                                ' then the files, are moved.
                                Dim countAllS As Integer = Directory.GetDirectories(sPsRoot).Length


                                Dim strOldpath As String = ""

                                For Each dirname As String In Directory.GetDirectories(sPsRoot)
                                    Dim diTemp As DirectoryInfo = New DirectoryInfo(dirname)
                                    AddLog("   Verschiebe Ordner von " & diTemp.FullName & " nach " & strX5PrSv & "\" & diTemp.Name)

                                    ' Moves the folder up into the client's document folder;
                                    ' Directory.Move throws if a folder of that name is already
                                    ' there.
                                    Directory.Move(diTemp.FullName, strX5PrSv & "\" & diTemp.Name)
                                    RaiseEvent Progress(counterS, countAllS, "Wiederherstellungsvorgang Printserver: " & diTemp.Name)
                                    counterS += 1

                                Next


                                counterS = 0
                                countAllS = Directory.GetFiles(sPsRoot).Length

                                For Each dirname As String In Directory.GetFiles(sPsRoot)
                                    Dim diTemp As FileInfo = New FileInfo(dirname)
                                    AddLog("   Verschiebe Datei von " & diTemp.FullName & " nach " & strX5PrSv & "\" & diTemp.Name)

                                    ' FileInfo.ToString gives the path it was created with, here
                                    ' the full path from GetFiles.
                                    File.Move(diTemp.ToString, strX5PrSv & "\" & diTemp.Name)
                                    RaiseEvent Progress(counterS, countAllS, "Wiederherstellungsvorgang Printserver: " & diTemp.Name)
                                    counterS += 1

                                Next

                                strOldpath = ""
                                ' The part of the root path below the client folder, so the
                                ' emptied chain can be deleted. With strX5PrSv ...\X5PrintServer-A
                                ' and sPsRoot ...\X5PrintServer-A\Daten\Formulare, this gives
                                ' Daten\Formulare once the leading backslash is dropped. The split
                                ' has two parts, so ...\X5PrintServer-A\Daten is deleted with
                                ' everything below it. A single part deletes just that folder.
                                strOldpath = sPsRoot.Replace(strX5PrSv, "")

                                If strOldpath.Length <> 0 Then
                                    If strOldpath.StartsWith("\") Then strOldpath = strOldpath.Substring(1)

                                    If strOldpath.Split("\").Length > 1 Then
                                        Directory.Delete(strX5PrSv & "\" & strOldpath.Split("\")(0), True)
                                    ElseIf strOldpath.Split("\").Length = 1 Then
                                        Directory.Delete(strX5PrSv & "\" & strOldpath, True)
                                    End If
                                End If


                            End If

                            ' The share and drive mapping point at the restored folder, so they
                            ' are set up only when both the documents and the database were
                            ' restored.
                            If (strX5PrSv <> "") And (sTargetDB.Length <> 0) Then
                                If sichSatz.Printserver.Length Then SetNetzwerk(strX5PrSv, strMandant)
                            End If

                        End If

                    End If

                    'Verknüpfung darstellen


                    If moConfig.AutoClientKonfiguration Then
                        ' The table is created for the first X5 entry and gets one row per X5
                        ' entry, whether or not it restored.
                        If dtClientConfig Is Nothing Then
                            dtClientConfig = New DataTable("ClientConfig")
                            dtClientConfig.Columns.Add("Mandantname", GetType(String))
                            dtClientConfig.Columns.Add("SQLServer", GetType(String))
                            dtClientConfig.Columns.Add("SQLUser", GetType(String))
                            dtClientConfig.Columns.Add("SQLPW", GetType(String))
                            dtClientConfig.Columns.Add("DBName", GetType(String))
                            dtClientConfig.Columns.Add("Laufwerk", GetType(String))
                            dtClientConfig.Columns.Add("UNCPath", GetType(String))
                        End If


                        Dim dr As DataRow = dtClientConfig.NewRow
                        dr("Mandantname") = strMandant
                        ' Replaces localhost in the server name with this machine's host name, so
                        ' the row names the machine that ran the restore.
                        dr("SQLServer") = moRestorConfig.DBServer.Replace("localhost", Network.clsNetwork.GetHostName)
                        dr("DBName") = sTargetDB
                        dr("SQLUser") = moRestorConfig.DBUser
                        ' DataRow lookup by name ignores case when no exact match exists, so sqlPW
                        ' fills the SQLPW column.
                        dr("sqlPW") = moRestorConfig.DBPasswort
                        dr("Laufwerk") = moConfig.NetzlaufwerkBuchstabe
                        ' Points at the X5Database share that SetNetzwerk creates on this host.
                        dr("UNCPath") = "\\" & Network.clsNetwork.GetHostName & "\X5Database"
                        dtClientConfig.Rows.Add(dr)

                    End If

                Else

                    ' Kasse entries: the outer backup holds POS plus Mandantenname, which in turn
                    ' holds the copied .mdb.
                    AddLog("    Datenblock (Kasse)" & iCount & ": ")
                    AddLog("      Mandantname: " & strMandant)
                    AddLog("      DB Backup:" & strBackup)
                    AddLog("      Dokumente Backup" & strDokuBackup)
                    AddLog("    -------------")
                    AddLog("Wiederherstellungsvorgang Mandant: " & strMandant)
                    iCounterBackupFiles += 1

                    RaiseEvent Progress(iCounterBackupFiles, moRestorConfig.FilesToRestore.Count * 3, "Wiederherstellungsvorgang Mandant: " & strMandant)


                    zRestore = New Zip.clsZip

                    AddHandler zRestore.StartProgress, AddressOf ZipStart
                    AddHandler zRestore.EndProgress, AddressOf ZipEnd
                    AddHandler zRestore.Progress, AddressOf sendZipProgress
                    AddHandler zRestore.FileProgress, AddressOf sendZipFileProgress

                    'Daten entpacken
                    'Wenn zip
                    arZipFiles = New ArrayList
                    arZipFiles.Add("POS" & sichSatz.Mandantenname & ".zip")

                    AddLog("  Dekomprimierung Datenbank (DB" & sichSatz.Mandantenname & ")")
                    iCounterBackupFiles += 1
                    RaiseEvent Progress(iCounterBackupFiles, moRestorConfig.FilesToRestore.Count * 3, "Wiederherstellungsvorgang Mandant: " & strMandant & "(Datenbank)")

                    bSuccess = False

                    If moConfig.Encrypt Then
                        zRestore.Password = CRYPPWD
                    End If

                    If zRestore.DeCompressFiles(moConfig.BackupPath, Tools.clsPath.Temp & "\WELROLOR\Dasi", arZipFiles) Then
                        AddLog("    Erfolgreiche Dekomprimierung der Datenbank (DB" & sichSatz.Mandantenname & ".zip)")


                        bSuccess = True

                    Else
                        AddLog("    Fehlgeschlagene Dekomprimierung der Datenbank (DB" & sichSatz.Mandantenname & ".zip)")
                        AddLog("        Log:")

                        For Each logtext As String In zRestore.LogFile
                            AddLog("          " & logtext)
                        Next

                        AddLog("        Log Ende---")
                        bSuccess = False
                    End If

                    sTargetDB = ""

                    If bSuccess Then
                        ' A second zip object for the inner POS archive, which is decompressed
                        ' into the staging folder to yield the .mdb.
                        zRestore = New Zip.clsZip

                        AddHandler zRestore.StartProgress, AddressOf ZipStart
                        AddHandler zRestore.EndProgress, AddressOf ZipEnd
                        AddHandler zRestore.Progress, AddressOf sendZipProgress
                        AddHandler zRestore.FileProgress, AddressOf sendZipFileProgress

                        RaiseEvent Progress(iCounterBackupFiles, moRestorConfig.FilesToRestore.Count * 3, "Wiederherstellungsvorgang Mandant: " & strMandant & "(Datenbank)")

                        bSuccess = False
                        If moConfig.Encrypt Then
                            zRestore.Password = CRYPPWD
                        End If
                        AddLog("Dekomprimiere Datenbank aus Datensicherung")

                        zRestore.ZipFile = Tools.clsPath.Temp & "\WELROLOR\Dasi\POS" & sichSatz.Mandantenname & ".zip"
                        bSuccess = zRestore.DeCompress(Tools.clsPath.Temp & "\WELROLOR\Dasi")

                        AddLog("Ermittel MDB Datei...")


                        For Each strFile As String In Directory.GetFiles(Tools.clsPath.Temp & "\WELROLOR\Dasi\", "*.mdb")
                            AddLog("MDB Datei: '" & strFile & "'")
                            'Datei kopieren

                            For Each row As DataRow In GetPosSystems().Rows
                                ' Each .mdb in the staging folder is checked against the installed
                                ' POS systems. The first system whose name in column 0 equals
                                ' PosName, ignoring case, has its database file in column 2
                                ' overwritten. GetPosSystems is queried once per .mdb, and with
                                ' the default empty PosName only a row with an empty name matches.
                                AddLog(row(0).ToString.ToLower & "=" & PosName.ToLower & "?")
                                If row(0).ToString.ToLower = PosName.ToLower Then


                                    Try

                                        AddLog("Sichere Kassendatensicherung zurück auf Datenbank")
                                        AddLog("'" & row(2) & "'")

                                        ' File.Copy with overwrite replaces that POS system's
                                        ' current database file with the restored one.
                                        File.Copy(strFile, row(2), True)
                                        Exit For
                                    Catch ex As Exception
                                        Throw ex
                                    End Try
                                End If
                            Next

                        Next

                    End If
                End If

            Next

            ' The client configuration program (005) reads this table from welrolorX5Config.xml.
            If Not dtClientConfig Is Nothing Then dtClientConfig.WriteXml(moConfig.AutoConfigPath & "welrolorX5Config.xml")
        Catch ex As Exception
            ' Logs the message and stack trace before rethrowing; the Finally below still raises
            ' EndBackup.
            AddLog("Fehler: ")
            AddLog(ex.Message)
            AddLog("Trace: " & ex.StackTrace)
            AddLog("---")

            Throw ex
        Finally
            If Not zRestore Is Nothing Then
                zRestore = Nothing
            End If
            If Not arZipFiles Is Nothing Then
                arZipFiles = Nothing
            End If
            If Not dtClientConfig Is Nothing Then
                dtClientConfig = Nothing
            End If
            RaiseEvent EndBackup(bSuccess)
        End Try
    End Function

    ''' <summary>
    ''' Searches depth-first for the folder that directly holds at least five .lst files, starting
    ''' with sPrintserverpath itself. For example, a folder with two .lst files and a subfolder
    ''' Formulare holding twelve returns ...\Formulare. It returns an empty string when no folder
    ''' qualifies, and file-system exceptions reach the caller.
    ''' </summary>
    Private Function GetPrintserverRoot(ByVal sPrintserverpath As String) As String

        Dim strPrintserverRoot As String = ""
        'Suche Printserver Root

        Try
            If Directory.GetFiles(sPrintserverpath, "*.lst").Length < 5 Then
                ' The subfolders are searched in the order enumerated, and the first one that
                ' is or holds a document root ends the search.
                For Each dirname As String In Directory.GetDirectories(sPrintserverpath)
                    ' A subfolder below the threshold is searched recursively, which checks it
                    ' again at its top before going into its own subfolders.
                    If Directory.GetFiles(dirname, "*.lst").Length < 5 Then
                        strPrintserverRoot = GetPrintserverRoot(dirname)
                    Else
                        strPrintserverRoot = dirname
                    End If
                    If strPrintserverRoot.Length <> 0 Then Exit For
                Next
            Else
                strPrintserverRoot = sPrintserverpath
            End If
        Catch ex As Exception
            Throw ex
        End Try

        Return strPrintserverRoot

    End Function

    ''' <summary>
    ''' Renames every file whose path contains õ, ▄ or ³, replacing them with ä, Ü and ü, handling
    ''' subfolders before the files of the current folder. Each rename is a copy followed by a
    ''' delete, and File.Copy without overwrite throws if the corrected name already exists. Folder
    ''' names are left as they are.
    ''' </summary>
    Private Sub RepairNames(ByVal sprintserverpath As String)

        RaiseEvent Progress(0, 100, "Reparatur der Dateinamen...bitte haben Sie ein Moment Geduld")

        For Each ordner As String In Directory.GetDirectories(sprintserverpath)
            RepairNames(ordner)
        Next

        For Each strFilename In Directory.GetFiles(sprintserverpath)
            If strFilename.Contains("õ") Or strFilename.Contains("▄") Or strFilename.Contains("³") Then
                AddLog("Reparatur Datei von " & strFilename & " nach " & strFilename.Replace("õ", "ä").Replace("▄", "Ü").Replace("³", "ü"))
                RaiseEvent Progress(0, 100, "Reparatur Datei von " & strFilename & " nach " & strFilename.Replace("õ", "ä").Replace("▄", "Ü").Replace("³", "ü"))
                System.IO.File.Copy(strFilename, strFilename.Replace("õ", "ä").Replace("▄", "Ü").Replace("³", "ü"))
                File.Delete(strFilename)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Publishes the restored documents to the network. The parent of the client's folder is shared
    ''' as X5Database, that share is mapped to the configured drive letter, and the drive-based path
    ''' is written into the client's database record. Errors are shown in a message box and not
    ''' thrown, so RestoreIt carries on.
    ''' </summary>
    Private Sub SetNetzwerk(ByVal sPrintserverPath As String, ByVal Mandantname As String)

        Dim strNewPrintServerPath As String = ""

        Try
            ' An empty path jumps to the log entry at keine_Pfad and does nothing else.
            If sPrintserverPath.Length = 0 Then GoTo keine_Pfad
            RaiseEvent Progress(5, 10, "Erstelle Freigaben")

            Dim diTemp As DirectoryInfo = New DirectoryInfo(sPrintserverPath)
            AddLog("Versuche Mandantenpfad für das Netzwerk vorzubereiten")

            AddLog("Physikalischer Mandantenpfad: " & sPrintserverPath)

            If Not diTemp.Parent Is Nothing Then
                AddLog("  Prüfe ob die Freigabe für den Ordner X5Database vorhanden ist")
                ' LIKE without wildcards matches the name itself, and DataTable comparisons ignore
                ' case by default, so this finds a share called X5Database in any spelling. A
                ' share pointing elsewhere is removed; ShareFolder then runs either way.
                For Each dtRow As DataRow In Network.clsNetwork.GetShared(Network.clsNetwork.GetHostName).Select("Name LIKE 'X5database'")
                    AddLog("    Freigabe vorhanden: " & dtRow("Path"))
                    If Not (dtRow("Path") = diTemp.Parent.FullName) Then
                        AddLog("  Freigabe ist nicht die anzulegende Freigabe, vorhandene Freigabe wird entfernt!")
                        Network.clsNetwork.DeleteShare("X5Database")
                    Else
                        AddLog("  Freigabe ist schon vorhanden..")
                    End If
                Next
                Network.clsNetwork.ShareFolder(diTemp.Parent.FullName, "X5Database", "")

            End If

            AddLog("Prüfe ob Laufwerk " & moConfig.NetzlaufwerkBuchstabe & ":\ schon vorhanden ist.")

            Dim laufwerkvorhanden As Boolean = False
            ' A drive already using the letter is detected by its root name, such as X:\. In that
            ' case no mapping is made and the local physical path is stored instead of the drive
            ' path.
            For Each di In Tools.clsPath.GetNetworkHDD
                If di.Name = moConfig.NetzlaufwerkBuchstabe & ":\" Then laufwerkvorhanden = True
            Next
            If laufwerkvorhanden = False Then
                AddLog("Netzlaufwerk wird angelegt:")
                AddLog("  Laufwerksbuchstabe " & moConfig.NetzlaufwerkBuchstabe)
                AddLog("  Freigabe \\" & Network.clsNetwork.GetHostName & "\X5database")

                Network.clsNetwork.MapNetworkDevice(moConfig.NetzlaufwerkBuchstabe, "\\" & Network.clsNetwork.GetHostName & "\X5database")

                ' The share root is the parent folder, so the drive letter plus
                ' X5PrintServer-<name> reaches the same folder. For example, a share on
                ' ...\Welrolor mapped to drive X gives X:\X5PrintServer-A.
                strNewPrintServerPath = moConfig.NetzlaufwerkBuchstabe & ":\X5PrintServer-" & Mandantname
            Else
                strNewPrintServerPath = sPrintserverPath
                AddLog("Laufwerk " & moConfig.NetzlaufwerkBuchstabe & ":\ existiert schon, die Laufwerksverknüpfung kann nicht angelegt werden!")
            End If

            AddLog("")

            'Pfad fest schreiben

            AddLog("Laufwerk wird nun fest in die Datenbank geschrieben")

            AddLog("  Suche den angelegten Mandanten")

            ' Finds the first client whose name equals Mandantname and stores the new path under
            ' its ID, then logs the library's error list.
            For Each row As DataRow In X5Backup.clsX5MandantenInfo.GetX5Mandanten.Rows
                If row("Mandantenname") = Mandantname Then

                    AddLog("  Mandant '" & row("mandantenname") & "' gefunden, ID: " & row("ID"))

                    X5Backup.clsX5MandantenInfo.SetPrintserverPathFromMandant(row("ID"), strNewPrintServerPath)
                    For Each strError As String In X5Backup.clsX5MandantenInfo.Errors
                        AddLog("    " & strError)
                    Next
                    Exit For
                End If
            Next

            ' Skips the keine_Pfad log line on the normal path.
            Exit Try
keine_Pfad:
            AddLog("Anscheinend wurde der Printserver nicht korrekt wieder hergestellt. Mandant = " & Mandantname)

        Catch ex As Exception
            ' Errors are shown to the user but not logged.
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Unpacks the client's inner archive and restores every .bak it yields. Exceptions are
    ''' logged, not thrown. Mandantenname returns the name the client was restored under.
    ''' </summary>
    Private Function RestoreDB(ByVal BackupFile As String, ByRef Mandantenname As String) As String

        ' Declared as Object, so its members are bound at run time.
        Dim zDec As Object = New Zip.clsZip
        ' Starts True and becomes False only when the user answers Yes; the log text pairs True
        ' with overwriting the existing client. RestoreX5DB receives it.
        Dim NewMDB As Boolean = True
        Dim dbTarget As String = ""
        Dim DBExist As Boolean = False
        Dim sNewMandantName = ""

        Try

            'Decomprimierung der Backupdatei

            zDec.ZipFile = Tools.clsPath.Temp & "\WELROLOR\Dasi\" & BackupFile
            AddLog("    Dekomprimierung Datenbank (" & BackupFile & ")")

            If moConfig.Encrypt Then
                zDec.Password = CRYPPWD
            End If


            ' Decompresses the client's inner archive into the staging folder. On failure the zip
            ' log is written and the function returns an empty string.
            If Not zDec.DeCompress(Tools.clsPath.Temp & "\WELROLOR\Dasi") Then
                AddLog("      Dekomprimierung Datenbank (" & BackupFile & ") ist Fehlgeschlagen!")
                AddLog("      Weiterführende Meldungen:")
                For Each zLine As String In zDec.LogFile
                    AddLog(zLine)
                Next
                AddLog("----")
            Else
                ' Each .bak in the staging folder is restored in turn and deleted afterwards, so a
                ' later entry sharing the folder doesn't restore it again. The Replace collapses a
                ' doubled backslash when the temp path already ends with one.
                For Each sFileName As String In System.IO.Directory.GetFiles((Tools.clsPath.Temp & "\WELROLOR\Dasi\").Replace("\\", "\"), "*.bak")
                    DBExist = True

                    ' Single quotes are doubled to keep the name literal inside the filter. Only
                    ' rows whose name equals Mandantenname exactly lead to the question.
                    For Each drDB As DataRow In X5Backup.clsX5MandantenInfo.GetX5Mandanten().Select("Mandantenname LIKE '" & Mandantenname.Replace("'", "''") & "'")

                        If drDB("Mandantenname") = Mandantenname Then
                            Dim lngRNr As Object = Nothing
                            AddLog("     Benutzerfrage: Ein Mandant mit dem Namen: " & Mandantenname & " existiert schon, soll ein 2. angelegt werden 'Ja' oder soll dieser Mandant überschrieben werden 'Nein'" & Environment.NewLine & "Sollten Sie sich nicht sicher sein, empfehlen wir 'Ja' zu wählen, um ein 2. Mandanten anzulegen.")
                            RaiseEvent Message("Ein Mandant mit dem Namen: " & Mandantenname & " existiert schon, soll ein 2. angelegt werden 'Ja' oder soll dieser Mandant überschrieben werden 'Nein'" & Environment.NewLine & "Sollten Sie sich nicht sicher sein, empfehlen wir 'Ja' zu wählen, um ein 2. Mandanten anzulegen.", lngRNr)


                            ' No keeps the name with NewMDB True, and Yes switches to a new client
                            ' under a changed name. Any other answer leaves both unchanged and
                            ' moves on to the next matching row.
                            If lngRNr = MsgBoxResult.No Then
                                AddLog("       ->User: Mandant soll überschrieben werden")
                                NewMDB = True
                                Exit For
                            ElseIf lngRNr = MsgBoxResult.Yes Then
                                AddLog("       ->User: Es soll ein 2. Mandant angelegt werden")
                                NewMDB = False
                                ' The new name is the old one plus the number of clients matching
                                ' it; with one client called Filiale this gives Filiale1. The name
                                ' is ByRef, so RestoreIt sees the change.
                                Mandantenname = Mandantenname & X5Backup.clsX5MandantenInfo.GetX5Mandanten.Select("Mandantenname LIKE '" & Mandantenname.Replace("'", "''") & "'").Length

                                AddLog("      Restore Logging:")
                                For Each sTemp As String In X5Backup.clsX5MandantenInfo.Errors
                                    AddLog("        " & sTemp)
                                Next
                                AddLog("      Restore Logging End")
                                Exit For
                            End If
                        End If


                    Next

                    If DBExist = False Then
                        AddLog("      Konnte keine entpackten Datenbanksicherungen finden( in " & Tools.clsPath.Temp & "\WELROLOR\Dasi\).")
                        AddLog("      ->Prüfen Sie ihre Datensicherung!")
                    End If

                    'Datenbank wieder herstellen

                    AddLog("      Starte Rücksicherung für Mandant:")
                    AddLog("       Pfad der Backupdatei: " & sFileName)
                    AddLog("       Name des zu erstellenden Mandanten: " & Mandantenname)
                    AddLog("       Server: " & moRestorConfig.DBServer)


                    ' Restores the .bak under Mandantenname on the configured server; a non-empty
                    ' result means success.
                    dbTarget = X5Backup.clsX5MandantenInfo.RestoreX5DB(sFileName, Mandantenname, moRestorConfig.DBServer, moRestorConfig.DBUser, moRestorConfig.DBPasswort, NewMDB)



                    If dbTarget.Length Then

                        For Each drDB As DataRow In X5Backup.clsX5MandantenInfo.GetX5Mandanten.Select("Mandantenname LIKE '" & Mandantenname.Replace("'", "''") & "'")
                            sNewMandantName = CStr(drDB("catalog"))
                            Exit For
                        Next

                        AddLog("Datenrücksicherung Mandant " & Mandantenname & " erfolgreich")
                    Else

                        AddLog("Datenrücksicherung Mandant " & Mandantenname & " nicht erfolgreich")

                    End If

                    For Each sTemp As String In X5Backup.clsX5MandantenInfo.Errors
                        AddLog("  " & sTemp)
                    Next

                    ' The library's error list is shared. Removing its entries from the end after
                    ' logging keeps them from being logged again for the next .bak or by later
                    ' callers.
                    For I As Integer = X5Backup.clsX5MandantenInfo.Errors.Count - 1 To 0 Step -1
                        X5Backup.clsX5MandantenInfo.Errors.RemoveAt(I)
                    Next

                    File.Delete(sFileName)

                Next
                ' The value returned is dbTarget from the last .bak restored, which replaces the
                ' catalog name read above. It stays empty when no .bak was found or the last
                ' restore failed.
                sNewMandantName = dbTarget

            End If

        Catch ex As Exception
            AddLog(ex.Message)
        Finally

            zDec = Nothing

        End Try

        Return sNewMandantName

    End Function

    ''' <summary>
    ''' Restores a client's documents. The documents archive (PS plus MandantenName, unless
    ''' ForceArchiveName names another) is extracted from the outer backup into the staging folder,
    ''' then decompressed into X5PrintServer- plus MandantenName under the common documents folder.
    ''' It returns that folder's path once the first extraction succeeds, even if the second fails.
    ''' It returns an empty string when Printserver is empty or an earlier step fails.
    ''' </summary>
    Private Function RestoreX5PrintServer(ByVal Printserver As String, ByVal MandantenName As String, Optional ByVal ForceArchiveName As String = "") As String
        Dim strPrintserverTempPath As String = ""
        Dim zCompress As New Zip.clsZip
        Dim arZipFile As ArrayList

        Try
            If Printserver.Length <> 0 Then
                AddLog("Stelle Dokumentenordner wieder her (Mandant: " & MandantenName & ")")
                arZipFile = New ArrayList
                If ForceArchiveName.Length = 0 Then
                    arZipFile.Add("PS" & MandantenName & ".zip")
                Else
                    arZipFile.Add(ForceArchiveName)
                End If


                AddLog("  Prüfe nach erforderlichen Ordnern")
                ' The common documents folder must exist; the two subfolders below it are created
                ' when missing.
                If Directory.Exists(Tools.clsPath.GemeinsameDokumente) Then
                    AddLog("    Gemeinsame Dokumenteordner vorhanden.")

                    AddLog("    Prüfe auf WELROLOR Printserverordner.")

                    If Directory.Exists(Tools.clsPath.GemeinsameDokumente & "\Welrolor") Then
                    Else
                        AddLog("      Nicht vorhanden, versuche Ordner zu erstellen.")
                        Directory.CreateDirectory(Tools.clsPath.GemeinsameDokumente & "\Welrolor")
                        AddLog("        Erstellen erfolgreich.")
                    End If

                    AddLog("    Prüfe nach Printserverordner für Mandant (" & Tools.clsPath.GemeinsameDokumente & "\Welrolor\X5PrintServer-" & MandantenName & ").")
                    If Directory.Exists(Tools.clsPath.GemeinsameDokumente & "\Welrolor\X5PrintServer-" & MandantenName) Then
                    Else
                        AddLog("      Nicht vorhanden, versuche Ordner zu erstellen.")
                        Directory.CreateDirectory(Tools.clsPath.GemeinsameDokumente & "\Welrolor\X5PrintServer-" & MandantenName)
                        AddLog("        Erstellen erfolgreich.")
                    End If

                    If Directory.Exists(Tools.clsPath.GemeinsameDokumente & "\Welrolor\X5PrintServer-" & MandantenName) Then
                        AddLog("    Zurücksichern von X5 Dokumenten.")

                        'Backupdatei entpacken

                        If moConfig.Encrypt Then
                            zCompress.Password = CRYPPWD
                        End If

                        ' The first extraction pulls the documents archive out of the outer
                        ' backup. A failure writes the zip log and leaves the return value empty.
                        If zCompress.DeCompressFiles(moConfig.BackupPath, Tools.clsPath.Temp & "\WELROLOR\Dasi", arZipFile) Then
                            ' A new zip object, with progress handlers, for the extracted inner
                            ' archive; the first one only pulled it out of the outer backup.
                            zCompress = New Zip.clsZip

                            AddHandler zCompress.StartProgress, AddressOf ZipStart
                            AddHandler zCompress.EndProgress, AddressOf ZipEnd
                            AddHandler zCompress.Progress, AddressOf sendZipProgress
                            AddHandler zCompress.FileProgress, AddressOf sendZipFileProgress

                            AddLog("      Zwischendatei erfolgreich wieder hergestellt.")
                            zCompress.ZipFile = Tools.clsPath.Temp & "\WELROLOR\Dasi\" & CStr(arZipFile.Item(0))
                            strPrintserverTempPath = Tools.clsPath.GemeinsameDokumente & "\Welrolor\X5PrintServer-" & MandantenName

                            If moConfig.Encrypt Then
                                zCompress.Password = CRYPPWD
                            End If

                            If zCompress.DeCompress(strPrintserverTempPath) Then

                                AddLog("      X5 Dokumenteordner für Mandant '' erfolgreich wieder hergestellt.")
                                AddLog("        Log:")

                                For Each zLine As String In zCompress.LogFile
                                    AddLog("          " & zLine)
                                Next

                                AddLog("        Log Ende---")


                            Else
                                AddLog("      X5 Dokumenteordner für Mandant '' konnte nicht wieder hergestellt werden.")
                                AddLog("        Log:")
                                For Each zLine As String In zCompress.LogFile
                                    AddLog("          " & zLine)
                                Next
                                AddLog("        Log Ende---")

                            End If

                        Else
                            AddLog("      Zwischendatei konnte nicht wieder hergestellt werden.")
                            AddLog("        Log:")
                            For Each zLine As String In zCompress.LogFile
                                AddLog("          " & zLine)
                            Next
                            AddLog("        Log Ende---")

                        End If

                    End If

                Else

                    AddLog("    Gemeinsame Dokumentenordner nicht vorhanden. Vorgang kann nicht abgeschlossen werden.")

                End If
            End If

        Catch ex As Exception
            AddLog("Fehler:")
            AddLog(ex.Message)
            AddLog("Trace:")
            AddLog(ex.StackTrace)
        End Try

        Return strPrintserverTempPath

    End Function

#End Region

#Region "Hilfsfunktionen"

    ''' <summary>
    ''' Checks that the restore database server accepts the stored credentials. Only
    ''' eProgramm.X5ProPlus is handled; any other value would leave the result False.
    ''' </summary>
    Function SearchForRestoreServer(ByVal oRestorConf As clsRestoreConfig, Optional ByVal WELROLORProgramm As eProgramm = eProgramm.X5ProPlus) As Boolean

        Dim bSuccess As Boolean = False


        Try

            Select Case WELROLORProgramm
                Case eProgramm.X5ProPlus
                    bSuccess = X5Backup.clsServerInfo.CheckServer(oRestorConf.DBServer, oRestorConf.DBUser, oRestorConf.DBPasswort)

            End Select

        Catch ex As Exception
            Throw ex
        End Try

        Return bSuccess

    End Function

    ''' <summary>
    ''' Archives the folders in moConfig.OtherFolders into OF.zip in TemporaererPfad and records the
    ''' folders found in of.conf. Missing folders are logged and left out. With no folders
    ''' configured, nothing is written and True is returned; compression errors are thrown.
    ''' </summary>
    <Description("Speichern von sonstigen Dateien")>
    Public Function SaveOtherFiles(ByVal TemporaererPfad As String) As Boolean

        Dim ds As DataSet = New DataSet("OtherFiles")
        Dim diTemp As DirectoryInfo
        Dim zCollect As Zip.clsZip
        Dim dt As DataTable = Nothing


        Try

            ' Count is converted to Boolean, so any non-zero count runs the block.
            If moConfig.OtherFolders.Count Then

                diTemp = New DirectoryInfo(TemporaererPfad)

                If diTemp.Exists = False Then
                    diTemp.Create()
                End If

                If dt Is Nothing Then
                    dt = New DataTable("OtherFiles")
                    dt.Columns.Add("Directory", GetType(String))
                End If

                zCollect = New Zip.clsZip

                AddHandler zCollect.StartProgress, AddressOf ZipStart
                AddHandler zCollect.EndProgress, AddressOf ZipEnd
                AddHandler zCollect.Progress, AddressOf sendZipProgress
                AddHandler zCollect.FileProgress, AddressOf sendZipFileProgress

                For Each sFolder As String In moConfig.OtherFolders

                    Dim tempRow As DataRow
                    Dim FolderInfo As DirectoryInfo = New DirectoryInfo(sFolder)
                    If FolderInfo.Exists Then
                        zCollect.AddDirectory(sFolder, True, False)

                        tempRow = dt.NewRow
                        tempRow("Directory") = FolderInfo.FullName
                        dt.Rows.Add(tempRow)

                    Else
                        AddLog(" Pfad " & FolderInfo.FullName & " konnte nicht gefunden werden.")

                    End If

                Next

                AddLog("Komprimiere sonstige Dateien")

                If moConfig.Encrypt Then
                    zCollect.Password = CRYPPWD
                End If

                zCollect.SaveOriginalPath = True
                zCollect.ZipFile = diTemp.FullName & "\OF.zip"

                If moConfig.Encrypt Then
                    zCollect.Password = CRYPPWD
                End If

                zCollect.AbortOnError = True
                zCollect.Compress()

                ' of.conf is DataSet XML with a single OtherFiles table of Directory paths.
                ' GetConfigOFFromFile reads it back, GetConfigFromFile skips it by name, and
                ' BackItUp and BackupX5 bundle it into dasi.zip through its .conf extension.
                If Not dt Is Nothing Then
                    ds = New DataSet("OtherFiles")
                    ds.Tables.Add(dt)
                    ds.WriteXml(TemporaererPfad & "\of.conf")
                End If

            End If

            ' Assigning to the function name sets the return value.
            SaveOtherFiles = True

        Catch ex As Exception
            Throw ex
        Finally
            zCollect = Nothing
            diTemp = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Treats an archive as a backup when any entry name contains .conf or .job. The test is a
    ''' substring match, so an entry such as app.config also counts. With no such entry, the loop
    ''' ends and the function returns False.
    ''' </summary>
    <Description("Prüft ob die angegebene Datei eine Backupdatei von WELROLOR Data ist")>
    Function CheckBackupFile(ByVal sFilename As String) As Boolean

        Dim zLookAt As Zip.clsZip

        Try
            zLookAt = New Zip.clsZip

            AddLog("Prüfe Archive:" & sFilename)

            For Each zFile As String In zLookAt.Browse(sFilename)
                If zFile.Contains(".conf") Or zFile.Contains(".job") Then
                    Return True
                End If
            Next

        Catch ex As Exception
            AddLog("Beim Prüfen des Archives(" & sFilename & ") ist ein Fehler aufgetreten: " & ex.Message)
            Throw ex
        Finally
            zLookAt = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Reads the backup descriptors of the archive at moConfig.BackupPath. Entries containing .conf
    ''' or .job are extracted into TemporaererPfad after it is emptied of files. Each .conf except
    ''' of.conf becomes a clsSicherungsSatzConfig, and each .job, read as options, becomes an
    ''' OldArchive entry. An archive without such entries, or one that can't be unpacked, throws.
    ''' The result has the form RestoreIt expects in FilesToRestore.
    ''' </summary>
    <Description("Erhalten der Konfiguration aus der Backupdatei")>
    Function GetConfigFromFile(ByVal TemporaererPfad As String) As clsSicherungsSatzConfig()

        Dim ZipFiles As ArrayList = Nothing
        Dim reConf As ArrayList = Nothing

        Try

            Dim conf As clsSicherungsSatzConfig
            Dim zUnpack As New Zip.clsZip
            AddLog("Suche Konfigurationsdateien")

            For Each sFile As String In zUnpack.Browse(moConfig.BackupPath)

                If sFile.Contains(".conf") Or sFile.Contains(".job") Then
                    AddLog("Konfiguration gefunden für Mandant: " & sFile.Replace(".conf", ""))

                    If ZipFiles Is Nothing Then
                        ZipFiles = New ArrayList
                    End If
                    ZipFiles.Add(sFile)

                End If
            Next


            ' Parsed as (ZipFiles Is Nothing) = False, which is True when at least one descriptor
            ' entry was found.
            If ZipFiles Is Nothing = False Then
                If ZipFiles.Count <> 0 Then
                    Dim diTemp As DirectoryInfo
                    diTemp = New DirectoryInfo(TemporaererPfad)

                    If diTemp.Exists = False Then
                        AddLog("Erstelle Temporären Ordner")
                        diTemp.Create()
                        AddLog("Temporärer Ordner erstellt")
                    Else
                        AddLog("Temporärer Ordner vorhanden")

                        ' Deleting old files keeps descriptors from an earlier archive from being
                        ' read together with this one's.
                        For Each fiTemp As FileInfo In diTemp.GetFiles
                            If fiTemp.Exists Then
                                AddLog("  Entferne Datei: " & fiTemp.Name)

                                fiTemp.Delete()

                            End If

                        Next

                        AddLog("Temporärer Ordner ist leer")

                    End If

                    diTemp = New DirectoryInfo(TemporaererPfad)

                    ' Checked again after creation; the Else below reports a folder that still
                    ' doesn't exist as missing write rights.
                    If diTemp.Exists Then
                        If moConfig.Encrypt Then
                            zUnpack.Password = CRYPPWD
                        End If

                        ' Only the descriptor entries are extracted; a False result throws with
                        ' TDBACKUP_ERR_Backup_DEFEKT in the inner exception.
                        If zUnpack.DeCompressFiles(moConfig.BackupPath, TemporaererPfad, ZipFiles) Then

                            'dekomprimierung erfolgreich
                            'Dateien lesen
                            For Each fiFiles As FileInfo In diTemp.GetFiles("*.conf")
                                ' of.conf belongs to SaveOtherFiles and isn't a backup entry. The
                                ' name comparison is case-sensitive.
                                If fiFiles.Name = "of.conf" Then GoTo skipSicherungsConfig

                                conf = New clsSicherungsSatzConfig
                                ' A file that fails to load is skipped without a log line.
                                If conf.Load(fiFiles.FullName) Then

                                    If reConf Is Nothing Then
                                        reConf = New ArrayList
                                    End If
                                    reConf.Add(conf)

                                End If
skipSicherungsConfig:
                            Next


                            For Each fiFiles As FileInfo In diTemp.GetFiles("*.job")
                                Dim oConfigFallback As New clsOption

                                If oConfigFallback.LoadOptions(fiFiles.FullName) Then

                                    conf = New clsSicherungsSatzConfig

                                    ' Legacy jobs: when SaveX5Catalog is set, the first catalog
                                    ' becomes the backup name, and the client name drops its first
                                    ' three characters, so abcLager gives Lager. A backup name of
                                    ' three characters or fewer leaves Mandantenname as the new
                                    ' object set it.
                                    If oConfigFallback.SaveX5Catalog Then
                                        If oConfigFallback.X5Catalogs.Count Then
                                            conf.Backupname = CStr(oConfigFallback.X5Catalogs(0))
                                        End If
                                    End If

                                    If conf.Backupname.Length > 3 Then
                                        conf.Mandantenname = conf.Backupname.Substring(3)
                                    End If

                                    ' The archive listing is read again to see whether it holds
                                    ' X5_Formulare.zip, which RestoreIt then extracts as the
                                    ' documents archive.
                                    For Each strFileName As String In zUnpack.Browse(moConfig.BackupPath)
                                        If strFileName.Contains("X5_Formulare.zip") Then
                                            conf.Printserver = "X5_Formulare.zip"
                                            Exit For
                                        End If
                                    Next

                                    ' Backupname now holds the archive path, replacing the catalog
                                    ' name set above. OldArchive makes RestoreIt look for
                                    ' X5_Backup.zip and use the legacy document handling.
                                    conf.Backupname = moConfig.BackupPath
                                    conf.OldArchive = True

                                    If reConf Is Nothing Then
                                        reConf = New ArrayList
                                    End If
                                    reConf.Add(conf)

                                End If

                            Next


                        Else
                            Throw New Exception("Die Backupdatei konnte nicht entpackt werden, anscheinend ist das Archiv defekt.", New Exception(CStr(TDBACKUP_ERR_Backup_DEFEKT)))
                        End If

                    Else
                        Throw New Exception("Es bestehen keine Schreibrechte auf den temporären Ordner, bitte zuerst korrigieren!", New Exception(CStr(TDBACKUP_ERR_Backup_NOWRITERIGHTSONTEMP)))
                    End If

                End If

            Else
                ' TDBACKUP_ERR_Backup_NOTTERRA in the inner exception marks an archive without
                ' configuration entries.
                Throw New Exception("Das ausgewählte Archiv ist kein WELROLOR Datensicherungsarchiv!", New Exception(CStr(TDBACKUP_ERR_Backup_NOTTERRA)))
            End If

        Catch ex As Exception
            Throw ex
        Finally
            ' Gives an empty array rather than Nothing when no descriptor loaded.
            If reConf Is Nothing Then
                reConf = New ArrayList
            End If
        End Try

        Return reConf.ToArray(GetType(clsSicherungsSatzConfig))


    End Function

    ''' <summary>
    ''' Returns the table of extra folders stored in of.conf inside the archive at
    ''' moConfig.BackupPath. It returns an empty table when the archive has no such entry,
    ''' extraction fails or the file doesn't hold exactly one table. Unlike GetConfigFromFile it
    ''' doesn't empty TemporaererPfad first. Exceptions are rethrown.
    ''' </summary>
    Function GetConfigOFFromFile(ByVal TemporaererPfad As String) As DataTable

        Dim ZipFiles As ArrayList = Nothing
        Dim OfConfigName As String = ""
        Dim reConf As DataTable = New DataTable
        Dim dsOF As DataSet = New DataSet

        Try

            Dim zUnpack As New Zip.clsZip

            Dim diTemp As DirectoryInfo
            AddLog("Suche Konfigurationsdateien")

            ' Any entry containing of.conf counts; when several do, the last one listed is used.
            For Each sFile As String In zUnpack.Browse(moConfig.BackupPath)

                If sFile.Contains("of.conf") Then
                    AddLog("Konfiguration für weitere Dateien gefunden")

                    OfConfigName = sFile

                End If
            Next

            ' No of.conf entry returns the empty table created at the start.
            If OfConfigName <> "" Then

                diTemp = New DirectoryInfo(TemporaererPfad)

                If diTemp.Exists = False Then
                    AddLog("Erstelle temporären Ordner")
                    diTemp.Create()
                    AddLog("Temporärer Ordner erstellt")
                End If

                diTemp = New DirectoryInfo(TemporaererPfad)

                If diTemp.Exists Then


                    Dim ar As New ArrayList
                    ar.Add(OfConfigName)
                    'Daten entpacken

                    If moConfig.Encrypt Then
                        zUnpack.Password = CRYPPWD
                    End If


                    If zUnpack.DeCompressFiles(moConfig.BackupPath, TemporaererPfad, ar) Then

                        'dekomprimierung erfolgreich
                        'Dateien lesen

                        For Each fiFiles As FileInfo In diTemp.GetFiles("*.conf")
                            ' The file is read by name from the top level of TemporaererPfad.
                            If fiFiles.Name = "of.conf" Then
                                dsOF.ReadXml(TemporaererPfad & "\of.conf")
                            End If
                        Next

                        'config einlesen

                        If dsOF.Tables.Count = 0 Then
                            ' Zero tables means nothing was read, and more than one doesn't match
                            ' what SaveOtherFiles writes; both cases return the empty table.
                            AddLog("Konfigurationsdatei konnte nicht gelesen werden")
                        ElseIf dsOF.Tables.Count > 1 Then
                            AddLog("Die Konfigurationsdatei scheint defekt zu sein")
                        ElseIf dsOF.Tables.Count = 1 Then
                            reConf = dsOF.Tables(0)
                        End If

                    End If

                End If

            End If
        Catch ex As Exception
            Throw ex
        Finally
            If reConf Is Nothing Then reConf = New DataTable

        End Try

        Return reConf

    End Function

#End Region

#Region "Backupx5"

    ''' <summary>
    ''' Backs up the POS databases listed in moConfig.X5KasseDB. After the full-version licence
    ''' check, each database file is copied into the staging folder, zipped into POS plus PosName
    ''' and described by a .conf of type Kasse. Entries whose file doesn't exist are skipped without
    ''' a log line. Returns True when at least one archive was written, and False otherwise,
    ''' including when the licence is missing.
    ''' </summary>
    <Description("Sichern von X5 Datenbanken und Printservern")>
    Private Function BackupX5POS(ByVal TemporaererPfad As String)

        Dim success As Boolean = False

        Dim diTemp As DirectoryInfo

        Dim DBName As String = ""

        AddLog("Starte Backup von X5.Kasse")

        ' Without the full version, only a log line is written and False comes back; BackItUp logs
        ' that and continues.
        If CheckBackupAssistLizenz("WELROLOR X5") = eLizenz.Vollversion Then
            diTemp = New DirectoryInfo(TemporaererPfad)

            If diTemp.Exists = False Then
                AddLog("Erstelle temporären Pfad")
                diTemp.Create()
            Else
                AddLog("Temporärer Pfad ist vorhanden")
                For Each sFile As String In Directory.GetFiles(diTemp.FullName)
                    If File.Exists(sFile) Then
                        AddLog(" Entferne vorhandene Datei" & sFile)
                        File.Delete(sFile)
                    End If
                Next
            End If

            AddLog("")
            ' From here on the fixed staging folder is used regardless of TemporaererPfad;
            ' BackItUp passes that same folder.
            diTemp = New DirectoryInfo(Tools.clsPath.Temp & "\WELROLOR\Dasi")
            If diTemp.Exists Then

                AddLog("Sichere ausgewählte Datenbanken")
                RaiseEvent Progress(1, 4, "Sichern der Kassendatenbanken (je nach Kassendatenbank, kann dieser Vorgang einige Minuten dauern)")

                Dim X5POSBack As X5POSBackup.X5PosInfo = New X5POSBackup.X5PosInfo


                ' Each ID is loaded as its own X5PosInfo, which supplies the POS name and database
                ' path.
                For Each posMandant As Integer In moConfig.X5KasseDB

                    Dim X5POSInfo As X5POSBackup.X5PosInfo = X5POSBack.LoadPosMandant(posMandant)

                    Dim fi As FileInfo = New FileInfo(X5POSInfo.DBPath)

                    Dim sicherung As clsSicherungsSatzConfig = New clsSicherungsSatzConfig

                    If fi.Exists Then
                        DBName = Path.Combine(diTemp.FullName, fi.Name)

                        ' File.Copy without overwrite; the folder was emptied at the start of this
                        ' method.
                        File.Copy(fi.FullName, DBName)

                        Dim zKomprimiere As Zip.clsZip = New Zip.clsZip

                        sicherung.MandantID = posMandant
                        sicherung.Mandantenname = X5POSInfo.PosName
                        ' Backupname records the name plus .zip, while the archive itself is POS
                        ' plus the name; RestoreIt rebuilds the POS name from Mandantenname.
                        sicherung.Backupname = sicherung.Mandantenname & ".zip"
                        sicherung.Backuptype = clsSicherungsSatzConfig.eType.Kasse

                        zKomprimiere.Files.Add(DBName)

                        zKomprimiere.ZipFile = diTemp.FullName & "\POS" & sicherung.Mandantenname & ".zip"

                        ' The .conf is written only when compression succeeds, so a failed POS
                        ' database leaves no descriptor.
                        If zKomprimiere.Compress() Then
                            sicherung.save(diTemp.FullName & "\" & sicherung.Mandantenname & ".conf")
                            success = True
                        Else
                            AddLog("Kassendatenbank '" & X5POSInfo.DBPath & "' konnte nicht gefunden werden. Prüfen Sie ggf. Ihre Zugriffsrechte!")
                        End If

                    End If

                Next

            End If

        Else

            AddLog("Lizenz nicht vorhanden.")

        End If


        Return success

    End Function

    ''' <summary>
    ''' Backs up the client databases in moConfig.X5Catalogs and the form folders in
    ''' moConfig.Printserver, then bundles the staging folder into dasi.zip. Each database is saved
    ''' as .bak files, zipped into DB plus client name and described by a clsSicherungsSatzConfig.
    ''' Each form folder becomes PS plus MandantName and is attached to the descriptor with the same
    ''' MandantID. All descriptors are saved as .conf files. A missing form folder throws.
    ''' </summary>
    <Description("Sichern von X5 Datenbanken und Printservern")>
    Private Function BackupX5(ByVal TemporaererPfad As String)

        Dim diTemp As DirectoryInfo
        Dim fiTemp As FileInfo
        Dim iMandantIndex As Integer = 0
        Dim success As Boolean = False
        Dim Sicherungen As ArrayList = New ArrayList

        Dim sichSatzConfig As clsSicherungsSatzConfig = Nothing

        Dim zKomprimiere As Zip.clsZip = New Zip.clsZip

        Try
            AddLog("Starte Backup von X5")

            ' Without the full version, the host is told through Message and EndBackup(False), and
            ' nothing is written.
            If CheckBackupAssistLizenz("WELROLOR X5") = eLizenz.Vollversion Then
                diTemp = New DirectoryInfo(TemporaererPfad)

                If diTemp.Exists = False Then
                    AddLog("Erstelle temporären Pfad")
                    diTemp.Create()
                Else
                    AddLog("Temporärer Pfad ist vorhanden")
                End If

                AddLog("")
                diTemp = New DirectoryInfo(Tools.clsPath.Temp & "\WELROLOR\Dasi")
                If diTemp.Exists Then
                    'Backuping Database(s)
                    iMandantIndex = 0
                    AddLog("Sichere ausgewählte Datenbanken")
                    RaiseEvent Progress(1, 4, "Sichern der Datenbanken (je nach Datenbank, kann dieser Vorgang einige Minuten dauern)")

                    ' Client IDs. A client that can't be saved on this machine is logged and
                    ' skipped and gets no descriptor.
                    For Each Mandant As Integer In moConfig.X5Catalogs

                        RaiseEvent Progress(1, 4, "Sichern der Datenbanken " & (iMandantIndex + 1) & " von " & moConfig.X5Catalogs.Count & " (je nach Datenbank, kann dieser Vorgang einige Minuten dauern)")

                        AddLog("  Erstelle Backup von Datenbank " & X5Backup.clsX5MandantenInfo.GetMandantenName(Mandant))
                        If X5Backup.clsX5MandantenInfo.SaveX5DB(Mandant, diTemp.FullName) Then
                            AddLog("    Sicherung Mandant " & X5Backup.clsX5MandantenInfo.GetMandantenName(Mandant) & " erfolgreich")

                            zKomprimiere = New Zip.clsZip

                            sichSatzConfig = New clsSicherungsSatzConfig

                            sichSatzConfig.MandantID = Mandant
                            sichSatzConfig.Mandantenname = X5Backup.clsX5MandantenInfo.GetMandantenName(Mandant)
                            ' A backslash in the name would act as a path separator in the DB and
                            ' .conf file names built from it, so it becomes an underscore.
                            sichSatzConfig.Mandantenname = sichSatzConfig.Mandantenname.Replace("\", "_")
                            sichSatzConfig.Backuptype = clsSicherungsSatzConfig.eType.X5

                            ' Every .bak starting with the database name is added; Backupname ends
                            ' up as the last one's name with .zip.
                            For Each filedb As FileInfo In diTemp.GetFiles(X5Backup.clsX5MandantenInfo.GetDBName(Mandant) & "*.bak")
                                sichSatzConfig.Backupname = filedb.Name.Replace(".bak", ".zip")
                                zKomprimiere.Files.Add(filedb.FullName)
                            Next


                            ' Added before compression, so the descriptor exists even if its
                            ' archive isn't written.
                            Sicherungen.Add(sichSatzConfig)

                            AddHandler zKomprimiere.StartProgress, AddressOf ZipStart
                            AddHandler zKomprimiere.EndProgress, AddressOf ZipEnd
                            AddHandler zKomprimiere.Progress, AddressOf sendZipProgress
                            AddHandler zKomprimiere.FileProgress, AddressOf sendZipFileProgress

                            AddLog("    Komprimiere Datenbanken (" & diTemp.FullName & "\DB" & sichSatzConfig.Mandantenname & ".zip)")

                            zKomprimiere.ZipFile = diTemp.FullName & "\DB" & sichSatzConfig.Mandantenname & ".zip"

                            Dim blnCompress As Boolean = False


                            If moConfig.Encrypt Then
                                zKomprimiere.Password = CRYPPWD
                            End If
                            blnCompress = zKomprimiere.Compress()

                            AddLog("      Compress DB = " & blnCompress)

                            If blnCompress = False Then

                                AddLog("    Fehlerlog Komprimierung:")

                                For Each sLog As String In zKomprimiere.LogFile
                                    AddLog("      " & sLog)
                                Next
                                AddLog("    ------")

                            End If

                            ' Success is judged by the archive file existing, independently of the
                            ' Compress result logged above.
                            If File.Exists(diTemp.FullName & "\DB" & sichSatzConfig.Mandantenname & ".zip") Then
                                AddLog("    Datenbank erfolgreich komprimiert")
                            Else
                                Dim strTMPError As String = ""

                                For Each strTempError As String In zKomprimiere.LogFile
                                    strTMPError &= Environment.NewLine & strTempError
                                Next
                                AddLog("    Beim Komprimieren der Datenbank ist ein Fehler aufgetreten.")
                                AddLog("      " & strTMPError)
                                AddLog("----------")
                            End If

                            For Each sMessage As String In zKomprimiere.LogFile
                                AddLog("      " & sMessage)
                            Next


                            ' Every .bak is removed after each client, so the next client's
                            ' pattern only finds its own files and no .bak stays in the staging
                            ' folder.
                            For Each backu As FileInfo In diTemp.GetFiles("*.bak")
                                If backu.Exists Then
                                    AddLog("      Entferne Temporäre Datei: " & backu.Name)
                                    backu.Delete()
                                End If
                            Next

                            AddLog("    Komprimieren der Datenbanken beendet")

                        Else
                            sichSatzConfig = New clsSicherungsSatzConfig
                            sichSatzConfig.MandantID = Mandant
                            sichSatzConfig.Mandantenname = X5Backup.clsX5MandantenInfo.GetMandantenName(Mandant)
                            sichSatzConfig.Mandantenname = sichSatzConfig.Mandantenname.Replace("\", "_")

                            AddLog("  Mandant " & Mandant & "(" & sichSatzConfig.Mandantenname & ") konnte nicht gesichert werden.. es ist möglich, dass sich der Mandant nicht auf diesem Rechner befindet!")

                        End If

                        iMandantIndex += 1

                    Next

                End If
                AddLog("")
                AddLog("Komprimiere Formularpfade")
                RaiseEvent Progress(2, 4, "Archiviere Formularpfade")

                ' Having no configured form folders is only logged.
                If moConfig.Printserver.Rows.Count = 0 Then
                    AddLog("   Keine Formulare zum Komprimieren angegeben!")
                End If

                For Each dRow As DataRow In moConfig.Printserver.Rows
                    zKomprimiere = New Zip.clsZip
                    AddHandler zKomprimiere.StartProgress, AddressOf ZipStart
                    AddHandler zKomprimiere.EndProgress, AddressOf ZipEnd
                    AddHandler zKomprimiere.Progress, AddressOf sendZipProgress
                    AddHandler zKomprimiere.FileProgress, AddressOf sendZipFileProgress


                    ' A configured form folder that doesn't exist aborts the whole backup with an
                    ' exception.
                    If Directory.Exists(CStr(dRow("FormularPfad"))) Then

                        zKomprimiere.AddDirectory(CStr(dRow("FormularPfad")), True, True)

                        AddLog("  Printserverordner: " & dRow("FormularPfad"))

                        zKomprimiere.ZipFile = diTemp.FullName & "\PS" & dRow("MandantName") & ".zip"

                        If moConfig.Encrypt Then
                            zKomprimiere.Password = CRYPPWD
                        End If
                        zKomprimiere.CompressionLevel = 3
                        zKomprimiere.Compress()

                        For Each zLine As String In zKomprimiere.LogFile
                            AddLog("    " & zLine)
                        Next

                        If File.Exists(diTemp.FullName & "\PS" & dRow("MandantName") & ".zip") Then

                            AddLog("  Mandantenformulare erfolgreich gesichert")

                        Else

                            AddLog("  FEHLER: Mandantenformulare konnten nicht gesichert werden!")

                        End If

                        AddLog("  Komprimiere Formularpfad beendet")

                        Dim blnFound As Boolean = False

                        For i As Integer = 0 To Sicherungen.Count - 1
                            ' Sicherungen holds Object items, so MandantID and printserver are
                            ' bound at run time. Only the archive's file name is stored here,
                            ' while the branch below stores the full path for rows without a saved
                            ' database.
                            If Sicherungen(i).MandantID = dRow("MandantID") Then
                                Sicherungen(i).printserver = New FileInfo(zKomprimiere.ZipFile).Name
                                blnFound = True
                                Exit For
                            End If
                        Next

                        ' A form folder whose client database wasn't saved still gets its own
                        ' descriptor holding only the documents archive and the name.
                        If blnFound = False Then

                            Dim sConfig As clsSicherungsSatzConfig = New clsSicherungsSatzConfig

                            sConfig.Printserver = zKomprimiere.ZipFile
                            sConfig.Mandantenname = dRow("MandantName").ToString
                            If Sicherungen Is Nothing Then Sicherungen = New ArrayList
                            Sicherungen.Add(sConfig)

                        End If

                    Else
                        AddLog("Mandantenpfad " & dRow("FormularPfad") & " konnte nicht gefunden werden!" & Environment.NewLine & "Stellen Sie sicher, dass dieser Pfad vorhanden ist!")
                        Throw New Exception("Mandantenpfad " & dRow("FormularPfad") & " konnte nicht gefunden werden!" & Environment.NewLine & "Stellen Sie sicher, dass dieser Pfad vorhanden ist!")
                    End If

                Next


                'Zusammenfassen  aller anderen Daten

                zKomprimiere = New Zip.clsZip
                AddHandler zKomprimiere.StartProgress, AddressOf ZipStart
                AddHandler zKomprimiere.EndProgress, AddressOf ZipEnd
                AddHandler zKomprimiere.Progress, AddressOf sendZipProgress
                AddHandler zKomprimiere.FileProgress, AddressOf sendZipFileProgress


                AddLog("Zusammenfassen aller Daten")

                ' Each descriptor is saved as Mandantenname plus .conf, the files
                ' GetConfigFromFile reads back.
                For Each conf As clsSicherungsSatzConfig In Sicherungen
                    conf.save(diTemp.FullName & "\" & conf.Mandantenname & ".conf")
                Next

                RaiseEvent Progress(3, 4, "Zusammenfassen aller Daten")

                AddLog("  Folgende Dateien werden nun zusammengefasst:")

                ' Collects every archive in the staging folder, including the POS and OF archives
                ' from earlier steps; dasi.zip itself doesn't exist yet.
                For Each fiTemp In diTemp.GetFiles("*.zip")
                    zKomprimiere.Files.Add(fiTemp.FullName)
                    AddLog("   - " & fiTemp.FullName)
                Next

                For Each fiTemp In diTemp.GetFiles("*.conf")
                    zKomprimiere.Files.Add(fiTemp.FullName)
                    AddLog("   - " & fiTemp.FullName)
                Next

                AddLog("  Starte Zusammenfassung")

                zKomprimiere.ZipFile = diTemp.FullName & "\dasi.zip"

                If moConfig.Encrypt Then
                    zKomprimiere.Password = CRYPPWD
                End If

                zKomprimiere.CompressionLevel = 1

                Try
                    zKomprimiere.Compress()
                Catch ex As Exception
                    Dim iEx As New Exception("102100004", ex)
                    Throw New Exception(ex.Message, iEx)
                End Try


                For Each strTemp As String In zKomprimiere.LogFile
                    AddLog("    " & strTemp)
                Next

                AddLog("  Ende der Zusammenfassung")

                success = True

            Else
                AddLog("Sie können diese Funktion oder Funktionen in diesem Fenster nicht oder nur eingeschränkt ausführen, da Sie nicht über die erforderliche Lizenz verfügen. Wenn Sie der Meinung sind, die Lizenz bereits erworben zu haben, informieren Sie die WELROLOR Data in Musterstadt, Sie erhalten dann nach Prüfung umgehend eine neue Lizenzdatei. Möchten Sie diese Lizenz erwerben, wenden Sie sich an Ihren WELROLOR Data Systembetreuer oder direkt an WELROLOR Data Musterstadt.")
                Dim lRes As Object = Nothing
                RaiseEvent Message("Sie können diese Funktion oder Funktionen in diesem Fenster nicht oder nur eingeschränkt ausführen, da Sie nicht über die erforderliche Lizenz verfügen. Wenn Sie der Meinung sind, die Lizenz bereits erworben zu haben, informieren Sie die WELROLOR Data in Musterstadt, Sie erhalten dann nach Prüfung umgehend eine neue Lizenzdatei. Möchten Sie diese Lizenz erwerben, wenden Sie sich an Ihren WELROLOR Data Systembetreuer oder direkt an WELROLOR Data Musterstadt.", lRes)
                ' success stays False, so BackItUp throws after this returns.
                RaiseEvent EndBackup(False)

            End If
        Catch ex As Exception

            ' Gathers the zip object's errors and log and the library's error list into one text
            ' and logs it before the original exception is rethrown.
            Dim LogText As String = ""

            AddLog("----")
            AddLog(" Fehler:")
            AddLog("  " & ex.Message)
            AddLog("   " & ex.StackTrace)

            If Not zKomprimiere Is Nothing Then
                For Each line As String In zKomprimiere.Errors
                    LogText &= Environment.NewLine & line
                Next

                For Each strTempError As String In zKomprimiere.LogFile
                    LogText &= Environment.NewLine & strTempError
                Next
            End If
            For Each sX5Error As String In X5Backup.clsX5MandantenInfo.Errors
                LogText &= Environment.NewLine & sX5Error
            Next

            AddLog("----")
            AddLog(LogText)

            Dim iEx As New Exception(ex.Message & System.Environment.NewLine & "Weiterführende Meldung: " & System.Environment.NewLine & LogText, ex)
            Throw ex
        Finally

            diTemp = Nothing
            fiTemp = Nothing
            Sicherungen = Nothing
            sichSatzConfig = Nothing
            zKomprimiere = Nothing
        End Try


        Return success

    End Function

#End Region

#Region "Aktionen"

    ''' <summary>
    ''' Copies SourceFile to Destination in chunks, raising progress through Underprogress; an
    ''' existing destination is deleted first. Returns True after a complete copy. A missing source
    ''' returns False without an error, and stream errors are rethrown after both streams are
    ''' closed.
    ''' </summary>
    <Description("Kopieren von Dateien")>
    Private Function CopyFile(ByVal SourceFile As String, ByVal Destination As String) As Boolean

        Dim quelleFS As FileStream = Nothing
        Dim zielFS As FileStream = Nothing
        Dim buffer() As Byte

        Dim DataLength As Long = -1
        Dim Sect As Long = 1024
        Dim bytesTransfered As Long = 0

        Dim started As Double = 0
        Dim lastSpeed As Double = 0
        Dim dblProzent As Double = 0
        Try
            If File.Exists(SourceFile) Then
                If File.Exists(Destination) Then
                    File.Delete(Destination)
                End If

                quelleFS = New FileStream(SourceFile, FileMode.Open, FileAccess.Read)
                zielFS = New FileStream(Destination, FileMode.Create)

                ' The chunk size starts at 1024 bytes. When a batch takes longer than the one
                ' before, it grows by 1024; when it takes less, it shrinks by 512, down to 512
                ' bytes. The first check always grows, because started is 0.
                While DataLength <> 0
                    ' The buffer is resized to the current chunk size before each read.
                    ReDim buffer(Sect - 1)
                    DataLength = quelleFS.Read(buffer, 0, buffer.Length)

                    If DataLength > 0 Then
                        zielFS.Write(buffer, 0, DataLength)
                        ' Percentage of the source already written, taken from the destination's
                        ' length. Underprogress takes Integer, so the value is rounded: 512 KB of
                        ' a 2 MB file gives 25.
                        dblProzent = ((zielFS.Length * Convert.ToDouble(100)) / quelleFS.Length)

                        Underprogress(dblProzent, 100)

                        bytesTransfered += DataLength

                        ' With 1024-byte chunks, the first read brings the count to exactly 1024,
                        ' which doesn't pass the test. The second brings it to 2048, which
                        ' triggers the adjustment and a reset. Once chunks exceed 1024 bytes,
                        ' every read triggers it.
                        If bytesTransfered > 1024 Then
                            ' ToOADate counts days, so the timings compared here are fractions of
                            ' a day.
                            If lastSpeed < DateTime.Now.ToOADate - started Then
                                Sect += 1024
                            ElseIf lastSpeed > DateTime.Now.ToOADate - started AndAlso Sect > 512 Then
                                Sect -= 512
                            End If

                            ' This batch's duration becomes the value the next batch is compared
                            ' with.
                            lastSpeed = DateTime.Now.ToOADate - started
                            started = DateTime.Now.ToOADate
                            bytesTransfered = 0
                        End If
                    End If
                End While
                CopyFile = True
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If quelleFS Is Nothing = False Then
                quelleFS.Close()
                quelleFS = Nothing
            End If
            If zielFS Is Nothing = False Then
                zielFS.Close()
                zielFS = Nothing
            End If
        End Try

    End Function

#End Region

#Region "EventHandler"

    ''' <summary>
    ''' Adapter for progress events that carry only value and maximum, and for CopyFile; it raises
    ''' Progress with an empty status text.
    ''' </summary>
    Private Sub Underprogress(ByVal value As Integer, ByVal Maximum As Integer)
        SendProgress(value, Maximum, "")
    End Sub

    ''' <summary>
    ''' Abort is ByRef through both this handler and the event, so a host handler's choice reaches
    ''' the zip object.
    ''' </summary>
    Private Sub sendZipProgress(ByVal percent As Double, ByVal FileToCompress As String, ByVal CompressedFile As String, ByVal FileSize As Long, ByVal CompressedFileSize As Long, ByVal Method As Zip.clsZip.eZipMethod, ByRef Abort As Boolean)
        RaiseEvent ZipProgress(percent, FileToCompress, CompressedFile, FileSize, CompressedFileSize, Method, Abort)
    End Sub

    Private Sub sendZipFileProgress(ByVal percent As Double, ByVal speed As Integer)
        RaiseEvent ZipFileProgress(percent, speed)
    End Sub


#Region "Socketmodule"

    Private Sub SendProgress(ByVal value As Integer, ByVal Maximum As Integer, ByVal statustext As String)
        RaiseEvent Progress(value, Maximum, statustext)

    End Sub

    ''' <summary>
    ''' Prefixes each line with DateTime.Now in the current culture's format. Any exception is
    ''' swallowed, so logging never interrupts a backup or restore.
    ''' </summary>
    Private Sub AddLog(ByVal txt As String)
        Try
            If marLog Is Nothing Then
                marLog = New ArrayList
            End If
            marLog.Add(DateTime.Now & ": " & txt)
        Catch ex As Exception

        End Try
    End Sub

#End Region

#End Region

#Region "Bubbles"

    ''' <summary>
    ''' Attached to every zip object alongside the forwarding handlers; the start and end of
    ''' compression are not reported to the host.
    ''' </summary>
    Private Sub ZipEnd(ByVal Success As Zip.clsZip.eZipSucces)

    End Sub

    Private Sub ZipStart(ByVal Method As Zip.clsZip.eZipMethod)

    End Sub

#Region "CD/Burner"

    ''' <summary>
    ''' Finishes a CD backup when the burner reports the end. It logs the burner's errors, deletes
    ''' the staging folder including the dated copy, clears the burning flag and raises EndBackup
    ''' with the negated failure flag. errMsg and ErrNr aren't logged.
    ''' </summary>
    Private Sub moBurner_EndProgress(ByVal failed As Boolean, ByVal errMsg As String, ByVal ErrNr As Long) Handles moBurner.EndProgress
        AddLog("Bericht Brennvorgang:")

        For Each strTemp As String In moBurner.Errors
            AddLog("  " & strTemp)
        Next
        AddLog("Brennvorgang beendet")

        For Each strFile As String In Directory.GetFiles(Tools.clsPath.Temp & "\WELROLOR\Dasi")
            If File.Exists(strFile) Then File.Delete(strFile)
        Next
        Directory.Delete(Tools.clsPath.Temp & "\WELROLOR\Dasi")

        mblnIsBurning = False
        RaiseEvent EndBackup(Not failed)
        ' Setting the WithEvents field to Nothing detaches the Handles methods. CDRecorders
        ' creates a fresh burner on its next call.
        moBurner = Nothing
    End Sub

    ''' <summary>
    ''' Burn progress is shown through ZipProgress with fixed texts and zero sizes, and only when
    ''' the burner sends a text. Abort is passed as the literal False, so a host can't cancel the
    ''' burn this way.
    ''' </summary>
    Private Sub moBurner_Progressing(ByVal Percent As Double, ByVal State As Integer, ByVal txt As String, ByRef abort As Boolean) Handles moBurner.Progressing
        If txt <> "" Then
            RaiseEvent ZipProgress(Percent, "Backup CD wird erstellt", "Backup CD wird erstellt", 0, 0, Zip.clsZip.eZipMethod.Compress, False)
        End If
    End Sub

    ''' <summary>
    ''' Marks the burn as running as soon as the burner starts, before Burn returns.
    ''' </summary>
    Private Sub moBurner_StartProgress() Handles moBurner.StartProgress
        mblnIsBurning = True
    End Sub

#End Region

    ''' <summary>
    ''' Tests the connection with the configured server, user and password. An empty user or server
    ''' throws before any connection is tried. A failed test returns False and logs the FTP object's
    ''' errors; an exception from the FTP object is rethrown.
    ''' </summary>
    <Description("Kontrolle der FTP Daten, FTP Ordner und Rechte")>
    Function CheckFTP() As Boolean

        Dim sError As String = ""
        Dim blnOK As Boolean = False
        If (moConfig.FTPUser.Length = 0) Or (moConfig.FTPServer.Length = 0) Then
            Throw New Exception("Es wurden keine FTP Daten angegeben, bitte prüfen Sie Ihre Eingaben.")
        End If

        Try
            SendProgress(10, 100, "Prüfe Server Verbindung, bitte warten...")
            AddLog("Prüfe FTP Verbindung")

            Dim ftp As New Network.FTP.clsFTP(moConfig.FTPServer, moConfig.FTPUser, moConfig.FTPPasswort, 21, "/")
            SendProgress(20, 100, "Prüfe Server verbindung, bitte warten...")

            If Not ftp.CheckConnection Then
                sError = "Server Verbindungstest ist fehlgeschlagen"
                AddLog("  Server Verbindungstest ist fehlgeschlagen:")

                For Each sTemp As String In ftp.Errors
                    sError &= Environment.NewLine & sTemp
                    AddLog("    " & sTemp)
                Next

            Else
                blnOK = True
                AddLog("FTP Verbindung besteht")
            End If

            SendProgress(100, 100, "Prüfe Server Verbindung, bitte warten...")

        Catch ex As Exception
            Throw ex
        End Try

        Return blnOK

    End Function

    ''' <summary>
    ''' Lists FTPFolder on the configured server. A Nothing result becomes an empty table, and
    ''' exceptions are rethrown.
    ''' </summary>
    Function getFTPDirectorys(Optional ByVal FTPFolder As String = "/") As System.Data.DataTable

        Dim dtList As System.Data.DataTable = Nothing


        Try

            Dim ftp As New Network.FTP.clsFTP(moConfig.FTPServer, moConfig.FTPUser, moConfig.FTPPasswort, 21, "/")

            AddHandler ftp.progress, AddressOf FTPAction

            dtList = ftp.List(FTPFolder)

        Catch ex As Exception
            Throw ex
        Finally
            If dtList Is Nothing Then dtList = New System.Data.DataTable
        End Try

        Return dtList


    End Function

    ''' <summary>
    ''' Checks the Tresor account. A password and a user must be set; the user name is classified,
    ''' moConfig.FTPServer is set to a fixed host, and CheckFTP must succeed, or an exception is
    ''' thrown. Both classifications end with WELROLORTresorIntern False and a True result. The
    ''' in-memory configuration it changes is what BackItUp then uses.
    ''' </summary>
    Function CheckWELROLORTresor() As Boolean

        Dim bOK As Boolean
        Dim blnInternAccount As Boolean = False
        Dim strUsername As String = ""

        Try
            AddLog("Suche WELROLOR Datentresor Account ")
            If moConfig.FTPPasswort <> "" Then
                If moConfig.FTPUser <> "" Then
                    strUsername = moConfig.FTPUser

                    ' A name counts as non-internal only when it has at least seven characters,
                    ' the first five numeric and the sixth a dot. So 12345.kunde is non-internal,
                    ' while kunde and 12345x are internal.
                    If strUsername.Length > 6 Then
                        If Tools.clsVB6.IsNumeric(strUsername.Substring(0, 5)) Then
                            If strUsername.Substring(5, 1) = "." Then
                            Else
                                blnInternAccount = True
                            End If
                        Else
                            blnInternAccount = True
                        End If
                    Else
                        blnInternAccount = True
                    End If

                    If blnInternAccount Then

                        moConfig.FTPServer = "ftp://backup3.datentresor.example"

                        If CheckFTP() Then

                            AddLog("   Account auf Server III gefunden!")
                        Else
                            AddLog("   Verbindung mit Server III fehlgeschlagen!")
                            AddLog("    Der angegebene Benutzername oder das Passwort konnte nicht verifiziert werden!" & System.Environment.NewLine & "Bitte Prüfen Sie Ihre Eingaben!")
                            Throw New Exception("Der angegebene Benutzername oder das Passwort konnte nicht verifiziert werden!" & System.Environment.NewLine & "Bitte Prüfen Sie Ihre Eingaben!")
                        End If

                        moConfig.WELROLORTresorIntern = False
                        bOK = True
                    Else
                        moConfig.FTPServer = "ftp://backup3.datentresor.example"
                        moConfig.WELROLORTresorIntern = False
                        AddLog("   Prüfe WELROLOR Datentresor Account Server III")
                        If CheckFTP() Then
                            AddLog("    Account auf Server III gefunden!")
                        Else
                            AddLog("    Der angegebene Benutzername oder das Passwort konnte nicht verifiziert werden!" & System.Environment.NewLine & "Bitte Prüfen Sie Ihre Eingaben!")
                            Throw New Exception("Der angegebene Benutzername oder das Passwort konnte nicht verifiziert werden!" & System.Environment.NewLine & "Bitte Prüfen Sie Ihre Eingaben!")
                        End If

                        bOK = True
                    End If


                Else
                    AddLog("Kein WELROLOR Datentresor Account angegeben!")
                    Throw New Exception("Kein WELROLOR Datentresor Account angegeben!")
                End If

            Else
                AddLog("Kein Passwort zum WELROLOR Datentresor Account angegeben!")
                Throw New Exception("Kein Passwort zum WELROLOR Datentresor Account angegeben!")

            End If

        Catch ex As Exception
            Throw ex
        End Try

        Return bOK

    End Function

    ''' <summary>
    ''' Deletes filename from the FTP root folder after checking that password, user and server are
    ''' set, in that order; each missing value is logged.
    ''' </summary>
    Function FTPDeleteFile(ByVal filename As String) As Boolean

        Try

            AddLog("Entferne Datei vom FTP Server")

            If moConfig.FTPPasswort <> "" Then
                If moConfig.FTPUser <> "" Then
                    If moConfig.FTPServer <> "" Then
                        Dim ftp As New Network.FTP.clsFTP(moConfig.FTPServer, moConfig.FTPUser, moConfig.FTPPasswort, 21, "/")
                        AddHandler ftp.progress, AddressOf FTPAction
                        ftp.AddFileToDelete(filename, "/")

                        ' DoFileEvents must return Erfolgreich for success. Every exception, including
                        ' the ones thrown below, ends in the empty Catch and gives False.
                        FTPDeleteFile = (ftp.DoFileEvents(False) = Network.FTP.clsFTP.FTPResults.Erfolgreich)
                    Else
                        AddLog("Es wurde kein FTP Host angegeben!")
                        Throw New Exception("Es wurde kein FTP Host angegeben!")
                    End If


                Else
                    AddLog("Kein FTP Account angegeben!")
                    Throw New Exception("Kein FTP Account angegeben!")
                End If
            Else
                AddLog("Kein Passwort zum FTP Account angegeben!")
                Throw New Exception("Kein Passwort zum FTP Account angegeben!")
            End If

        Catch ex As Exception

        End Try

    End Function

#Region "FTP"

    ''' <summary>
    ''' Forwards FTP progress as Progress with the FTP text. Percent is dropped and Abort is left
    ''' unchanged, so the host can't cancel a transfer through it.
    ''' </summary>
    Private Sub FTPAction(ByVal value As Integer, ByVal maximum As Integer, ByVal Percent As Double, ByVal text As String, ByRef Abort As Boolean)
        RaiseEvent Progress(value, maximum, text)
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' SearchForRestoreServer selects on this; it has a single member.
    ''' </summary>
    Enum eProgramm
        X5ProPlus
    End Enum

    ''' <summary>
    ''' CheckBackupAssistLizenz returns only Demo or Vollversion; a failed lookup gives Demo.
    ''' </summary>
    Enum eLizenz
        NichtErmittelbar
        Demo
        Vollversion
    End Enum

    ''' <summary>
    ''' Reads the licence entry at a fixed index for sProgrammname, from the default licence when
    ''' sLicFile is empty and from that file otherwise. J means the full version. Any other value,
    ''' and any lookup error (which is logged), gives Demo. An empty program name throws.
    ''' </summary>
    Public Function CheckBackupAssistLizenz(ByVal sProgrammname As String, Optional ByVal sLicFile As String = "") As eLizenz

        Dim ErgebnisLizenz As eLizenz = eLizenz.Demo

        Dim strLizenzString As String

        Try
            If sLicFile.Length = 0 Then

                If sProgrammname.Length Then
                    Try

                        strLizenzString = New WELROLOR.Lizenz.Lizenz(sProgrammname).GetLizenzStringByIndex(5650)

                        If strLizenzString = "J" Then

                            ErgebnisLizenz = eLizenz.Vollversion
                        Else
                            ErgebnisLizenz = eLizenz.Demo

                        End If

                    Catch ex As Exception

                        AddLog("Lizenz ist nicht ermittelbar")
                    End Try
                Else

                    Throw New Exception("Es wurde kein Programm zum Sichern ausgewählt!")
                End If

            Else
                If sProgrammname.Length Then
                    Try

                        strLizenzString = New WELROLOR.Lizenz.Lizenz(sLicFile, sProgrammname).GetLizenzStringByIndex(5650)

                        If strLizenzString = "J" Then

                            ErgebnisLizenz = eLizenz.Vollversion
                        Else
                            ErgebnisLizenz = eLizenz.Demo

                        End If

                    Catch ex As Exception

                        AddLog("Lizenz ist nicht ermittelbar")
                    End Try
                Else

                    Throw New Exception("Es wurde kein Programm zum Sichern ausgewählt!")
                End If

            End If

        Catch ex As Exception

            AddLog("Unbekannter Fehler: " & ex.Message)
            Throw ex
        End Try

        Return ErgebnisLizenz

    End Function

#End Region

End Class
