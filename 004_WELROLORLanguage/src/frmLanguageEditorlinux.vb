''' <summary>
''' Shows the two-column language table of a clsLanguageEditor in a read-only grid and edits it
''' through two text boxes below the grid. Clicking a grid row copies its two cells into the boxes
''' and stores the table row index in mlngAktualRow. The row-save button then writes the boxes back
''' into that row, or appends a new row when the index is not an existing one. mblnChanged tracks
''' unsaved edits and mstrSaveFile holds the path for plain saves, and the open, new and save
''' actions keep both in step. The grid is rebound whenever the editor raises LanguageHasChanged.
''' </summary>
Class frmLanguageEditorlinux


    ''' <summary>
    ''' WithEvents lets moEditor_LanguageHasChanged rebind the grid when the editor swaps its table.
    ''' </summary>
    Private WithEvents moEditor As clsLanguageEditor
    ''' <summary>
    ''' Only 0 to Rows.Count - 1 name an existing table row; -1, Rows.Count or anything larger make
    ''' cmdrowSave_Click append a row instead.
    ''' </summary>
    Private mlngAktualRow As Long = -1

    ''' <summary>
    ''' Set by row edits and additions, and cleared by a successful save, an opened file or a new
    ''' file; OpenFile asks to save while it is set.
    ''' </summary>
    Private mblnChanged As Boolean = False

    ''' <summary>
    ''' While this is empty, a plain save goes through the save dialog.
    ''' </summary>
    Private mstrSaveFile As String = ""

    Private mstrLanguagePath As String = ""

    Public Sub New(ByVal languagePath As String, ByVal languageStandartPath As String)
        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        mstrLanguagePath = languagePath

        ' The constructor binds no data, so the grid stays empty until mnuNew or the
        ' LanguageHasChanged handler sets its DataSource.
        moEditor = New clsLanguageEditor(mstrLanguagePath, languageStandartPath)

    End Sub

    ''' <summary>
    ''' Returns the editor's own result. An empty path first asks for one, and a path chosen there
    ''' is kept for later plain saves.
    ''' </summary>
    Private Function SaveFile(ByVal str As String) As Boolean

        If str.Length = 0 Then
            sfd.Filter = "Languagefile *.lng|*.lng"
            sfd.InitialDirectory = mstrLanguagePath
            ' A nonzero length counts as True here, so the chosen path is remembered for later
            ' plain saves. A cancelled dialog leaves str empty, so nothing is saved.
            If sfd.ShowDialog() = Windows.Forms.DialogResult.OK AndAlso sfd.FileName.Length Then
                str = sfd.FileName
                mstrSaveFile = str
            End If
        End If

        SaveFile = moEditor.SaveFile(str)
        ' Once saved, the table counts as unchanged.
        If SaveFile Then mblnChanged = False

    End Function

    Private Sub DataGridView1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DataGridView1.MouseUp



        ' A click on headers or empty grid space gives RowIndex -1 and changes nothing.
        If DataGridView1.HitTest(e.X, e.Y) IsNot Nothing Then
            If DataGridView1.HitTest(e.X, e.Y).RowIndex <> -1 Then

                ' The grid has one row more than the table, its new-entry row.
                If DataGridView1.HitTest(e.X, e.Y).RowIndex <= moEditor.LanguageTable.Rows.Count Then

                    ' Every grid row before the last is bound to a table row, and the last is the
                    ' grid's new-entry row.
                    If DataGridView1.HitTest(e.X, e.Y).RowIndex < DataGridView1.RowCount - 1 Then

                        ' The table row is the one bound to the grid row, as a sorted grid shows
                        ' the rows in another order.
                        mlngAktualRow = moEditor.LanguageTable.Rows.IndexOf(DirectCast(DataGridView1.Rows(DataGridView1.HitTest(e.X, e.Y).RowIndex).DataBoundItem, DataRowView).Row)
                        ' Column 0 holds the standard text and column 1 the translation.
                        txtstandart.Text = moEditor.LanguageTable.Rows(mlngAktualRow).Item(0)
                        txtUebersetzt.Text = moEditor.LanguageTable.Rows(mlngAktualRow).Item(1)

                        cmdrowSave.Enabled = True
                    Else
                        txtstandart.Text = "<NEU>"
                        txtUebersetzt.Text = "<NEU>"
                        ' For a table of 3 rows the new-entry row has index 3, equal to
                        ' Rows.Count, so the next row save appends.
                        mlngAktualRow = DataGridView1.HitTest(e.X, e.Y).RowIndex
                    End If

                End If
            End If
        End If

    End Sub

    Private Sub cmdrowSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdrowSave.Click
        Dim blnNew As Boolean

        ' The three tests send -1, Rows.Count and larger values to the append branch below.
        If mlngAktualRow <= moEditor.LanguageTable.Rows.Count Then
            If mlngAktualRow <> moEditor.LanguageTable.Rows.Count Then
                If mlngAktualRow <> -1 Then
                    moEditor.LanguageTable.Rows(mlngAktualRow).Item(0) = txtstandart.Text
                    moEditor.LanguageTable.Rows(mlngAktualRow).Item(1) = txtUebersetzt.Text
                    cmdrowSave.Enabled = True
                    mblnChanged = True

                Else
                    blnNew = True
                End If


            Else
                blnNew = True
            End If

        Else
            blnNew = True
        End If


        If blnNew Then
            ' NewRow takes the table's columns. mlngAktualRow is left as it is, so with 3 rows and
            ' index 3 the append makes 4 rows, and a second press updates that new row instead of
            ' adding another.
            Dim DataRow As DataRow
            DataRow = moEditor.LanguageTable.NewRow

            DataRow(0) = txtstandart.Text
            DataRow(1) = txtUebersetzt.Text

            moEditor.LanguageTable.Rows.Add(DataRow)
            mblnChanged = True

            DataGridView1.Refresh()
        End If

    End Sub
    Private Sub OpenFile()
        ofd.Filter = "Languagefile |*.lng"
        ofd.InitialDirectory = mstrLanguagePath


        ' The open dialog is shown before the unsaved-changes question, so the question comes up
        ' even when the dialog is cancelled.
        Dim dlgResult As Windows.Forms.DialogResult = ofd.ShowDialog()

        If mblnChanged Then
            ' Any answer but No saves to the current path, and through the save dialog if there is
            ' none.
            If MessageBox.Show("Ein oder mehrere Datensätze wurde geändert, möchten Sie diese Änderungen Speichern?", "LanguageFile wurde geändert", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, MessageBoxOptions.DefaultDesktopOnly, False) <> Windows.Forms.DialogResult.No Then
                SaveFile(mstrSaveFile)
            End If
        End If

        ' The file is only read if the user confirmed the dialog with OK. Plain saves then go to it.
        If dlgResult = Windows.Forms.DialogResult.OK AndAlso ofd.FileName.Length > 0 Then
            moEditor.Readfile(ofd.FileName)
            mblnChanged = False
            mstrSaveFile = ofd.FileName
        End If
        ' Row saving stays disabled until a grid row is clicked again.
        cmdrowSave.Enabled = False
    End Sub

    Private Sub SprachdateiÖffnenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SprachdateiÖffnenToolStripMenuItem.Click
        OpenFile()
    End Sub

    Private Sub SprachdateiSpeichernToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SprachdateiSpeichernToolStripMenuItem.Click
        ' Asks for a path only when none is known yet.
        SaveFile(mstrSaveFile)
    End Sub

    Private Sub mnuNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNew.Click

        Try
            DataGridView1.DataSource = moEditor.NewLanguageFile
            ' The new table is no longer that of the last save path, so a plain save asks for one.
            mblnChanged = False
            mstrSaveFile = ""
        Catch ex As Exception
            MessageBox.Show(ex.Message)

        End Try

    End Sub

    Private Sub SprachdateiSpeichernAlsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SprachdateiSpeichernAlsToolStripMenuItem.Click
        ' An empty path always brings up the save dialog.
        SaveFile("")
    End Sub


    Private Sub frmLanguageEditorlinux_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Re-running the layout on activation also catches columns bound since the last resize.
        Me.frmLanguageEditorlinux_Resize(sender, e)
    End Sub

    Private Sub frmLanguageEditorlinux_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        ' Resize des Datagrids
        If DataGridView1.Parent IsNot Nothing Then

            ' The grid takes the upper half of its parent's client area.
            DataGridView1.Height = DataGridView1.Parent.ClientSize.Height / 2

            If DataGridView1.ColumnCount >= 1 Then
                For i As Integer = 0 To DataGridView1.ColumnCount - 1
                    ' Each column gets an equal share less 25, e.g. a width of 400 with 2 columns
                    ' gives 175 each. ReadOnly forces edits through the text boxes.
                    DataGridView1.Columns(i).Width = DataGridView1.Width / DataGridView1.ColumnCount - 25
                    DataGridView1.Columns(i).ReadOnly = True
                Next
            End If

        End If

        ' Resize des Grupe Eingabe
        If Eingabe.Parent IsNot Nothing Then

            ' The input group starts below that half, shifted by the menu height, and fills the
            ' rest.
            Eingabe.Top = Eingabe.Parent.ClientSize.Height / 2 + MainMenuStrip.Height

            Eingabe.Height = Eingabe.Parent.ClientSize.Height - Eingabe.Top
        End If


    End Sub

    Private Sub mnuCopyToClipbard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCopyToClipbard.Click

        moEditor.CopyGermanToClipboard()

    End Sub

    Private Sub mnuCopyFromClipboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCopyFromClipboard.Click

        moEditor.CopyLanguagedFromClipboard()

    End Sub


    Private Sub moEditor_LanguageHasChanged() Handles moEditor.LanguageHasChanged
        If moEditor.LanguageTable IsNot Nothing Then
            ' Binding the new table replaces whatever the grid showed before.
            DataGridView1.DataSource = moEditor.LanguageTable()
        Else
            DataGridView1.DataSource = Nothing
        End If

    End Sub

    Private Sub NeueZeilenEingebenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NeueZeilenEingebenToolStripMenuItem.Click
        If moEditor IsNot Nothing Then
            moEditor.AddDatensatz()

        End If

    End Sub

End Class
