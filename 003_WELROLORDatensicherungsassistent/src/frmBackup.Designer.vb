<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBackup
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
        Me.lblMandanten = New System.Windows.Forms.Label()
        Me.clbMandanten = New System.Windows.Forms.CheckedListBox()
        Me.lblKassen = New System.Windows.Forms.Label()
        Me.clbKassen = New System.Windows.Forms.CheckedListBox()
        Me.lblOrdner = New System.Windows.Forms.Label()
        Me.lstOrdner = New System.Windows.Forms.ListBox()
        Me.cmdOrdnerHinzu = New System.Windows.Forms.Button()
        Me.cmdOrdnerWeg = New System.Windows.Forms.Button()
        Me.chkPrintserver = New System.Windows.Forms.CheckBox()
        Me.chkEncrypt = New System.Windows.Forms.CheckBox()
        Me.grpZiel = New System.Windows.Forms.GroupBox()
        Me.rbDisk = New System.Windows.Forms.RadioButton()
        Me.rbCD = New System.Windows.Forms.RadioButton()
        Me.cboRecorder = New System.Windows.Forms.ComboBox()
        Me.rbFTP = New System.Windows.Forms.RadioButton()
        Me.rbTresor = New System.Windows.Forms.RadioButton()
        Me.lblServer = New System.Windows.Forms.Label()
        Me.txtServer = New System.Windows.Forms.TextBox()
        Me.lblUser = New System.Windows.Forms.Label()
        Me.txtUser = New System.Windows.Forms.TextBox()
        Me.lblPasswort = New System.Windows.Forms.Label()
        Me.txtPasswort = New System.Windows.Forms.TextBox()
        Me.lblPfad = New System.Windows.Forms.Label()
        Me.txtPfad = New System.Windows.Forms.TextBox()
        Me.cmdPfad = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.prgGesamt = New System.Windows.Forms.ProgressBar()
        Me.lblDatei = New System.Windows.Forms.Label()
        Me.prgDatei = New System.Windows.Forms.ProgressBar()
        Me.cmdLaden = New System.Windows.Forms.Button()
        Me.cmdSpeichern = New System.Windows.Forms.Button()
        Me.cmdStart = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblMandanten
        '
        Me.lblMandanten.Location = New System.Drawing.Point(12, 9)
        Me.lblMandanten.Name = "lblMandanten"
        Me.lblMandanten.AutoSize = True
        Me.lblMandanten.Text = "X5 Mandanten"
        Me.Controls.Add(Me.lblMandanten)
        '
        'clbMandanten
        '
        Me.clbMandanten.Location = New System.Drawing.Point(12, 25)
        Me.clbMandanten.Name = "clbMandanten"
        Me.clbMandanten.Size = New System.Drawing.Size(300, 94)
        Me.clbMandanten.CheckOnClick = True
        Me.Controls.Add(Me.clbMandanten)
        '
        'lblKassen
        '
        Me.lblKassen.Location = New System.Drawing.Point(12, 125)
        Me.lblKassen.Name = "lblKassen"
        Me.lblKassen.AutoSize = True
        Me.lblKassen.Text = "Kassen"
        Me.Controls.Add(Me.lblKassen)
        '
        'clbKassen
        '
        Me.clbKassen.Location = New System.Drawing.Point(12, 141)
        Me.clbKassen.Name = "clbKassen"
        Me.clbKassen.Size = New System.Drawing.Size(300, 64)
        Me.clbKassen.CheckOnClick = True
        Me.Controls.Add(Me.clbKassen)
        '
        'lblOrdner
        '
        Me.lblOrdner.Location = New System.Drawing.Point(12, 211)
        Me.lblOrdner.Name = "lblOrdner"
        Me.lblOrdner.AutoSize = True
        Me.lblOrdner.Text = "Weitere Ordner"
        Me.Controls.Add(Me.lblOrdner)
        '
        'lstOrdner
        '
        Me.lstOrdner.Location = New System.Drawing.Point(12, 227)
        Me.lstOrdner.Name = "lstOrdner"
        Me.lstOrdner.Size = New System.Drawing.Size(300, 69)
        Me.Controls.Add(Me.lstOrdner)
        '
        'cmdOrdnerHinzu
        '
        Me.cmdOrdnerHinzu.Location = New System.Drawing.Point(12, 300)
        Me.cmdOrdnerHinzu.Name = "cmdOrdnerHinzu"
        Me.cmdOrdnerHinzu.Size = New System.Drawing.Size(95, 23)
        Me.cmdOrdnerHinzu.Text = "Hinzufügen"
        Me.Controls.Add(Me.cmdOrdnerHinzu)
        '
        'cmdOrdnerWeg
        '
        Me.cmdOrdnerWeg.Location = New System.Drawing.Point(113, 300)
        Me.cmdOrdnerWeg.Name = "cmdOrdnerWeg"
        Me.cmdOrdnerWeg.Size = New System.Drawing.Size(95, 23)
        Me.cmdOrdnerWeg.Text = "Entfernen"
        Me.Controls.Add(Me.cmdOrdnerWeg)
        '
        'chkPrintserver
        '
        Me.chkPrintserver.Location = New System.Drawing.Point(12, 330)
        Me.chkPrintserver.Name = "chkPrintserver"
        Me.chkPrintserver.AutoSize = True
        Me.chkPrintserver.Text = "Dokumente (Printserver) mitsichern"
        Me.Controls.Add(Me.chkPrintserver)
        '
        'chkEncrypt
        '
        Me.chkEncrypt.Location = New System.Drawing.Point(12, 353)
        Me.chkEncrypt.Name = "chkEncrypt"
        Me.chkEncrypt.AutoSize = True
        Me.chkEncrypt.Text = "Archiv verschlüsseln"
        Me.Controls.Add(Me.chkEncrypt)
        '
        'grpZiel
        '
        Me.grpZiel.Location = New System.Drawing.Point(330, 9)
        Me.grpZiel.Name = "grpZiel"
        Me.grpZiel.Size = New System.Drawing.Size(298, 255)
        Me.grpZiel.Text = "Sicherungsziel"
        Me.Controls.Add(Me.grpZiel)
        '
        'rbDisk
        '
        Me.rbDisk.Location = New System.Drawing.Point(10, 20)
        Me.rbDisk.Name = "rbDisk"
        Me.rbDisk.AutoSize = True
        Me.rbDisk.Text = "Datei auf einem Datenträger"
        Me.grpZiel.Controls.Add(Me.rbDisk)
        '
        'rbCD
        '
        Me.rbCD.Location = New System.Drawing.Point(10, 43)
        Me.rbCD.Name = "rbCD"
        Me.rbCD.AutoSize = True
        Me.rbCD.Text = "CD / DVD"
        Me.grpZiel.Controls.Add(Me.rbCD)
        '
        'cboRecorder
        '
        Me.cboRecorder.Location = New System.Drawing.Point(30, 66)
        Me.cboRecorder.Name = "cboRecorder"
        Me.cboRecorder.Size = New System.Drawing.Size(255, 21)
        Me.cboRecorder.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.grpZiel.Controls.Add(Me.cboRecorder)
        '
        'rbFTP
        '
        Me.rbFTP.Location = New System.Drawing.Point(10, 93)
        Me.rbFTP.Name = "rbFTP"
        Me.rbFTP.AutoSize = True
        Me.rbFTP.Text = "FTP Server"
        Me.grpZiel.Controls.Add(Me.rbFTP)
        '
        'rbTresor
        '
        Me.rbTresor.Location = New System.Drawing.Point(10, 116)
        Me.rbTresor.Name = "rbTresor"
        Me.rbTresor.AutoSize = True
        Me.rbTresor.Text = "WELROLOR Tresor"
        Me.grpZiel.Controls.Add(Me.rbTresor)
        '
        'lblServer
        '
        Me.lblServer.Location = New System.Drawing.Point(10, 145)
        Me.lblServer.Name = "lblServer"
        Me.lblServer.AutoSize = True
        Me.lblServer.Text = "Server"
        Me.grpZiel.Controls.Add(Me.lblServer)
        '
        'txtServer
        '
        Me.txtServer.Location = New System.Drawing.Point(80, 142)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.Size = New System.Drawing.Size(205, 20)
        Me.grpZiel.Controls.Add(Me.txtServer)
        '
        'lblUser
        '
        Me.lblUser.Location = New System.Drawing.Point(10, 171)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.AutoSize = True
        Me.lblUser.Text = "Benutzer"
        Me.grpZiel.Controls.Add(Me.lblUser)
        '
        'txtUser
        '
        Me.txtUser.Location = New System.Drawing.Point(80, 168)
        Me.txtUser.Name = "txtUser"
        Me.txtUser.Size = New System.Drawing.Size(205, 20)
        Me.grpZiel.Controls.Add(Me.txtUser)
        '
        'lblPasswort
        '
        Me.lblPasswort.Location = New System.Drawing.Point(10, 197)
        Me.lblPasswort.Name = "lblPasswort"
        Me.lblPasswort.AutoSize = True
        Me.lblPasswort.Text = "Kennwort"
        Me.grpZiel.Controls.Add(Me.lblPasswort)
        '
        'txtPasswort
        '
        Me.txtPasswort.Location = New System.Drawing.Point(80, 194)
        Me.txtPasswort.Name = "txtPasswort"
        Me.txtPasswort.Size = New System.Drawing.Size(205, 20)
        Me.txtPasswort.PasswordChar = "*"c
        Me.grpZiel.Controls.Add(Me.txtPasswort)
        '
        'lblPfad
        '
        Me.lblPfad.Location = New System.Drawing.Point(10, 223)
        Me.lblPfad.Name = "lblPfad"
        Me.lblPfad.AutoSize = True
        Me.lblPfad.Text = "Pfad"
        Me.grpZiel.Controls.Add(Me.lblPfad)
        '
        'txtPfad
        '
        Me.txtPfad.Location = New System.Drawing.Point(80, 220)
        Me.txtPfad.Name = "txtPfad"
        Me.txtPfad.Size = New System.Drawing.Size(170, 20)
        Me.grpZiel.Controls.Add(Me.txtPfad)
        '
        'cmdPfad
        '
        Me.cmdPfad.Location = New System.Drawing.Point(255, 219)
        Me.cmdPfad.Name = "cmdPfad"
        Me.cmdPfad.Size = New System.Drawing.Size(30, 23)
        Me.cmdPfad.Text = "..."
        Me.grpZiel.Controls.Add(Me.cmdPfad)
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(12, 385)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(616, 15)
        Me.lblStatus.Text = ""
        Me.Controls.Add(Me.lblStatus)
        '
        'prgGesamt
        '
        Me.prgGesamt.Location = New System.Drawing.Point(12, 403)
        Me.prgGesamt.Name = "prgGesamt"
        Me.prgGesamt.Size = New System.Drawing.Size(616, 20)
        Me.Controls.Add(Me.prgGesamt)
        '
        'lblDatei
        '
        Me.lblDatei.Location = New System.Drawing.Point(12, 428)
        Me.lblDatei.Name = "lblDatei"
        Me.lblDatei.Size = New System.Drawing.Size(616, 15)
        Me.lblDatei.Text = ""
        Me.Controls.Add(Me.lblDatei)
        '
        'prgDatei
        '
        Me.prgDatei.Location = New System.Drawing.Point(12, 446)
        Me.prgDatei.Name = "prgDatei"
        Me.prgDatei.Size = New System.Drawing.Size(616, 20)
        Me.Controls.Add(Me.prgDatei)
        '
        'cmdLaden
        '
        Me.cmdLaden.Location = New System.Drawing.Point(12, 480)
        Me.cmdLaden.Name = "cmdLaden"
        Me.cmdLaden.Size = New System.Drawing.Size(75, 23)
        Me.cmdLaden.Text = "Laden"
        Me.Controls.Add(Me.cmdLaden)
        '
        'cmdSpeichern
        '
        Me.cmdSpeichern.Location = New System.Drawing.Point(93, 480)
        Me.cmdSpeichern.Name = "cmdSpeichern"
        Me.cmdSpeichern.Size = New System.Drawing.Size(75, 23)
        Me.cmdSpeichern.Text = "Speichern"
        Me.Controls.Add(Me.cmdSpeichern)
        '
        'cmdStart
        '
        Me.cmdStart.Location = New System.Drawing.Point(472, 480)
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.Size = New System.Drawing.Size(75, 23)
        Me.cmdStart.Text = "Starten"
        Me.Controls.Add(Me.cmdStart)
        '
        'cmdClose
        '
        Me.cmdClose.Location = New System.Drawing.Point(553, 480)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(75, 23)
        Me.cmdClose.Text = "Schließen"
        Me.Controls.Add(Me.cmdClose)
        '
        'frmBackup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(640, 515)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frmBackup"
        Me.Text = "WELROLOR Datensicherungsassistent"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    Friend WithEvents lblMandanten As System.Windows.Forms.Label
    Friend WithEvents clbMandanten As System.Windows.Forms.CheckedListBox
    Friend WithEvents lblKassen As System.Windows.Forms.Label
    Friend WithEvents clbKassen As System.Windows.Forms.CheckedListBox
    Friend WithEvents lblOrdner As System.Windows.Forms.Label
    Friend WithEvents lstOrdner As System.Windows.Forms.ListBox
    Friend WithEvents cmdOrdnerHinzu As System.Windows.Forms.Button
    Friend WithEvents cmdOrdnerWeg As System.Windows.Forms.Button
    Friend WithEvents chkPrintserver As System.Windows.Forms.CheckBox
    Friend WithEvents chkEncrypt As System.Windows.Forms.CheckBox
    Friend WithEvents grpZiel As System.Windows.Forms.GroupBox
    Friend WithEvents rbDisk As System.Windows.Forms.RadioButton
    Friend WithEvents rbCD As System.Windows.Forms.RadioButton
    Friend WithEvents cboRecorder As System.Windows.Forms.ComboBox
    Friend WithEvents rbFTP As System.Windows.Forms.RadioButton
    Friend WithEvents rbTresor As System.Windows.Forms.RadioButton
    Friend WithEvents lblServer As System.Windows.Forms.Label
    Friend WithEvents txtServer As System.Windows.Forms.TextBox
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents txtUser As System.Windows.Forms.TextBox
    Friend WithEvents lblPasswort As System.Windows.Forms.Label
    Friend WithEvents txtPasswort As System.Windows.Forms.TextBox
    Friend WithEvents lblPfad As System.Windows.Forms.Label
    Friend WithEvents txtPfad As System.Windows.Forms.TextBox
    Friend WithEvents cmdPfad As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents prgGesamt As System.Windows.Forms.ProgressBar
    Friend WithEvents lblDatei As System.Windows.Forms.Label
    Friend WithEvents prgDatei As System.Windows.Forms.ProgressBar
    Friend WithEvents cmdLaden As System.Windows.Forms.Button
    Friend WithEvents cmdSpeichern As System.Windows.Forms.Button
    Friend WithEvents cmdStart As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
End Class
