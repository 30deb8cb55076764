''' <summary>
''' Modal dialog that lets the user browse folders on the backup server and returns the chosen path.
''' ShowDialog stores the backup object, fills the list for the root through GetFolders and then
''' blocks. Selecting entries extends or shortens the path in txtPath and reloads the list. OK or
''' Abort sets mstrFolder, which ShowDialog returns once the form closes. When files are shown, zip
''' files appear after the folders and can be deleted from the context menu, and progress events
''' from the backup object drive the wait bar.
''' </summary>
Public Class frmftpBrowser
    ''' <summary>
    ''' ShowDialog returns "/" when parent or the backup object is Nothing, and the last value when
    ''' the form is closed without OK or Abort.
    ''' </summary>
    Private mstrFolder As String = "/"
    Private mblnShowFiles As Boolean = False
    Public Function ShowDialog(ByVal parent As Form, ByVal oBackupclass As WELROLOR.Backup.clsBackup, Optional ShowFilesOnServer As Boolean = False) As String
        Try
            If Not parent Is Nothing Then
                If Not oBackupclass Is Nothing Then
                    mobackup = oBackupclass
                    mblnShowFiles = ShowFilesOnServer
                    ' The root listing is filled before the form is shown.
                    Me.GetFolders("/", mblnShowFiles)
                    MyBase.ShowDialog(parent)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Fehler beim Anzeigen des FTP Browsers")
        End Try
        Return mstrFolder
    End Function
    Private Sub GetFolders(ByVal Path As String, ShowFiles As Boolean)
        lstDirectorys.Items.Clear()
        ' In internal-vault and FTP mode, a ".." entry is offered at every level, including the
        ' root.
        If (mobackup.Config.WELROLORTresor And mobackup.Config.WELROLORTresorIntern) Then
            lstDirectorys.Items.Add("..")
        ElseIf (mobackup.Config.FTP) Then
            lstDirectorys.Items.Add("..")
        ElseIf mobackup.Config.WELROLORTresor And mobackup.Config.WELROLORTresorIntern = False Then
            ' For the hosted vault without WELROLORTresorIntern, the root maps to the user's own
            ' folder, e.g. "/users/" & FTPUser & "/".
            If Path = "/" Or Path = "" Then
                Path = "/users/" & mobackup.Config.FTPUser & "/"
            End If
        End If
        Try
            ' Rows whose third column is not "file" count as folders; the second column is the
            ' entry's name.
            For Each oRow As DataRow In mobackup.getFTPDirectorys(Path).Rows
                If Not oRow.Item(2) = "file" Then
                    ' In hosted-vault mode, ".." rows from the server are hidden, so no upward
                    ' entry appears there.
                    If (mobackup.Config.WELROLORTresor And Not mobackup.Config.WELROLORTresorIntern) = True And oRow.Item(1) = ".." Then

                    Else
                        lstDirectorys.Items.Add(oRow.Item(1))
                    End If
                End If
            Next
            If ShowFiles Then
                ' The listing is fetched a second time; only names ending in "zip" are appended.
                For Each oRow As DataRow In mobackup.getFTPDirectorys(Path).Rows
                    If oRow.Item(2) = "file" Then
                        If oRow.Item(1).ToString.EndsWith("zip") Then
                            lstDirectorys.Items.Add(oRow.Item(1))
                        End If
                    End If
                Next
            End If
            ' The path is set only after a successful listing, so a failed listing leaves the
            ' previous path shown.
            txtPath.Text = Path
        Catch ex As Exception
            MessageBox.Show("Konnte Dateiliste nicht empfangen: " & Environment.NewLine & ex.Message, "Fehler beim Anzeigen des FTP Browsers")
        End Try


    End Sub
    Private Sub lstDirectorys_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDirectorys.DoubleClick
        If lstDirectorys.SelectedItem Is Nothing = False Then
            ' The click has already put the entry's path into txtPath; as there, a zip file is not
            ' listed as a folder.
            If Not txtPath.Text.EndsWith("zip") Then GetFolders(txtPath.Text, mblnShowFiles)
        End If
    End Sub

    Private Sub lstDirectorys_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstDirectorys.MouseDoubleClick

    End Sub

    Private Sub lstDirectorys_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstDirectorys.SelectedIndexChanged
        Dim strpath As String = ""
        If Not lstDirectorys.SelectedItem Is Nothing Then
            ' A zip file chosen before is dropped, so the path is its folder again, e.g. "/a/b.zip"
            ' becomes "/a" and "/b.zip" becomes "/".
            If txtPath.Text.EndsWith("zip") Then txtPath.Text = txtPath.Text.Substring(0, Math.Max(txtPath.Text.LastIndexOf("/"), 1))
            ' Any other entry is appended to the path and loaded at once, so a single selection
            ' navigates.
            If Not lstDirectorys.SelectedItem() = ".." Then
                If txtPath.Text.EndsWith("/") Then
                    txtPath.Text = txtPath.Text & lstDirectorys.SelectedItem
                Else
                    txtPath.Text = txtPath.Text & "/" & lstDirectorys.SelectedItem
                End If
                ' Choosing a zip only sets the path and does not reload the list.
                If Not txtPath.Text.EndsWith("zip") Then
                    GetFolders(txtPath.Text, mblnShowFiles)
                End If
            Else
                strpath = ""
                ' Drops the last segment, e.g. "/a/b" splits into "", "a", "b"; the first two give
                ' "//a", which becomes "/a". The root stays "/".
                For i As Integer = 0 To txtPath.Text.Split("/"c).Length - 2
                    strpath = strpath & "/" & txtPath.Text.Split("/"c)(i)
                Next
                GetFolders(strpath.Replace("//", "/"), mblnShowFiles)
            End If
        End If
    End Sub
    Private WithEvents mobackup As Backup.clsBackup
    Private Sub mobackup_Progress(ByVal value As Integer, ByVal Maximum As Integer, ByVal statustext As String) Handles mobackup.Progress
        ' Maximum is set before Value so the new value fits the range.
        prgWait.Maximum = Maximum
        prgWait.Value = value
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        mstrFolder = txtPath.Text
        ' An empty path is refused and the dialog stays open.
        If mstrFolder.Length = 0 Then
            MessageBox.Show("Sie müssen ein Ordner auswählen!", "FTP Ordner Einstellung")
        Else
            ' Closing the modal form ends ShowDialog without disposing it.
            Me.Close()
        End If
    End Sub

    Private Sub cmdAbort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbort.Click
        ' An empty string tells the caller the dialog was cancelled.
        mstrFolder = ""
        Me.Close()
    End Sub

    Private Sub DatensicherungEntfernenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DatensicherungEntfernenToolStripMenuItem.Click
        ' txtPath holds the full path of the selected entry, set by the selection handler.
        If lstDirectorys.SelectedIndex <> -1 Then
            If MessageBox.Show("Möchten Sie diese Datensicherung '" & txtPath.Text & "' unwiederbringlich löschen?", "Endgültiges entfernen von Datensicherungen", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                If mobackup.FTPDeleteFile(txtPath.Text) Then
                    ' The list is reloaded for the parent folder by removing the entry name, e.g.
                    ' "/a/b.zip" with "b.zip" gives "/a/".
                    GetFolders(txtPath.Text.Replace(lstDirectorys.SelectedItem.ToString, ""), mblnShowFiles)
                Else
                    Dim oErr As New brabeDex.clsErrorHandler
                    oErr.ShowError(Me, New Exception("Datei kann nicht vom FTP Server entfernt werden!"), 0, 0, MsgBoxStyle.OkOnly)
                End If
            End If
        End If
    End Sub
End Class
