' Form that tests the FTP backup setup: its text boxes copy server, user, password and target path
' into the shared moBackup configuration on every change, a check button tests the connection and
' unlocks path selection, and a test button uploads dummy files of growing size. Each upload uses
' a new clsFTP held in the WithEvents field _ftp, whose Starting, progress, ErrorMsg and Ending
' events drive the single progress bar and label through SetState. On load, the file names in the
' startup folder are listed.
Imports WELROLOR.Network.FTP
Imports WELROLOR.Backup
Imports WELROLOR
Public Class CheckFunctionality

    ''' <summary>
    ''' Shared by all handlers: the text boxes write its Config, CheckFTP and the folder browser use
    ''' it, and each upload test builds its clsFTP from its Config.
    ''' </summary>
    Private WithEvents moBackup As New clsBackup(Application.StartupPath)
    Private WithEvents _ftp As clsFTP


#Region "Aufrufe"
    Private Sub cmdCheckFTP_Click(sender As Object, e As EventArgs) Handles cmdCheckFTP.Click
        ' blnFTP starts False, so an exception from CheckFTP leaves it False; the Finally block
        ' then takes the failure branch too, showing the generic connection message after the
        ' exception's own.
        Dim blnFTP As Boolean = False
        Try
            blnFTP = moBackup.CheckFTP()
        Catch ex As Exception
            Dim objEH As New brabeDex.clsErrorHandler()
            objEH.ShowError(Me, ex, 0, 0, MsgBoxStyle.OkOnly)
        Finally
            If blnFTP = False Then
                txtFTPPath.Enabled = False
                cmdGetFTPFolders.Enabled = False
                Dim ex As New Exception("Die FTP Verbindung konnte nicht hergestellt werden." & Environment.NewLine & _
                               "Prüfen Sie bitte Ihre Eingaben und Netzwerkzugang!")

                Dim objEH As New brabeDex.clsErrorHandler()
                objEH.ShowError(Me, ex, 0, 0, MsgBoxStyle.OkOnly)
            Else
                txtFTPPath.Enabled = True
                ' An empty path is set to the root "/"; setting Text raises
                ' txtFTPPath_TextChanged, which stores it in Config.BackupPath.
                If txtFTPPath.Text.Length = 0 Then txtFTPPath.Text = "/"
                cmdGetFTPFolders.Enabled = True
            End If
        End Try
    End Sub

    Private Sub txtFTPServer_TextChanged(sender As Object, e As EventArgs) Handles txtFTPServer.TextChanged
        ' Each keystroke writes straight through to the config, so CheckFTP and the upload tests
        ' read the boxes' current values without a separate save step.
        moBackup.Config.FTPServer = txtFTPServer.Text
    End Sub


    Private Sub txtFTPUser_TextChanged(sender As Object, e As EventArgs) Handles txtFTPUser.TextChanged
        moBackup.Config.FTPUser = txtFTPUser.Text
    End Sub

    Private Sub txtFTPPW_TextChanged(sender As Object, e As EventArgs) Handles txtFTPPW.TextChanged

        moBackup.Config.FTPPasswort = txtFTPPW.Text

    End Sub

    Private Sub txtFTPPath_TextChanged(sender As Object, e As EventArgs) Handles txtFTPPath.TextChanged
        moBackup.Config.BackupPath = txtFTPPath.Text
    End Sub

    Private Sub cmdGetFTPFolders_Click(sender As Object, e As EventArgs) Handles cmdGetFTPFolders.Click
        Dim objBrw As New frmftpBrowser()
        Dim strPath As String = ""

        ' This ShowDialog overload takes the backup object and returns the chosen path as a
        ' string; an empty string leaves the box unchanged.
        strPath = objBrw.ShowDialog(Me, moBackup, False)

        If strPath <> "" Then
            ' Assigning the text stores the path in Config.BackupPath through
            ' txtFTPPath_TextChanged, so later uploads go to it.
            txtFTPPath.Text = strPath
        End If
    End Sub

    ''' <summary>
    ''' Uploads test files of about 100 bytes, 1 KB, 1 MB, 10 MB, 100 MB and 1 GB in turn. Each
    ''' later step runs only when the step before it set _Testsuccess to True.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim strTempFile As String = ""
        Dim _Testsuccess As Boolean = False
        ' A new clsFTP is built for each step from the current config, with the port fixed at 21;
        ' assigning it to the WithEvents field _ftp attaches the event handlers below to it.
        _ftp = New clsFTP(moBackup.Config.FTPServer, moBackup.Config.FTPUser, moBackup.Config.FTPPasswort, 21, moBackup.Config.BackupPath)
        ' GetTempFileName returns a full path and creates an empty file there; because that path
        ' is rooted, Path.Combine returns it unchanged and Tools.clsPath.Temp has no effect.
        strTempFile = IO.Path.Combine(Tools.clsPath.Temp, IO.Path.GetTempFileName)
        'Testdateien erstellen
        If CreateFile(strTempFile, 100) Then
            ' Every step uploads under the same name "uploadtest" into the configured backup path.
            _ftp.AddFileToUpload("uploadtest", strTempFile, "", "")
            ' Only Erfolgreich sets the flag; the two abort results show a message, and any other
            ' result leaves the flag False silently, which skips all later steps.
            Select Case _ftp.DoFileEvents(False)
                Case clsFTP.FTPResults.AbgebrochenAutomatisch
                    MsgBox("Abbruch Fehler")
                Case clsFTP.FTPResults.AbgebrochenUser
                    MsgBox("Abbruch User")
                Case clsFTP.FTPResults.Erfolgreich
                    _Testsuccess = True
            End Select
        End If
        ' Each dummy file is deleted once its step is done.
        IO.File.Delete(strTempFile)


        ' The flag is reset before each step, so a step whose file creation or upload fails leaves
        ' it False.
        If _Testsuccess Then
            _Testsuccess = False
            _ftp = New clsFTP(moBackup.Config.FTPServer, moBackup.Config.FTPUser, moBackup.Config.FTPPasswort, 21, moBackup.Config.BackupPath)
            strTempFile = IO.Path.Combine(Tools.clsPath.Temp, IO.Path.GetTempFileName)
            If CreateFile(strTempFile, 1024) Then
                _ftp.AddFileToUpload("uploadtest", strTempFile, "", "")
                Select Case _ftp.DoFileEvents(False)
                    Case clsFTP.FTPResults.AbgebrochenAutomatisch
                        MsgBox("Abbruch Fehler")
                    Case clsFTP.FTPResults.AbgebrochenUser
                        MsgBox("Abbruch User")
                    Case clsFTP.FTPResults.Erfolgreich
                        _Testsuccess = True
                End Select
            End If
            IO.File.Delete(strTempFile)
        End If


        If _Testsuccess Then
            _Testsuccess = False
            _ftp = New clsFTP(moBackup.Config.FTPServer, moBackup.Config.FTPUser, moBackup.Config.FTPPasswort, 21, moBackup.Config.BackupPath)
            strTempFile = IO.Path.Combine(Tools.clsPath.Temp, IO.Path.GetTempFileName)
            ' From here sizes are decimal multiples: 1000*1000 requests 1,000,000 bytes, whereas
            ' the second step used 1024.
            If CreateFile(strTempFile, 1000 * 1000) Then
                _ftp.AddFileToUpload("uploadtest", strTempFile, "", "")
                Select Case _ftp.DoFileEvents(False)
                    Case clsFTP.FTPResults.AbgebrochenAutomatisch
                        MsgBox("Abbruch Fehler")
                    Case clsFTP.FTPResults.AbgebrochenUser
                        MsgBox("Abbruch User")
                    Case clsFTP.FTPResults.Erfolgreich
                        _Testsuccess = True
                End Select
            End If
            IO.File.Delete(strTempFile)
        End If

        If _Testsuccess Then
            _Testsuccess = False
            _ftp = New clsFTP(moBackup.Config.FTPServer, moBackup.Config.FTPUser, moBackup.Config.FTPPasswort, 21, moBackup.Config.BackupPath)
            strTempFile = IO.Path.Combine(Tools.clsPath.Temp, IO.Path.GetTempFileName)
            If CreateFile(strTempFile, 10 * 1000 * 1000) Then
                _ftp.AddFileToUpload("uploadtest", strTempFile, "", "")
                Select Case _ftp.DoFileEvents(False)
                    Case clsFTP.FTPResults.AbgebrochenAutomatisch
                        MsgBox("Abbruch Fehler")
                    Case clsFTP.FTPResults.AbgebrochenUser
                        MsgBox("Abbruch User")
                    Case clsFTP.FTPResults.Erfolgreich
                        _Testsuccess = True
                End Select
            End If
            IO.File.Delete(strTempFile)
        End If

        If _Testsuccess Then
            _Testsuccess = False
            _ftp = New clsFTP(moBackup.Config.FTPServer, moBackup.Config.FTPUser, moBackup.Config.FTPPasswort, 21, moBackup.Config.BackupPath)
            strTempFile = IO.Path.Combine(Tools.clsPath.Temp, IO.Path.GetTempFileName)
            If CreateFile(strTempFile, 100 * 1000 * 1000) Then
                _ftp.AddFileToUpload("uploadtest", strTempFile, "", "")
                Select Case _ftp.DoFileEvents(False)
                    Case clsFTP.FTPResults.AbgebrochenAutomatisch
                        MsgBox("Abbruch Fehler")
                    Case clsFTP.FTPResults.AbgebrochenUser
                        MsgBox("Abbruch User")
                    Case clsFTP.FTPResults.Erfolgreich
                        _Testsuccess = True
                End Select
            End If
            IO.File.Delete(strTempFile)
        End If

        If _Testsuccess Then
            _Testsuccess = False
            _ftp = New clsFTP(moBackup.Config.FTPServer, moBackup.Config.FTPUser, moBackup.Config.FTPPasswort, 21, moBackup.Config.BackupPath)
            strTempFile = IO.Path.Combine(Tools.clsPath.Temp, IO.Path.GetTempFileName)
            ' 1000*1000*1000 = 1,000,000,000 still fits in Integer (max 2,147,483,647), so the
            ' product does not overflow; CreateFile then holds about 1 GB in a single array in
            ' memory.
            If CreateFile(strTempFile, 1000 * 1000 * 1000) Then
                _ftp.AddFileToUpload("uploadtest", strTempFile, "", "")
                Select Case _ftp.DoFileEvents(False)
                    Case clsFTP.FTPResults.AbgebrochenAutomatisch
                        MsgBox("Abbruch Fehler")
                    Case clsFTP.FTPResults.AbgebrochenUser
                        MsgBox("Abbruch User")
                    Case clsFTP.FTPResults.Erfolgreich
                        _Testsuccess = True
                End Select
            End If
            IO.File.Delete(strTempFile)
        End If

    End Sub

#End Region

#Region "Funktionen"
    ''' <summary>
    ''' Returns True after writing a zero-filled file; on an exception it shows the message and
    ''' falls through, returning Nothing, which the callers' If treats as False. With no As clause
    ''' the return type is Object.
    ''' </summary>
    Private Function CreateFile(filename As String, length As Long)
        ' VB array bounds are upper indices, so ba holds length + 1 bytes: CreateFile(x, 100)
        ' writes 101 zero bytes.
        Dim ba(length) As Byte
        Try
            ' FileMode.Create truncates the empty file that GetTempFileName made, or creates it if
            ' it is missing.
            Dim f As New System.IO.FileStream(filename, IO.FileMode.Create)

            ' The bar gets maximum = length and value 0; SetState's Integer parameter takes
            ' length, which fits for every size the tests use, up to 1,000,000,000.
            SetState(0, length, "Erstelle Dummy Datei " & Tools.clsMath.GetReadableSize(length, 1024, Tools.clsMath.eUmwandlungspraefix.Automatisch))
            f.Write(ba, 0, ba.Length)
            f.Close()
            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Infoliste mit Dateien füllen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CheckFunctionality_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Only bare names are listed, not folders; GetFiles returns files only, so the Exists
        ' check drops just files removed between listing and checking.
        For Each strFile As String In System.IO.Directory.GetFiles(Application.StartupPath)
            If System.IO.File.Exists(strFile) Then
                Dim objFI As New System.IO.FileInfo(strFile)
                lstVersion.Items.Add(objFI.Name)
            End If
        Next
    End Sub

#Region "Statusmeldungen"
    ''' <summary>
    ''' One bar and label serve both file creation and FTP events: a negative i switches to marquee
    ''' style, otherwise i is shown against maximum c. Value is set only when i &lt; c, so i equal
    ''' to c (Percent 100 with c = 100) keeps the previous value.
    ''' </summary>
    Private Sub SetState(i As Integer, c As Integer, txt As String)
        prgInfo.Maximum = c
        If i < 0 Then
            prgInfo.Style = ProgressBarStyle.Marquee
        Else
            prgInfo.Style = ProgressBarStyle.Continuous
            If i < c Then prgInfo.Value = i
        End If
        prgInfo.Invalidate()
        ' The form repaints only when the text changes, so repeated ticks with the same text
        ' redraw just the bar; Refresh makes the new label show while the calling code is still
        ' running on the UI thread.
        If Not txt = lblInfo.Text Then
            lblInfo.Text = txt
            lblInfo.Invalidate()
            Me.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Ftp komplett übertragen
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub _ftp_Ending() Handles _ftp.Ending
        ' -1 switches the bar to marquee style while the label reads Fertig.
        SetState(-1, 100, "Fertig")
    End Sub

    Private Sub _ftp_ErrorMsg(ex As Exception, ByRef Abort As Boolean, ByRef moreMessages As Boolean) Handles _ftp.ErrorMsg
        ' Only the message is shown; Abort and moreMessages are left as passed in.
        MessageBox.Show(ex.Message)
    End Sub

    Private Sub _ftp_progress(value As Integer, maximum As Integer, Percent As Double, text As String, ByRef Abort As Boolean) Handles _ftp.progress
        ' Percent converts implicitly to Integer with VB rounding, so 42.6 becomes 43; the bar's
        ' maximum is fixed at 100, and value and maximum are ignored.
        SetState(Percent, 100, text)
    End Sub

    ''' <summary>
    ''' FTP wurde gestartet
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub _ftp_Starting() Handles _ftp.Starting
        ' As at the end, -1 puts the bar in marquee style until the first progress event switches
        ' it back to continuous.
        SetState(-1, 100, "Starte FTP transfer")
    End Sub
#End Region

End Class
