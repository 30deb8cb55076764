Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'HINWEIS: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage9 = New System.Windows.Forms.TabPage()
        Me.gpWinUpdateCheck = New System.Windows.Forms.GroupBox()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.LinkLabel2 = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.CHKEula = New System.Windows.Forms.CheckBox()
        Me.chkAGB = New System.Windows.Forms.CheckBox()
        Me.chkAntivirusInfoGelesen = New System.Windows.Forms.CheckBox()
        Me.txtInfoAntivirus = New System.Windows.Forms.TextBox()
        Me.lblWinUpdateInfo = New System.Windows.Forms.Label()
        Me.Lizenzen = New System.Windows.Forms.TabPage()
        Me.rbLicFrompath = New System.Windows.Forms.RadioButton()
        Me.pnlLicFrompath = New System.Windows.Forms.Panel()
        Me.cmdLicSearch = New System.Windows.Forms.Button()
        Me.txtLicense = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.rbLicDemo = New System.Windows.Forms.RadioButton()
        Me.rbLicFromCD = New System.Windows.Forms.RadioButton()
        Me.rbLicFromHD = New System.Windows.Forms.RadioButton()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.lblLicFailure = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblKDInfo = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.prgCheckState = New System.Windows.Forms.ProgressBar()
        Me.lblCheckstate = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.pnlProgrammauswahl = New System.Windows.Forms.Panel()
        Me.gpInetInstall = New System.Windows.Forms.GroupBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.trvProgramsToInstall = New System.Windows.Forms.TreeView()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.pnlSQLConfig = New System.Windows.Forms.Panel()
        Me.lblSQLFailureInfo = New System.Windows.Forms.Label()
        Me.cmdSQLConOpen = New System.Windows.Forms.Button()
        Me.txtSQLConPW = New System.Windows.Forms.TextBox()
        Me.txtSQLConUser = New System.Windows.Forms.TextBox()
        Me.txtSQLConServer = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.prgSyscheck = New System.Windows.Forms.ProgressBar()
        Me.lblWillkommen = New System.Windows.Forms.Label()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.txtZusammenfassung = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.lblState = New System.Windows.Forms.Label()
        Me.prgInstallstate = New System.Windows.Forms.ProgressBar()
        Me.dgvInstallation = New System.Windows.Forms.DataGridView()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TabPage8 = New System.Windows.Forms.TabPage()
        Me.cmdTools2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.optEnd = New System.Windows.Forms.RadioButton()
        Me.optEndWithRestart = New System.Windows.Forms.RadioButton()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.imgState = New System.Windows.Forms.ImageList(Me.components)
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.pnlLeftbar = New System.Windows.Forms.Panel()
        Me.cmbLanguage = New System.Windows.Forms.ComboBox()
        Me.lblEnd = New System.Windows.Forms.Label()
        Me.lblInstall = New System.Windows.Forms.Label()
        Me.lblProgrammauswahl = New System.Windows.Forms.Label()
        Me.lblInstallationsvorbereitung = New System.Windows.Forms.Label()
        Me.TdAssist1 = New tdAssistent.tdAssist()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.TabControl1.SuspendLayout()
        Me.TabPage9.SuspendLayout()
        Me.gpWinUpdateCheck.SuspendLayout()
        Me.Lizenzen.SuspendLayout()
        Me.pnlLicFrompath.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.pnlProgrammauswahl.SuspendLayout()
        Me.gpInetInstall.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.pnlSQLConfig.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        CType(Me.dgvInstallation, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage8.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlLeftbar.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage9)
        Me.TabControl1.Controls.Add(Me.Lizenzen)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage6)
        Me.TabControl1.Controls.Add(Me.TabPage8)
        Me.TabControl1.Location = New System.Drawing.Point(161, 2)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(599, 363)
        Me.TabControl1.TabIndex = 1
        '
        'TabPage9
        '
        Me.TabPage9.Controls.Add(Me.gpWinUpdateCheck)
        Me.TabPage9.Controls.Add(Me.LinkLabel2)
        Me.TabPage9.Controls.Add(Me.LinkLabel1)
        Me.TabPage9.Controls.Add(Me.CHKEula)
        Me.TabPage9.Controls.Add(Me.chkAGB)
        Me.TabPage9.Controls.Add(Me.chkAntivirusInfoGelesen)
        Me.TabPage9.Controls.Add(Me.txtInfoAntivirus)
        Me.TabPage9.Controls.Add(Me.lblWinUpdateInfo)
        Me.TabPage9.Location = New System.Drawing.Point(4, 22)
        Me.TabPage9.Name = "TabPage9"
        Me.TabPage9.Size = New System.Drawing.Size(591, 337)
        Me.TabPage9.TabIndex = 8
        Me.TabPage9.Text = "Windows Updates und Antivienprogramme"
        Me.TabPage9.UseVisualStyleBackColor = True
        '
        'gpWinUpdateCheck
        '
        Me.gpWinUpdateCheck.Controls.Add(Me.ProgressBar1)
        Me.gpWinUpdateCheck.Location = New System.Drawing.Point(14, 263)
        Me.gpWinUpdateCheck.Name = "gpWinUpdateCheck"
        Me.gpWinUpdateCheck.Size = New System.Drawing.Size(562, 51)
        Me.gpWinUpdateCheck.TabIndex = 1
        Me.gpWinUpdateCheck.TabStop = False
        Me.gpWinUpdateCheck.Text = "Prüfe nach vorhandenen Windows Updates...(Mit Weiter wird der Vorgang abgebrochen)" &
    ""
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(7, 20)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(549, 23)
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.ProgressBar1.TabIndex = 0
        '
        'LinkLabel2
        '
        Me.LinkLabel2.AutoSize = True
        Me.LinkLabel2.Location = New System.Drawing.Point(36, 190)
        Me.LinkLabel2.Name = "LinkLabel2"
        Me.LinkLabel2.Size = New System.Drawing.Size(62, 13)
        Me.LinkLabel2.TabIndex = 8
        Me.LinkLabel2.TabStop = True
        Me.LinkLabel2.Text = "AcceptEula"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(36, 166)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(63, 13)
        Me.LinkLabel1.TabIndex = 7
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "AcceptAGB"
        '
        'CHKEula
        '
        Me.CHKEula.AutoSize = True
        Me.CHKEula.Location = New System.Drawing.Point(14, 189)
        Me.CHKEula.Name = "CHKEula"
        Me.CHKEula.Size = New System.Drawing.Size(15, 14)
        Me.CHKEula.TabIndex = 6
        Me.CHKEula.UseVisualStyleBackColor = True
        '
        'chkAGB
        '
        Me.chkAGB.AutoSize = True
        Me.chkAGB.Location = New System.Drawing.Point(14, 166)
        Me.chkAGB.Name = "chkAGB"
        Me.chkAGB.Size = New System.Drawing.Size(15, 14)
        Me.chkAGB.TabIndex = 5
        Me.chkAGB.UseVisualStyleBackColor = True
        '
        'chkAntivirusInfoGelesen
        '
        Me.chkAntivirusInfoGelesen.AutoSize = True
        Me.chkAntivirusInfoGelesen.Location = New System.Drawing.Point(14, 143)
        Me.chkAntivirusInfoGelesen.Name = "chkAntivirusInfoGelesen"
        Me.chkAntivirusInfoGelesen.Size = New System.Drawing.Size(119, 17)
        Me.chkAntivirusInfoGelesen.TabIndex = 4
        Me.chkAntivirusInfoGelesen.Text = "AcceptAntivirenInfo"
        Me.chkAntivirusInfoGelesen.UseVisualStyleBackColor = True
        '
        'txtInfoAntivirus
        '
        Me.txtInfoAntivirus.Location = New System.Drawing.Point(14, 23)
        Me.txtInfoAntivirus.Multiline = True
        Me.txtInfoAntivirus.Name = "txtInfoAntivirus"
        Me.txtInfoAntivirus.ReadOnly = True
        Me.txtInfoAntivirus.Size = New System.Drawing.Size(562, 113)
        Me.txtInfoAntivirus.TabIndex = 3
        '
        'lblWinUpdateInfo
        '
        Me.lblWinUpdateInfo.Location = New System.Drawing.Point(11, 263)
        Me.lblWinUpdateInfo.Name = "lblWinUpdateInfo"
        Me.lblWinUpdateInfo.Size = New System.Drawing.Size(577, 61)
        Me.lblWinUpdateInfo.TabIndex = 0
        Me.lblWinUpdateInfo.Text = "lblWinUpdateInfo"
        '
        'Lizenzen
        '
        Me.Lizenzen.Controls.Add(Me.rbLicFrompath)
        Me.Lizenzen.Controls.Add(Me.pnlLicFrompath)
        Me.Lizenzen.Controls.Add(Me.rbLicDemo)
        Me.Lizenzen.Controls.Add(Me.rbLicFromCD)
        Me.Lizenzen.Controls.Add(Me.rbLicFromHD)
        Me.Lizenzen.Controls.Add(Me.Label9)
        Me.Lizenzen.Location = New System.Drawing.Point(4, 22)
        Me.Lizenzen.Name = "Lizenzen"
        Me.Lizenzen.Size = New System.Drawing.Size(591, 337)
        Me.Lizenzen.TabIndex = 6
        Me.Lizenzen.Text = "Auswahl der Lizenzdatei"
        Me.Lizenzen.UseVisualStyleBackColor = True
        '
        'rbLicFrompath
        '
        Me.rbLicFrompath.AutoSize = True
        Me.rbLicFrompath.Location = New System.Drawing.Point(14, 109)
        Me.rbLicFrompath.Name = "rbLicFrompath"
        Me.rbLicFrompath.Size = New System.Drawing.Size(83, 17)
        Me.rbLicFrompath.TabIndex = 5
        Me.rbLicFrompath.Text = "LicFrompath"
        Me.rbLicFrompath.UseVisualStyleBackColor = True
        '
        'pnlLicFrompath
        '
        Me.pnlLicFrompath.Controls.Add(Me.cmdLicSearch)
        Me.pnlLicFrompath.Controls.Add(Me.txtLicense)
        Me.pnlLicFrompath.Controls.Add(Me.Label10)
        Me.pnlLicFrompath.Location = New System.Drawing.Point(14, 163)
        Me.pnlLicFrompath.Name = "pnlLicFrompath"
        Me.pnlLicFrompath.Size = New System.Drawing.Size(565, 71)
        Me.pnlLicFrompath.TabIndex = 4
        Me.pnlLicFrompath.Visible = False
        '
        'cmdLicSearch
        '
        Me.cmdLicSearch.Location = New System.Drawing.Point(453, 34)
        Me.cmdLicSearch.Name = "cmdLicSearch"
        Me.cmdLicSearch.Size = New System.Drawing.Size(75, 23)
        Me.cmdLicSearch.TabIndex = 2
        Me.cmdLicSearch.Text = "Search"
        Me.cmdLicSearch.UseVisualStyleBackColor = True
        '
        'txtLicense
        '
        Me.txtLicense.Location = New System.Drawing.Point(7, 36)
        Me.txtLicense.Name = "txtLicense"
        Me.txtLicense.Size = New System.Drawing.Size(440, 20)
        Me.txtLicense.TabIndex = 1
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(4, 4)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(98, 13)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "licChooseFromPath"
        '
        'rbLicDemo
        '
        Me.rbLicDemo.AutoSize = True
        Me.rbLicDemo.Location = New System.Drawing.Point(14, 130)
        Me.rbLicDemo.Name = "rbLicDemo"
        Me.rbLicDemo.Size = New System.Drawing.Size(82, 17)
        Me.rbLicDemo.TabIndex = 3
        Me.rbLicDemo.Text = "liconlyDemo"
        Me.rbLicDemo.UseVisualStyleBackColor = True
        Me.rbLicDemo.Visible = False
        '
        'rbLicFromCD
        '
        Me.rbLicFromCD.AutoSize = True
        Me.rbLicFromCD.Location = New System.Drawing.Point(14, 84)
        Me.rbLicFromCD.Name = "rbLicFromCD"
        Me.rbLicFromCD.Size = New System.Drawing.Size(70, 17)
        Me.rbLicFromCD.TabIndex = 2
        Me.rbLicFromCD.Text = "licfromCD"
        Me.rbLicFromCD.UseVisualStyleBackColor = True
        '
        'rbLicFromHD
        '
        Me.rbLicFromHD.AutoSize = True
        Me.rbLicFromHD.Checked = True
        Me.rbLicFromHD.Location = New System.Drawing.Point(14, 61)
        Me.rbLicFromHD.Name = "rbLicFromHD"
        Me.rbLicFromHD.Size = New System.Drawing.Size(71, 17)
        Me.rbLicFromHD.TabIndex = 1
        Me.rbLicFromHD.TabStop = True
        Me.rbLicFromHD.Text = "licfromHD"
        Me.rbLicFromHD.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(14, 23)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(52, 13)
        Me.Label9.TabIndex = 0
        Me.Label9.Text = "licchoose"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.lblLicFailure)
        Me.TabPage3.Controls.Add(Me.GroupBox1)
        Me.TabPage3.Controls.Add(Me.Label1)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(591, 337)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Willkommen"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'lblLicFailure
        '
        Me.lblLicFailure.ForeColor = System.Drawing.Color.Red
        Me.lblLicFailure.Location = New System.Drawing.Point(264, 142)
        Me.lblLicFailure.Name = "lblLicFailure"
        Me.lblLicFailure.Size = New System.Drawing.Size(312, 185)
        Me.lblLicFailure.TabIndex = 2
        Me.lblLicFailure.Text = "lblLicFailure"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblKDInfo)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 126)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(255, 201)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Lizenznehmer"
        '
        'lblKDInfo
        '
        Me.lblKDInfo.AutoSize = True
        Me.lblKDInfo.Location = New System.Drawing.Point(7, 16)
        Me.lblKDInfo.Name = "lblKDInfo"
        Me.lblKDInfo.Size = New System.Drawing.Size(50, 13)
        Me.lblKDInfo.TabIndex = 0
        Me.lblKDInfo.Text = "lblKDInfo"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(14, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(582, 100)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "welcome"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.prgCheckState)
        Me.TabPage2.Controls.Add(Me.lblCheckstate)
        Me.TabPage2.Controls.Add(Me.Label2)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(591, 337)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Lizenzauswahl / Lizenzprüfung"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'prgCheckState
        '
        Me.prgCheckState.Location = New System.Drawing.Point(10, 156)
        Me.prgCheckState.Name = "prgCheckState"
        Me.prgCheckState.Size = New System.Drawing.Size(566, 23)
        Me.prgCheckState.TabIndex = 3
        '
        'lblCheckstate
        '
        Me.lblCheckstate.AutoSize = True
        Me.lblCheckstate.Location = New System.Drawing.Point(14, 135)
        Me.lblCheckstate.Name = "lblCheckstate"
        Me.lblCheckstate.Size = New System.Drawing.Size(60, 13)
        Me.lblCheckstate.TabIndex = 2
        Me.lblCheckstate.Text = "checkstate"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(14, 23)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(562, 76)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "checkterraprogramme"
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.Label3)
        Me.TabPage4.Controls.Add(Me.pnlProgrammauswahl)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(591, 337)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Programmauswahl"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(13, 15)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(578, 33)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "chooseprograminfo"
        '
        'pnlProgrammauswahl
        '
        Me.pnlProgrammauswahl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlProgrammauswahl.Controls.Add(Me.gpInetInstall)
        Me.pnlProgrammauswahl.Controls.Add(Me.trvProgramsToInstall)
        Me.pnlProgrammauswahl.Location = New System.Drawing.Point(16, 51)
        Me.pnlProgrammauswahl.Name = "pnlProgrammauswahl"
        Me.pnlProgrammauswahl.Size = New System.Drawing.Size(569, 283)
        Me.pnlProgrammauswahl.TabIndex = 0
        '
        'gpInetInstall
        '
        Me.gpInetInstall.Controls.Add(Me.Label12)
        Me.gpInetInstall.Controls.Add(Me.CheckBox1)
        Me.gpInetInstall.Location = New System.Drawing.Point(379, 3)
        Me.gpInetInstall.Name = "gpInetInstall"
        Me.gpInetInstall.Size = New System.Drawing.Size(178, 134)
        Me.gpInetInstall.TabIndex = 1
        Me.gpInetInstall.TabStop = False
        Me.gpInetInstall.Visible = False
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(6, 16)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(82, 13)
        Me.Label12.TabIndex = 1
        Me.Label12.Text = "NewInetVersion"
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(6, 98)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(106, 17)
        Me.CheckBox1.TabIndex = 0
        Me.CheckBox1.Text = "InstallInetVersion"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'trvProgramsToInstall
        '
        Me.trvProgramsToInstall.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.trvProgramsToInstall.CheckBoxes = True
        Me.trvProgramsToInstall.Dock = System.Windows.Forms.DockStyle.Left
        Me.trvProgramsToInstall.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.trvProgramsToInstall.Location = New System.Drawing.Point(0, 0)
        Me.trvProgramsToInstall.Name = "trvProgramsToInstall"
        Me.trvProgramsToInstall.ShowRootLines = False
        Me.trvProgramsToInstall.Size = New System.Drawing.Size(373, 283)
        Me.trvProgramsToInstall.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.pnlSQLConfig)
        Me.TabPage1.Controls.Add(Me.prgSyscheck)
        Me.TabPage1.Controls.Add(Me.lblWillkommen)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(591, 337)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Systemprüfung"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'pnlSQLConfig
        '
        Me.pnlSQLConfig.Controls.Add(Me.lblSQLFailureInfo)
        Me.pnlSQLConfig.Controls.Add(Me.cmdSQLConOpen)
        Me.pnlSQLConfig.Controls.Add(Me.txtSQLConPW)
        Me.pnlSQLConfig.Controls.Add(Me.txtSQLConUser)
        Me.pnlSQLConfig.Controls.Add(Me.txtSQLConServer)
        Me.pnlSQLConfig.Controls.Add(Me.Label6)
        Me.pnlSQLConfig.Controls.Add(Me.Label5)
        Me.pnlSQLConfig.Controls.Add(Me.Label4)
        Me.pnlSQLConfig.Location = New System.Drawing.Point(9, 99)
        Me.pnlSQLConfig.Name = "pnlSQLConfig"
        Me.pnlSQLConfig.Size = New System.Drawing.Size(556, 162)
        Me.pnlSQLConfig.TabIndex = 2
        Me.pnlSQLConfig.Visible = False
        '
        'lblSQLFailureInfo
        '
        Me.lblSQLFailureInfo.AutoSize = True
        Me.lblSQLFailureInfo.Location = New System.Drawing.Point(3, 0)
        Me.lblSQLFailureInfo.Name = "lblSQLFailureInfo"
        Me.lblSQLFailureInfo.Size = New System.Drawing.Size(87, 13)
        Me.lblSQLFailureInfo.TabIndex = 7
        Me.lblSQLFailureInfo.Text = "lblSQLFailureInfo"
        '
        'cmdSQLConOpen
        '
        Me.cmdSQLConOpen.Location = New System.Drawing.Point(6, 137)
        Me.cmdSQLConOpen.Name = "cmdSQLConOpen"
        Me.cmdSQLConOpen.Size = New System.Drawing.Size(75, 23)
        Me.cmdSQLConOpen.TabIndex = 6
        Me.cmdSQLConOpen.Text = "Verbinden"
        Me.cmdSQLConOpen.UseVisualStyleBackColor = True
        '
        'txtSQLConPW
        '
        Me.txtSQLConPW.Location = New System.Drawing.Point(85, 100)
        Me.txtSQLConPW.Name = "txtSQLConPW"
        Me.txtSQLConPW.Size = New System.Drawing.Size(159, 20)
        Me.txtSQLConPW.TabIndex = 5
        '
        'txtSQLConUser
        '
        Me.txtSQLConUser.Location = New System.Drawing.Point(85, 74)
        Me.txtSQLConUser.Name = "txtSQLConUser"
        Me.txtSQLConUser.Size = New System.Drawing.Size(159, 20)
        Me.txtSQLConUser.TabIndex = 4
        '
        'txtSQLConServer
        '
        Me.txtSQLConServer.Location = New System.Drawing.Point(85, 48)
        Me.txtSQLConServer.Name = "txtSQLConServer"
        Me.txtSQLConServer.Size = New System.Drawing.Size(159, 20)
        Me.txtSQLConServer.TabIndex = 3
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(3, 103)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(50, 13)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Passwort"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(3, 77)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(73, 13)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "SQL Benutzer"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(3, 51)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(62, 13)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "SQL Server"
        '
        'prgSyscheck
        '
        Me.prgSyscheck.Location = New System.Drawing.Point(9, 51)
        Me.prgSyscheck.Name = "prgSyscheck"
        Me.prgSyscheck.Size = New System.Drawing.Size(556, 23)
        Me.prgSyscheck.TabIndex = 1
        '
        'lblWillkommen
        '
        Me.lblWillkommen.Location = New System.Drawing.Point(6, 14)
        Me.lblWillkommen.Name = "lblWillkommen"
        Me.lblWillkommen.Size = New System.Drawing.Size(590, 24)
        Me.lblWillkommen.TabIndex = 0
        Me.lblWillkommen.Text = "syscheckinfo"
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.txtZusammenfassung)
        Me.TabPage5.Controls.Add(Me.Label7)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(591, 337)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Zusammenfassung"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'txtZusammenfassung
        '
        Me.txtZusammenfassung.Location = New System.Drawing.Point(9, 51)
        Me.txtZusammenfassung.Multiline = True
        Me.txtZusammenfassung.Name = "txtZusammenfassung"
        Me.txtZusammenfassung.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtZusammenfassung.Size = New System.Drawing.Size(579, 267)
        Me.txtZusammenfassung.TabIndex = 1
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 14)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(94, 13)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "zusammenfassung"
        '
        'TabPage6
        '
        Me.TabPage6.Controls.Add(Me.lblState)
        Me.TabPage6.Controls.Add(Me.prgInstallstate)
        Me.TabPage6.Controls.Add(Me.dgvInstallation)
        Me.TabPage6.Controls.Add(Me.Label8)
        Me.TabPage6.Location = New System.Drawing.Point(4, 22)
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.Size = New System.Drawing.Size(591, 337)
        Me.TabPage6.TabIndex = 5
        Me.TabPage6.Text = "Installationsvorgang"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'lblState
        '
        Me.lblState.AutoSize = True
        Me.lblState.Location = New System.Drawing.Point(8, 312)
        Me.lblState.Name = "lblState"
        Me.lblState.Size = New System.Drawing.Size(42, 13)
        Me.lblState.TabIndex = 3
        Me.lblState.Text = "lblState"
        '
        'prgInstallstate
        '
        Me.prgInstallstate.Location = New System.Drawing.Point(7, 284)
        Me.prgInstallstate.Name = "prgInstallstate"
        Me.prgInstallstate.Size = New System.Drawing.Size(569, 23)
        Me.prgInstallstate.TabIndex = 2
        '
        'dgvInstallation
        '
        Me.dgvInstallation.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvInstallation.Location = New System.Drawing.Point(7, 51)
        Me.dgvInstallation.Name = "dgvInstallation"
        Me.dgvInstallation.Size = New System.Drawing.Size(569, 227)
        Me.dgvInstallation.TabIndex = 1
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(4, 25)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(90, 13)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "Installationsstatus"
        '
        'TabPage8
        '
        Me.TabPage8.Controls.Add(Me.cmdTools2)
        Me.TabPage8.Controls.Add(Me.Button1)
        Me.TabPage8.Controls.Add(Me.optEnd)
        Me.TabPage8.Controls.Add(Me.optEndWithRestart)
        Me.TabPage8.Controls.Add(Me.Label11)
        Me.TabPage8.Location = New System.Drawing.Point(4, 22)
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.Size = New System.Drawing.Size(591, 337)
        Me.TabPage8.TabIndex = 7
        Me.TabPage8.Text = "Installation beendet"
        Me.TabPage8.UseVisualStyleBackColor = True
        '
        'cmdTools2
        '
        Me.cmdTools2.Location = New System.Drawing.Point(7, 237)
        Me.cmdTools2.Name = "cmdTools2"
        Me.cmdTools2.Size = New System.Drawing.Size(213, 26)
        Me.cmdTools2.TabIndex = 10
        Me.cmdTools2.Text = "cmdToolsandBooks"
        Me.cmdTools2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(7, 114)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 3
        Me.Button1.Text = "quit"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'optEnd
        '
        Me.optEnd.AutoSize = True
        Me.optEnd.Location = New System.Drawing.Point(7, 70)
        Me.optEnd.Name = "optEnd"
        Me.optEnd.Size = New System.Drawing.Size(92, 17)
        Me.optEnd.TabIndex = 2
        Me.optEnd.Text = "endrestartlater"
        Me.optEnd.UseVisualStyleBackColor = True
        '
        'optEndWithRestart
        '
        Me.optEndWithRestart.AutoSize = True
        Me.optEndWithRestart.Checked = True
        Me.optEndWithRestart.Location = New System.Drawing.Point(7, 47)
        Me.optEndWithRestart.Name = "optEndWithRestart"
        Me.optEndWithRestart.Size = New System.Drawing.Size(72, 17)
        Me.optEndWithRestart.TabIndex = 1
        Me.optEndWithRestart.TabStop = True
        Me.optEndWithRestart.Text = "endrestart"
        Me.optEndWithRestart.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(4, 14)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(51, 13)
        Me.Label11.TabIndex = 0
        Me.Label11.Text = "installend"
        '
        'imgState
        '
        Me.imgState.ImageStream = CType(resources.GetObject("imgState.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgState.TransparentColor = System.Drawing.Color.Transparent
        Me.imgState.Images.SetKeyName(0, "16_abbrechen_backWhite.jpg")
        Me.imgState.Images.SetKeyName(1, "16_OK_Gruen_backWhite.jpg")
        Me.imgState.Images.SetKeyName(2, "Fehlgeschlagen.jpg")
        Me.imgState.Images.SetKeyName(3, "refresh.ico")
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(10, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(116, 50)
        Me.PictureBox1.TabIndex = 3
        Me.PictureBox1.TabStop = False
        '
        'pnlLeftbar
        '
        Me.pnlLeftbar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pnlLeftbar.Controls.Add(Me.cmbLanguage)
        Me.pnlLeftbar.Controls.Add(Me.lblEnd)
        Me.pnlLeftbar.Controls.Add(Me.lblInstall)
        Me.pnlLeftbar.Controls.Add(Me.lblProgrammauswahl)
        Me.pnlLeftbar.Controls.Add(Me.lblInstallationsvorbereitung)
        Me.pnlLeftbar.Controls.Add(Me.PictureBox1)
        Me.pnlLeftbar.Location = New System.Drawing.Point(8, 0)
        Me.pnlLeftbar.Name = "pnlLeftbar"
        Me.pnlLeftbar.Size = New System.Drawing.Size(147, 447)
        Me.pnlLeftbar.TabIndex = 4
        '
        'cmbLanguage
        '
        Me.cmbLanguage.FormattingEnabled = True
        Me.cmbLanguage.Location = New System.Drawing.Point(10, 307)
        Me.cmbLanguage.Name = "cmbLanguage"
        Me.cmbLanguage.Size = New System.Drawing.Size(121, 21)
        Me.cmbLanguage.TabIndex = 8
        '
        'lblEnd
        '
        Me.lblEnd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblEnd.AutoSize = True
        Me.lblEnd.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEnd.Location = New System.Drawing.Point(7, 393)
        Me.lblEnd.Name = "lblEnd"
        Me.lblEnd.Size = New System.Drawing.Size(134, 13)
        Me.lblEnd.TabIndex = 7
        Me.lblEnd.Text = "Installation Abbrechen"
        '
        'lblInstall
        '
        Me.lblInstall.AutoSize = True
        Me.lblInstall.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblInstall.Location = New System.Drawing.Point(7, 123)
        Me.lblInstall.Name = "lblInstall"
        Me.lblInstall.Size = New System.Drawing.Size(101, 13)
        Me.lblInstall.TabIndex = 6
        Me.lblInstall.Text = "Installationsvorgang"
        '
        'lblProgrammauswahl
        '
        Me.lblProgrammauswahl.AutoSize = True
        Me.lblProgrammauswahl.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblProgrammauswahl.Location = New System.Drawing.Point(7, 98)
        Me.lblProgrammauswahl.Name = "lblProgrammauswahl"
        Me.lblProgrammauswahl.Size = New System.Drawing.Size(93, 13)
        Me.lblProgrammauswahl.TabIndex = 5
        Me.lblProgrammauswahl.Text = "Programmauswahl"
        '
        'lblInstallationsvorbereitung
        '
        Me.lblInstallationsvorbereitung.AutoSize = True
        Me.lblInstallationsvorbereitung.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblInstallationsvorbereitung.Location = New System.Drawing.Point(7, 75)
        Me.lblInstallationsvorbereitung.Name = "lblInstallationsvorbereitung"
        Me.lblInstallationsvorbereitung.Size = New System.Drawing.Size(121, 13)
        Me.lblInstallationsvorbereitung.TabIndex = 4
        Me.lblInstallationsvorbereitung.Text = "Installationsvorbereitung"
        '
        'TdAssist1
        '
        Me.TdAssist1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TdAssist1.BackwardEnabled = True
        Me.TdAssist1.ForwardEnabled = True
        Me.TdAssist1.LifeMode = False
        Me.TdAssist1.Location = New System.Drawing.Point(456, 348)
        Me.TdAssist1.Name = "TdAssist1"
        Me.TdAssist1.Size = New System.Drawing.Size(271, 288)
        Me.TdAssist1.TabIndex = 2
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(749, 411)
        Me.ControlBox = False
        Me.Controls.Add(Me.TdAssist1)
        Me.Controls.Add(Me.pnlLeftbar)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frmMain"
        Me.ShowIcon = False
        Me.Text = "mainheader"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage9.ResumeLayout(False)
        Me.TabPage9.PerformLayout()
        Me.gpWinUpdateCheck.ResumeLayout(False)
        Me.Lizenzen.ResumeLayout(False)
        Me.Lizenzen.PerformLayout()
        Me.pnlLicFrompath.ResumeLayout(False)
        Me.pnlLicFrompath.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.pnlProgrammauswahl.ResumeLayout(False)
        Me.gpInetInstall.ResumeLayout(False)
        Me.gpInetInstall.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.pnlSQLConfig.ResumeLayout(False)
        Me.pnlSQLConfig.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.TabPage6.ResumeLayout(False)
        Me.TabPage6.PerformLayout()
        CType(Me.dgvInstallation, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage8.ResumeLayout(False)
        Me.TabPage8.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlLeftbar.ResumeLayout(False)
        Me.pnlLeftbar.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
