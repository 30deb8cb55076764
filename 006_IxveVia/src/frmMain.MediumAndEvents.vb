' Builds the installer wizard's program list, license handling and page events. Program and medium
' data come from XML files beside the executable: GetProgrammsFromCD reads the program catalogue
' and GetCDInfo reads the medium info. SearchInstalledProgramms merges the catalogue held in
' modsProgramms with the license objects in modtLizenzen, detects existing installs through
' ProgramExist, and drives the progress bar from 33 to 66. getCDDate derives a reference date from
' the medium version, and the license checks compare maintenance dates against it. The remaining
' handlers gate the wizard's Forward button, copy a chosen license file into several folders,
' switch language, show contract dialogs, and log to a debug form only in debug mode.
Imports System.IO
Imports System.Xml
Imports System.Runtime.InteropServices
Imports WELROLOR.Tools
Imports WELROLOR
Imports WELROLOR.Network

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns a fresh DataSet shaped by BuildProgrammDataset, with one "programs" row for each
    ''' chooseable catalogue program that is not listed as an add-on. It needs modsProgramms and
    ''' modtLizenzen filled beforehand. If modsProgramms is Nothing, the result has the extra
    ''' columns but no rows.
    ''' </summary>
    Private Function SearchInstalledProgramms() As DataSet
        ' This phase of the progress bar covers 33 percent, starting at 33, so a full pass ends at
        ' 66.
        Dim intMAxpercent = 33
        Dim intUsedPercent = 0
        Dim oProgramsIso = BuildProgrammDataset()
        Dim drTarget As DataRow
        ' These columns extend the base schema with per-program install and license results.
        ' Column lookup by name ignores case when names are unique, so the later writes to
        ' "only32", "only64" and "haslic" reach "Only32", "Only64" and "HasLic".
        oProgramsIso.Tables("programs").Columns.Add("IsInstalled", GetType(Boolean))
        oProgramsIso.Tables("programs").Columns.Add("HasLic", GetType(Boolean))
        oProgramsIso.Tables("programs").Columns.Add("NurDemo", GetType(Boolean))
        oProgramsIso.Tables("programs").Columns.Add("restriktion", GetType(System.String))
        oProgramsIso.Tables("programs").Columns.Add("requireFor", GetType(System.String))
        oProgramsIso.Tables("programs").Columns.Add("AdditionalFor", GetType(System.String))
        oProgramsIso.Tables("programs").Columns.Add("Licensenumber", GetType(System.String))
        oProgramsIso.Tables("programs").Columns.Add("Only32", GetType(Boolean))
        oProgramsIso.Tables("programs").Columns.Add("Only64", GetType(Boolean))

        If modsProgramms IsNot Nothing Then


            For Each ProgramsRowArray In modsProgramms.Tables("programs").Select("chooseable=true")
                intUsedPercent += 1
                ' With 10 chooseable programs, the 4th gives 33 + 132 / 10 = 46.2, which is stored
                ' as 46, and the 10th gives 66. The body only runs when at least one row exists,
                ' so the divisor is never zero. The Select is re-run on every pass.
                prgCheckState.Value = 33 + ((intUsedPercent * intMAxpercent) / modsProgramms.Tables("programs").Select("chooseable=true").Length)
                Me.Refresh()
                ' DoEvents lets the form repaint and handle input during a long scan, so event
                ' handlers can run in the middle of this loop.
                Application.DoEvents()


                ' Programs whose progid appears as an Addid in the "additional" table are skipped
                ' entirely, so add-ons never get their own row.
                If modsProgramms.Tables("additional").Select("Addid = " & ProgramsRowArray("progid")).Length = 0 Then
                    drTarget = oProgramsIso.Tables("programs").NewRow
                    drTarget("progid") = ProgramsRowArray("progid")
                    drTarget("Programname") = ProgramsRowArray("Programname")
                    drTarget("installpath") = ProgramsRowArray("installpath")
                    drTarget("setuppath") = ProgramsRowArray("setuppath")
                    drTarget("programnameshort") = ProgramsRowArray("programnameshort")
                    drTarget("executable") = ProgramsRowArray("executable")
                    drTarget("parameter") = ProgramsRowArray("parameter")
                    drTarget("chooseable") = ProgramsRowArray("chooseable")
                    drTarget("lid") = ProgramsRowArray("lid")
                    drTarget("noUpdate") = ProgramsRowArray("noUpdate")
                    drTarget("only32") = ProgramsRowArray("only32")
                    drTarget("only64") = ProgramsRowArray("only64")
                    ' Defaults before detection: not installed, unlicensed, demo only. The license
                    ' block below may overwrite every one of these.
                    drTarget("HasLic") = False
                    drTarget("IsInstalled") = False
                    drTarget("HasLic") = False
                    drTarget("NurDemo") = True
                    drTarget("restriktion") = 0
                    drTarget("requireFor") = 0
                    drTarget("AdditionalFor") = 0
                    drTarget("Licensenumber") = 0
                    ' Both of these short names are probed under the folder name substituted below
                    ' instead of their own short name.
                    Dim EXEName As String = drTarget("programnameshort")
                    If drTarget("programnameshort") = "MSSQLE2008" Or drTarget("programnameshort") = "MSSQLE2008CL" Then
                        EXEName = "TERRAX5"
                    End If

                    ' The third column of the source row is used as a path pattern. A non-empty
                    ' result means a matching folder exists. ProgramExist is called a second time
                    ' to get the resolved path.
                    If ProgramExist(ProgramsRowArray(2), EXEName).Length Then
                        drTarget("IsInstalled") = True
                        ' Stores the resolved folder back into the shared catalogue row as well as
                        ' the result row, so later readers of modsProgramms see the concrete path
                        ' instead of the pattern.
                        ProgramsRowArray(2) = ProgramExist(ProgramsRowArray(2), EXEName)
                        drTarget("installpath") = ProgramsRowArray(2)
                    Else
                        drTarget("IsInstalled") = False
                    End If

                    ' A lid of 0 marks a program without license fees. Any other value is a key
                    ' looked up in each license object.
                    If Not ProgramsRowArray("lid") = 0 Then
                        ' Licenses are tried in table order. Once one sets HasLic to True, the
                        ' remaining rows are skipped. A row that sets HasLic and then clears it
                        ' again lets the next license row be evaluated.
                        For Each LizenzRow As DataRow In modtLizenzen.Rows
                            If Not drTarget("HasLic") = True Then
                                ' An empty string or "n" for this key means no license. The Length
                                ' test also keeps the Substring below from failing on an empty
                                ' string. VB's And evaluates both sides, which causes no error
                                ' here.
                                If Not (CType(LizenzRow(1), Lizenz.Lizenz).GetLizenzStringByKey(ProgramsRowArray("lid")).ToLower = "n") And CType(LizenzRow(1), Lizenz.Lizenz).GetLizenzStringByKey(ProgramsRowArray("lid")).Length Then
                                    ' A string starting with "j" grants the program. Any other
                                    ' non-empty text goes to the Else branch, which records the
                                    ' license number and restriction but leaves HasLic False.
                                    If CType(LizenzRow(1), Lizenz.Lizenz).GetLizenzStringByKey(ProgramsRowArray("lid")).ToLower.Substring(0, 1) = "j" Then
                                        drTarget("HasLic") = True
                                        ' A grant alone is not enough: maintenance must exist and
                                        ' must run at least until the medium date from getCDDate.
                                        ' Without maintenance, HasLic is reset to False.
                                        If CType(LizenzRow(1), Lizenz.Lizenz).HasWartung(ProgramsRowArray("lid")) Then
                                            AddLog("Wartung für Programm " & drTarget("Programname") & " vorhanden.")
                                            AddLog("- Wartung bis " & CType(LizenzRow(1), Lizenz.Lizenz).WartungBis(ProgramsRowArray("lid")).ToString)
                                            If CType(LizenzRow(1), Lizenz.Lizenz).WartungBis(ProgramsRowArray("lid")) >= getCDDate() Then
                                                drTarget("HasLic") = True
                                                AddLog("- Erlaubnis zur Installation(" & ProgramsRowArray("lid") & ")")
                                                ' The string under key 55 of the same license object
                                                ' becomes the row's license number.
                                                drTarget("Licensenumber") = CType(LizenzRow(1), Lizenz.Lizenz).GetLizenzStringByKey(55)
                                                drTarget("NurDemo") = False
                                                Dim dVersion = getversion()
                                                ' Even with valid maintenance, the grant is
                                                ' withdrawn when both hold: getversion reports Major
                                                ' above 6 or Minor above 3, and the medium date is
                                                ' at least a year old.
                                                If (dVersion.Major > 6 Or dVersion.Minor > 3) And (getCDDate() <= Date.Now.AddYears(-1)) Then
                                                    drTarget("HasLic") = False
                                                    AddLog("- Version kann nicht unter aktuellem Betriebsystem installiert werden.")
                                                End If
                                            Else
                                                drTarget("HasLic") = False
                                                AddLog("- Keine Erlaubnis zur Installation(" & ProgramsRowArray("lid") & ")")
                                            End If
                                        Else
                                            drTarget("HasLic") = False
                                            AddLog("Keine Wartung für Programm " & drTarget("Programname") & " vorhanden.")
                                        End If
                                        ' Any granted value other than exactly "j" is kept in
                                        ' lower case as the restriction text, for example "j2".
                                        ' Plain "j" stores 0.
                                        If Not (CType(LizenzRow(1), Lizenz.Lizenz).GetLizenzStringByKey(ProgramsRowArray("lid")).ToLower = "j") Then
                                            drTarget("restriktion") = CType(LizenzRow(1), Lizenz.Lizenz).GetLizenzStringByKey(ProgramsRowArray("lid")).ToLower
                                        Else
                                            drTarget("restriktion") = 0
                                        End If
                                        AddLog("Restriktion für Programm " & drTarget("Programname") & " " & drTarget("restriktion"))
                                    Else
                                        ' Reached for non-empty values that neither equal "n" nor
                                        ' start with "j". The program stays unlicensed, but its
                                        ' license number and restriction are still recorded, and
                                        ' NurDemo is cleared.
                                        AddLog("Keine Lizenz für Programm " & drTarget("Programname") & " vorhanden.")
                                        drTarget("HasLic") = False
                                        drTarget("Licensenumber") = CType(LizenzRow(1), Lizenz.Lizenz).GetLizenzStringByKey(55)
                                        If Not (CType(LizenzRow(1), Lizenz.Lizenz).GetLizenzStringByKey(ProgramsRowArray("lid")).ToLower = "j") Then
                                            drTarget("restriktion") = CType(LizenzRow(1), Lizenz.Lizenz).GetLizenzStringByKey(ProgramsRowArray("lid")).ToLower
                                        Else
                                            drTarget("restriktion") = 0
                                        End If
                                        drTarget("NurDemo") = False
                                    End If
                                Else
                                    AddLog("Keine Lizenz für Programm " & drTarget("Programname") & " vorhanden.")
                                    drTarget("HasLic") = False
                                End If
                            End If
                        Next
                    Else
                        ' Fee-free programs are treated as licensed, and their license number
                        ' holds a fixed text instead of a value from a license object.
                        AddLog("Programm " & drTarget("Programname") & " Lizenzgebührenfrei")
                        drTarget("haslic") = True
                        drTarget("Licensenumber") = "Lizenzkostenfrei"
                    End If
                    ' The add-on link is reset to 0 for every main program row. Add-ons never
                    ' reach this point because of the filter above.
                    drTarget("AdditionalFor") = 0

                    oProgramsIso.Tables("programs").Rows.Add(drTarget)

                End If

            Next


        End If
        Return oProgramsIso


    End Function

    ''' <summary>
    ''' Derives the reference date used in the maintenance checks. It starts from a base date and
    ''' adds Mediumversion minus 2 years: a Mediumversion of 5 adds three years, and 2 leaves the
    ''' base unchanged. With no rows, DBNull or a non-numeric version, the base date is returned as
    ''' is. The medium info is loaded into modtCD on first use and reused afterwards.
    ''' </summary>
    Private Function getCDDate() As Date
        Dim dtCreateDate As DateTime = "1/11/2000"
        If modtCD Is Nothing Then modtCD = GetCDInfo()
        If modtCD.Rows.Count Then
            If Not TypeOf (modtCD.Rows(0)("Mediumversion")) Is DBNull AndAlso clsVB6.IsNumeric(modtCD.Rows(0)("Mediumversion")) Then
                dtCreateDate = dtCreateDate.AddYears(modtCD.Rows(0)("Mediumversion") - 2)
            End If
        End If
        Return dtCreateDate
    End Function

    ''' <summary>
    ''' Resolves folder placeholders in RegularPath, then returns the existing folder it names, or
    ''' "" when nothing matches. Placeholder matching is case-sensitive, so only lower-case tokens
    ''' such as "%programfiles%" are replaced.
    ''' </summary>
    Private Function ProgramExist(ByVal RegularPath As String, Optional ByVal SearchInheritedFolder As String = "") As String
        Dim result As String = ""
        ' On a 64-bit system the program-files token maps to the x86 folder, and the system token
        ' maps to the x64 system folder.
        If clsWindows.Is64BitSystem() Then
            RegularPath = RegularPath.Replace("%programfiles%", clsPath.ProgrammFilesX86)
        Else
            RegularPath = RegularPath.Replace("%programfiles%", clsPath.ProgrammFiles)
        End If

        RegularPath = RegularPath.Replace("%desktop%", clsPath.Desktop)
        RegularPath = RegularPath.Replace("%commonapp%", clsPath.GemeinsameAnwendungsdaten)
        RegularPath = RegularPath.Replace("%commondoc%", clsPath.GemeinsameDokumente)
        RegularPath = RegularPath.Replace("%commonprogapp%", clsPath.GemeinsameProgrammdateien)
        If clsWindows.Is64BitSystem() Then
            RegularPath = RegularPath.Replace("%sys%", clsPath.SystemOrdnerX64)
        Else
            RegularPath = RegularPath.Replace("%sys%", clsPath.SystemOrdner)
        End If
        RegularPath = RegularPath.Replace("%temp%", clsPath.Temp)

        ' A trailing "*" means "search the subfolders of this folder". The existence check strips
        ' "\*", while the enumeration strips only "*" and keeps the trailing backslash.
        If RegularPath.EndsWith("*") Then
            If Directory.Exists(RegularPath.Replace("\*", "")) Then
                If SearchInheritedFolder.Length Then
                    For Each ZielDir In Directory.GetDirectories(RegularPath.Replace("*", ""))
                        ' The match is a case-insensitive substring test on the full subfolder
                        ' path, including the parent path. If several subfolders match, the last
                        ' one enumerated wins. If the parent path itself contains the search text,
                        ' every subfolder matches.
                        If ZielDir.ToLower.Contains(SearchInheritedFolder.ToLower) Then
                            result = ZielDir
                        End If
                    Next
                Else
                    ' A wildcard pattern without a search name shows the translated error text and
                    ' returns "".
                    MsgBox(moLanguage.Translatetext("parafailure"))
                End If

            End If
        Else
            If Directory.Exists(RegularPath) Then
                result = RegularPath
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Creates an empty schema for license entries. Column order matters: index 1 is the License
    ''' column holding Lizenz.Lizenz objects, and that is the index SearchInstalledProgramms casts.
    ''' </summary>
    Private Function GetLicenseTable() As System.Data.DataTable

        Dim oTable As New DataTable("License")
        oTable.Columns.Add("LicPath", GetType(String))
        oTable.Columns.Add("License", GetType(Lizenz.Lizenz))
        oTable.Columns.Add("KDNr", GetType(String))
        oTable.Columns.Add("Licname", GetType(String))

        Return oTable

    End Function

    ''' <summary>
    ''' Loads the program catalogue from "programs.conf" in the startup folder. If "programs.confx"
    ''' exists, it is read first as the schema, so column types come from it. Otherwise ReadXml
    ''' infers the schema. The file names are appended to StartupPath directly, so that path must
    ''' end with a separator.
    ''' </summary>
    Private Function GetProgrammsFromCD() As DataSet
        Dim oProgramsIso As DataSet = Nothing
        Try
            If System.IO.File.Exists(Main.StartupPath() & "programs.conf") Then
                oProgramsIso = New DataSet
                If System.IO.File.Exists(Main.StartupPath() & "programs.confx") Then
                    oProgramsIso.ReadXmlSchema(Main.StartupPath() & "programs.confx")
                End If
                oProgramsIso.ReadXml(Main.StartupPath() & "programs.conf")
            Else
                MsgBox(moLanguage.Translatetext("corruptmedium"))
                ' Application.Exit does not stop this method. Execution continues, and the Finally
                ' block hands back an empty DataSet.
                Application.Exit()
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' Guarantees a non-Nothing result for the missing-file case. A rethrown exception
            ' still reaches the caller.
            If oProgramsIso Is Nothing Then oProgramsIso = New DataSet
        End Try
        Return oProgramsIso
    End Function


    ''' <summary>
    ''' Reads the medium info XML from the startup folder and returns its first table. It runs on
    ''' the same missing-file path as GetProgrammsFromCD: a message is shown, exit is requested, and
    ''' execution continues.
    ''' </summary>
    Private Function GetCDInfo() As DataTable
        Dim oStammDaten As DataSet = Nothing
        Try
            If System.IO.File.Exists(Main.StartupPath() & "DVDinfo.xml") Then
                oStammDaten = New DataSet
                oStammDaten.ReadXml(Main.StartupPath() & "DVDinfo.xml")
            Else
                MsgBox("Die CD scheint defekt zu sein, Medieninformation nicht verfügbar!")
                Application.Exit()
            End If
        Catch ex As Exception
            Throw ex
        Finally
            If oStammDaten Is Nothing Then oStammDaten = New DataSet
            ' Ensures Tables(0) exists. A missing or empty file yields a table with no rows, which
            ' makes getCDDate fall back to its base date.
            If oStammDaten.Tables.Count = 0 Then
                oStammDaten.Tables.Add(New DataTable)
            End If
        End Try
        Return oStammDaten.Tables(0)
    End Function

    ''' <summary>
    ''' Creates the base schema for the "programs", "require" and "Additional" tables in a DataSet
    ''' named "InstallCD". SearchInstalledProgramms adds further columns to the programs table. The
    ''' programs table here has no only32 or only64 columns, so SearchInstalledProgramms adds them
    ''' before copying those values.
    ''' </summary>
    Private Function BuildProgrammDataset() As DataSet
        Dim ProgramsTable As DataTable
        Dim RequireTable As DataTable
        Dim AdditonalTable As DataTable
        Dim ProgrammeIso As DataSet
        ProgramsTable = New DataTable("programs")
        RequireTable = New DataTable("require")
        AdditonalTable = New DataTable("Additional")
        ProgrammeIso = New DataSet("InstallCD")

        ProgramsTable.Columns.Add("progid", GetType(Int64))
        ProgramsTable.Columns.Add("programname", GetType(String))
        ProgramsTable.Columns.Add("installpath", GetType(String))
        ProgramsTable.Columns.Add("setuppath", GetType(String))
        ProgramsTable.Columns.Add("programnameshort", GetType(String))
        ProgramsTable.Columns.Add("executable", GetType(String))
        ProgramsTable.Columns.Add("chooseable", GetType(Boolean))
        ProgramsTable.Columns.Add("lid", GetType(Int64))
        ProgramsTable.Columns.Add("noUpdate", GetType(Boolean))
        ProgramsTable.Columns.Add("parameter", GetType(String))
        RequireTable.Columns.Add("reqid", GetType(Int64))
        RequireTable.Columns.Add("progid", GetType(Int64))
        RequireTable.Columns.Add("reqProgid", GetType(Int64))
        AdditonalTable.Columns.Add("addid", GetType(Int64))
        AdditonalTable.Columns.Add("progid", GetType(Int64))
        AdditonalTable.Columns.Add("optional", GetType(Boolean))
        AdditonalTable.Columns.Add("lid", GetType(Int64))
        AdditonalTable.Columns.Add("only32", GetType(Boolean))
        AdditonalTable.Columns.Add("only64", GetType(Boolean))

        ProgrammeIso.Tables.Add(ProgramsTable)
        ProgrammeIso.Tables.Add(RequireTable)
        ProgrammeIso.Tables.Add(AdditonalTable)

        Return ProgrammeIso
    End Function

    ''' <summary>
    ''' Returns a bold font for selected entries and a regular one otherwise, in the same face and
    ''' size. The return type is undeclared, so callers receive Object.
    ''' </summary>
    Private Function GetFont(ByVal Selected As Boolean)
        If Selected Then
            Return New Font("Microsoft Sans Serif", 8.25, FontStyle.Bold)
        Else
            Return New Font("Microsoft Sans Serif", 8.25, FontStyle.Regular)
        End If
    End Function

    ''' <summary>
    ''' Lets the user pick a license file and installs it. The wizard advances and the chosen path
    ''' is shown only when CopyLIcense returns True.
    ''' </summary>
    Private Sub cmdLicSearch_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles cmdLicSearch.Click

        Dim LicenseFile As String = ""
        ' The filter lists only files with this exact name, using the translated text as its
        ' label.
        OpenFileDialog1.Filter = moLanguage.Translatetext("terralicfilename") + " |TDCNVDRV.SYS"
        OpenFileDialog1.ShowDialog(Me)

        ' If no file name was chosen, LicenseFile stays "", and CopyLIcense then shows the "no
        ' file chosen" message.
        If OpenFileDialog1.FileName.Length Then
            LicenseFile = OpenFileDialog1.FileName
        End If

        If CopyLIcense(LicenseFile) Then
            TdAssist1.ForwardEnabled = True
            txtLicense.Text = LicenseFile
        End If
    End Sub

    ''' <summary>
    ''' Copies the chosen license file to up to three targets: the system folder, the x64 system
    ''' folder when it differs, and the license path. Each target has its own Try, so a failure at
    ''' one is reported in a message box and the next target is still attempted. The file name is
    ''' accepted if it contains "tdcnvdrv.sys" anywhere, ignoring case.
    ''' </summary>
    Private Function CopyLIcense(sLicFile As String) As Boolean
        AddLog("Installiere Lizenz: " + sLicFile)
        If sLicFile.Length Then
            If sLicFile.ToLower.Contains("tdcnvdrv.sys") Then

                Dim oFileAkt As FileInfo

                Try
                    oFileAkt = New FileInfo(clsPath.SystemOrdner + "\tdcnvdrv.sys")
                    If File.Exists(oFileAkt.FullName) Then
                        Try
                            ' The flag is only toggled when it is set, so Xor clears ReadOnly and
                            ' leaves the other attributes unchanged.
                            If (oFileAkt.Attributes And FileAttributes.ReadOnly) <> 0 Then
                                ' in case the file is read-only, deletion is not possible
                                oFileAkt.Attributes = oFileAkt.Attributes Xor FileAttributes.ReadOnly
                            End If
                            File.Delete(clsPath.SystemOrdner + "\tdcnvdrv.sys")
                        Catch ex As Exception
                            MsgBox("Löschen der vorhandenen Lizenz im Systemordner Fehlgeschlagen")
                        End Try
                    End If
                    AddLog(" - Ziel : " & oFileAkt.FullName)
                    ' Copy overwrites, so the copy is still tried when the delete above failed. It
                    ' then fails only if the existing file cannot be replaced.
                    System.IO.File.Copy(sLicFile, oFileAkt.FullName, True)

                Catch ex As Exception
                    MsgBox("Copy Systemordner " + ex.Message + System.Environment.NewLine + "Zu kopierende Datei:" + sLicFile)
                End Try

                Try
                    ' On systems where both system folder paths are equal, this second copy is
                    ' skipped to avoid writing the same file twice.
                    If clsPath.SystemOrdnerX64 <> clsPath.SystemOrdner Then
                        oFileAkt = New FileInfo(clsPath.SystemOrdnerX64 + "\tdcnvdrv.sys")
                        If File.Exists(oFileAkt.FullName) Then
                            Try
                                If File.Exists(oFileAkt.FullName) Then
                                    If (oFileAkt.Attributes And FileAttributes.ReadOnly) <> 0 Then
                                        ' in case the file is read-only, deletion is not possible
                                        oFileAkt.Attributes = oFileAkt.Attributes Xor FileAttributes.ReadOnly
                                    End If
                                    File.Delete(oFileAkt.FullName)
                                End If
                            Catch ex As Exception
                                MsgBox("Löschen der vorhandenen Lizenz im SystemordnerX64 Fehlgeschlagen")
                            End Try
                        End If
                        AddLog(" - Ziel : " & oFileAkt.FullName)
                        System.IO.File.Copy(sLicFile, oFileAkt.FullName, True)
                    End If
                Catch ex As Exception
                    MsgBox("Copy SystemordnerX64 " + ex.Message + System.Environment.NewLine + "Zu kopierende Datei:" + sLicFile)
                End Try


                Try
                    oFileAkt = New FileInfo(clsPath.WELROLORLicensePath & "\tdcnvdrv.sys")
                    If File.Exists(oFileAkt.FullName) Then
                        Try
                            If File.Exists(oFileAkt.FullName) Then
                                If (oFileAkt.Attributes And FileAttributes.ReadOnly) <> 0 Then
                                    ' in case the file is read-only, deletion is not possible
                                    oFileAkt.Attributes = oFileAkt.Attributes Xor FileAttributes.ReadOnly
                                End If
                                File.Delete(oFileAkt.FullName)
                            End If
                        Catch ex As Exception
                            MsgBox("Löschen der vorhandenen Lizenz im Lizenzpfad Fehlgeschlagen")
                        End Try
                    End If
                    AddLog(" - Ziel : " & oFileAkt.FullName)
                    System.IO.File.Copy(sLicFile, oFileAkt.FullName, True)
                Catch ex As Exception
                    MsgBox("Copy Licensepath " + ex.Message + System.Environment.NewLine + "Zu kopierende Datei:" + sLicFile)
                End Try

            Else
                MsgBox(moLanguage.Translatetext("noLicFileChoosen"), MsgBoxStyle.OkOnly, moLanguage.Translatetext("nofilechoosenheader"))
            End If
        Else
            MsgBox(moLanguage.Translatetext("noFileChoosen"), MsgBoxStyle.OkOnly, moLanguage.Translatetext("nofilechoosenheader"))
        End If
        Return True
    End Function

    ''' <summary>
    ''' One handler serves all four license source options. Only the "from path" choice shows the
    ''' path panel and disables Forward. Forward is re-enabled when cmdLicSearch_Click installs a
    ''' file.
    ''' </summary>
    Private Sub RadioButtonLicChoosing(ByVal sender As System.Object, _
            ByVal e As System.EventArgs) Handles rbLicDemo.CheckedChanged, rbLicFromCD.CheckedChanged, rbLicFromHD.CheckedChanged, rbLicFrompath.CheckedChanged

        ' Selection is by control name, so renaming a radio button silently drops it from this
        ' Select Case.
        Select Case DirectCast(sender, RadioButton).Name
            Case "rbLicDemo"
                pnlLicFrompath.Visible = False
                TdAssist1.ForwardEnabled = True
            Case "rbLicFromCD"
                pnlLicFrompath.Visible = False
                TdAssist1.ForwardEnabled = True
            Case "rbLicFromHD"
                pnlLicFrompath.Visible = False
                TdAssist1.ForwardEnabled = True
            Case "rbLicFrompath"
                pnlLicFrompath.Visible = True
                TdAssist1.ForwardEnabled = False
        End Select
    End Sub

    ''' <summary>
    ''' Requests a reboot when the restart option is checked, then exits in either case.
    ''' Application.Exit runs right after the shutdown request.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        If optEndWithRestart.Checked Then
            Dim oShutdown As New clsWindows
            oShutdown.Shutdown(clsWindows.ExitWindows.Reboot, clsWindows.ShutdownReason.SoftwareInstallation)
        End If
        Application.Exit()
    End Sub

    ''' <summary>
    ''' Logging is a no-op outside debug mode. In debug mode the debug form is shown on first use
    ''' and then receives each line.
    ''' </summary>
    Private Sub AddLog(txt As String)
        If Me.IsDebug Then
            If Not frmDebug.Visible Then
                frmDebug.Visible = True
            End If
            frmDebug.AddLog(txt)
        End If
    End Sub

    Private Sub lblEnd_Click(sender As Object, e As EventArgs) Handles lblEnd.Click
        If MsgBox(moLanguage.Translatetext("endtext"), MsgBoxStyle.YesNo, moLanguage.Translatetext("endheader")) = MsgBoxResult.Yes Then
            Application.Exit()
        End If
    End Sub

    ''' <summary>
    ''' Shared by the three checkboxes. Forward is allowed only when all three are checked and the
    ''' Windows update check flag is already set. Both the button's Enabled property and the
    ''' assistant's ForwardEnabled are set to the same result.
    ''' </summary>
    Private Sub chkAntivirusInfoGelesen_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkAntivirusInfoGelesen.CheckedChanged, CHKEula.CheckedChanged, chkAGB.CheckedChanged
        TdAssist1.ForwardButton.Enabled = chkAntivirusInfoGelesen.Checked And mblnWinUpdateCheckErfolgt And chkAGB.Checked And CHKEula.Checked
        TdAssist1.ForwardEnabled = chkAntivirusInfoGelesen.Checked And mblnWinUpdateCheckErfolgt And chkAGB.Checked And CHKEula.Checked
    End Sub

    ''' <summary>
    ''' Applies the language picked in the combo when it differs, ignoring case, from the current
    ''' one. _isChangingLanguage blocks nested handling if this event fires again while
    ''' ChangeLanguage runs.
    ''' </summary>
    Private Sub cmbLanguage_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbLanguage.SelectedIndexChanged
        If Not Me._isChangingLanguage Then
            If Not moLanguage.Language.ToLower = cmbLanguage.Text.ToLower Then
                Me._isChangingLanguage = True
                moLanguage.ChangeLanguage(cmbLanguage.Text)
                Me._isChangingLanguage = False

            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the terms dialog modally. The dialog is disposed in Finally whether or not ShowDialog
    ''' throws, and any exception from it is discarded.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Dim dlg As New dlgVertrag
        Try

            dlg.ShowDialog(Me, dlgVertrag.eContract.AGB)
        Catch ex As Exception

        Finally
            dlg.Dispose()
            dlg = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the terms link, but opens the dialog with the EULA contract.
    ''' </summary>
    Private Sub LinkLabel2_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        Dim dlg As New dlgVertrag
        Try

            dlg.ShowDialog(Me, dlgVertrag.eContract.EULA)
        Catch ex As Exception

        Finally
            dlg.Dispose()
            dlg = Nothing
        End Try
    End Sub

    Private Sub trvProgramsToInstall_AfterSelect(sender As System.Object, e As System.Windows.Forms.TreeViewEventArgs) Handles trvProgramsToInstall.AfterSelect

    End Sub
End Class
