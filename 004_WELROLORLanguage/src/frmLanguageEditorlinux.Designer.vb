<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLanguageEditorlinux
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Eingabe = New System.Windows.Forms.GroupBox
        Me.cmdrowSave = New System.Windows.Forms.Button
        Me.txtUebersetzt = New System.Windows.Forms.TextBox
        Me.txtstandart = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.DataGridView1 = New System.Windows.Forms.DataGridView
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.DateiToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SprachdateiÖffnenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SprachdateiSpeichernToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SprachdateiSpeichernAlsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuNew = New System.Windows.Forms.ToolStripMenuItem
        Me.BearbeitenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NeueZeilenEingebenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuCopyToClipbard = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCopyFromClipboard = New System.Windows.Forms.ToolStripMenuItem
        Me.ofd = New System.Windows.Forms.OpenFileDialog
        Me.sfd = New System.Windows.Forms.SaveFileDialog
        Me.Eingabe.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Eingabe
        '
        Me.Eingabe.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Eingabe.Controls.Add(Me.cmdrowSave)
        Me.Eingabe.Controls.Add(Me.txtUebersetzt)
        Me.Eingabe.Controls.Add(Me.txtstandart)
        Me.Eingabe.Controls.Add(Me.Label3)
        Me.Eingabe.Controls.Add(Me.Label2)
        Me.Eingabe.Location = New System.Drawing.Point(0, 274)
        Me.Eingabe.Name = "Eingabe"
        Me.Eingabe.Size = New System.Drawing.Size(713, 230)
        Me.Eingabe.TabIndex = 3
        Me.Eingabe.TabStop = False
        Me.Eingabe.Text = "Bearbeiten"
        '
        'cmdrowSave
        '
        Me.cmdrowSave.Location = New System.Drawing.Point(9, 19)
        Me.cmdrowSave.Name = "cmdrowSave"
        Me.cmdrowSave.Size = New System.Drawing.Size(81, 23)
        Me.cmdrowSave.TabIndex = 5
        Me.cmdrowSave.Text = "Übernehmen"
        Me.cmdrowSave.UseVisualStyleBackColor = True
        '
        'txtUebersetzt
        '
        Me.txtUebersetzt.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUebersetzt.Location = New System.Drawing.Point(6, 155)
        Me.txtUebersetzt.Multiline = True
        Me.txtUebersetzt.Name = "txtUebersetzt"
        Me.txtUebersetzt.Size = New System.Drawing.Size(700, 57)
        Me.txtUebersetzt.TabIndex = 3
        '
        'txtstandart
        '
        Me.txtstandart.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtstandart.Location = New System.Drawing.Point(7, 57)
        Me.txtstandart.Multiline = True
        Me.txtstandart.Name = "txtstandart"
        Me.txtstandart.Size = New System.Drawing.Size(700, 76)
        Me.txtstandart.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 138)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(52, 13)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Übersetzt"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 45)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Standarttext"
        '
        'DataGridView1
        '
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Top
        Me.DataGridView1.Location = New System.Drawing.Point(0, 24)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.Size = New System.Drawing.Size(759, 223)
        Me.DataGridView1.TabIndex = 4
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DateiToolStripMenuItem, Me.BearbeitenToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(759, 24)
        Me.MenuStrip1.TabIndex = 5
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'DateiToolStripMenuItem
        '
        Me.DateiToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SprachdateiÖffnenToolStripMenuItem, Me.SprachdateiSpeichernToolStripMenuItem, Me.SprachdateiSpeichernAlsToolStripMenuItem, Me.mnuNew})
        Me.DateiToolStripMenuItem.Name = "DateiToolStripMenuItem"
        Me.DateiToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.DateiToolStripMenuItem.Text = "Datei"
        '
        'SprachdateiÖffnenToolStripMenuItem
        '
        Me.SprachdateiÖffnenToolStripMenuItem.Name = "SprachdateiÖffnenToolStripMenuItem"
        Me.SprachdateiÖffnenToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.SprachdateiÖffnenToolStripMenuItem.Text = "Sprachdatei öffnen"
        '
        'SprachdateiSpeichernToolStripMenuItem
        '
        Me.SprachdateiSpeichernToolStripMenuItem.Name = "SprachdateiSpeichernToolStripMenuItem"
        Me.SprachdateiSpeichernToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.SprachdateiSpeichernToolStripMenuItem.Text = "Sprachdatei speichern"
        '
        'SprachdateiSpeichernAlsToolStripMenuItem
        '
        Me.SprachdateiSpeichernAlsToolStripMenuItem.Name = "SprachdateiSpeichernAlsToolStripMenuItem"
        Me.SprachdateiSpeichernAlsToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.SprachdateiSpeichernAlsToolStripMenuItem.Text = "Sprachdatei speichern als"
        '
        'mnuNew
        '
        Me.mnuNew.Name = "mnuNew"
        Me.mnuNew.Size = New System.Drawing.Size(207, 22)
        Me.mnuNew.Text = "Neue Sprachdatei"
        '
        'BearbeitenToolStripMenuItem
        '
        Me.BearbeitenToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NeueZeilenEingebenToolStripMenuItem, Me.ToolStripMenuItem1, Me.mnuCopyToClipbard, Me.mnuCopyFromClipboard})
        Me.BearbeitenToolStripMenuItem.Name = "BearbeitenToolStripMenuItem"
        Me.BearbeitenToolStripMenuItem.Size = New System.Drawing.Size(71, 20)
        Me.BearbeitenToolStripMenuItem.Text = "&Bearbeiten"
        '
        'NeueZeilenEingebenToolStripMenuItem
        '
        Me.NeueZeilenEingebenToolStripMenuItem.Name = "NeueZeilenEingebenToolStripMenuItem"
        Me.NeueZeilenEingebenToolStripMenuItem.Size = New System.Drawing.Size(232, 22)
        Me.NeueZeilenEingebenToolStripMenuItem.Text = "Neue Zeilen eingeben"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(229, 6)
        '
        'mnuCopyToClipbard
        '
        Me.mnuCopyToClipbard.Name = "mnuCopyToClipbard"
        Me.mnuCopyToClipbard.Size = New System.Drawing.Size(232, 22)
        Me.mnuCopyToClipbard.Text = "Gesamte Sprachdatei kopieren"
        Me.mnuCopyToClipbard.ToolTipText = "Es wird die gesamte Sprachdatei in der zwischenablage kopiert, sodass diese Masch" & _
            "inell übersetzt werden kann"
        '
        'mnuCopyFromClipboard
        '
        Me.mnuCopyFromClipboard.Name = "mnuCopyFromClipboard"
        Me.mnuCopyFromClipboard.Size = New System.Drawing.Size(232, 22)
        Me.mnuCopyFromClipboard.Text = "Gesamte Sprachdatei einfügen"
        Me.mnuCopyFromClipboard.ToolTipText = "die gesamte Maschinell übersetzte Sprachdatei einbinden."
        '
        'ofd
        '
        Me.ofd.FileName = "OpenFileDialog1"
        '
        'frmLanguageEditorlinux
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(759, 544)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.Eingabe)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmLanguageEditorlinux"
        Me.Text = "WELROLOR Language Editor"
        Me.Eingabe.ResumeLayout(False)
        Me.Eingabe.PerformLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Eingabe As System.Windows.Forms.GroupBox
    Friend WithEvents cmdrowSave As System.Windows.Forms.Button
    Friend WithEvents txtUebersetzt As System.Windows.Forms.TextBox
    Friend WithEvents txtstandart As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents DateiToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SprachdateiÖffnenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SprachdateiSpeichernToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SprachdateiSpeichernAlsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ofd As System.Windows.Forms.OpenFileDialog
    Friend WithEvents sfd As System.Windows.Forms.SaveFileDialog
    Friend WithEvents mnuNew As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BearbeitenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCopyToClipbard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuCopyFromClipboard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NeueZeilenEingebenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
End Class
