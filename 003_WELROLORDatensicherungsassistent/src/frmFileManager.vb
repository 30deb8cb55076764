' Dialog for browsing a backup server through a clsBackup instance: it lists folders, and
' optionally zip backups, in a grid, and lets the user log in and delete selected backups.
' ShowDialog takes over the caller's backup object, loads the root listing, shows the form modally
' and returns the last listed path. GetFolders is the only code that fills the grid and the only
' code that updates mstrFolder. DeleteFile builds its target path from mstrFolder. The login and
' delete handlers both reload the listing through GetFolders.
Imports System
Imports System.Data
Imports System.ComponentModel
Imports System.Windows.Forms
Imports WELROLOR.Tools
Imports WELROLOR.Backup
Imports System.IO
Public Class frmFileManager
    ''' <summary>
    ''' Holds the path of the last successful listing. If no listing succeeds, it stays "/" and that
    ''' is what ShowDialog returns.
    ''' </summary>
    Private mstrFolder As String = "/"
    Private mblnShowFiles As Boolean = False
    Private WithEvents mobackup As New clsBackup("WELROLOR X5")
    Private Sub cmdclose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdclose.Click
        ' ControlBox is off, so this button is the only way out. Closing a modal form ends
        ' ShowDialog without disposing it.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shows the form without loading a listing. No return value is assigned, so the function
    ''' returns Nothing.
    ''' </summary>
    Public Overloads Function ShowDialog() As Object

        MyBase.ShowDialog()

    End Function

    ''' <summary>
    ''' If either argument is Nothing, the form is not shown and the current mstrFolder is returned.
    ''' Listing errors are handled inside GetFolders, so this Catch only sees failures around it.
    ''' </summary>
    Public Overloads Function ShowDialog(parent As Form, oBackupclass As clsBackup, Optional ShowFilesOnServer As Boolean = False) As String
        Try
            If parent Is Nothing = False AndAlso oBackupclass Is Nothing = False Then
                mobackup = oBackupclass
                mblnShowFiles = ShowFilesOnServer
                GetFolders("/", mblnShowFiles)
                MyBase.ShowDialog(parent)

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Fehler beim Anzeigen des FTP Browsers")
        End Try
        Return mstrFolder
    End Function
    Private Sub GetFolders(Path As String, ShowFiles As Boolean)
        Dim dt As New DataTable("Sicherungsdateien")
        dt.Columns.Add("Dateiname", GetType(String))
        dt.Columns.Add("Größe", GetType(String))
        dt.Columns.Add("Datum", GetType(DateTime))
        SetInfo("Ermittel Dateiliste", -1)
        ' The third clause implies the first, so in practice this applies when the external Tresor
        ' is used without FTP. There an empty or root path becomes the user's home, e.g. user "x"
        ' gives "/users/x/".
        If (mobackup.Config.WELROLORTresor And mobackup.Config.WELROLORTresorIntern) = False AndAlso mobackup.Config.FTP = False AndAlso (mobackup.Config.WELROLORTresor = True And mobackup.Config.WELROLORTresorIntern = False) Then
            If Path = "/" Or Path = "" Then Path = "/users/" & mobackup.Config.FTPUser & "/"
        End If
        Try
            ' Directory rows carry the size in column 0, the name in column 1, the type in column
            ' 2 ("file" for files) and a "Datum" column. This first pass adds non-file entries
            ' only; ".." is left out on the external Tresor.
            For Each r As DataRow In mobackup.getFTPDirectorys(Path).Rows
                If r(2) = "file" = False AndAlso (mobackup.Config.WELROLORTresor = True And mobackup.Config.WELROLORTresorIntern = False And r(1) = "..") = False Then
                    Dim newrow As DataRow = dt.NewRow
                    newrow(0) = r(1)
                    ' Entries with an empty name are skipped in both passes.
                    If newrow(0) = "" = False Then dt.Rows.Add(newrow)
                End If
            Next
            ' Lists the directory a second time and appends only files whose name ends in "zip".
            ' The check is case-sensitive, so ".ZIP" is skipped. Size and date stay empty for
            ' folder rows.
            If ShowFiles Then
                For Each r As DataRow In mobackup.getFTPDirectorys(Path).Rows
                    If r(2) = "file" AndAlso r(1).ToString.EndsWith("zip") Then
                        Dim newrow As DataRow = dt.NewRow
                        newrow(0) = r(1)
                        ' Sizes use base 1024 with an automatic unit prefix.
                        newrow("Größe") = clsMath.GetReadableSize(CLng(r(0)), 1024, clsMath.eUmwandlungspraefix.Automatisch)
                        newrow("Datum") = r("Datum")
                        If newrow(0) = "" = False Then dt.Rows.Add(newrow)
                    End If
                Next
            End If
            ' Set only after both passes succeed, so on an exception the previous folder is kept.
            mstrFolder = Path
            dgvData.DataSource = dt
        Catch ex As Exception
            MessageBox.Show("Konnte Dateiliste nicht empfangen: " & Environment.NewLine & ex.Message, "Fehler beim Anzeigen des FTP Browsers")
        Finally

            ' Runs on success and on failure, so the "Ermittel Dateiliste" status never stays
            ' visible.
            Call infoOff()

        End Try

    End Sub
    ''' <summary>
    ''' Login: both fields must be filled. The credentials are written into the shared config and
    ''' Tresor mode is switched on before the server check. A failed check disables the grid.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            SetInfo("Verbinde, bitte warten ...")
            If txtUser.Text.Length = 0 = False Then
                If txtPassword.Text.Length = 0 = False Then
                    mobackup.Config.WELROLORTresor = True
                    mobackup.Config.FTPPasswort = txtPassword.Text
                    mobackup.Config.FTPUser = txtUser.Text
                    ' Repaints so the "Verbinde" message is visible before CheckWELROLORTresor
                    ' blocks the UI thread.
                    Me.Refresh() : Application.DoEvents()

                    If mobackup.CheckWELROLORTresor Then
                        Call infoOff()
                        dgvData.Enabled = True
                        If mobackup.Config.WELROLORTresor = True AndAlso mobackup.Config.WELROLORTresorIntern = False Then
                            ' This path has no trailing slash, so later deletions build
                            ' "/users/x/name.zip".
                            GetFolders("/users/" & mobackup.Config.FTPUser, True)
                        Else
                            GetFolders("/", True)
                        End If


                    Else
                        dgvData.Enabled = False
                        SetInfo("Geben Sie bitte Ihre korrekten Logindaten ein!")
                    End If

                Else

                    MsgBox("Tragen Sie bitte ein Kennwort ein!")
                    SetInfo("Tragen Sie bitte ihr Kennwort ein!")
                End If


            Else
                MsgBox("Tragen Sie bitte ein Benutzername ein")
                SetInfo("Tragen Sie bitte ihr Benutzername ein!")
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' A progress of -1 hides the bar. Any other value must lie between 0 and 100, because
    ''' ProgressBar.Value throws outside its Maximum.
    ''' </summary>
    Private Sub SetInfo(txt As String, Optional ByVal progress As Integer = -1)
        If pnlinfo.Visible = False Then pnlinfo.Visible = True
        lblinfo.Text = txt

        If progress = -1 Then
            prgInfo.Visible = False
        Else
            prgInfo.Visible = True
            prgInfo.Maximum = 100
            prgInfo.Value = progress
        End If
    End Sub
    Private Sub infoOff()
        pnlinfo.Visible = False
    End Sub

    ''' <summary>
    ''' File names are copied into a list first, because each DeleteFile reloads and rebinds
    ''' dgvData, which replaces the selected rows.
    ''' </summary>
    Private Sub SicherungEntfernenToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SicherungEntfernenToolStripMenuItem.Click
        Dim intCounter As Integer = 0
        Dim intMax As Integer = 0
        Try
            If dgvData.SelectedRows.Count = 0 = False AndAlso MessageBox.Show("Sind Sie sich sicher, dass Sie  " & dgvData.SelectedRows.Count & " Sicherungen unwiederruflich vom WELROLOR Tresor löschen möchten?", "Endgültiges entfernen von Datensicherungen", MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.Yes Then
                intMax = dgvData.SelectedRows.Count
                SetState("Löschen von " & intMax & " Sicherungen, bitte warten Sie einen Moment", intCounter, dgvData.SelectedRows.Count, dgvData.SelectedRows(0).Cells(0).Value)
                Dim col As Collections.ArrayList
                For Each rowx As DataGridViewRow In dgvData.SelectedRows
                    If col Is Nothing Then col = New Collections.ArrayList
                    col.Add(rowx.Cells(0).Value)
                Next
                For Each sFile As String In col

                    intCounter += 1
                    SetState("Löschen von " & intMax & " Sicherungen, bitte warten Sie einen Moment", intCounter, intMax, sFile)
                    If sFile = "" = False Then DeleteFile(sFile)
                Next
            End If


        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ' The wait panel is hidden even if a deletion throws.
            pnlwait.Visible = False
        End Try
    End Sub
    Private Sub SetState(Aktion As String, val As Integer, max As Integer, File As String)
        Try
            If pnlwait.Visible = False Then pnlwait.Visible = True
            lblaktion.Text = Aktion
            lblstate.Text = File
            ' Progress is the percentage rounded by CInt, e.g. 2 of 3 gives 66.67, which becomes
            ' 67. Exceptions are swallowed so a display problem cannot abort the deletions.
            If max <> 0 Then ProgressBar1.Value = CInt((val * 100) / max)
            ' Lets the panel repaint between the synchronous deletions.
            Application.DoEvents()
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' The target is the current folder plus "/" plus the name. On success the listing is reloaded
    ''' with files, whatever mblnShowFiles says.
    ''' </summary>
    Private Sub DeleteFile(sFile As String)
        If mobackup.FTPDeleteFile(mstrFolder & "/" & sFile) Then
            Call GetFolders(mstrFolder, True)
        Else
            Dim err As New brabeDex.clsErrorHandler
            err.ShowError(Me, New Exception("Datei kann nicht vom FTP Server entfernt werden!"), 0, 0, MsgBoxStyle.OkOnly)
        End If

    End Sub

    ''' <summary>
    ''' Enter moves focus to an empty password field, otherwise it logs in. Nothing is passed as e
    ''' because the click handler ignores it.
    ''' </summary>
    Private Sub txtUser_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles txtUser.KeyUp
        If e.KeyCode = Keys.Enter Then
            If txtPassword.Text.Length = 0 Then
                txtPassword.Focus()
            Else
                Call Button1_Click(sender, Nothing)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Enter with an empty user name moves focus there instead of logging in.
    ''' </summary>
    Private Sub txtPassword_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles txtPassword.KeyUp
        If e.KeyCode = Keys.Enter Then
            If txtUser.Text.Length = 0 Then
                txtUser.Focus()
                Exit Sub
            End If
            Call Button1_Click(sender, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Splits the grid width 3:1 between name and size, e.g. a width of 400 gives 300 and 100.
    ''' </summary>
    Private Sub dgvData_RegionChanged(sender As System.Object, e As System.EventArgs) Handles dgvData.RegionChanged
        If dgvData.Columns.Count > 0 Then
            dgvData.Columns(0).Width = CInt(dgvData.Width * 0.75)
            dgvData.Columns(1).Width = CInt(dgvData.Width * 0.25)
        End If

    End Sub

    Private Sub ContextMenuStrip1_Opening(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening

    End Sub
End Class
