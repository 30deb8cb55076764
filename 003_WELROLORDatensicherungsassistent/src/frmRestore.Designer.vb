<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRestore
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblArchiv = New System.Windows.Forms.Label()
        Me.txtArchiv = New System.Windows.Forms.TextBox()
        Me.cmdArchiv = New System.Windows.Forms.Button()
        Me.chkEncrypt = New System.Windows.Forms.CheckBox()
        Me.cmdPruefen = New System.Windows.Forms.Button()
        Me.lblSaetze = New System.Windows.Forms.Label()
        Me.clbSaetze = New System.Windows.Forms.CheckedListBox()
        Me.lblOrdner = New System.Windows.Forms.Label()
        Me.lstOrdner = New System.Windows.Forms.ListBox()
        Me.grpSQL = New System.Windows.Forms.GroupBox()
        Me.lblDBServer = New System.Windows.Forms.Label()
        Me.txtDBServer = New System.Windows.Forms.TextBox()
        Me.lblDBUser = New System.Windows.Forms.Label()
        Me.txtDBUser = New System.Windows.Forms.TextBox()
        Me.lblDBPasswort = New System.Windows.Forms.Label()
        Me.txtDBPasswort = New System.Windows.Forms.TextBox()
        Me.cmdSQL = New System.Windows.Forms.Button()
        Me.grpClient = New System.Windows.Forms.GroupBox()
        Me.chkAutoClient = New System.Windows.Forms.CheckBox()
        Me.lblLaufwerk = New System.Windows.Forms.Label()
        Me.txtLaufwerk = New System.Windows.Forms.TextBox()
        Me.lblConfigPfad = New System.Windows.Forms.Label()
        Me.txtConfigPfad = New System.Windows.Forms.TextBox()
        Me.cmdUSB = New System.Windows.Forms.Button()
        Me.lblKasse = New System.Windows.Forms.Label()
        Me.cboKasse = New System.Windows.Forms.ComboBox()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.prgGesamt = New System.Windows.Forms.ProgressBar()
        Me.prgDatei = New System.Windows.Forms.ProgressBar()
        Me.cmdStart = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblArchiv
        '
        Me.lblArchiv.Location = New System.Drawing.Point(12, 9)
        Me.lblArchiv.Name = "lblArchiv"
        Me.lblArchiv.AutoSize = True
        Me.lblArchiv.Text = "Sicherungsarchiv"
        Me.Controls.Add(Me.lblArchiv)
        '
        'txtArchiv
        '
        Me.txtArchiv.Location = New System.Drawing.Point(12, 25)
        Me.txtArchiv.Name = "txtArchiv"
        Me.txtArchiv.Size = New System.Drawing.Size(530, 20)
        Me.Controls.Add(Me.txtArchiv)
        '
        'cmdArchiv
        '
        Me.cmdArchiv.Location = New System.Drawing.Point(548, 24)
        Me.cmdArchiv.Name = "cmdArchiv"
        Me.cmdArchiv.Size = New System.Drawing.Size(30, 23)
        Me.cmdArchiv.Text = "..."
        Me.Controls.Add(Me.cmdArchiv)
        '
        'chkEncrypt
        '
        Me.chkEncrypt.Location = New System.Drawing.Point(12, 51)
        Me.chkEncrypt.Name = "chkEncrypt"
        Me.chkEncrypt.AutoSize = True
        Me.chkEncrypt.Text = "Archiv ist verschlüsselt"
        Me.Controls.Add(Me.chkEncrypt)
        '
        'cmdPruefen
        '
        Me.cmdPruefen.Location = New System.Drawing.Point(478, 49)
        Me.cmdPruefen.Name = "cmdPruefen"
        Me.cmdPruefen.Size = New System.Drawing.Size(100, 23)
        Me.cmdPruefen.Text = "Archiv lesen"
        Me.Controls.Add(Me.cmdPruefen)
        '
        'lblSaetze
        '
        Me.lblSaetze.Location = New System.Drawing.Point(12, 80)
        Me.lblSaetze.Name = "lblSaetze"
        Me.lblSaetze.AutoSize = True
        Me.lblSaetze.Text = "Sicherungssätze"
        Me.Controls.Add(Me.lblSaetze)
        '
        'clbSaetze
        '
        Me.clbSaetze.Location = New System.Drawing.Point(12, 96)
        Me.clbSaetze.Name = "clbSaetze"
        Me.clbSaetze.Size = New System.Drawing.Size(275, 109)
        Me.clbSaetze.CheckOnClick = True
        Me.Controls.Add(Me.clbSaetze)
        '
        'lblOrdner
        '
        Me.lblOrdner.Location = New System.Drawing.Point(303, 80)
        Me.lblOrdner.Name = "lblOrdner"
        Me.lblOrdner.AutoSize = True
        Me.lblOrdner.Text = "Weitere Ordner im Archiv"
        Me.Controls.Add(Me.lblOrdner)
        '
        'lstOrdner
        '
        Me.lstOrdner.Location = New System.Drawing.Point(303, 96)
        Me.lstOrdner.Name = "lstOrdner"
        Me.lstOrdner.Size = New System.Drawing.Size(275, 108)
        Me.Controls.Add(Me.lstOrdner)
        '
        'grpSQL
        '
        Me.grpSQL.Location = New System.Drawing.Point(12, 215)
        Me.grpSQL.Name = "grpSQL"
        Me.grpSQL.Size = New System.Drawing.Size(275, 125)
        Me.grpSQL.Text = "SQL Server"
        Me.Controls.Add(Me.grpSQL)
        '
        'lblDBServer
        '
        Me.lblDBServer.Location = New System.Drawing.Point(10, 22)
        Me.lblDBServer.Name = "lblDBServer"
        Me.lblDBServer.AutoSize = True
        Me.lblDBServer.Text = "Server"
        Me.grpSQL.Controls.Add(Me.lblDBServer)
        '
        'txtDBServer
        '
        Me.txtDBServer.Location = New System.Drawing.Point(80, 19)
        Me.txtDBServer.Name = "txtDBServer"
        Me.txtDBServer.Size = New System.Drawing.Size(185, 20)
        Me.grpSQL.Controls.Add(Me.txtDBServer)
        '
        'lblDBUser
        '
        Me.lblDBUser.Location = New System.Drawing.Point(10, 48)
        Me.lblDBUser.Name = "lblDBUser"
        Me.lblDBUser.AutoSize = True
        Me.lblDBUser.Text = "Benutzer"
        Me.grpSQL.Controls.Add(Me.lblDBUser)
        '
        'txtDBUser
        '
        Me.txtDBUser.Location = New System.Drawing.Point(80, 45)
        Me.txtDBUser.Name = "txtDBUser"
        Me.txtDBUser.Size = New System.Drawing.Size(185, 20)
        Me.grpSQL.Controls.Add(Me.txtDBUser)
        '
        'lblDBPasswort
        '
        Me.lblDBPasswort.Location = New System.Drawing.Point(10, 74)
        Me.lblDBPasswort.Name = "lblDBPasswort"
        Me.lblDBPasswort.AutoSize = True
        Me.lblDBPasswort.Text = "Kennwort"
        Me.grpSQL.Controls.Add(Me.lblDBPasswort)
        '
        'txtDBPasswort
        '
        Me.txtDBPasswort.Location = New System.Drawing.Point(80, 71)
        Me.txtDBPasswort.Name = "txtDBPasswort"
        Me.txtDBPasswort.Size = New System.Drawing.Size(185, 20)
        Me.txtDBPasswort.PasswordChar = "*"c
        Me.grpSQL.Controls.Add(Me.txtDBPasswort)
        '
        'cmdSQL
        '
        Me.cmdSQL.Location = New System.Drawing.Point(140, 96)
        Me.cmdSQL.Name = "cmdSQL"
        Me.cmdSQL.Size = New System.Drawing.Size(125, 23)
        Me.cmdSQL.Text = "Verbindung prüfen"
        Me.grpSQL.Controls.Add(Me.cmdSQL)
        '
        'grpClient
        '
        Me.grpClient.Location = New System.Drawing.Point(303, 215)
        Me.grpClient.Name = "grpClient"
        Me.grpClient.Size = New System.Drawing.Size(275, 125)
        Me.grpClient.Text = "Clientkonfiguration"
        Me.Controls.Add(Me.grpClient)
        '
        'chkAutoClient
        '
        Me.chkAutoClient.Location = New System.Drawing.Point(10, 20)
        Me.chkAutoClient.Name = "chkAutoClient"
        Me.chkAutoClient.AutoSize = True
        Me.chkAutoClient.Text = "Clientkonfiguration erstellen"
        Me.grpClient.Controls.Add(Me.chkAutoClient)
        '
        'lblLaufwerk
        '
        Me.lblLaufwerk.Location = New System.Drawing.Point(10, 48)
        Me.lblLaufwerk.Name = "lblLaufwerk"
        Me.lblLaufwerk.AutoSize = True
        Me.lblLaufwerk.Text = "Netzlaufwerk"
        Me.grpClient.Controls.Add(Me.lblLaufwerk)
        '
        'txtLaufwerk
        '
        Me.txtLaufwerk.Location = New System.Drawing.Point(95, 45)
        Me.txtLaufwerk.Name = "txtLaufwerk"
        Me.txtLaufwerk.Size = New System.Drawing.Size(25, 20)
        Me.txtLaufwerk.MaxLength = 1
        Me.grpClient.Controls.Add(Me.txtLaufwerk)
        '
        'lblConfigPfad
        '
        Me.lblConfigPfad.Location = New System.Drawing.Point(10, 74)
        Me.lblConfigPfad.Name = "lblConfigPfad"
        Me.lblConfigPfad.AutoSize = True
        Me.lblConfigPfad.Text = "Ablage"
        Me.grpClient.Controls.Add(Me.lblConfigPfad)
        '
        'txtConfigPfad
        '
        Me.txtConfigPfad.Location = New System.Drawing.Point(95, 71)
        Me.txtConfigPfad.Name = "txtConfigPfad"
        Me.txtConfigPfad.Size = New System.Drawing.Size(170, 20)
        Me.grpClient.Controls.Add(Me.txtConfigPfad)
        '
        'cmdUSB
        '
        Me.cmdUSB.Location = New System.Drawing.Point(165, 96)
        Me.cmdUSB.Name = "cmdUSB"
        Me.cmdUSB.Size = New System.Drawing.Size(100, 23)
        Me.cmdUSB.Text = "USB-Stick"
        Me.grpClient.Controls.Add(Me.cmdUSB)
        '
        'lblKasse
        '
        Me.lblKasse.Location = New System.Drawing.Point(12, 351)
        Me.lblKasse.Name = "lblKasse"
        Me.lblKasse.AutoSize = True
        Me.lblKasse.Text = "Kasse für die Rücksicherung"
        Me.Controls.Add(Me.lblKasse)
        '
        'cboKasse
        '
        Me.cboKasse.Location = New System.Drawing.Point(180, 348)
        Me.cboKasse.Name = "cboKasse"
        Me.cboKasse.Size = New System.Drawing.Size(200, 21)
        Me.Controls.Add(Me.cboKasse)
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(12, 380)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(566, 15)
        Me.lblStatus.Text = ""
        Me.Controls.Add(Me.lblStatus)
        '
        'prgGesamt
        '
        Me.prgGesamt.Location = New System.Drawing.Point(12, 398)
        Me.prgGesamt.Name = "prgGesamt"
        Me.prgGesamt.Size = New System.Drawing.Size(566, 20)
        Me.Controls.Add(Me.prgGesamt)
        '
        'prgDatei
        '
        Me.prgDatei.Location = New System.Drawing.Point(12, 424)
        Me.prgDatei.Name = "prgDatei"
        Me.prgDatei.Size = New System.Drawing.Size(566, 20)
        Me.Controls.Add(Me.prgDatei)
        '
        'cmdStart
        '
        Me.cmdStart.Location = New System.Drawing.Point(422, 456)
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.Size = New System.Drawing.Size(75, 23)
        Me.cmdStart.Text = "Rücksichern"
        Me.Controls.Add(Me.cmdStart)
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(503, 456)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.Text = "Schließen"
        Me.Controls.Add(Me.cmdClose)
        '
        'frmRestore
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(590, 490)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frmRestore"
        Me.Text = "WELROLOR Datenrücksicherung"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    Friend WithEvents lblArchiv As System.Windows.Forms.Label
    Friend WithEvents txtArchiv As System.Windows.Forms.TextBox
    Friend WithEvents cmdArchiv As System.Windows.Forms.Button
    Friend WithEvents chkEncrypt As System.Windows.Forms.CheckBox
    Friend WithEvents cmdPruefen As System.Windows.Forms.Button
    Friend WithEvents lblSaetze As System.Windows.Forms.Label
    Friend WithEvents clbSaetze As System.Windows.Forms.CheckedListBox
    Friend WithEvents lblOrdner As System.Windows.Forms.Label
    Friend WithEvents lstOrdner As System.Windows.Forms.ListBox
    Friend WithEvents grpSQL As System.Windows.Forms.GroupBox
    Friend WithEvents lblDBServer As System.Windows.Forms.Label
    Friend WithEvents txtDBServer As System.Windows.Forms.TextBox
    Friend WithEvents lblDBUser As System.Windows.Forms.Label
    Friend WithEvents txtDBUser As System.Windows.Forms.TextBox
    Friend WithEvents lblDBPasswort As System.Windows.Forms.Label
    Friend WithEvents txtDBPasswort As System.Windows.Forms.TextBox
    Friend WithEvents cmdSQL As System.Windows.Forms.Button
    Friend WithEvents grpClient As System.Windows.Forms.GroupBox
    Friend WithEvents chkAutoClient As System.Windows.Forms.CheckBox
    Friend WithEvents lblLaufwerk As System.Windows.Forms.Label
    Friend WithEvents txtLaufwerk As System.Windows.Forms.TextBox
    Friend WithEvents lblConfigPfad As System.Windows.Forms.Label
    Friend WithEvents txtConfigPfad As System.Windows.Forms.TextBox
    Friend WithEvents cmdUSB As System.Windows.Forms.Button
    Friend WithEvents lblKasse As System.Windows.Forms.Label
    Friend WithEvents cboKasse As System.Windows.Forms.ComboBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents prgGesamt As System.Windows.Forms.ProgressBar
    Friend WithEvents prgDatei As System.Windows.Forms.ProgressBar
    Friend WithEvents cmdStart As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
End Class
