' Builds the data behind the program-selection screen and finds the licence that governs it.
' GetAdditional expands a program's mandatory add-ons recursively into a flat table.
' GetInstallParameter returns the command-line parameters for one setup row. FillProgrammView
' fills trvProgramsToInstall in two passes, licensed programs first and then freely choosable
' programs from the media, and calls FillProgrammViewNodeOptional to hang licensed optional
' add-ons under each node. CheckLizenz must run before the tree is filled, because it stores the
' newest licence in modtLizenzen, which the tree code reads.
Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Load Data for Screens"


    ''' <summary>
    ''' Returns every non-optional add-on of ProgID from modsProgramms, depth first: each add-on row
    ''' is followed at once by the rows of its own add-ons. The local counter rises once per
    ''' mandatory additional row and once per nested row copied in, but copied rows keep the ID the
    ''' nested call gave them. Example: if A needs B and C, and B needs D, then B gets 1, D keeps
    ''' its inner 1 while the counter moves to 2, and C gets 3. On any exception the error is shown
    ''' and the rows built so far are returned.
    ''' </summary>
    Private Function GetAdditional(ByVal ProgID As Long) As DataTable
        Dim NewRow As DataRow
        Dim dt As New DataTable
        dt.Columns.Add("ID", GetType(Long))
        dt.Columns.Add("ProgID", GetType(String))
        dt.Columns.Add("Programmname", GetType(String))
        dt.Columns.Add("Programmnameteil", GetType(String))
        dt.Columns.Add("installer", GetType(String))
        dt.Columns.Add("parameter", GetType(String))
        dt.Columns.Add("eachmandant", GetType(Boolean))

        Dim dtRekursivData As DataTable
        Dim id As Integer
        Dim rowadditionals() As DataRow
        Try
            rowadditionals = modsProgramms.Tables("additional").Select("progid=" & ProgID)
            For Each rowadditional As DataRow In rowadditionals
                If rowadditional("optional") = False Then
                    id += 1
                    ' Several program rows can share one addid; each one gets the same ID value.
                    Dim rowprograms() As DataRow = modsProgramms.Tables("programs").Select("progid= " & rowadditional("addid"))
                    For Each rowprogram As DataRow In rowprograms
                        NewRow = dt.NewRow
                        NewRow(0) = id
                        NewRow(1) = rowprogram(0)
                        NewRow(2) = rowprogram("programname")
                        NewRow(3) = ""
                        ' The setup path in the program row is relative, so it is joined to
                        ' StartupPath() to make the installer path.
                        NewRow(4) = StartupPath() & rowprogram("setuppath")
                        NewRow(5) = ""
                        NewRow("eachmandant") = rowprogram("eachmandant")

                        dt.Rows.Add(NewRow)
                        ' Recursion on the add-on's own progid pulls in its mandatory add-ons; the
                        ' copied rows are placed directly after their parent row.
                        dtRekursivData = GetAdditional(rowprogram(0))
                        For Each Rekrow As DataRow In dtRekursivData.Rows
                            id += 1
                            NewRow = dt.NewRow
                            NewRow(0) = Rekrow(0)
                            NewRow(1) = Rekrow(1)
                            NewRow(2) = Rekrow(2)
                            NewRow(3) = Rekrow(3)
                            NewRow(4) = Rekrow(4)
                            NewRow(5) = Rekrow(5)
                            NewRow("eachmandant") = Rekrow("eachmandant")
                            dt.Rows.Add(NewRow)
                        Next
                    Next
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Starts from the row's own Parameter value, or an empty string when it is DBNull or the
    ''' column is missing. For two progid values it replaces that value with a fixed silent-install
    ''' string that points to a configuration file under StartupPath()\require. Any exception is
    ''' swallowed, so the caller always gets a string.
    ''' </summary>
    Private Function GetInstallParameter(ByVal dr As DataRow) As String
        Dim param As String = ""
        Try
            If dr IsNot Nothing Then
                Try
                    If (Not TypeOf dr("Parameter") Is DBNull) Then param = dr("Parameter")
                Catch ex As Exception

                End Try

                ' VB Case blocks do not fall through, so the "mssqle2008cl" branch leaves param
                ' unchanged.
                Select Case dr("progid").ToString.ToLower
                    Case "mssqle2008cl"
                    Case "2"

                        param = " /Q /CONFIGURATIONFILE=""" & StartupPath() & "\require\SQLEXPR_x86_DEU.ini"" /instancename=""TERRAX5"" /sapwd=""<SA_PASSWORD>"""
                    Case "36"

                        param = " /Q /CONFIGURATIONFILE=""" & StartupPath() & "\require\SQLEXPR_x64_DEU.ini"" /instancename=""TERRAX5"" /sapwd=""<SA_PASSWORD>"""
                End Select

            End If


            For Each drLic As DataRow In GetLicenseTable.Rows
                If Not TypeOf drLic(1) Is DBNull Then
                    If CType(drLic(1), WELROLOR.Lizenz.Lizenz).GetLizenzStringByKey(dr("")).ToLower.StartsWith("j") Then

                    End If
                End If

            Next
        Catch ex As Exception

        End Try
        Return param
    End Function

    ''' <summary>
    ''' Rebuilds the tree from scratch. The first pass takes licensed programs from
    ''' dtLicensedPrograms, and their nodes end up at the top level of the tree. The second pass
    ''' adds programs from the media that are choosable but not licensed. Each node's Tag holds the
    ''' progid, which FillProgrammViewNodeOptional uses to find the node's optional add-ons.
    ''' </summary>
    Private Sub FillProgrammView(ByVal dsProgrammsOnCD As DataSet, Optional ByVal dtLicensedPrograms As DataTable = Nothing)
        Dim nodeProgramm As TreeNode = Nothing
        Dim nodeRestriktion As TreeNode = Nothing
        Dim subnode As TreeNode
        Dim Text As String
        Dim bCheckChoose As Boolean = False
        Dim bHasLic As Boolean = False
        Dim bNoUpdate As Boolean = False
        Dim bNoUpdateAllowed As Boolean = False
        Dim bOSIsOK As Boolean = False

        trvProgramsToInstall.Nodes.Clear()
        If Not dtLicensedPrograms Is Nothing Then
            ' The bare column name as a filter selects the rows whose isinstalled is true. When
            ' none match, this is treated as a first installation, and every licensed node with a
            ' non-zero lid starts checked.
            If dtLicensedPrograms.Select("isinstalled").Length = 0 Then bNoUpdateAllowed = True
            nodeProgramm = New TreeNode(moLanguage.Translatetext("Lizensierte Programme"))
            ' Only rows with a licence and a real progid are shown, ordered by licence number,
            ' then name, then installed state.
            For Each rowProgramm As DataRow In dtLicensedPrograms.Select("progid<>0 AND HasLic=true", "licensenumber,programname,IsInstalled")


                'Only check if this program will be shown if OS is OK
                bOSIsOK = False
                ' A program with neither flag set runs on any system. Otherwise a true only32
                ' passes only on a 32-bit system and a true only64 only on a 64-bit one. Example:
                ' only32 = False with only64 DBNull leaves bOSIsOK False, so the program is
                ' hidden.
                If TypeOf rowProgramm("only32") Is DBNull And TypeOf rowProgramm("only64") Is DBNull Then
                    bOSIsOK = True
                Else
                    If Not TypeOf rowProgramm("only32") Is DBNull Then
                        If rowProgramm("only32") And Not Is64BitSystem() Then bOSIsOK = True
                    End If
                    If Not TypeOf rowProgramm("only64") Is DBNull Then
                        If rowProgramm("only64") And Is64BitSystem() Then bOSIsOK = True
                    End If
                End If

                If bOSIsOK Then


                    Text = rowProgramm("programname")

                    If rowProgramm("isInstalled") Then
                        ' A DBNull noupdate is written back into the row as False, so the Boolean
                        ' test below cannot fail on DBNull.
                        If TypeOf rowProgramm("noupdate") Is DBNull Then rowProgramm("noupdate") = False
                        Text = Text & " (Update)"
                        ' Installed programs are never pre-checked as updates; uninstalled ones
                        ' are pre-checked when they carry a licence.
                        bCheckChoose = False
                        bNoUpdate = False
                        If rowProgramm("noupdate") Then
                            bNoUpdate = True

                        End If
                    Else
                        bCheckChoose = rowProgramm("haslic")
                    End If

                    ' Both an empty string and 0 mean that no restriction node is shown.
                    If Not rowProgramm("restriktion") = "" Then
                        If Not rowProgramm("restriktion") = 0 Then
                            nodeRestriktion = New TreeNode(moLanguage.Translatetext("Restriktion") & ": " & rowProgramm("Restriktion"))
                        Else
                            nodeRestriktion = Nothing
                        End If
                    Else
                        nodeRestriktion = Nothing
                    End If


                    subnode = New TreeNode(Text)
                    subnode.Tag = rowProgramm("progid")
                    ' A row with lid 0 starts unchecked. The only exception is the two server
                    ' entries matched by exact text below, whose check depends on the first
                    ' licence loaded by CheckLizenz.
                    If Not rowProgramm("lid") = 0 Then
                        subnode.Checked = bCheckChoose Or bNoUpdateAllowed
                    Else
                        subnode.Checked = False
                        If Text = "MS SQL Server 2014 Express Edition" Or Text = "MS SQL Server 2014 Express (64Bit) Edition" Then
                            If modtLizenzen.Rows.Count Then
                                If Not modtLizenzen.Rows(0) Is Nothing Then
                                    Dim lizenz As WELROLOR.Lizenz.Lizenz = modtLizenzen.Rows(0).Item(1)
                                    Dim strStandard As String = lizenz.GetLizenzStringByKey(WELROLOR.Lizenz.Lizenz.enmLiz.mue_WELROLOR_StandardEdition)
                                    Dim strEtika As String = lizenz.GetLizenzStringByKey(WELROLOR.Lizenz.Lizenz.enmLiz.mueLiz_MobileEtikaEditor)
                                    ' Either licence key containing "j" in any case counts as
                                    ' licensed. The server is pre-checked only when it is not
                                    ' installed yet, and each outcome is logged.
                                    If strStandard.ToLower.Contains("j") Or strEtika.ToLower.Contains("j") Then
                                        If Not rowProgramm("IsInstalled") Then
                                            AddLog("Setzte SQL Server zum Installieren, da X5 oder X5.Etika in der Lizenz vorhanden ist und aktuell nicht installiert ist." & WELROLOR.Tools.clsPath.WELROLORLicensePath)
                                            subnode.Checked = True
                                        Else
                                            AddLog("SQL Server nicht mitinstallieren: SQL Server bereits installiert" & WELROLOR.Tools.clsPath.WELROLORLicensePath)
                                            subnode.Checked = False
                                        End If
                                    Else
                                        AddLog("SQL Server nicht mitinstallieren: Lizenz für X5 oder X5.Etika nicht vorhanden." & WELROLOR.Tools.clsPath.WELROLORLicensePath)
                                        subnode.Checked = False
                                    End If
                                Else
                                    AddLog("SQL Server nicht mitinstallieren: Keine Lizenz angegeben (II)" & WELROLOR.Tools.clsPath.WELROLORLicensePath)
                                    subnode.Checked = False
                                End If
                            Else
                                AddLog("SQL Server nicht mitinstallieren: Keine Lizenz angegeben (I)" & WELROLOR.Tools.clsPath.WELROLORLicensePath)
                                subnode.Checked = False
                            End If
                        End If
                    End If


                    ' Optional add-ons are attached before the restriction node, so the
                    ' restriction appears as the last child.
                    Call FillProgrammViewNodeOptional(subnode, dsProgrammsOnCD)

                    If Not nodeRestriktion Is Nothing Then
                        subnode.Nodes.Add(nodeRestriktion)
                    End If


                    ' Installed programs marked noupdate are left out entirely instead of being
                    ' shown as an update.
                    If Not (subnode.Text.Contains("Update") And bNoUpdate) Then
                        nodeProgramm.Nodes.Add(subnode)
                    End If
                End If
            Next
        End If


        ' The licensed nodes are moved to the root of the tree, so the "Lizensierte Programme"
        ' node itself never appears.
        If Not nodeProgramm Is Nothing Then
            For Each actNode As TreeNode In nodeProgramm.Nodes
                trvProgramsToInstall.Nodes.Add(actNode)
            Next
        End If

        nodeProgramm = New TreeNode("Lizensierte Programme")
        ' The programs of the CD carry no licence restriction.
        nodeRestriktion = Nothing

        ' A media program is offered on its own only if it is choosable. When a licensed list
        ' exists, it must also be absent from that list and not be an add-on of any other program;
        ' add-ons are reached through their parents instead.
        For Each rowProgramm As DataRow In dsProgrammsOnCD.Tables("programs").Rows
            If Not dtLicensedPrograms Is Nothing Then
                If dtLicensedPrograms.Select("progid= " & rowProgramm("progid")).Length = 0 Then
                    If dsProgrammsOnCD.Tables("additional").Select("addid=" & rowProgramm("progid")).Length = 0 Then
                        If rowProgramm("chooseable") = True Then bHasLic = True Else bHasLic = False
                    Else
                        bHasLic = False
                    End If
                Else
                    bHasLic = False
                End If
            Else
                If rowProgramm("chooseable") = True Then bHasLic = True Else bHasLic = False
            End If
            If bHasLic Then
                Text = rowProgramm("programname")

                subnode = New TreeNode(Text)
                subnode.Tag = rowProgramm("progid")
                Call FillProgrammViewNodeOptional(subnode, dsProgrammsOnCD)
                If Not nodeRestriktion Is Nothing Then
                    subnode.Nodes.Add(nodeRestriktion)
                End If

                trvProgramsToInstall.Nodes.Add(subnode)

            End If

        Next

        ' Everything is expanded so that the optional add-ons and restriction notes are visible
        ' without clicking.
        trvProgramsToInstall.ExpandAll()

    End Sub

    ''' <summary>
    ''' Recursively adds child nodes for the optional add-ons of parentnode.Tag. A child is created
    ''' only for an add-on whose licence value for the additional row's lid starts with "j" (case
    ''' ignored). One child is created for each licence row in modtLizenzen that qualifies. Any
    ''' exception is swallowed, so the tree may be partly filled.
    ''' </summary>
    Private Sub FillProgrammViewNodeOptional(ByRef parentnode As TreeNode, ByVal dsProgrammsOnCD As DataSet)
        Try
            Dim subnode As TreeNode
            Dim bNodeVisible As Boolean = False
            If Not parentnode Is Nothing Then
                ' The dataset must hold more than two tables before "additional" is looked up.
                If Not dsProgrammsOnCD Is Nothing AndAlso dsProgrammsOnCD.Tables.Count > 2 Then
                    If Not dsProgrammsOnCD.Tables("additional") Is Nothing Then
                        For Each rowAdditional As DataRow In dsProgrammsOnCD.Tables("Additional").Select("progid=" & parentnode.Tag & " AND optional = true")
                            bNodeVisible = False

                            For Each rowprograms As DataRow In dsProgrammsOnCD.Tables("programs").Select("progid=" & rowAdditional("addid"))
                                '########################
                                '#### Can it be installed AFTER a other Programm was installed
                                '#########################
                                If Not modsProgrammsCanInstall Is Nothing Then
                                    If Not modsProgrammsCanInstall.Tables(0) Is Nothing Then
                                        ' bNodeVisible comes from column 11 of the first matching
                                        ' row in modsProgrammsCanInstall. A missing row or a value
                                        ' that cannot be converted gives False, and False is the
                                        ' case that goes on to the licence check below.
                                        If modsProgrammsCanInstall.Tables(0).Select("progid = " & rowAdditional("addid")).Length Then
                                            Try
                                                bNodeVisible = Convert.ToBoolean(modsProgrammsCanInstall.Tables(0).Select("progid = " & rowAdditional("addid"))(0)(11))
                                            Catch ex As Exception
                                                bNodeVisible = False
                                            End Try
                                        Else
                                            bNodeVisible = False
                                        End If
                                    End If
                                End If
                                If Not bNodeVisible Then


                                    For Each drLicense As DataRow In modtLizenzen.Rows
                                        ' An empty string or "n" is rejected before Substring(0,
                                        ' 1), which would throw on an empty string.
                                        If Not CType(drLicense(1), WELROLOR.Lizenz.Lizenz).GetLizenzStringByKey(rowAdditional("lid")).ToLower = "n" And Not CType(drLicense(1), WELROLOR.Lizenz.Lizenz).GetLizenzStringByKey(rowAdditional("lid")).Length = 0 Then
                                            If CType(drLicense(1), WELROLOR.Lizenz.Lizenz).GetLizenzStringByKey(rowAdditional("lid")).ToLower.Substring(0, 1) = "j" Then
                                                subnode = New TreeNode(rowprograms("programname"))

                                                subnode.Tag = rowAdditional("addid")
                                                ' A child inherits the parent's check state, except
                                                ' that names containing tunnel, filial or online
                                                ' always start unchecked.
                                                subnode.Checked = parentnode.Checked

                                                If rowprograms("programname").ToString.ToLower.Contains("tunnel") Or rowprograms("programname").ToString.ToLower.Contains("filial") Or rowprograms("programname").ToString.ToLower.Contains("online") Then subnode.Checked = False


                                                ' Recursing before the child is added lets optional
                                                ' add-ons of optional add-ons appear at any depth.
                                                Call FillProgrammViewNodeOptional(subnode, dsProgrammsOnCD)

                                                parentnode.Nodes.Add(subnode)
                                            End If
                                        End If
                                    Next
                                End If
                            Next
                        Next
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Toolfunktionen"
    ''' <summary>
    ''' Collects every file named tdcnvdrv.sys from the licence folder, its immediate subfolders
    ''' (not deeper) and the system folders. It then loads the file with the latest LastWriteTime
    ''' into a licence object. Returns True only when that licence passes LicIsForCD. mstrLicFailure
    ''' is always left describing the outcome: empty on success, or a translated reason.
    ''' </summary>
    Private Function CheckLizenz() As Boolean
        Dim lic As WELROLOR.Lizenz.Lizenz
        Dim fInfo As FileInfo
        Dim diInfo As DirectoryInfo
        Dim bOK As Boolean = False
        Dim dt As DataTable
        Dim row As DataRow
        Try
            AddLog("Prüfe WELROLOR Lizenz Ordner " & WELROLOR.Tools.clsPath.WELROLORLicensePath)

            ' The folder is created when missing so that Directory.GetDirectories below does not
            ' throw.
            If Not Directory.Exists(CStr(WELROLOR.Tools.clsPath.WELROLORLicensePath)) Then
                AddLog("- Erstelle WELROLOR Lizenz Ordner " & WELROLOR.Tools.clsPath.WELROLORLicensePath)
                Directory.CreateDirectory(CStr(WELROLOR.Tools.clsPath.WELROLORLicensePath))
                AddLog("- Erstellen beendet")
            End If

            ' GetLicenseTable supplies the schema; column 1 holds the licence object that the tree
            ' code casts and queries.
            dt = GetLicenseTable()

            Dim dtInstalled As New DataTable("Installed license")
            dtInstalled.Columns.Add("File", GetType(String))
            dtInstalled.Columns.Add("Date", GetType(Date))

            AddLog("Prüfe WELROLOR Lizenz nach " & WELROLOR.Tools.clsPath.WELROLORLicensePath & "\tdcnvdrv.sys")
            If File.Exists(WELROLOR.Tools.clsPath.WELROLORLicensePath & "\tdcnvdrv.sys") Then

                AddLog(" - WELROLOR Lizenz Vorhanden (" & WELROLOR.Tools.clsPath.WELROLORLicensePath & "\tdcnvdrv.sys)")

                fInfo = New FileInfo(WELROLOR.Tools.clsPath.WELROLORLicensePath & "\tdcnvdrv.sys")
                row = dtInstalled.NewRow
                row("file") = fInfo.FullName
                row("date") = fInfo.LastWriteTime
                dtInstalled.Rows.Add(row)
            Else
                AddLog(" - Keine WELROLOR Lizenz Vorhanden (" & WELROLOR.Tools.clsPath.WELROLORLicensePath & "\tdcnvdrv.sys)")
            End If

            For Each strFolder As String In Directory.GetDirectories(CStr(WELROLOR.Tools.clsPath.WELROLORLicensePath))
                diInfo = New DirectoryInfo(strFolder)
                For Each fInfo In diInfo.GetFiles
                    AddLog("Prüfe WELROLOR Lizenz in " & diInfo.FullName)
                    If fInfo.Name.ToLower = "tdcnvdrv.sys" Then
                        AddLog(" - WELROLOR Lizenz Vorhanden (" & fInfo.FullName & ")")
                        fInfo = New FileInfo(fInfo.FullName)
                        row = dtInstalled.NewRow
                        row("file") = fInfo.FullName
                        row("date") = fInfo.LastWriteTime
                        dtInstalled.Rows.Add(row)
                    End If
                Next
            Next

            AddLog("Prüfe WELROLOR Lizenz in " & WELROLOR.Tools.clsPath.SystemOrdnerX64 & "\tdcnvdrv.sys")
            If File.Exists(WELROLOR.Tools.clsPath.SystemOrdnerX64 & "\tdcnvdrv.sys") Then
                fInfo = New FileInfo(WELROLOR.Tools.clsPath.SystemOrdnerX64 & "\tdcnvdrv.sys")
                row = dtInstalled.NewRow
                row("file") = fInfo.FullName
                row("date") = fInfo.LastWriteTime
                dtInstalled.Rows.Add(row)
            Else
                AddLog(" - Keine WELROLOR Lizenz in " & WELROLOR.Tools.clsPath.SystemOrdnerX64 & "\tdcnvdrv.sys")
            End If
            ' The second system folder is searched only when its path differs from the x64 one, so
            ' the same file is not listed twice.
            If Not WELROLOR.Tools.clsPath.SystemOrdner = WELROLOR.Tools.clsPath.SystemOrdnerX64 Then
                AddLog("Prüfe WELROLOR Lizenz in " & WELROLOR.Tools.clsPath.SystemOrdner & "\tdcnvdrv.sys")
                If File.Exists(WELROLOR.Tools.clsPath.SystemOrdner & "\tdcnvdrv.sys") Then

                    fInfo = New FileInfo(WELROLOR.Tools.clsPath.SystemOrdner & "\tdcnvdrv.sys")
                    row = dtInstalled.NewRow
                    row("file") = fInfo.FullName
                    row("date") = fInfo.LastWriteTime
                    dtInstalled.Rows.Add(row)
                Else
                    AddLog(" - Keine WELROLOR Lizenz in " & WELROLOR.Tools.clsPath.SystemOrdner & "\tdcnvdrv.sys")
                End If
            End If

            ' Comparison starts at OLE Automation date 0, so any real file date is later. Only a
            ' strictly later date replaces the current pick, so on equal dates the file found
            ' first wins.
            Dim dLastLicenseDate As Date = Date.FromOADate(0)
            Dim sLastLicense As String = ""

            If dtInstalled.Rows.Count Then

                For Each row In dtInstalled.Rows
                    If Convert.ToDateTime(row("Date")).ToOADate > dLastLicenseDate.ToOADate Then
                        sLastLicense = row("File")
                        dLastLicenseDate = row("Date")
                    End If
                Next
            Else
                AddLog(moLanguage.Translatetext("LIcNotFound"))
                mstrLicFailure = "Auf Ihrem System wurden keine Installierten Lizenzen gefunden!"
            End If

            If sLastLicense.Length Then
                AddLog("Nutze folgende Lizenz zur Installation:" & sLastLicense)
                lic = New WELROLOR.Lizenz.Lizenz

                lic.LizenzFile = sLastLicense

                row = dt.NewRow
                row(0) = ""
                row(1) = lic
                row(2) = lic.GetLizenzStringByKey(WELROLOR.Lizenz.Lizenz.enmLiz.mueLiz_licenceNumber)
                row(3) = ""

                ' The row is added only when LicIsForCD accepts the licence; otherwise dt stays
                ' without this row and only the failure text is set.
                If LicIsForCD(lic) Then
                    dt.Rows.Add(row)
                    bOK = True
                    mstrLicFailure = ""
                    ' A licence number equal to this literal is still accepted, but mstrLicFailure
                    ' is set to the text looked up under LicIsDemo.
                    If row(2) = "22072" Then
                        mstrLicFailure = moLanguage.Translatetext("LicIsDemo")
                    End If
                Else
                    mstrLicFailure = moLanguage.Translatetext("LicNotForThisCD")
                End If
            Else
                AddLog("Es wurden keine Installierten Lizenzen gefunden!")
                mstrLicFailure = moLanguage.Translatetext("LicNotFound")
            End If

            ' modtLizenzen is replaced even when no licence row was added, so later lookups see an
            ' empty table rather than an earlier result; if an exception occurs first, it keeps
            ' its previous value.
            modtLizenzen = Nothing
            modtLizenzen = dt

        Catch ex As Exception
            MsgBox("frm.CheckLizenz " & ex.Message)
        Finally
            lic = Nothing
            fInfo = Nothing
            diInfo = Nothing
            dt = Nothing
            row = Nothing
        End Try
        Return bOK
    End Function

#End Region

End Class
