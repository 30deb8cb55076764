' Checks that the client program, the client-management library and a configuration file are
' present, shows each result as a row in a grid, and lets the user create the clients listed in
' that file only if all three pass. The load handler starts a timer whose tick makes the form
' visible and runs CheckSystem. CheckSystem appends one row per check to the shared table mdt and
' rebinds the grid after each row. It stores the configuration path in msKonfigFile and enables
' cmdConfigure only when every check succeeds; the click handler then reads that file, creates
' each client through COM objects and maps its network drive.
Imports WELROLOR.Tools

Public Class Form1

    ''' <summary>
    ''' Result table with the columns Status (image), Datei and Beschreibung; the grid is bound to
    ''' it.
    ''' </summary>
    Dim mdt As DataTable

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Running the checks from a 100 ms timer instead of here lets Load return first, so the
        ' window can appear before the checks run.
        Timer1.Interval = 100
        Timer1.Start()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Showing the form before the checks lets the user see each row as it is added.
        If Me.Visible = False Then Me.Visible = True
        CheckSystem()
    End Sub

    ''' <summary>
    ''' Set by CheckSystem and read by cmdConfigure_Click; the button is enabled only after this
    ''' file was found, so the path is set before any click.
    ''' </summary>
    Private msKonfigFile As String = ""
    Private Sub CheckSystem()
        Dim bEntryError As Boolean = False
        Dim bOk_X5 As Boolean
        Dim bOk_Mandant As Boolean
        Dim bOk_Konfig As Boolean

        bOk_X5 = False
        bOk_Mandant = False
        bOk_Konfig = False

        Try

            ' The table is built only on the first run and then kept, so later runs append rows to
            ' the same table.
            If mdt Is Nothing Then
                mdt = New DataTable("CheckSystem")
                mdt.Columns.Add("Status", GetType(Image))
                mdt.Columns.Add("Datei", GetType(String))
                mdt.Columns.Add("Beschreibung", GetType(String))
            End If

            Dim eCheck As eFileState
            Dim dr As DataRow

            eCheck = CheckProgramm("WELROLOR X5", clsPath.ProgrammFiles & "\WELROLOR\X5ProPlus\WELROLORProPlusX5.exe", 3, 0, 510)

            dr = mdt.NewRow
            dr(1) = "WELROLOR X5"
            Select Case eCheck

                Case eFileState.FalscheVersion
                    ' In every row, image 0 marks a failed check and image 1 a passed one.
                    dr(0) = imgState.Images(0)
                    dr(2) = "WELROLOR X5 ProPlus benötigt ein Update für eine automatisierte Clientkonfiguration"

                Case eFileState.NichtVorhanden
                    dr(0) = imgState.Images(0)
                    dr(2) = "WELROLOR X5 ProPlus muss installiert werden"

                Case eFileState.OK
                    dr(0) = imgState.Images(1)
                    dr(2) = "WELROLOR X5 ProPlus ist installiert"
                    bOk_X5 = True
            End Select
            mdt.Rows.Add(dr)
            UpdateDatagrid()

            ' With the minimum 1,7,0, any file from version 1.7 on counts as OK, because a
            ' private part is never below 0.
            eCheck = CheckProgramm("Mandantendaten", clsPath.SystemOrdner & "\td_mandant.dll", 1, 7, 0) ' Mandantenverwaltung ist ja PP32 nachdem letzten Update

            dr = mdt.NewRow
            dr(1) = "Mandantenverwaltung"
            Select Case eCheck

                Case eFileState.FalscheVersion
                    dr(0) = imgState.Images(0)
                    dr(2) = "WELROLOR X5 ProPlus benötigt ein Update für eine automatisierte Clientkonfiguration"

                Case eFileState.NichtVorhanden
                    dr(0) = imgState.Images(0)
                    dr(2) = "WELROLOR X5 ProPlus muss installiert werden"

                Case eFileState.OK
                    dr(0) = imgState.Images(1)
                    dr(2) = "WELROLOR X5 ProPlus ist installiert"
                    bOk_Mandant = True
            End Select
            mdt.Rows.Add(dr)
            UpdateDatagrid()

            dr = mdt.NewRow
            ' A startup path that already ends in a backslash, such as a drive root, would
            ' otherwise get a doubled separator.
            If Application.StartupPath.EndsWith("\") Then
                msKonfigFile = Application.StartupPath & "welrolorX5Config.xml"
            Else
                msKonfigFile = Application.StartupPath & "\welrolorX5Config.xml"
            End If
            If System.IO.File.Exists(msKonfigFile) Then
                dr(1) = "Konfigurationsdatei"
                dr(0) = imgState.Images(1)
                dr(2) = "Konfigurationsdaten vorhanden"
                bOk_Konfig = True
            Else
                dr(1) = "Konfigurationsdatei"
                dr(0) = imgState.Images(0)
                dr(2) = "Konfigurationsdaten konnte nicht gefunden werden"
            End If
            ' The timer is stopped only once this point is reached, so until then each tick runs
            ' CheckSystem again.
            Timer1.Enabled = False
            mdt.Rows.Add(dr)
            UpdateDatagrid()

            ' All three flags are plain Booleans set above, so a single failed check keeps the
            ' button disabled and shows the hint.
            If bOk_X5 And bOk_Mandant And bOk_Konfig Then
                cmdConfigure.Enabled = True
            Else
                lblinfo.Text = "Ihr System erfüllt nicht die mind. Anforderungen zum erstellen von Mandanten," & Environment.NewLine & "bitte korrigieren Sie die oben vermerkten Fehler und versuchen es später erneut!"
                cmdConfigure.Enabled = False
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Returns OK, FalscheVersion or NichtVorhanden for the file at Datei, judged by its file
    ''' version against the given minimum.
    ''' </summary>
    Private Function CheckProgramm(ByVal Programmname As String, ByVal Datei As String _
                            , ByVal minMajor As Integer, ByVal minMinor As Integer, ByVal minPrivate As Integer) As eFileState
        Dim f As System.IO.FileInfo = Nothing
        ' NichtVorhanden is the default, so an exception before any branch assigns a state returns
        ' it.
        Dim eState As eFileState = eFileState.NichtVorhanden
        Dim VersionInfo As FileVersionInfo

        Try

            f = New System.IO.FileInfo(Datei)
            If f.Exists Then
                VersionInfo = FileVersionInfo.GetVersionInfo(f.FullName)
                ' Major, minor and private part are compared in that order; a later part counts
                ' only when the earlier ones equal the minimum. With 3,0,510, versions 3.0.509
                ' and 2.9.600 give FalscheVersion, while 3.0.510, 3.1.0 and 4.0.100 give OK.
                If VersionInfo.FileMajorPart >= minMajor Then
                    If VersionInfo.FileMajorPart = minMajor And VersionInfo.FileMinorPart <= minMinor Then
                        If VersionInfo.FileMinorPart = minMinor And VersionInfo.FilePrivatePart >= minPrivate Then
                            eState = eFileState.OK
                        Else
                            eState = Form1.eFileState.FalscheVersion
                        End If
                    Else
                        eState = eFileState.OK
                    End If
                Else
                    eState = Form1.eFileState.FalscheVersion
                End If
            Else
                eState = Form1.eFileState.NichtVorhanden
            End If
        Catch ex As Exception

        End Try

        Return eState

    End Function

    ''' <summary>
    ''' True converts to -1 and False to 0, so the three members have the distinct values -1, 0 and
    ''' 1.
    ''' </summary>
    Private Enum eFileState
        OK = True
        NichtVorhanden = False
        FalscheVersion = 1
    End Enum

    Private Sub UpdateDatagrid()
        ' Clearing the source first forces the grid to rebind and regenerate its columns, so the
        ' newly added row appears.
        Me.DataGridView1.DataSource = Nothing
        DataGridView1.DataSource = mdt
        ' The last column, Beschreibung, holds the long messages and gets the fixed width of 400.
        DataGridView1.Columns(DataGridView1.ColumnCount - 1).Width = 400
        DataGridView1.Columns(0).Width = imgState.Images(0).Width
        DataGridView1.Columns(0).Name = ""
        ' Refresh repaints at once, because the checks run inside the tick handler without
        ' returning to the message loop.
        Me.Refresh()
    End Sub

    Private Sub cmdConfigure_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdConfigure.Click


        Dim myDS As New System.Data.DataSet
        ' Both objects are late-bound COM objects created by ProgID, so their members are resolved
        ' only at run time.
        Dim myMandantenDialog As Object = CreateObject("TD_Mandant.clsMandantenDialog")
        Dim myMandantendaten As Object = CreateObject("TD_Mandant.clsMandantenDaten")
        Dim dt As DataTable
        Dim dr As DataRow

        ' ReadXml infers the tables from the XML, and every row of every table is processed in
        ' order.
        myDS.ReadXml(msKonfigFile)

        For Each dt In myDS.Tables

            For Each dr In dt.Rows

                ' Rows with fewer than seven columns are skipped; the seven fields read below are
                ' dbName, sqlpw, sqlserver, sqluser, Mandantname, Laufwerk and UNCPath.
                If dr.Table.Columns.Count >= 7 Then
                    ' The same data object is reused for every row, each property being
                    ' overwritten before CreateMandant is called.
                    myMandantendaten.DBName = dr("dbName")
                    myMandantendaten.DBPassword = dr("sqlpw")
                    myMandantendaten.DBServerName = dr("sqlserver")
                    myMandantendaten.DBUser = dr("sqluser")
                    myMandantendaten.MandantenName = dr("Mandantname")
                    ' A client that cannot be created stops the configuration before its drive is
                    ' mapped, and the window stays open.
                    If Not myMandantenDialog.CreateMandant(myMandantendaten, "PP32") Then
                        MessageBox.Show("Der Mandant " & dr("Mandantname") & " konnte nicht angelegt werden:" & Environment.NewLine & myMandantenDialog.LastErrorMsg)
                        Exit Sub
                    End If
                    ' The drive letter in Laufwerk is mapped to the share in UNCPath only after
                    ' its client was created.
                    WELROLOR.Network.clsNetwork.MapNetworkDevice(dr("Laufwerk"), dr("UNCPath"))
                End If

            Next
        Next

        MessageBox.Show("Die Konfiguration ist beendet, starten Sie bitte nun X5")
        ' The application ends only after every row was handled without a failed CreateMandant.
        Application.Exit()
    End Sub

    Private Sub cmdAbort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbort.Click
        ' The application closes only on a Yes; No keeps the window open.
        If MsgBox("Möchten Sie die WELROLOR X5 Clientkonfiguration wirklich beenden?", MsgBoxStyle.YesNo, "WELROLOR X5.Clientkonfiguration") = MsgBoxResult.Yes Then
            Application.Exit()
        End If
    End Sub
End Class
