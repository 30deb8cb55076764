<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CheckFunctionality
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.prgInfo = New System.Windows.Forms.ToolStripProgressBar()
        Me.lblInfo = New System.Windows.Forms.ToolStripStatusLabel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lstVersion = New System.Windows.Forms.ListBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cmdCheckFTP = New System.Windows.Forms.Button()
        Me.cmdGetFTPFolders = New System.Windows.Forms.Button()
        Me.txtFTPPath = New System.Windows.Forms.TextBox()
        Me.txtFTPServer = New System.Windows.Forms.TextBox()
        Me.txtFTPPW = New System.Windows.Forms.TextBox()
        Me.txtFTPUser = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.StatusStrip1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.prgInfo, Me.lblInfo})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 416)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(885, 22)
        Me.StatusStrip1.TabIndex = 0
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'prgInfo
        '
        Me.prgInfo.Name = "prgInfo"
        Me.prgInfo.Size = New System.Drawing.Size(100, 16)
        '
        'lblInfo
        '
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(0, 17)
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lstVersion)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(298, 186)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Dateiliste und Versionen"
        '
        'lstVersion
        '
        Me.lstVersion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstVersion.FormattingEnabled = True
        Me.lstVersion.Location = New System.Drawing.Point(3, 16)
        Me.lstVersion.Name = "lstVersion"
        Me.lstVersion.Size = New System.Drawing.Size(292, 167)
        Me.lstVersion.TabIndex = 0
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Button1)
        Me.GroupBox2.Controls.Add(Me.cmdCheckFTP)
        Me.GroupBox2.Controls.Add(Me.cmdGetFTPFolders)
        Me.GroupBox2.Controls.Add(Me.txtFTPPath)
        Me.GroupBox2.Controls.Add(Me.txtFTPServer)
        Me.GroupBox2.Controls.Add(Me.txtFTPPW)
        Me.GroupBox2.Controls.Add(Me.txtFTPUser)
        Me.GroupBox2.Controls.Add(Me.Label20)
        Me.GroupBox2.Controls.Add(Me.Label19)
        Me.GroupBox2.Controls.Add(Me.Label18)
        Me.GroupBox2.Controls.Add(Me.Label17)
        Me.GroupBox2.Location = New System.Drawing.Point(16, 203)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(858, 213)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "FTP Prüfung"
        '
        'cmdCheckFTP
        '
        Me.cmdCheckFTP.Location = New System.Drawing.Point(8, 76)
        Me.cmdCheckFTP.Name = "cmdCheckFTP"
        Me.cmdCheckFTP.Size = New System.Drawing.Size(118, 23)
        Me.cmdCheckFTP.TabIndex = 22
        Me.cmdCheckFTP.Text = "Verbindung prüfen"
        Me.cmdCheckFTP.UseVisualStyleBackColor = True
        '
        'cmdGetFTPFolders
        '
        Me.cmdGetFTPFolders.Enabled = False
        Me.cmdGetFTPFolders.Location = New System.Drawing.Point(455, 97)
        Me.cmdGetFTPFolders.Name = "cmdGetFTPFolders"
        Me.cmdGetFTPFolders.Size = New System.Drawing.Size(83, 23)
        Me.cmdGetFTPFolders.TabIndex = 24
        Me.cmdGetFTPFolders.Text = "Durchsuchen"
        Me.cmdGetFTPFolders.UseVisualStyleBackColor = True
        '
        'txtFTPPath
        '
        Me.txtFTPPath.Enabled = False
        Me.txtFTPPath.Location = New System.Drawing.Point(134, 99)
        Me.txtFTPPath.Name = "txtFTPPath"
        Me.txtFTPPath.Size = New System.Drawing.Size(314, 20)
        Me.txtFTPPath.TabIndex = 23
        '
        'txtFTPServer
        '
        Me.txtFTPServer.Location = New System.Drawing.Point(87, 13)
        Me.txtFTPServer.Name = "txtFTPServer"
        Me.txtFTPServer.Size = New System.Drawing.Size(364, 20)
        Me.txtFTPServer.TabIndex = 19
        '
        'txtFTPPW
        '
        Me.txtFTPPW.Location = New System.Drawing.Point(300, 45)
        Me.txtFTPPW.Name = "txtFTPPW"
        Me.txtFTPPW.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtFTPPW.ShortcutsEnabled = False
        Me.txtFTPPW.Size = New System.Drawing.Size(151, 20)
        Me.txtFTPPW.TabIndex = 21
        '
        'txtFTPUser
        '
        Me.txtFTPUser.Location = New System.Drawing.Point(87, 45)
        Me.txtFTPUser.Name = "txtFTPUser"
        Me.txtFTPUser.Size = New System.Drawing.Size(151, 20)
        Me.txtFTPUser.TabIndex = 20
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(6, 102)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(121, 13)
        Me.Label20.TabIndex = 18
        Me.Label20.Text = "Ordner des FTP Servers"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(244, 48)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(50, 13)
        Me.Label19.TabIndex = 17
        Me.Label19.Text = "Passwort"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(6, 48)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(75, 13)
        Me.Label18.TabIndex = 16
        Me.Label18.Text = "Benutzername"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(6, 16)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(61, 13)
        Me.Label17.TabIndex = 15
        Me.Label17.Text = "FTP Server"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(9, 151)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(114, 31)
        Me.Button1.TabIndex = 25
        Me.Button1.Text = "Start FTP Test"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'CheckFunctionality
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(885, 438)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Name = "CheckFunctionality"
        Me.Text = "Supportbereich Datensicherungsassistent"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents prgInfo As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents lblInfo As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lstVersion As System.Windows.Forms.ListBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents cmdCheckFTP As System.Windows.Forms.Button
    Friend WithEvents cmdGetFTPFolders As System.Windows.Forms.Button
    Friend WithEvents txtFTPPath As System.Windows.Forms.TextBox
    Friend WithEvents txtFTPServer As System.Windows.Forms.TextBox
    Friend WithEvents txtFTPPW As System.Windows.Forms.TextBox
    Friend WithEvents txtFTPUser As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
End Class
