' Runs an installation wizard form. On load it lays out the assistant control beside the left bar,
' loads the background image, reads the program list and the CD details, and hands the tab pages
' to the assistant. It then loads the language texts and fills the language list. As the user
' moves between wizard steps, CheckStep acts on the step reached: it handles the chosen licence
' source, blocks moving on after a licence failure, builds the installation progress, skips step 6
' when going back and locks the final step.
Imports System.IO

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private WithEvents moLanguage As WELROLOR.Language.clsLanguage
    Dim modtLizenzen As DataTable
    Dim modsProgramms As DataSet
    ''' <summary>
    ''' Programme, die installiert werden können
    ''' -> Programme im Set nur installieren, wenn Auswahl getroffen
    ''' </summary>
    Dim modsProgrammsCanInstall As DataSet
    Dim modtInstall As DataTable
    Dim modtFirstInstall As DataTable
    ''' <summary>
    ''' Filled from GetCDInfo on load; the window title takes the first row's first two columns.
    ''' </summary>
    Dim modtCD As DataTable
    Dim marMandanten As ArrayList
    ''' <summary>
    ''' Starts empty; at step 3 any non-empty text disables the forward button.
    ''' </summary>
    Dim mstrLicFailure As String = ""
    Dim mstrSQLServerPW As String = "<SQL_SERVER_PASSWORD>"
    Dim mblnWinUpdateCheckErfolgt As Boolean = False
    Dim mbWebPack As Boolean = False

    Private components As System.ComponentModel.IContainer
    Friend WithEvents cmbLanguage As System.Windows.Forms.ComboBox
    Friend WithEvents lblState As System.Windows.Forms.Label
    Friend WithEvents CHKEula As System.Windows.Forms.CheckBox
    Friend WithEvents chkAGB As System.Windows.Forms.CheckBox
    Friend WithEvents LinkLabel2 As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents cmdTools2 As System.Windows.Forms.Button

    Private _isChangingLanguage As Boolean

    Public Sub New()
        InitializeComponent()
        Application.EnableVisualStyles()
    End Sub

    ''' <summary>
    ''' True when any command-line argument equals "debug" after slashes are removed and it is
    ''' lowercased, so "/DEBUG" matches but "-debug" does not.
    ''' </summary>
    Private ReadOnly Property IsDebug As Boolean
        Get
            Dim blnDebug As Boolean = False
            For Each strArg As String In Environment.GetCommandLineArgs()
                If strArg.Replace("/", "").ToLower() = "debug" Then
                    blnDebug = True
                End If
            Next
            Return blnDebug
        End Get
    End Property

#Region "Events"

    Private Sub frmMain_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Dim oNewImg As Drawing.Image = Nothing

        ' Allgemeine Bildschirmbreite
        TdAssist1.Top = 1
        ' The assistant sits one pixel right of the left bar and fills the rest of the client
        ' area. With a bar at 0 and 200 wide and a client width of 800, Left is 201 and Width is
        ' 800 - 202 = 598.
        TdAssist1.Left = pnlLeftbar.Left + pnlLeftbar.Width + 1
        TdAssist1.Width = Me.ClientRectangle.Width - (TdAssist1.Left + 1)
        TdAssist1.Height = Me.ClientRectangle.Height - 1

        lblState.Text = ""

        Try
            ' Any error while loading the image is ignored, so the picture box keeps no background
            ' image.
            oNewImg = Drawing.Image.FromFile(StartupPath() & "img\terrasoftware.jpg")

        Catch
        End Try

        Try
            ' If reading fails, a message is shown and modsProgramms stays Nothing.
            modsProgramms = GetProgrammsFromCD()
        Catch ex As Exception
            MsgBox("Die Datenbank der CD kann nicht gelesen werden, event. liegt ein Defekt der CD vor!" & Environment.NewLine & ex.Message)
        End Try

        Try
            modtCD = GetCDInfo()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


        PictureBox1.BackgroundImageLayout = ImageLayout.Stretch
        If Not oNewImg Is Nothing Then
            PictureBox1.BackgroundImage = oNewImg
        End If

        ' The tab pages are handed to the assistant and the tab control itself is hidden.
        TdAssist1.AssistTabs = TabControl1
        TdAssist1.LifeMode = True
        TabControl1.Visible = False

        ' 1. Ordnerstruktur prüfen
        WELROLOR.Tools.clsPath.CheckWELROLORPath()

        ' Sprachen laden
        moLanguage = New WELROLOR.Language.clsLanguage(Me, "german", StartupPath() & "language", StartupPath() & "language")
        moLanguage.translateWindow(Nothing, False, False)

        Dim lngZaehler As Integer = 0
        ' Every file in the language folder counts as one language, and its name without ".lng" is
        ' added to the list.
        For Each foundFile As String In System.IO.Directory.GetFiles(StartupPath() & "language")
            Dim myFile As System.IO.FileInfo = New System.IO.FileInfo(foundFile)
            lngZaehler += 1

            Me.cmbLanguage.Items.Add(myFile.Name.Replace(".lng", ""))
        Next

        Me.cmbLanguage.Text = "German"
        ' With one language file or none there is nothing to choose, so the list is hidden.
        If lngZaehler <= 1 Then
            Me.cmbLanguage.Visible = False

        End If

        ' If GetCDInfo failed above or found no row, the message has been shown and the title keeps
        ' its placeholder. The title shows the first two values joined by a dot, e.g. 5 and 2 give
        ' "5.2".
        If modtCD IsNot Nothing AndAlso modtCD.Rows.Count <> 0 Then Me.Text = Me.Text.Replace("{dvdvers}", modtCD.Rows(0).Item(0) & "." & modtCD.Rows(0).Item(1))


    End Sub

    ''' <summary>
    ''' Only the CD licence branch of step 1 sets abort to True.
    ''' </summary>
    Private Sub TdAssist1_CheckStep(iStep As Integer, ByRef abort As Boolean, way As tdAssistent.tdAssist.eChangedWay) Handles TdAssist1.CheckStep
        Select Case iStep
            Case 1
                If rbLicDemo.Checked Then
                    AddLog("Installation Demoversion")
                    ' The demo licence file is copied only if it exists in the startup folder.
                    If File.Exists(StartupPath() & "TDCNVDRV.SYS") Then
                        CopyLIcense(StartupPath() & "TDCNVDRV.SYS")
                    End If
                ElseIf rbLicFromCD.Checked Then
                    AddLog("Installation Lizenz von CD")
                    Dim frmWait As New frmWaitForLicCD(moLanguage)
                    ' If the wait dialog does not return a result, the missing licence is logged,
                    ' a translated message is shown and abort is set.
                    If Not frmWait.ShowDialog(Me) Then
                        AddLog("Keine Lizenz von CD ermittelbar.")
                        MsgBox(moLanguage.Translatetext("NoLicCD"))
                        abort = True
                    End If
                ElseIf rbLicFromHD.Checked Then
                    AddLog("Lizenz von HDD")
                ElseIf rbLicFrompath.Checked Then
                    AddLog("Lizenz von Pfad gewählt")
                End If

            Case 3
                AddLog("Lizenzdaten:" & Environment.NewLine & lblKDInfo.Text)
                ' Forward stays enabled when no licence failure text has been set.
                If mstrLicFailure.Length <> 0 Then
                    TdAssist1.ForwardEnabled = False
                End If

            Case 5
                CreateInstallationProgress()

            Case 6
                ' If step 6 is reached by moving backward, the handler steps back again at once,
                ' so going back passes over it.
                If way = tdAssistent.tdAssist.eChangedWay.Backward Then
                    TdAssist1.BackStep()
                End If

            Case 7
                ' Step 7 is the last step, so both forward and backward navigation are turned off.
                TdAssist1.ForwardEnabled = False
                TdAssist1.BackwardEnabled = False
        End Select
    End Sub

#End Region

End Class
