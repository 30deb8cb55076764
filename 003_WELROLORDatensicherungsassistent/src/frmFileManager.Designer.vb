<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFileManager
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
        Me.components = New System.ComponentModel.Container()
        Me.cmdclose = New System.Windows.Forms.Button()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SicherungEntfernenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtUser = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.pnlinfo = New System.Windows.Forms.Panel()
        Me.prgInfo = New System.Windows.Forms.ProgressBar()
        Me.lblinfo = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.dgvData = New System.Windows.Forms.DataGridView()
        Me.pnlwait = New System.Windows.Forms.Panel()
        Me.lblstate = New System.Windows.Forms.Label()
        Me.lblaktion = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.pnlinfo.SuspendLayout()
        CType(Me.dgvData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlwait.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdclose
        '
        Me.cmdclose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdclose.Location = New System.Drawing.Point(428, 343)
        Me.cmdclose.Name = "cmdclose"
        Me.cmdclose.Size = New System.Drawing.Size(75, 23)
        Me.cmdclose.TabIndex = 0
        Me.cmdclose.Text = "Beenden"
        Me.cmdclose.UseVisualStyleBackColor = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SicherungEntfernenToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(203, 26)
        '
        'SicherungEntfernenToolStripMenuItem
        '
        Me.SicherungEntfernenToolStripMenuItem.Name = "SicherungEntfernenToolStripMenuItem"
        Me.SicherungEntfernenToolStripMenuItem.Size = New System.Drawing.Size(202, 22)
        Me.SicherungEntfernenToolStripMenuItem.Text = "Sicherung(en) entfernen"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(75, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Benutzername"
        '
        'txtUser
        '
        Me.txtUser.Location = New System.Drawing.Point(94, 11)
        Me.txtUser.Name = "txtUser"
        Me.txtUser.Size = New System.Drawing.Size(100, 20)
        Me.txtUser.TabIndex = 6
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(200, 14)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(52, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Kennwort"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(258, 10)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(100, 20)
        Me.txtPassword.TabIndex = 8
        '
        'pnlinfo
        '
        Me.pnlinfo.Controls.Add(Me.prgInfo)
        Me.pnlinfo.Controls.Add(Me.lblinfo)
        Me.pnlinfo.Location = New System.Drawing.Point(12, 112)
        Me.pnlinfo.Name = "pnlinfo"
        Me.pnlinfo.Size = New System.Drawing.Size(473, 84)
        Me.pnlinfo.TabIndex = 9
        '
        'prgInfo
        '
        Me.prgInfo.Location = New System.Drawing.Point(33, 58)
        Me.prgInfo.Name = "prgInfo"
        Me.prgInfo.Size = New System.Drawing.Size(394, 23)
        Me.prgInfo.TabIndex = 1
        '
        'lblinfo
        '
        Me.lblinfo.AutoSize = True
        Me.lblinfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblinfo.Location = New System.Drawing.Point(30, 30)
        Me.lblinfo.Name = "lblinfo"
        Me.lblinfo.Size = New System.Drawing.Size(397, 18)
        Me.lblinfo.TabIndex = 0
        Me.lblinfo.Text = "Bitte geben Sie Ihr Benutzername und Kennwort ein!"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(365, 13)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 10
        Me.Button1.Text = "Verbinden"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'dgvData
        '
        Me.dgvData.AllowUserToAddRows = False
        Me.dgvData.AllowUserToDeleteRows = False
        Me.dgvData.AllowUserToResizeRows = False
        Me.dgvData.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvData.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvData.ContextMenuStrip = Me.ContextMenuStrip1
        Me.dgvData.Location = New System.Drawing.Point(12, 42)
        Me.dgvData.Name = "dgvData"
        Me.dgvData.ReadOnly = True
        Me.dgvData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgvData.Size = New System.Drawing.Size(491, 299)
        Me.dgvData.TabIndex = 11
        '
        'pnlwait
        '
        Me.pnlwait.Controls.Add(Me.lblstate)
        Me.pnlwait.Controls.Add(Me.lblaktion)
        Me.pnlwait.Controls.Add(Me.ProgressBar1)
        Me.pnlwait.Location = New System.Drawing.Point(43, 115)
        Me.pnlwait.Name = "pnlwait"
        Me.pnlwait.Size = New System.Drawing.Size(384, 81)
        Me.pnlwait.TabIndex = 12
        Me.pnlwait.Visible = False
        '
        'lblstate
        '
        Me.lblstate.AutoSize = True
        Me.lblstate.Location = New System.Drawing.Point(3, 55)
        Me.lblstate.Name = "lblstate"
        Me.lblstate.Size = New System.Drawing.Size(40, 13)
        Me.lblstate.TabIndex = 2
        Me.lblstate.Text = "lblstate"
        '
        'lblaktion
        '
        Me.lblaktion.AutoSize = True
        Me.lblaktion.Location = New System.Drawing.Point(4, 11)
        Me.lblaktion.Name = "lblaktion"
        Me.lblaktion.Size = New System.Drawing.Size(48, 13)
        Me.lblaktion.TabIndex = 1
        Me.lblaktion.Text = "<aktion>"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(3, 26)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(378, 23)
        Me.ProgressBar1.TabIndex = 0
        '
        'frmFileManager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(515, 368)
        Me.ControlBox = False
        Me.Controls.Add(Me.pnlwait)
        Me.Controls.Add(Me.dgvData)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.pnlinfo)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtUser)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmdclose)
        Me.Name = "frmFileManager"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Dateimanager für WELROLOR Tresor Sicherungsdateien"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.pnlinfo.ResumeLayout(False)
        Me.pnlinfo.PerformLayout()
        CType(Me.dgvData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlwait.ResumeLayout(False)
        Me.pnlwait.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdclose As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtUser As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents pnlinfo As System.Windows.Forms.Panel
    Friend WithEvents lblinfo As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents prgInfo As System.Windows.Forms.ProgressBar
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents SicherungEntfernenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents dgvData As System.Windows.Forms.DataGridView
    Friend WithEvents pnlwait As System.Windows.Forms.Panel
    Friend WithEvents lblstate As System.Windows.Forms.Label
    Friend WithEvents lblaktion As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar

End Class
