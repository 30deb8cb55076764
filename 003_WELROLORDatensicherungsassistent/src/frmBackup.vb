Imports WELROLOR.Backup

''' <summary>
''' Fenster der Datensicherung: stellt ein, was ein Sicherungsauftrag (.buj) hält, lädt und speichert
''' Aufträge und startet die Sicherung. Die Daten werden erst beim Laden des Fensters geholt, da
''' modMain das Fenster auch für /verbose und /check erstellt, ohne es zu zeigen.
''' </summary>
Public Class frmBackup

    ''' <summary>
    ''' WithEvents lets the handlers in the Backup Event region receive clsBackup's events; the
    ''' object is created only in the Load handler, so it is Nothing until then.
    ''' </summary>
    Private WithEvents moBackup As clsBackup
    ''' <summary>
    ''' Rows follow the order in which their names were added to clbMandanten, so a list index is
    ''' also a row index; mdtKassen and clbKassen keep the same pairing.
    ''' </summary>
    Private mdtMandanten As DataTable
    Private mdtKassen As DataTable
    ''' <summary>
    ''' Set by SetMandanten and read only once, in the Load handler.
    ''' </summary>
    Private mdtVorauswahl As DataTable
    Private mstrLastFile As String = ""

    ''' <summary>
    ''' Nur diese Mandanten (Tabelle aus GetX5Mandanten) sichern; wird beim Laden übernommen.
    ''' </summary>
    Public Sub SetMandanten(ByVal dt As DataTable)
        ' Must be called before the form loads; a later call leaves the shown selection unchanged.
        mdtVorauswahl = dt
    End Sub

    Private Sub frmBackup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The job given on the command line is loaded first; a failed load only shows a message
        ' and Config keeps its defaults.
        moBackup = New clsBackup(Application.StartupPath)
        If GetCommand("config").ToString.Length <> 0 Then
            If Not moBackup.Config.LoadOptions(GetCommand("config").ToString) Then
                MsgBox("Der Sicherungsauftrag " & GetCommand("config").ToString & " konnte nicht geladen werden.")
            End If
        End If
        If Not mdtVorauswahl Is Nothing Then
            ' The preselection replaces the catalogs of a job loaded just before, so it wins over
            ' the job file; each of its rows needs an ID column.
            moBackup.Config.X5Catalogs.Clear()
            For Each dr As DataRow In mdtVorauswahl.Rows
                moBackup.Config.X5Catalogs.Add(dr("ID"))
            Next
        End If

        ' Names are added in row order, which ConfigAnzeigen and ConfigUebernehmen rely on when
        ' they map an item index to its row.
        mdtMandanten = moBackup.GetX5Mandanten()
        For Each dr As DataRow In mdtMandanten.Rows
            clbMandanten.Items.Add(dr("Mandantenname"))
        Next
        Try
            ' A failure to read the POS systems only goes to the debug log; clbKassen then stays
            ' empty, so the loops over it never touch the unset mdtKassen.
            mdtKassen = moBackup.GetPosSystems()
            For Each dr As DataRow In mdtKassen.Rows
                clbKassen.Items.Add(dr(0))
            Next
        Catch ex As Exception
            AddDebug("Kassen: " & ex.Message)
        End Try
        Try
            ' A failed recorder lookup is logged the same way and leaves the combo box empty.
            For Each oRecorder As Object In moBackup.CDRecorders
                cboRecorder.Items.Add(oRecorder)
            Next
        Catch ex As Exception
            AddDebug("CD Rekorder: " & ex.Message)
        End Try
        ' Runs last, after all lists are filled, since it sets check marks and selections by
        ' index.
        ConfigAnzeigen()
    End Sub

    ''' <summary>
    ''' Überträgt die Einstellungen aus Config in das Fenster.
    ''' </summary>
    Private Sub ConfigAnzeigen()
        With moBackup.Config
            For i As Integer = 0 To clbMandanten.Items.Count - 1
                ' A Mandant is checked when its ID is in X5Catalogs; for POS systems column 1 is
                ' the value kept in X5KasseDB and column 0 the shown text.
                clbMandanten.SetItemChecked(i, Enthalten(.X5Catalogs, mdtMandanten.Rows(i)("ID")))
            Next
            For i As Integer = 0 To clbKassen.Items.Count - 1
                clbKassen.SetItemChecked(i, Enthalten(.X5KasseDB, mdtKassen.Rows(i)(1)))
            Next
            lstOrdner.Items.Clear()
            For Each strOrdner As String In .OtherFolders
                lstOrdner.Items.Add(strOrdner)
            Next
            chkPrintserver.Checked = .SaveX5PrintServer
            chkEncrypt.Checked = .Encrypt
            ' Targets are set with the fixed priority CD, FTP, disk, Tresor, so at most one radio
            ' button is checked even if the job holds several flags: FTP and OnDisk both True
            ' check only rbFTP, and all False check none.
            rbCD.Checked = .CD
            rbFTP.Checked = .FTP And Not .CD
            rbDisk.Checked = .OnDisk And Not (.CD Or .FTP)
            rbTresor.Checked = .WELROLORTresor And Not (.CD Or .FTP Or .OnDisk)
            ' An index beyond the recorders found on this machine leaves the selection unchanged.
            If .CDRecorder < cboRecorder.Items.Count Then cboRecorder.SelectedIndex = .CDRecorder
            txtServer.Text = .FTPServer
            txtUser.Text = .FTPUser
            txtPasswort.Text = .FTPPasswort
            txtPfad.Text = .BackupPath
        End With
    End Sub

    ''' <summary>
    ''' Überträgt das Fenster nach Config; genau ein Sicherungsziel ist gesetzt.
    ''' </summary>
    Private Sub ConfigUebernehmen()
        With moBackup.Config
            ' Lists are cleared and rebuilt from the check marks, so unchecked entries drop out of
            ' the job.
            .X5Catalogs.Clear()
            For Each i As Integer In clbMandanten.CheckedIndices
                .X5Catalogs.Add(mdtMandanten.Rows(i)("ID"))
            Next
            .X5KasseDB.Clear()
            For Each i As Integer In clbKassen.CheckedIndices
                .X5KasseDB.Add(mdtKassen.Rows(i)(1))
            Next
            .OtherFolders.Clear()
            For Each strOrdner As String In lstOrdner.Items
                .OtherFolders.Add(strOrdner)
            Next
            ' The save flags follow whether anything was chosen: no folder means no other files,
            ' no Mandant means no catalog backup.
            .SaveOtherFiles = .OtherFolders.Count <> 0
            .SaveX5Catalog = .X5Catalogs.Count <> 0
            .SaveX5PrintServer = chkPrintserver.Checked
            ' Print servers are rebuilt only from checked Mandanten with a non-empty
            ' PrintserverPath; with the box unchecked the table stays empty.
            .Printserver.Rows.Clear()
            If chkPrintserver.Checked Then
                For Each i As Integer In clbMandanten.CheckedIndices
                    If mdtMandanten.Rows(i)("PrintserverPath").ToString.Length <> 0 Then
                        .AddPrintserver(mdtMandanten.Rows(i)("ID"), mdtMandanten.Rows(i)("PrintserverPath"), True, True, True, True)
                    End If
                Next
            End If
            .Encrypt = chkEncrypt.Checked
            ' Each flag copies its radio button, so exactly one target is True when one button is
            ' checked.
            .CD = rbCD.Checked
            .FTP = rbFTP.Checked
            .OnDisk = rbDisk.Checked
            .WELROLORTresor = rbTresor.Checked
            ' With nothing selected the stored recorder index is kept.
            If cboRecorder.SelectedIndex >= 0 Then .CDRecorder = cboRecorder.SelectedIndex
            ' The server is taken over only for FTP, so other targets keep the stored server;
            ' user, password and path are always copied.
            If rbFTP.Checked Then .FTPServer = txtServer.Text
            .FTPUser = txtUser.Text
            .FTPPasswort = txtPasswort.Text
            .BackupPath = txtPfad.Text
        End With
    End Sub

    ''' <summary>
    ''' Compares as strings, so an ID read from a job file as text matches a numeric ID from the
    ''' table: "7" and 7 both give "7".
    ''' </summary>
    Private Function Enthalten(ByVal ar As ArrayList, ByVal Wert As Object) As Boolean
        For Each o As Object In ar
            If CStr(o) = CStr(Wert) Then Return True
        Next
        Return False
    End Function

#Region "Schaltflächen"

    Private Sub cmdOrdnerHinzu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOrdnerHinzu.Click
        Dim oDlg As New FolderBrowserDialog
        If oDlg.ShowDialog(Me) = DialogResult.OK Then lstOrdner.Items.Add(oDlg.SelectedPath)
    End Sub

    Private Sub cmdOrdnerWeg_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOrdnerWeg.Click
        ' Without a selection nothing is removed.
        If lstOrdner.SelectedIndex >= 0 Then lstOrdner.Items.RemoveAt(lstOrdner.SelectedIndex)
    End Sub

    ''' <summary>
    ''' Ziel wählen: Datei auf dem Datenträger, Ordner auf dem FTP Server oder die Sicherungen im
    ''' WELROLOR Tresor ansehen.
    ''' </summary>
    Private Sub cmdPfad_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPfad.Click
        Try
            ' The form's values go to Config first, so the FTP and Tresor checks use what is typed
            ' now.
            ConfigUebernehmen()
            If rbFTP.Checked Then
                If moBackup.CheckFTP() Then
                    ' An empty result from the browser keeps the current path.
                    Dim strPfad As String = New frmftpBrowser().ShowDialog(Me, moBackup, False)
                    If strPfad <> "" Then txtPfad.Text = strPfad
                End If
            ElseIf rbTresor.Checked Then
                If moBackup.CheckWELROLORTresor() Then
                    ' The file manager only shows the stored backups; its result is not used.
                    Call New frmFileManager().ShowDialog(Me, moBackup, True)
                Else
                    MsgBox("Die Anmeldung am WELROLOR Tresor ist fehlgeschlagen.")
                End If
            Else
                Dim oDlg As New SaveFileDialog
                ' Every other target, CD and disk included, picks a .zip file name starting from
                ' the current path.
                oDlg.Filter = "Sicherung (*.zip)|*.zip"
                oDlg.FileName = txtPfad.Text
                If oDlg.ShowDialog(Me) = DialogResult.OK Then txtPfad.Text = oDlg.FileName
            End If
        Catch ex As Exception
            Call New brabeDex.clsErrorHandler().ShowError(Me, ex, 0L, 0L, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub cmdLaden_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdLaden.Click
        Dim oDlg As New OpenFileDialog
        oDlg.Filter = "Sicherungsauftrag (*.buj)|*.buj|Alter Sicherungsauftrag (*.bjb)|*.bjb"
        If oDlg.ShowDialog(Me) = DialogResult.OK Then LadeAuftrag(oDlg.FileName)
    End Sub

    Public Function LadeAuftrag(ByVal strDatei As String) As Boolean
        Try
            ' The result of LoadOptions is returned and the form is refreshed even when it is
            ' False; after an exception the error is shown and the result stays False.
            LadeAuftrag = moBackup.Config.LoadOptions(strDatei)
            ConfigAnzeigen()
        Catch ex As Exception
            Call New brabeDex.clsErrorHandler().ShowError(Me, ex, 0L, 0L, MsgBoxStyle.OkOnly)
        End Try
    End Function

    Private Sub cmdSpeichern_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSpeichern.Click
        Dim oDlg As New SaveFileDialog
        oDlg.Filter = "Sicherungsauftrag (*.buj)|*.buj"
        If oDlg.ShowDialog(Me) = DialogResult.OK Then SpeichereAuftrag(oDlg.FileName)
    End Sub

    Public Function SpeichereAuftrag(ByVal strDatei As String) As Boolean
        Try
            ConfigUebernehmen()
            ' For the Tresor target the login check runs first; its result is ignored, so saving
            ' goes ahead either way.
            If rbTresor.Checked Then moBackup.CheckWELROLORTresor()
            Dim fi As New IO.FileInfo(strDatei)
            ' SaveOptions takes folder and file name separately, both split from the chosen path.
            Return moBackup.Config.SaveOptions(fi.DirectoryName, fi.Name)
        Catch ex As Exception
            ' After an error the function returns False.
            Call New brabeDex.clsErrorHandler().ShowError(Me, ex, 0L, 0L, MsgBoxStyle.OkOnly)
        End Try
    End Function

    Private Sub cmdStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStart.Click
        ' The button stays disabled during the run, because the progress handlers call DoEvents
        ' and a second click could otherwise start another run.
        cmdStart.Enabled = False
        Try
            ConfigUebernehmen()
            If rbTresor.Checked Then moBackup.CheckWELROLORTresor()
            moBackup.BackItUp()
        Catch ex As Exception
            ' On an exception the log gathered so far is written before the error is shown.
            WriteLog(moBackup.Log)
            Call New brabeDex.clsErrorHandler().ShowError(Me, ex, 0L, 0L, MsgBoxStyle.OkOnly)
        Finally
            cmdStart.Enabled = True
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        ' Hiding keeps the instance and its clsBackup alive, so the form can be shown again with
        ' its state.
        Me.Visible = False
    End Sub

#End Region

#Region "Backup Event"

    Private Sub moBackup_Message(ByVal txt As String, ByRef Answer As Object) Handles moBackup.Message
        AddLifeProtokoll(txt)
        ' The button pressed, Retry or Cancel, goes back to clsBackup through the ByRef Answer.
        Answer = MsgBox(txt, MsgBoxStyle.RetryCancel Or MsgBoxStyle.Exclamation, Me.Text)
    End Sub

    Private Sub moBackup_Progress(ByVal value As Integer, ByVal Maximum As Integer, ByVal statustext As String) Handles moBackup.Progress
        SetBalken(prgGesamt, value, Maximum)
        lblStatus.Text = statustext
        AddLifeProtokoll(statustext)
        ' BackItUp runs synchronously from the click handler, so DoEvents after each update lets
        ' the form repaint during the run.
        Application.DoEvents()
    End Sub

    Private Sub moBackup_ZipProgress(ByVal percent As Double, ByVal FileToCompress As String, ByVal CompressedFile As String, ByVal FileSize As Long, ByVal CompressedFileSize As Long,
                                     ByVal Method As Zip.clsZip.eZipMethod, ByRef Abort As Boolean) Handles moBackup.ZipProgress
        ' percent is rounded to a whole number for the 0 to 100 bar; Abort is left untouched, so
        ' the zip run goes on.
        SetBalken(prgDatei, CInt(percent), 100)
        lblDatei.Text = FileToCompress
        Application.DoEvents()
    End Sub

    Private Sub moBackup_ZipFileProgress(ByVal percent As Double, ByVal speed As Integer) Handles moBackup.ZipFileProgress
        SetBalken(prgDatei, CInt(percent), 100)
        Application.DoEvents()
    End Sub

    Private Sub moBackup_EndBackup(ByVal Succefull As Boolean) Handles moBackup.EndBackup
        ' 10 of 10 fills the overall bar whether or not the backup succeeded.
        SetBalken(prgGesamt, 10, 10)
        WriteLog(moBackup.Log)
        If Succefull Then
            lblStatus.Text = "Die Datensicherung wurde erfolgreich beendet."
        Else
            lblStatus.Text = "Bei der Datensicherung ist ein Fehler aufgetreten."
        End If
        MsgBox(lblStatus.Text, MsgBoxStyle.OkOnly, Me.Text)
    End Sub

#End Region

End Class
