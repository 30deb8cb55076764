' Drives the steps of the setup wizard hosted in TdAssist1: each ContentChanged event runs the
' work for the step now shown. The steps cover the Windows update check and license display, the
' search for installed programs, the system check, the component summary and the DVD installation.
' The update check runs on its own thread and reports back through StartCheckWindowsUpdates and
' EndCheckWIndowsUpdates, which move onto the form's thread and, together with the antivirus
' checkbox, decide whether Forward is allowed on step 0. Steps 3 and 5 do their work and then
' advance by themselves, or step back again when reached backward, so the user never rests on
' them. CheckInternetInstallation compares the medium's patch level in modtCD with a downloaded
' version file to decide whether the internet install group is shown.
Option Strict Off
Option Explicit On

Imports WELROLOR.Lizenz
Imports System.IO
Imports WELROLOR.Tools
Imports tdAssistent
Imports System.Threading
Imports WELROLOR
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per step change; iStep is the step now shown and way tells whether it was reached
    ''' forward or backward. Several cases call NextStep or BackStep themselves, which changes the
    ''' step again from inside this handler.
    ''' </summary>
    Private Sub TdAssist1_ContentChanged(ByVal iStep As Int32, ByVal way As tdAssistent.tdAssist.eChangedWay) Handles TdAssist1.ContentChanged
        If TdAssist1.ForwardButton.Enabled Then
        End If
        Select Case iStep
            Case 0
                ' The checker reports its start and end through events raised on the worker
                ' thread; both handlers marshal back to the form before touching controls.
                Dim WinUpdateCheck As New CheckWinUpdates
                AddHandler WinUpdateCheck.EndCheckWIndowsUpdates, AddressOf EndCheckWIndowsUpdates
                AddHandler WinUpdateCheck.StartCheckWindowsUpdates, AddressOf StartCheckWindowsUpdates
                Dim thrdWinUpdate As New Thread(AddressOf WinUpdateCheck.CheckUpdatesWindows)

                txtInfoAntivirus.Text = moLanguage.Translatetext("infoAntivirus")
                lblWinUpdateInfo.Text = moLanguage.Translatetext("checkwinupdateWait")

                ' Forward is computed from the flag as it stands before this call sets it True on
                ' the next line; EndCheckWIndowsUpdates computes it again once the check has
                ' finished.
                TdAssist1.ForwardButton.Enabled = chkAntivirusInfoGelesen.Checked And mblnWinUpdateCheckErfolgt
                TdAssist1.ForwardEnabled = chkAntivirusInfoGelesen.Checked And mblnWinUpdateCheckErfolgt
                mblnWinUpdateCheckErfolgt = True
                lblWinUpdateInfo.Text = ""

                thrdWinUpdate.Start()
                ' Waits only until the worker thread has started, not until it ends; DoEvents
                ' keeps the form painting and lets posted calls such as StartCheckWindowsUpdates
                ' run meanwhile.
                While thrdWinUpdate.IsAlive = False
                    Application.DoEvents()
                End While
                gpWinUpdateCheck.Visible = False
            Case 1
                'MODUL Programmauswahl
                'Prüfen ob lizenz vohanden wenn ja anzeigen und  die verschiedenen 
                If CheckLizenz() Then
                    ' With a license found all four sources are offered; without one, reading from
                    ' the hard disk is disabled and the CD source is preselected, while demo, CD
                    ' and path stay available.
                    rbLicDemo.Enabled = True
                    rbLicFromCD.Enabled = True
                    rbLicFromHD.Enabled = True
                    rbLicFrompath.Enabled = True
                Else
                    rbLicDemo.Enabled = True
                    rbLicFromCD.Enabled = True
                    rbLicFromHD.Enabled = False
                    rbLicFrompath.Enabled = True
                    rbLicFromCD.Checked = True
                End If
            Case 2


                ' Counts licenses that have content; Forward is allowed only when at least one is
                ' found.
                Dim iLic As Int32 = 0
                lblInstallationsvorbereitung.Font = GetFont(True)
                lblProgrammauswahl.Font = GetFont(False)
                lblInstall.Font = GetFont(False)


                If CheckLizenz() Then

                    Dim ldr As DataRow
                    ' Each row holding a Lizenz with non-empty Inhalt rewrites lblKDInfo from
                    ' scratch, so with several licenses only the last one's company lines stay
                    ' shown, while iLic counts all of them.
                    For Each ldr In modtLizenzen.Rows
                        If TypeOf (ldr.Item(1)) Is WELROLOR.Lizenz.Lizenz Then
                            If CType(ldr.Item(1), WELROLOR.Lizenz.Lizenz).Inhalt.Count <> 0 Then
                                iLic += 1
                                lblKDInfo.Text = CType(ldr.Item(1), WELROLOR.Lizenz.Lizenz).GetLizenzStringByKey(WELROLOR.Lizenz.Lizenz.enmLiz.transfercompany) & Environment.NewLine
                                ' The restriction line is added only when it has non-blank text.
                                If CType(ldr.Item(1), WELROLOR.Lizenz.Lizenz).GetLizenzStringByKey(WELROLOR.Lizenz.Lizenz.enmLiz.transfereinschrankungCompany).Trim.Length <> 0 Then
                                    lblKDInfo.Text = lblKDInfo.Text & CType(ldr.Item(1), WELROLOR.Lizenz.Lizenz).GetLizenzStringByKey(WELROLOR.Lizenz.Lizenz.enmLiz.transfereinschrankungCompany) & Environment.NewLine
                                End If
                                lblKDInfo.Text = lblKDInfo.Text & CType(ldr.Item(1), WELROLOR.Lizenz.Lizenz).GetLizenzStringByKey(WELROLOR.Lizenz.Lizenz.enmLiz.transferinformationalcompany1) & Environment.NewLine
                                ' The second and third informational lines are appended without
                                ' line breaks between them.
                                lblKDInfo.Text = lblKDInfo.Text & CType(ldr.Item(1), WELROLOR.Lizenz.Lizenz).GetLizenzStringByKey(WELROLOR.Lizenz.Lizenz.enmLiz.transferinformationalcompany2)
                                lblKDInfo.Text = lblKDInfo.Text & CType(ldr.Item(1), WELROLOR.Lizenz.Lizenz).GetLizenzStringByKey(WELROLOR.Lizenz.Lizenz.enmLiz.transferinformationalcompany3)
                            End If
                        End If
                    Next
                    If iLic = 0 Then
                        lblKDInfo.Text = "Keine gültige Lizenzdatei" & Environment.NewLine & "Bitte nutzen Sie die Lizenz CD!"
                        TdAssist1.ForwardEnabled = False
                    Else
                        TdAssist1.ForwardEnabled = True
                    End If
                Else
                    lblKDInfo.Text = "Keine gültige Lizenzdatei"
                    TdAssist1.ForwardEnabled = False
                End If
                lblLicFailure.Text = mstrLicFailure
                Me.Refresh()
                AddLog("Lizenzdaten:" & Environment.NewLine & lblKDInfo.Text)
                ' A recorded license failure message blocks Forward even when valid licenses were
                ' counted above.
                If mstrLicFailure.Length <> 0 Then
                    TdAssist1.ForwardEnabled = False
                End If
            Case 3
                'MODUL Installationsvorbereitung
                'gehe in diesem Zustand immer zurück zum letzten, da jeder auswahlschritt eine Tiefere suche nach sich zicht!
                If way = tdAssistent.tdAssist.eChangedWay.Backward Then

                    ' Reached by going back from step 4: this step only does work going forward,
                    ' so it passes straight on to the step before it.
                    TdAssist1.BackStep()
                Else
                    lblInstallationsvorbereitung.Font = GetFont(True)
                    lblProgrammauswahl.Font = GetFont(False)
                    lblInstall.Font = GetFont(False)
                    lblCheckstate.Text = moLanguage.Translatetext("Suche Installierte Lizenzen, bitte warten")
                    ' Progress jumps through the fixed values 10, 33, 66, 98 and 100 as the stages
                    ' below finish; all of it runs on the form's thread.
                    prgCheckState.Value = 10
                    Me.Refresh()
                    If CheckLizenz() Then

                        'einen installierten lizenz check gibt es nicht! hier muss alles noch einmal gemacht werden!
                        lblCheckstate.Text = moLanguage.Translatetext("Es wurden installierte Lizenzen gefunden, suche nach installierten Programmen")
                        prgCheckState.Value = 33

                        ' The installable program list goes into modsProgrammsCanInstall, while
                        ' the view is filled from modsProgramms together with that list's programs
                        ' table.
                        modsProgrammsCanInstall = SearchInstalledProgramms()
                        prgCheckState.Value = 66

                        ' Without a license, or without a first table in modsProgramms, the view
                        ' gets Nothing instead of the installable list.
                        If modsProgramms.Tables.Count <> 0 Then
                            If modsProgramms.Tables(0) IsNot Nothing Then
                                FillProgrammView(Me.modsProgramms, modsProgrammsCanInstall.Tables.Item("programs"))

                            Else
                                FillProgrammView(Me.modsProgramms, Nothing)
                            End If
                        Else
                            FillProgrammView(Me.modsProgramms, Nothing)
                        End If
                    Else
                        FillProgrammView(Me.modsProgramms, Nothing)
                    End If

                    lblCheckstate.Text = moLanguage.Translatetext("Prüfe nach neuen Versionen im WELROLOR Downloadbereich")
                    prgCheckState.Value = 98
                    ' The internet group is shown when a newer patch level exists online or when
                    ' the medium lacks its install folders.
                    gpInetInstall.Visible = CheckInternetInstallation()
                    prgCheckState.Value = 100

                    ' Advances on its own, so the user lands on step 4 with the program view
                    ' already filled.
                    TdAssist1.NextStep()
                End If
            Case 4
                lblInstallationsvorbereitung.Font = GetFont(False)
                lblProgrammauswahl.Font = GetFont(True)
                lblInstall.Font = GetFont(False)
            Case 5
                ' Like step 3 this is a transit step: backward skips it, forward runs SysCheck and
                ' moves on.
                If way = tdAssistent.tdAssist.eChangedWay.Backward Then
                    TdAssist1.BackStep()
                Else


                    lblInstallationsvorbereitung.Font = GetFont(False)
                    lblProgrammauswahl.Font = GetFont(True)
                    lblInstall.Font = GetFont(False)
                    ' Refresh and DoEvents paint the new fonts before SysCheck holds the form's
                    ' thread.
                    Me.Refresh()
                    Application.DoEvents()
                    SysCheck()
                    TdAssist1.NextStep()
                End If
            Case 6
                lblInstallationsvorbereitung.Font = GetFont(False)
                lblProgrammauswahl.Font = GetFont(True)
                lblInstall.Font = GetFont(False)
                ' Builds the summary from modtInstall in row order: a row with Programmnameteil
                ' becomes a tab-indented line under the current heading, any other row starts a
                ' new block with a blank line and its Programmname. For rows A, part x, part y the
                ' text reads: the header line, a blank line, A, then x and y each after a tab.
                txtZusammenfassung.Text = "Zu installierende Komponenten:" & Environment.NewLine
                Dim ldr As DataRow
                For Each ldr In modtInstall.Rows
                    If ldr.Item("Programmnameteil").ToString.Length <> 0 Then
                        txtZusammenfassung.Text &= vbTab & ldr.Item("Programmnameteil") & Environment.NewLine
                    Else
                        txtZusammenfassung.Text &= Environment.NewLine
                        txtZusammenfassung.Text = txtZusammenfassung.Text & ldr.Item("Programmname") & Environment.NewLine
                    End If
                Next
                AddLog("Zu Installierende Komponenten:" & txtZusammenfassung.Text)
            Case 7
                lblInstallationsvorbereitung.Font = GetFont(False)
                lblProgrammauswahl.Font = GetFont(False)
                lblInstall.Font = GetFont(True)

                'Programme installieren!
                TdAssist1.ForwardEnabled = False
                TdAssist1.BackwardEnabled = False
                lblEnd.Enabled = False
                ' Navigation and lblEnd stay locked while InstallDVD runs and are unlocked in
                ' Finally whether it completed or threw.
                Try
                    InstallDVD()
                Catch ex As Exception
                    ' Errors are logged and shown but not rethrown, so the wizard still advances
                    ' to the final step below.
                    AddLog("Installationen Fehlerbedingt beendet:" & Environment.NewLine & ex.Message)
                    MsgBox("Die Installation wurde wegen eines Fehlers abgebrochen:" & Environment.NewLine & ex.Message)
                Finally
                    TdAssist1.ForwardEnabled = True
                    TdAssist1.BackwardEnabled = True
                    lblEnd.Enabled = True

                End Try
                TdAssist1.NextStep()
        End Select
    End Sub
    Private Sub StartCheckWindowsUpdates()
        ' The check reports from its own thread; the controls are changed on the form's thread.
        If InvokeRequired Then
            ' Reposts itself onto the form's thread and returns; the body below then runs only on
            ' that thread.
            BeginInvoke(New MethodInvoker(AddressOf StartCheckWindowsUpdates))
            Exit Sub
        End If
        ' CheckForIllegalCrossThreadCalls is a shared property of Control, so this switch applies
        ' to every control in the process until it is set back at the end.
        Control.CheckForIllegalCrossThreadCalls = False

        ' Locks Forward while the check runs and raises the wait group above the step content.
        TdAssist1.ForwardButton.Enabled = False
        TdAssist1.ForwardEnabled = False
        gpWinUpdateCheck.Visible = True
        gpWinUpdateCheck.BringToFront()
        Control.CheckForIllegalCrossThreadCalls = True

    End Sub
    Private Sub EndCheckWIndowsUpdates(ByVal bAviable As Boolean)
        If InvokeRequired Then
            ' Carries the result along when reposting to the form's thread.
            BeginInvoke(New Action(Of Boolean)(AddressOf EndCheckWIndowsUpdates), bAviable)
            Exit Sub
        End If
        Control.CheckForIllegalCrossThreadCalls = False
        ' Defaults to the translation key for updates being available and switches to the other
        ' key when bAviable is False.
        Dim strText As String = "winupdateaviable"
        gpWinUpdateCheck.Visible = False
        If bAviable = False Then
            strText = "winupdatenotaviable"
        End If

        lblWinUpdateInfo.Text = moLanguage.Translatetext(strText)

        ' Forward becomes possible only when this flag is set and the antivirus notice checkbox is
        ' ticked; it is recomputed here because the checkbox may have been ticked while the check
        ' ran.
        mblnWinUpdateCheckErfolgt = True
        TdAssist1.ForwardButton.Enabled = chkAntivirusInfoGelesen.Checked And mblnWinUpdateCheckErfolgt
        TdAssist1.ForwardEnabled = chkAntivirusInfoGelesen.Checked And mblnWinUpdateCheckErfolgt

        Control.CheckForIllegalCrossThreadCalls = True

    End Sub
    'Prüfen ob die Lizenz für die CD vorgesehen ist
    Private Function LicIsForCD(ByVal olic As WELROLOR.Lizenz.Lizenz) As Boolean
        ' Returns True when the CD's workgroup number is not above the license's maximum
        ' workgroup.
        Dim lngArbeitsgruppe As Integer = 0
        Dim strMaxArbeitsgruppe As String = ""
        Dim bReturn As Boolean = False
        Try
            ' Only the last row of modtCD counts; with no rows the workgroup stays 0.
            For Each dr In modtCD.Rows
                lngArbeitsgruppe = dr(0)
            Next

            strMaxArbeitsgruppe = olic.GetLizenzStringByKey(WELROLOR.Lizenz.Lizenz.enmLiz.Maxworkgroup)

            ' Prüfen ob Lizenz ein sonderfall ist!
            If olic.GetLizenzStringByKey(WELROLOR.Lizenz.Lizenz.enmLiz.serial) = "22072" Then
                ' For this one serial the maximum is replaced by the CD's own workgroup, so the
                ' comparison below always passes.
                strMaxArbeitsgruppe = lngArbeitsgruppe
            End If

            ' A non-numeric maximum leaves the result False. Example: CD workgroup 3 with maximum
            ' "5" gives True, with "2" gives False. Any exception also yields False.
            If WELROLOR.Tools.clsVB6.IsNumeric(strMaxArbeitsgruppe) Then
                If Convert.ToInt64(lngArbeitsgruppe) <= Convert.ToInt64(strMaxArbeitsgruppe) Then
                    bReturn = True
                End If
            End If
        Catch ex As Exception

        End Try
        Return bReturn

    End Function
    Private Function CheckInternetInstallation() As Boolean

        Dim lngCDID As Integer = 0
        Dim lngCDPatchlevel As Integer = 0
        Dim lngInetPatchlevel As Integer = 0
        Dim strInetFiledat As String = ""
        Dim cHTTP As New WELROLOR.Network.clsHTTP
        ' The temp file name is built from the current time as an OLE date number, so successive
        ' calls get different names.
        Dim strTemp As String = WELROLOR.Tools.clsPath.Temp & "\" & Now.ToOADate.ToString & ".info"

        Dim dsVersioninfo As DataSet = New DataSet

        Try
            AddLog("Prüfe auf Internet aktualisierung")
            'eigentlich nur eine dr
            For Each dr In modtCD.Rows
                ' As in LicIsForCD the last row wins: column 0 is the CD id used in the download
                ' path, column 1 the medium's patch level.
                lngCDID = dr(0)
                lngCDPatchlevel = dr(1)
            Next

            ' The returned lines are joined without separators before being written to the temp
            ' file.
            For Each strInet As String In cHTTP.GetHTTPSite("http://download2.installer.example/webinstallation/" & lngCDID & "/DVDinfo.xml", New Collections.ArrayList(), True)
                strInetFiledat = strInetFiledat & strInet
            Next

            Dim swMessageSource As New StreamWriter(strTemp)
            swMessageSource.Write(strInetFiledat)
            swMessageSource.Close()

            If System.IO.File.Exists(strTemp) Then
                Dim xrsSettings As New System.Xml.XmlReaderSettings
                ' The XML is read with DTD processing prohibited and no resolver, so no DTD or
                ' external resource is processed.
                xrsSettings.DtdProcessing = System.Xml.DtdProcessing.Prohibit
                xrsSettings.XmlResolver = Nothing
                Using xrVersioninfo As System.Xml.XmlReader = System.Xml.XmlReader.Create(strTemp, xrsSettings)
                    dsVersioninfo.ReadXml(xrVersioninfo)
                End Using
                If dsVersioninfo.Tables.Count > 0 Then
                    For Each dr In dsVersioninfo.Tables(0).Rows
                        ' Column 1 of the last row of the first table becomes the online patch
                        ' level; if no table is read it stays 0 and the temp file is left in
                        ' place.
                        lngInetPatchlevel = dr(1)
                    Next

                    System.IO.File.Delete(strTemp)
                End If
            End If
            ' Example: medium patch level 4 against online 6 returns True; equal levels return
            ' False.
            If lngCDPatchlevel < lngInetPatchlevel Then
                AddLog("Im Internet ist eine aktuellere Version vorhanden, Meldung an Benutzer.")
                CheckInternetInstallation = True
            Else
                AddLog("Medium ist aktueller als die Internetversion")
            End If
            ' The folder names are appended directly to Main.StartupPath. When none of the three
            ' folders exist the medium counts as a web pack: the result is True and CheckBox1 is
            ' checked and locked.
            If System.IO.Directory.Exists(Main.StartupPath & "install") = False _
                AndAlso System.IO.Directory.Exists(Main.StartupPath & "require") = False _
                AndAlso System.IO.Directory.Exists(Main.StartupPath & "Treiber") = False Then
                mbWebPack = True
                CheckInternetInstallation = True
                CheckBox1.Checked = True
                CheckBox1.Enabled = False

            End If

        Catch ex As Exception
            ' Any download, file or XML failure returns False, overriding a True set before the
            ' error.
            AddLog("Fehler beim ermitteln der Internetversion: " & ex.Message)
            CheckInternetInstallation = False
        End Try

    End Function

End Class
