Imports WELROLOR.Backup

''' <summary>
''' Fenster der Rücksicherung: Archiv wählen und prüfen, Sicherungssätze wählen, SQL Anmeldung,
''' Zielkasse und Clientkonfiguration einstellen und RestoreIt starten.
''' </summary>
Public Class frmRestore

    ''' <summary>
    ''' Created in the Load handler, which copies its stored Config and RestoreConfig values into
    ''' the fields.
    ''' </summary>
    Private WithEvents moBackup As clsBackup
    ''' <summary>
    ''' Backup sets of the last archive read; clbSaetze gets its items in the same order, so a
    ''' checked index is an index into this array. It is Nothing until an archive is read.
    ''' </summary>
    Private maSaetze() As clsSicherungsSatzConfig

    ''' <summary>
    ''' Backup und Rücksicherung teilen sich diesen temporären Ordner.
    ''' </summary>
    Private ReadOnly Property TempPfad() As String
        Get
            Return Tools.clsPath.Temp & "\WELROLOR\Dasi"
        End Get
    End Property

    Private Sub frmRestore_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        moBackup = New clsBackup(Application.StartupPath)
        chkEncrypt.Checked = moBackup.Config.Encrypt
        txtDBServer.Text = moBackup.RestoreConfig.DBServer
        txtDBUser.Text = moBackup.RestoreConfig.DBUser
        txtDBPasswort.Text = moBackup.RestoreConfig.DBPasswort
        chkAutoClient.Checked = moBackup.Config.AutoClientKonfiguration
        txtLaufwerk.Text = moBackup.Config.NetzlaufwerkBuchstabe
        txtConfigPfad.Text = moBackup.Config.AutoConfigPath
        Try
            ' A failure to read the POS systems is only logged and leaves the combo box empty.
            For Each dr As DataRow In moBackup.GetPosSystems().Rows
                cboKasse.Items.Add(dr(0))
            Next
        Catch ex As Exception
            AddDebug("Kassen: " & ex.Message)
        End Try
    End Sub

    Private Sub cmdArchiv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdArchiv.Click
        Dim oDlg As New OpenFileDialog
        oDlg.Filter = "Datensicherung (*.zip)|*.zip"
        If oDlg.ShowDialog(Me) = DialogResult.OK Then
            txtArchiv.Text = oDlg.FileName
            ' Reading starts right after the choice, so the sets appear without pressing the check
            ' button.
            LeseArchiv()
        End If
    End Sub

    Private Sub cmdPruefen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPruefen.Click
        LeseArchiv()
    End Sub

    ''' <summary>
    ''' Prüft das Archiv und listet seine Sicherungssätze und weiteren Ordner.
    ''' </summary>
    Public Function LeseArchiv() As Boolean
        ' Lists and sets are reset first, so a failed check leaves nothing that cmdStart could
        ' restore.
        clbSaetze.Items.Clear()
        lstOrdner.Items.Clear()
        maSaetze = Nothing
        Try
            ' Config takes the encryption flag and archive path shown in the form before the
            ' archive is checked.
            moBackup.Config.Encrypt = chkEncrypt.Checked
            moBackup.Config.BackupPath = txtArchiv.Text
            If Not moBackup.CheckBackupFile(txtArchiv.Text) Then
                MsgBox("Die Datei ist kein WELROLOR Datensicherungsarchiv.", MsgBoxStyle.Exclamation, Me.Text)
                Return False
            End If
            maSaetze = moBackup.GetConfigFromFile(TempPfad)
            For Each oSatz As clsSicherungsSatzConfig In maSaetze
                ' Every set starts checked, labelled with its Mandant name and backup type.
                clbSaetze.Items.Add(oSatz.Mandantenname & " (" & oSatz.Backuptype.ToString & ")", True)
            Next
            For Each dr As DataRow In moBackup.GetConfigOFFromFile(TempPfad).Rows
                ' Column 0 of each row is listed as a further folder in the archive.
                lstOrdner.Items.Add(dr(0))
            Next
            Return True
        Catch ex As Exception
            ' After an error the function returns False.
            Call New brabeDex.clsErrorHandler().ShowError(Me, ex, 0L, 0L, MsgBoxStyle.OkOnly)
        End Try
    End Function

    Private Sub SQLUebernehmen()
        ' Shared by the connection test and the restore, so both use the login currently typed.
        moBackup.RestoreConfig.DBServer = txtDBServer.Text
        moBackup.RestoreConfig.DBUser = txtDBUser.Text
        moBackup.RestoreConfig.DBPasswort = txtDBPasswort.Text
    End Sub

    Private Sub cmdSQL_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSQL.Click
        Try
            SQLUebernehmen()
            If moBackup.SearchForRestoreServer(moBackup.RestoreConfig) Then
                MsgBox("Die Verbindung zum SQL Server wurde hergestellt.", MsgBoxStyle.Information, Me.Text)
            Else
                MsgBox("Zum SQL Server konnte keine Verbindung hergestellt werden.", MsgBoxStyle.Exclamation, Me.Text)
            End If
        Catch ex As Exception
            Call New brabeDex.clsErrorHandler().ShowError(Me, ex, 0L, 0L, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub cmdUSB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdUSB.Click
        Dim strPfad As String = New frmGetUSB().ShowDialog(Me)
        ' An empty result means no choice and keeps the current path.
        If strPfad <> "" Then txtConfigPfad.Text = strPfad
    End Sub

    Private Sub cmdStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStart.Click
        ' Without a read archive or a checked set nothing starts.
        If maSaetze Is Nothing OrElse clbSaetze.CheckedIndices.Count = 0 Then
            MsgBox("Wählen Sie bitte ein Archiv und die Sicherungssätze für die Rücksicherung.", MsgBoxStyle.Exclamation, Me.Text)
            Exit Sub
        End If
        cmdStart.Enabled = False
        Try
            SQLUebernehmen()
            ' FilesToRestore is rebuilt from the checked sets on every start.
            moBackup.RestoreConfig.FilesToRestore.Clear()
            For Each i As Integer In clbSaetze.CheckedIndices
                moBackup.RestoreConfig.FilesToRestore.Add(maSaetze(i))
            Next
            moBackup.Config.Encrypt = chkEncrypt.Checked
            moBackup.Config.BackupPath = txtArchiv.Text
            moBackup.Config.AutoClientKonfiguration = chkAutoClient.Checked
            ' Only the first character is kept, so "X:" gives 'X'; an empty box keeps the stored
            ' letter.
            If txtLaufwerk.Text.Length <> 0 Then moBackup.Config.NetzlaufwerkBuchstabe = txtLaufwerk.Text(0)
            moBackup.Config.AutoConfigPath = txtConfigPfad.Text
            ' The combo box text is passed as typed or chosen, empty when no POS system is given.
            moBackup.RestoreIt(cboKasse.Text)
        Catch ex As Exception
            Call New brabeDex.clsErrorHandler().ShowError(Me, ex, 0L, 0L, MsgBoxStyle.OkOnly)
        Finally
            cmdStart.Enabled = True
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Visible = False
    End Sub

#Region "Backup Event"

    Private Sub moBackup_Message(ByVal txt As String, ByRef Answer As Object) Handles moBackup.Message
        AddLifeProtokoll(txt)
        ' Yes or No goes back to clsBackup through Answer.
        Answer = MsgBox(txt, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Me.Text)
    End Sub

    Private Sub moBackup_Progress(ByVal value As Integer, ByVal Maximum As Integer, ByVal statustext As String) Handles moBackup.Progress
        SetBalken(prgGesamt, value, Maximum)
        lblStatus.Text = statustext
        AddLifeProtokoll(statustext)
        Application.DoEvents()
    End Sub

    Private Sub moBackup_ZipFileProgress(ByVal percent As Double, ByVal speed As Integer) Handles moBackup.ZipFileProgress
        SetBalken(prgDatei, CInt(percent), 100)
        Application.DoEvents()
    End Sub

    Private Sub moBackup_EndBackup(ByVal Succefull As Boolean) Handles moBackup.EndBackup
        ' The log is written when clsBackup reports the end, whatever the outcome.
        WriteLog(moBackup.Log)
        If Succefull Then
            lblStatus.Text = "Die Rücksicherung wurde erfolgreich beendet."
        Else
            lblStatus.Text = "Bei der Rücksicherung ist ein Fehler aufgetreten."
        End If
        MsgBox(lblStatus.Text, MsgBoxStyle.OkOnly, Me.Text)
    End Sub

#End Region

End Class
