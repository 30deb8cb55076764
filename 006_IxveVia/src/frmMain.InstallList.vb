' Builds the ordered installer list for the programs checked in trvProgramsToInstall, and also
' provides an SQL connection-string helper. CreateInstallationProgress resets modtInstall and, for
' each checked top-level node, calls AddProgramm2InstallList for the node and for each checked
' child. That call appends the required programs from GetRequire, the program itself and its
' GetAdditional rows. The node's program and its additionals are then appended once more, and rows
' with a repeated progid are removed at the end. Install4EachMandant decides which rows become one
' row per marMandanten entry plus a server copy, and every program row also calls
' CreateFirstInstall, which uses WindowsVersion to pick prerequisite installers for the separate
' modtFirstInstall table.
Imports System.IO
Imports WELROLOR.Language
Imports Microsoft.Win32

Imports System.Data.SqlClient 'For SQL server


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills one of two templates by plain string replacement. sSQLPW and sCatalog may be empty,
    ''' but sSQLServer and sSQLUser must not be; a Nothing argument fails on .Length with a
    ''' NullReferenceException instead of the translated message.
    ''' </summary>
    Private Function GetSQLConnectionstring(ByVal sSQLServer As String, ByVal sSQLUser As String, ByVal sSQLPW As String, ByVal sCatalog As String, ByVal bTrusted As Boolean) As String
        Dim sConnectionString As String = ""
        Dim sSQLString As String = "Data Source={sqlserver}; Initial Catalog={catalog}; User Id={sqluser};Password={password}"
        Dim sSQLTrustedString As String = "Data Source={sqlserver}; Database={catalog}; User Id={sqluser};Integrated Security=SSPI;"

        If sSQLServer.Length = 0 Then
            Throw New Exception(moLanguage.Translatetext("validSQLServer"))
        End If
        If sSQLUser.Length = 0 Then
            Throw New Exception(moLanguage.Translatetext("ValidSQLServerUser"))
        End If

        ' With an empty catalog the whole catalog clause is cut out of both templates, e.g. server
        ' "srv", user "sa", password "x" gives "Data Source=srv; User Id=sa;Password=x".
        If sCatalog.Length = 0 Then
            sSQLTrustedString = sSQLTrustedString.Replace(" Database={catalog};", "")
            sSQLString = sSQLString.Replace("Initial Catalog={catalog}; ", "")
        End If

        ' The trusted template has no {password} placeholder, so sSQLPW never reaches the result;
        ' User Id is still written next to Integrated Security=SSPI.
        If bTrusted Then
            sConnectionString = sSQLTrustedString.Replace("{sqlserver}", sSQLServer).Replace("{sqluser}", sSQLUser).Replace("{password}", sSQLPW).Replace("{catalog}", sCatalog)
        Else
            sConnectionString = sSQLString.Replace("{sqlserver}", sSQLServer) _
                     .Replace("{sqluser}", sSQLUser) _
                     .Replace("{password}", sSQLPW) _
                     .Replace("{catalog}", sCatalog)
        End If
        Return sConnectionString
    End Function


    ''' <summary>
    ''' Rebuilds modtInstall from scratch on each call, so rows from an earlier run are dropped. Its
    ''' rows are appended in install order: requirements, program, additionals, per checked program.
    ''' Any exception ends the build early and shows a message box instead of propagating.
    ''' </summary>
    Private Sub CreateInstallationProgress()
        Try
            'Creade Datatable for installation Progress
            modtInstall = New DataTable
            ' Rows are filled by index 0 to 5, so these six columns must keep this order;
            ' modtFirstInstall and the first six columns of GetRequire's table use the same
            ' layout.
            modtInstall.Columns.Add("ID", GetType(Long))
            modtInstall.Columns.Add("ProgID", GetType(String))
            modtInstall.Columns.Add("Programmname", GetType(String))
            modtInstall.Columns.Add("Programmnameteil", GetType(String))
            modtInstall.Columns.Add("installer", GetType(String))
            modtInstall.Columns.Add("parameter", GetType(String))


            AddLog("Erstelle Installationsprozess")
            ' Counts across all top-level nodes, but AddProgramm2InstallList numbers its own rows
            ' from 0 on every call, so the ID column is not unique in the final table.
            Dim ID As Integer = 0

            'Add selected Programms to Installprogress
            For Each ProgrammNode As TreeNode In trvProgramsToInstall.Nodes
                ' An unchecked top-level node is skipped entirely, even when some of its children
                ' are checked.
                If ProgrammNode.Checked Then
                    Dim dr As DataRow
                    ID = ID + 1

                    ' AddProgramm2InstallList already adds the requirements, the program itself
                    ' and its additionals. The block below adds the program a second time, and the
                    ' duplicate pass at the end removes the extra rows.
                    Call AddProgramm2InstallList(CInt(ProgrammNode.Tag))

                    For Each dependencyNode As TreeNode In ProgrammNode.Nodes
                        'Call to Subprogramms
                        If dependencyNode.Checked Then
                            ' The Tag must convert with CInt; a non-numeric Tag throws, the Catch
                            ' below shows the message, and modtInstall keeps the rows added so far
                            ' without the duplicate pass.
                            Call AddProgramm2InstallList(CInt(dependencyNode.Tag))
                        End If
                    Next

                    'Sort Programms
                    Dim drProgramm As DataRow() = modsProgramms.Tables("programs").Select("progid= " & ProgrammNode.Tag)
                    'Add datarow
                    For Each drNewInstall As DataRow In drProgramm

                        ' The program row gets the current ID, which is already advanced for this
                        ' node; it is added after the AddProgramm2InstallList rows, so the
                        ' duplicate pass keeps the earlier copy, not this one.
                        dr = modtInstall.NewRow()
                        dr(0) = ID
                        dr(1) = drNewInstall(0)
                        dr(2) = drNewInstall.Item("programname")
                        dr(3) = ""
                        dr(4) = Main.StartupPath() & drNewInstall.Item("setuppath")
                        dr(5) = GetInstallParameter(drNewInstall)    'Parameter wird mit String übergeben (Pfad zur Config-Datei)
                        AddLog("Installiere Programm: " & dr(2))
                        AddLog(" - Setuppfad: " & dr(4))
                        modtInstall.Rows.Add(dr)

                        'First Install
                        Call CreateFirstInstall(CLng(drNewInstall(0)))

                        'Install additional
                        For Each drAdditionalInstall As DataRow In GetAdditional(CLng(ProgrammNode.Tag)).Rows
                            ' The decision is made by looking up this row's ProgID in
                            ' modsProgramms, not from a column of the additional row.
                            If Install4EachMandant(drAdditionalInstall) Then
                                For Each oMandant As clsMandant In marMandanten
                                    ID = ID + 1
                                    dr = modtInstall.NewRow()
                                    dr(0) = ID
                                    dr(1) = drAdditionalInstall(1)
                                    dr(2) = drNewInstall.Item("programname")
                                    dr(3) = drAdditionalInstall(2)
                                    dr(4) = drAdditionalInstall(4)
                                    ' Appends the Mandant's print server path in quotes to the
                                    ' stored parameter; for example, a parameter /cfg and a path
                                    ' C:\Print gives /cfg "C:\Print".
                                    dr(5) = drAdditionalInstall(5) & " " & """" & oMandant.Printserverpfad & """"
                                    modtInstall.Rows.Add(dr)
                                Next
                                'Kopie im Serverstartverzeichnis
                                dr = modtInstall.NewRow()
                                ' The server copy reuses the ID of the last Mandant row. When
                                ' marMandanten is empty, this server copy with an empty parameter
                                ' is the only row added.
                                dr(0) = ID
                                dr(1) = drAdditionalInstall(1)
                                dr(2) = drNewInstall.Item("programname")
                                dr(3) = drAdditionalInstall(2)
                                dr(4) = drAdditionalInstall(4)
                                dr(5) = ""

                                modtInstall.Rows.Add(dr)
                            Else
                                ID = ID + 1
                                dr = modtInstall.NewRow()
                                dr(0) = ID
                                dr(1) = drAdditionalInstall(1)
                                dr(2) = drNewInstall.Item("programname")
                                dr(3) = drAdditionalInstall(2)
                                dr(4) = drAdditionalInstall(4)
                                dr(5) = GetInstallParameter(drAdditionalInstall)    'Parameter wird mit String übergeben (Pfad zur Config-Datei)

                                modtInstall.Rows.Add(dr)
                            End If

                            'Log File
                            AddLog(" - Additional: " & dr(2) & " / " & dr(4))
                        Next
                    Next
                End If
            Next

            If Not modtInstall Is Nothing Then
                'Remove each Mandant Programs
                Dim arGesehen As New ArrayList
                Dim arEntfernen As New ArrayList
                Dim dr As DataRow

                ' Sorting changes only DefaultView; the loop below reads Rows, whose order is
                ' unaffected.
                modtInstall.DefaultView.Sort = "progid"

                ' Walks Rows in insertion order, not the view sorted by progid, so the first row
                ' added for a progid is the one kept. Later rows with that progid are dropped
                ' unless the program is installed per Mandant. Per-Mandant rows are kept once for
                ' each parameter, that is for each Mandant and the server copy.
                For Each dr In modtInstall.Rows
                    ' arGesehen holds two kinds of keys: bare progid values and "progid parameter"
                    ' strings.
                    If Not arGesehen.Contains(dr("progid")) Then
                        arGesehen.Add(dr("progid"))
                    Else
                        ' For example, two rows with progid 5 and parameter "a": the first adds
                        ' keys 5 and "5 a"; the second finds 5, and is removed either because
                        ' program 5 is not per Mandant or because "5 a" was already seen.
                        If Not Install4EachMandant(dr) OrElse arGesehen.Contains(dr("progid") & " " & dr("parameter")) Then arEntfernen.Add(dr)
                    End If
                    ' Runs for every row, including the first of each progid, so a later
                    ' per-Mandant row with the same parameter is recognised as a repeat.
                    arGesehen.Add(dr("progid") & " " & dr("parameter"))
                Next
                ' Rows are collected first and removed after the loop, because removing from Rows
                ' while enumerating it would throw.
                For Each dr In arEntfernen
                    modtInstall.Rows.Remove(dr)
                Next
            End If
        Catch ex As Exception
            MsgBox("Wärend des erstellens des Installationsprozesses ist ein Fehler aufgetreten: " & Environment.NewLine & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Appends, in this order, the requirements from GetRequire, the program row, the prerequisite
    ''' rows through CreateFirstInstall and the GetAdditional rows for ProgID. It writes into
    ''' modtInstall, which must already exist. It returns False when an exception stops it; rows
    ''' added before that stay in the table, and CreateInstallationProgress discards the result.
    ''' </summary>
    Private Function AddProgramm2InstallList(ByVal ProgID As Integer) As Boolean
        Dim dr As DataRow
        ' Starts at 0 on every call, independent of the counter in CreateInstallationProgress.
        Dim ID As Integer = 0
        Dim lb As Boolean = True

        Try
            Dim drAdditionalInstalls As DataRow() = modsProgramms.Tables("programs").Select("progid= " & ProgID)
            'Add datarow
            For Each drNewInstall As DataRow In drAdditionalInstalls

                'Install Requires
                For Each drProgramm As DataRow In GetRequire(ProgID).Rows
                    ' Requirement rows come from GetRequire, where column 4 already includes the
                    ' startup path, so the value is copied without adding it again.
                    If Install4EachMandant(drProgramm) Then
                        For Each oMandant As clsMandant In marMandanten
                            ID = ID + 1
                            dr = modtInstall.NewRow()
                            dr(0) = ID
                            dr(1) = drProgramm(1)
                            dr(2) = drNewInstall.Item("programname")
                            ' For requirement rows, Programmname holds the requesting program and
                            ' Programmnameteil holds the required program's own name.
                            dr(3) = drProgramm(2)
                            dr(4) = drProgramm(4)
                            dr(5) = drProgramm(5) & " " & """" & oMandant.Printserverpfad & """"
                            modtInstall.Rows.Add(dr)
                        Next
                        'Kopie im Serverstartverzeichnis
                        dr = modtInstall.NewRow()
                        ' Like the additionals, the server copy shares the ID of the last Mandant
                        ' row and has an empty parameter.
                        dr(0) = ID
                        dr(1) = drProgramm(1)
                        dr(2) = drNewInstall.Item("programname")
                        dr(3) = drProgramm(2)
                        dr(4) = drProgramm(4)
                        dr(5) = ""

                        modtInstall.Rows.Add(dr)

                    Else
                        ID = ID + 1
                        dr = modtInstall.NewRow()
                        dr(0) = ID
                        dr(1) = drProgramm(1)
                        dr(2) = drNewInstall.Item("programname")
                        dr(3) = drProgramm(2)
                        dr(4) = drProgramm(4)
                        dr(5) = GetInstallParameter(drProgramm)    'Parameter wird mit String übergeben (Pfad zur Config-Datei)

                        modtInstall.Rows.Add(dr)
                    End If
                    'Log File
                    AddLog(" - Additional: " & dr(2) & " / " & dr(4))
                Next

                dr = modtInstall.NewRow()
                ' Takes the current ID without incrementing, so the program row shares its ID with
                ' the last requirement row, or gets 0 when there are none.
                dr(0) = ID
                dr(1) = drNewInstall(0)
                dr(2) = drNewInstall.Item("programname")
                dr(3) = ""
                dr(4) = Main.StartupPath() & drNewInstall.Item("setuppath")
                dr(5) = GetInstallParameter(drNewInstall)    'Parameter wird mit String übergeben (Pfad zur Config-Datei)
                AddLog("Installiere Programm: " & dr(2))
                AddLog(" - Setuppfad: " & dr(4))
                modtInstall.Rows.Add(dr)

                'First Install
                Call CreateFirstInstall(CLng(drNewInstall(0)))

                'Install additional
                For Each drAdditionalInstall As DataRow In GetAdditional(ProgID).Rows
                    If Install4EachMandant(drAdditionalInstall) Then
                        For Each oMandant As clsMandant In marMandanten
                            ID = ID + 1
                            dr = modtInstall.NewRow()
                            dr(0) = ID
                            dr(1) = drAdditionalInstall(1)
                            dr(2) = drNewInstall.Item("programname")
                            dr(3) = drAdditionalInstall(2)
                            dr(4) = drAdditionalInstall(4)
                            dr(5) = drAdditionalInstall(5) & " " & """" & oMandant.Printserverpfad & """"
                            modtInstall.Rows.Add(dr)
                        Next
                        'Kopie im Serverstartverzeichnis
                        dr = modtInstall.NewRow()
                        dr(0) = ID
                        dr(1) = drAdditionalInstall(1)
                        dr(2) = drNewInstall.Item("programname")
                        dr(3) = drAdditionalInstall(2)
                        dr(4) = drAdditionalInstall(4)
                        dr(5) = ""

                        modtInstall.Rows.Add(dr)
                    Else
                        ID = ID + 1
                        dr = modtInstall.NewRow()
                        dr(0) = ID
                        dr(1) = drAdditionalInstall(1)
                        dr(2) = drNewInstall.Item("programname")
                        dr(3) = drAdditionalInstall(2)
                        dr(4) = drAdditionalInstall(4)
                        dr(5) = GetInstallParameter(drAdditionalInstall)    'Parameter wird mit String übergeben (Pfad zur Config-Datei)

                        modtInstall.Rows.Add(dr)
                    End If

                    'Log File
                    AddLog(" - Additional: " & dr(2) & " / " & dr(4))
                Next
            Next
        Catch ex As Exception
            ' The exception is swallowed; only the False return signals that the list may be
            ' incomplete.
            lb = False
        End Try

        Return lb
    End Function

    ''' <summary>
    ''' Appends OS-specific prerequisite installers to modtFirstInstall, which is created on first
    ''' use and is never cleared here. Only ProgrammID 2 produces rows. Errors are swallowed
    ''' silently.
    ''' </summary>
    Private Sub CreateFirstInstall(ByVal ProgrammID As Long)
        Dim lwWindowsVersion As eWindowsVersion
        Dim ProgrammName As String = ""

        Try
            If modtFirstInstall Is Nothing Then
                modtFirstInstall = New DataTable
                modtFirstInstall.Columns.Add("ID", GetType(Long))
                modtFirstInstall.Columns.Add("ProgID", GetType(String))
                modtFirstInstall.Columns.Add("Programmname", GetType(String))
                modtFirstInstall.Columns.Add("Programmnameteil", GetType(String))
                modtFirstInstall.Columns.Add("installer", GetType(String))
                modtFirstInstall.Columns.Add("parameter", GetType(String))
            End If

            ' The table is created before this check, so it exists even when only 0 is passed.
            If ProgrammID = 0 Then Exit Sub

            ' Any ProgrammID other than 0 or 2 leaves the table unchanged.
            If ProgrammID = 2 Then
                'Install PowerShell 2.0 (HotFix)
                Dim dr As DataRow
                lwWindowsVersion = WindowsVersion()

                Select Case lwWindowsVersion
                    Case eWindowsVersion.Newer
                        Exit Sub        'Alles nach Win7 braucht kein Powershell bzw. bringt es mit
                    Case eWindowsVersion.Win2003
                        ProgrammName = "Windows Power Shell"

                        dr = modtFirstInstall.NewRow()
                        ' ID and ProgID are the row count before the add, so they run 0, 1, 2 and
                        ' so on. A second call for program 2 appends the same installers again: on
                        ' XP the first call adds IDs 0 to 2 and the second adds 3 to 5.
                        dr(0) = modtFirstInstall.Rows.Count
                        dr(1) = modtFirstInstall.Rows.Count
                        dr(2) = ProgrammName
                        dr(3) = ""
                        dr(4) = Main.StartupPath() & "require\PowerShell\WindowsServer2003-KB926139-v2-x86-ENU.exe"
                        dr(5) = " /quiet /norestart"
                        modtFirstInstall.Rows.Add(dr)

                        dr = modtFirstInstall.NewRow()
                        dr(0) = modtFirstInstall.Rows.Count
                        dr(1) = modtFirstInstall.Rows.Count
                        dr(2) = ProgrammName
                        dr(3) = ""
                        dr(4) = Main.StartupPath() & "require\PowerShell\WindowsServer2003-KB926140-v5-x86-DEU.exe"
                        dr(5) = " /quiet /norestart"
                        modtFirstInstall.Rows.Add(dr)

                        dr = modtFirstInstall.NewRow()
                        dr(0) = modtFirstInstall.Rows.Count
                        dr(1) = modtFirstInstall.Rows.Count
                        dr(2) = ProgrammName
                        dr(3) = ""
                        dr(4) = Main.StartupPath() & "require\PowerShell\WindowsServer2003-KB926141-x86-ENU.exe"
                        dr(5) = " /quiet /norestart"
                        modtFirstInstall.Rows.Add(dr)

                    Case eWindowsVersion.Win7
                        ProgrammName = "Windows Power Shell"

                        dr = modtFirstInstall.NewRow()
                        dr(0) = modtFirstInstall.Rows.Count
                        dr(1) = modtFirstInstall.Rows.Count
                        dr(2) = ProgrammName
                        dr(3) = ""
                        dr(4) = Main.StartupPath() & "require\PowerShell\Windows6.0-KB928439-x86.msu"
                        dr(5) = " /quiet /norestart"
                        modtFirstInstall.Rows.Add(dr)

                    Case eWindowsVersion.WinVista
                        ProgrammName = "Windows Power Shell"

                        dr = modtFirstInstall.NewRow()
                        dr(0) = modtFirstInstall.Rows.Count
                        dr(1) = modtFirstInstall.Rows.Count
                        dr(2) = ProgrammName
                        dr(3) = ""
                        dr(4) = Main.StartupPath() & "require\PowerShell\Windows6.0-KB928439-x86.msu"
                        dr(5) = " /quiet /norestart"
                        modtFirstInstall.Rows.Add(dr)

                    Case eWindowsVersion.WinXP
                        ProgrammName = "Windows Power Shell"

                        dr = modtFirstInstall.NewRow()
                        dr(0) = modtFirstInstall.Rows.Count
                        dr(1) = modtFirstInstall.Rows.Count
                        dr(2) = ProgrammName
                        dr(3) = ""
                        dr(4) = Main.StartupPath() & "require\PowerShell\WindowsXP-KB926139-v2-x86-ENU.exe"
                        dr(5) = " /quiet /norestart"
                        modtFirstInstall.Rows.Add(dr)

                        dr = modtFirstInstall.NewRow()
                        dr(0) = modtFirstInstall.Rows.Count
                        dr(1) = modtFirstInstall.Rows.Count
                        dr(2) = ProgrammName
                        dr(3) = ""
                        dr(4) = Main.StartupPath() & "require\PowerShell\WindowsXP-KB926140-v5-x86-DEU.exe"
                        dr(5) = " /quiet /norestart"
                        modtFirstInstall.Rows.Add(dr)

                        dr = modtFirstInstall.NewRow()
                        dr(0) = modtFirstInstall.Rows.Count
                        dr(1) = modtFirstInstall.Rows.Count
                        dr(2) = ProgrammName
                        dr(3) = ""
                        dr(4) = Main.StartupPath() & "require\PowerShell\WindowsXP-KB926141-v2-x86-ENU.exe"
                        dr(5) = " /quiet /norestart"
                        modtFirstInstall.Rows.Add(dr)
                End Select
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Maps Environment.OSVersion major and minor numbers to eWindowsVersion and starts from Old.
    ''' </summary>
    Private Function WindowsVersion() As eWindowsVersion
        Dim enWindowsVersion As eWindowsVersion = eWindowsVersion.Old

        Dim os As OperatingSystem = Environment.OSVersion

        If os.Version.Major = 5 Then
            'Windows 2000 = 5.0
            'Windows Server 2003 = 5.2
            'Windows XP = 5.1
            'Windows Server 2003 R2 = 5.2

            Select Case os.Version.Minor
                Case 0
                    enWindowsVersion = eWindowsVersion.Win2000
                Case 1
                    enWindowsVersion = eWindowsVersion.WinXP
                Case 2
                    enWindowsVersion = eWindowsVersion.Win2003
                Case Else
                    enWindowsVersion = eWindowsVersion.Old
            End Select
        ElseIf os.Version.Major = 6 Then
            'Windows Server 2008 = 6.0
            'Windows Vista = 6.0
            'Windows Server 2008 R2 = 6.1
            'Windows 7 = 6.1

            Select Case os.Version.Minor
                ' Major 6 with minor 2 or higher matches no case and keeps Old, the same as any
                ' major version other than 5 or 6. CreateFirstInstall adds nothing for Old.
                Case 0
                    enWindowsVersion = eWindowsVersion.WinVista
                Case 1
                    enWindowsVersion = eWindowsVersion.Win7
            End Select
        Else
            enWindowsVersion = eWindowsVersion.Old
        End If
        Return enWindowsVersion
    End Function

    ''' <summary>
    ''' Returns the eachmandant flag of the modsProgramms programs row whose progid matches
    ''' dr("ProgID"). It returns False when modsProgrammsCanInstall is Nothing, has no tables or has
    ''' no programs table, and also when no row matches.
    ''' </summary>
    Private Function Install4EachMandant(ByVal dr As DataRow) As Boolean
        Dim bResult As Boolean = False
        Try
            If Not modsProgrammsCanInstall Is Nothing AndAlso modsProgrammsCanInstall.Tables.Count <> 0 Then

                If Not modsProgrammsCanInstall.Tables("programs") Is Nothing Then
                    ' The check above uses modsProgrammsCanInstall, but the lookup reads
                    ' modsProgramms. If several rows match, the last one wins. A DBNull flag makes
                    ' CBool throw, and the exception reaches the caller.
                    For Each new_dr As DataRow In modsProgramms.Tables("programs").Select("progid=" & dr("ProgID"))
                        bResult = CBool(new_dr("eachmandant"))
                    Next

                End If
            End If
        Catch ex As Exception
            ' Rethrows, so in CreateInstallationProgress a failure here ends in the message box,
            ' and in AddProgramm2InstallList it makes the function return False.
            Throw ex
        End Try
        Install4EachMandant = bResult
    End Function


    ''' <summary>
    ''' Builds a table, shaped like modtInstall plus an eachmandant column, from the require rows
    ''' for ProgID. Each required program is followed by its GetAdditional rows. Only one level is
    ''' followed: the requirements of a required program are not added.
    ''' </summary>
    Private Function GetRequire(ByVal ProgID As Long) As DataTable
        'Such die Requires für das WELROLOR Programm heraus.
        Dim dt As New DataTable
        dt.Columns.Add("ID", GetType(Long))
        dt.Columns.Add("ProgID", GetType(String))
        dt.Columns.Add("Programmname", GetType(String))
        dt.Columns.Add("Programmnameteil", GetType(String))
        dt.Columns.Add("installer", GetType(String))
        dt.Columns.Add("parameter", GetType(String))
        dt.Columns.Add("eachmandant", GetType(Boolean))
        Dim dr As DataRow
        Dim idt As DataTable, intID As Integer

        ' The filter is built by concatenation, so ProgID and reqProgid must give a valid
        ' expression against the progid column.
        For Each drrequire As DataRow In modsProgramms.Tables("require").Select("progid=" & ProgID)
            intID += 1
            For Each drprogramm As DataRow In modsProgramms.Tables("programs").Select("progid= " & drrequire("reqProgid"))
                dr = dt.NewRow()
                dr(0) = intID
                dr(1) = drprogramm(0)
                dr(2) = drprogramm("programname")
                dr(3) = ""
                dr(4) = Main.StartupPath() & drprogramm("setuppath")
                ' Column 5 is "parameter", so the next line overwrites this empty value with the
                ' program's stored parameter.
                dr(5) = ""
                dr("parameter") = drprogramm("parameter")
                ' Copied for completeness; Install4EachMandant does not read it, because it looks
                ' the flag up again by ProgID.
                dr("eachmandant") = drprogramm("eachmandant")

                dt.Rows.Add(dr)

                ' Called once for each required program, so two requirements that share
                ' additionals add those additional rows twice.
                idt = GetAdditional(CLng(drprogramm(0)))

                For Each drrequireAdd As DataRow In idt.Rows
                    intID += 1
                    dr = dt.NewRow()
                    ' Additional rows keep their own ID from GetAdditional. intID still advances
                    ' for them.
                    dr(0) = drrequireAdd(0)
                    dr(1) = drrequireAdd(1)
                    dr(2) = drrequireAdd(2)
                    dr(3) = drrequireAdd(3)
                    dr(4) = drrequireAdd(4)
                    dr(5) = drrequireAdd(5)
                    dr("eachmandant") = drrequireAdd("eachmandant")

                    dt.Rows.Add(dr)
                Next
            Next
        Next

        Return dt
    End Function

End Class
