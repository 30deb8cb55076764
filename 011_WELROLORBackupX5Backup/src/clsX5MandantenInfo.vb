' Reads client ("Mandant") records through the late-bound TD_Mandant COM component, backs up a
' client's SQL Server database, and restores a backup file as a registered client. Every public
' routine creates its own clsMandantenDialog with CreateObject and selects a client with
' SetMandantByIndex. It then reads GetMandantenDaten or runs SQL through GetConnection, so no
' selection state is shared between calls. Enumeration returns rows in the schema from
' CreateDataTable, and each row also records a checked print server path and whether the SQL
' server is local. All diagnostics go through AddError into one shared list exposed by Errors,
' which nothing here clears, so it keeps growing across calls. Restoring runs
' VerifyMinOneMandantExists, then the restore itself, then a fresh GetX5Mandanten to decide
' whether CreateMandant must still register the name.
Imports System.ComponentModel

Public Class clsX5MandantenInfo
    ''' <summary>
    ''' Shared log behind Errors and AddError. Either of them creates it lazily, and entries are
    ''' only ever appended.
    ''' </summary>
    Shared marError As ArrayList
    ''' <summary>
    ''' value is the client index being processed and maximum is the number of indices in the work
    ''' list.
    ''' </summary>
    Delegate Sub ProgressEventHandler(ByVal value As Integer, ByVal maximum As Integer)
    ''' <summary>
    ''' Raised by GetX5Mandanten once per client before that client is selected. value is the index
    ''' itself, not a running position, so explicit IDs 3 and 7 arrive as (3, 2) and then (7, 2).
    ''' </summary>
    Public Shared Event Progress As ProgressEventHandler
    ''' <summary>
    ''' VerifyMinOneMandantExists returns Created or throws. Failure is assigned only just before an
    ''' exception, so a caller never receives it, and Exist is never produced.
    ''' </summary>
    Private Enum enmMandantVerify
        Exist
        Created
        Failure
    End Enum
    ''' <summary>
    ''' Lazy creation means callers never get Nothing. The same list instance is returned each time,
    ''' so a caller that clears it also clears the shared log.
    ''' </summary>
    Public Shared ReadOnly Property Errors As ArrayList
        Get
            If marError Is Nothing Then
                marError = New ArrayList
            End If
            Return marError
        End Get
    End Property

    ''' <summary>
    ''' Selects one client by its ID and returns a table with at most one row. A failed selection
    ''' logs the component's LastErrorMsg and returns an empty table. A selected client with no
    ''' GetMandantenDaten yields an empty table with nothing logged. Unlike GetX5Mandanten, this
    ''' never retries the print server path in UNC mode and leaves Type as DBNull.
    ''' </summary>
    <Description("Erhalten aller auf dem Computer installierte Mandanten")>
    Public Shared Function GetMandantInfo(ByVal MandantID As Long) As DataTable

        ' Late-bound Object, so every member call on it is resolved at run time by name.
        Dim omandantenDaten As Object
        Dim dtMandanten As DataTable = Nothing
        Dim drMandant As DataRow
        Dim ar As New ArrayList
        Try
            ' The table is built before any COM call, so the rows below always follow the
            ' CreateDataTable schema.
            dtMandanten = CreateDataTable()
            ar.Add("Erstelle mandantenklasse")

            ' Throws if the ProgID is not registered. The Catch below logs the message and
            ' rethrows.
            omandantenDaten = CreateObject("TD_Mandant.clsMandantenDialog")
            If omandantenDaten.SetMandantByIndex("pp32", Convert.ToSingle(MandantID), True, False) Then
                ar.Add("Mandant gesetted")
                ' Each property below calls GetMandantenDaten again rather than holding one
                ' instance.
                If Not omandantenDaten.GetMandantenDaten Is Nothing Then
                    ar.Add("Sammel Daten")
                    drMandant = dtMandanten.NewRow

                    ar.Add("neue dr in dt")
                    drMandant.Item("Mandantenname") = omandantenDaten.GetMandantenDaten.MandantenName()
                    ar.Add(drMandant.Item("Mandantenname"))
                    drMandant.Item("ID") = omandantenDaten.GetMandantenDaten.MandantenID()
                    ar.Add(drMandant.Item("ID"))
                    drMandant.Item("catalog") = omandantenDaten.GetMandantenDaten.DBName()
                    ar.Add(drMandant.Item("catalog"))
                    drMandant.Item("DBUser") = omandantenDaten.GetMandantenDaten.DBUser
                    ar.Add(drMandant.Item("DBUser"))
                    drMandant.Item("DBServer") = omandantenDaten.GetMandantenDaten.DBServerName
                    ar.Add(drMandant.Item("DBServer"))
                    ' Computed from the server name just stored, e.g. "localhost\INSTANZ" gives
                    ' True.
                    drMandant.Item("DBServerIsLocal") = CheckSQLServer(drMandant.Item("DBServer"))
                    drMandant.Item("DBPath") = omandantenDaten.GetMandantenDaten.DBPath
                    ar.Add(drMandant.Item("DBPath"))
                    drMandant.Item("dbPW") = omandantenDaten.GetMandantenDaten.DBPassword
                    ar.Add(drMandant.Item("dbPW"))
                    ' Can be the placeholder text "Mandantenpfad nicht ermittelbar", for which
                    ' CheckPrintserver returns False.
                    drMandant.Item("PrintserverPath") = GetPrintserverPathFromMandant(omandantenDaten)
                    drMandant.Item("PrintserverReachable") = CheckPrintserver(drMandant.Item("PrintserverPath"))
                    ar.Add(drMandant.Item("PrintserverPath"))
                    dtMandanten.Rows.Add(drMandant)
                    ar.Add("daten gesammlt:")
                Else
                End If
            Else
                ar.Add("  Mandant nicht gesetted")
                ar.Add(omandantenDaten.LastErrorMsg)
                ' The reason for the failed selection goes into the shared log, and the method
                ' still returns the empty table.
                AddError(omandantenDaten.LastErrorMsg)

            End If
        Catch ex As Exception
            AddError(ex.Message)
            ar.Add(ex.Message)
            ' The exception is rethrown after logging. The Finally block still runs, but no table
            ' is returned.
            Throw ex
        Finally
            omandantenDaten = Nothing
            If dtMandanten Is Nothing Then
                dtMandanten = New DataTable("Mandantendaten")
            End If
        End Try

        Return dtMandanten
    End Function
    ''' <summary>
    ''' Without a list, enumerates client indices 1 through GetMandantenCount. With a list, it uses
    ''' exactly the given indices. A client that cannot be selected is logged and skipped, so the
    ''' row count can be lower than the index count. Any exception ends the whole enumeration, and
    ''' the rows collected so far are lost.
    ''' </summary>
    <Description("Erhalten aller auf dem Computer installierte Mandanten")>
    Public Shared Function GetX5Mandanten(Optional ByVal arMandantenIDs As ArrayList = Nothing) As DataTable

        Dim omandantenDaten As Object
        Dim dtMandanten As DataTable = Nothing
        Dim drMandant As DataRow
        Dim ar As New ArrayList
        Dim arrM As ArrayList = Nothing
        Try
            dtMandanten = CreateDataTable()
            ar.Add("Erstelle mandantenklasse")
            Try
                ' The creation failure is wrapped with an installation hint, and the original
                ' exception is kept as inner exception.
                omandantenDaten = CreateObject("TD_Mandant.clsMandantenDialog")
            Catch ex As Exception
                Throw New Exception("ActiveX Komponente Mandant Dialog konnte nicht erstellt werden.(zalviTix.clsX5Mandanteninfo.GetX5Mandanten()" & System.Environment.NewLine & "Installieren Sie bitte WELROLOR X5 auf dem Computer.", ex)
            End Try
            ar.Add("mandantenklasse erstellt")

            ar.Add("ermitteln anzahl der mandanten")
            ' An empty or zero-count list leaves the loop below without work, and an empty table
            ' is returned.
            arrM = New ArrayList
            If arMandantenIDs Is Nothing Then

                ' VB evaluates the upper bound once before the loop starts. With a count of 0, no
                ' index is added.
                For i As Integer = 1 To omandantenDaten.GetMandantenCount
                    If arrM Is Nothing Then
                        arrM = New ArrayList
                    End If
                    arrM.Add(i)
                Next
            Else
                ' The caller's list is used as given. The loop converts each item to Integer, and
                ' an item that cannot be converted throws and aborts the enumeration.
                arrM = arMandantenIDs
            End If
            ar.Add("mandantenanzahl: " & arrM.Count)

            Try
                ' The created object is not kept. This call only proves that the handler component
                ' can be instantiated before the loop starts.
                CreateObject("TD_Mandant.clsHMandantenDaten")
            Catch ex As Exception
                Throw New Exception("ActiveX Komponente Mandant Handler konnte nicht erstellt werden.(zalviTix.clsX5Mandanteninfo.GetX5Mandanten()", ex)
            End Try

            ar.Add("Erstelle Mandantendaten handler")
            For Each i As Integer In arrM

                ar.Add("Mandant " & i)
                ' Raised before selection, so a client that then fails still produces a progress
                ' step.
                RaiseEvent Progress(i, arrM.Count)
                ar.Add("  setmandant")
                ' A new dialog per client keeps one client's selection from carrying over to the
                ' next.
                omandantenDaten = CreateObject("TD_Mandant.clsMandantenDialog")
                ' Convert.ToInt16 throws OverflowException for an index above 32767, which aborts
                ' the whole enumeration through the Catch.
                If omandantenDaten.SetMandantByIndex("pp32", Convert.ToInt16(i), True, False) Then
                    ar.Add("Mandant gesetted")
                    If Not omandantenDaten.GetMandantenDaten Is Nothing Then
                        ar.Add("Sammel daten")
                        drMandant = dtMandanten.NewRow

                        ar.Add("neue dr in dt")
                        drMandant.Item("Mandantenname") = omandantenDaten.GetMandantenDaten.MandantenName()
                        ar.Add(drMandant.Item("Mandantenname"))
                        drMandant.Item("ID") = omandantenDaten.GetMandantenDaten.MandantenID()
                        ar.Add(drMandant.Item("ID"))
                        drMandant.Item("catalog") = omandantenDaten.GetMandantenDaten.DBName()
                        ar.Add(drMandant.Item("catalog"))
                        drMandant.Item("DBUser") = omandantenDaten.GetMandantenDaten.DBUser
                        ar.Add(drMandant.Item("DBUser"))
                        drMandant.Item("DBServer") = omandantenDaten.GetMandantenDaten.DBServerName
                        ar.Add(drMandant.Item("DBServer"))
                        drMandant.Item("DBServerIsLocal") = CheckSQLServer(drMandant.Item("DBServer"))
                        drMandant.Item("DBPath") = omandantenDaten.GetMandantenDaten.DBPath
                        ar.Add(drMandant.Item("DBPath"))
                        drMandant.Item("dbPW") = omandantenDaten.GetMandantenDaten.DBPassword
                        ar.Add(drMandant.Item("dbPW"))
                        drMandant.Item("PrintserverPath") = GetPrintserverPathFromMandant(omandantenDaten)
                        drMandant.Item("PrintserverReachable") = CheckPrintserver(drMandant.Item("PrintserverPath"))
                        ' If the path from the Mandanten table is unreachable, the UNC value is
                        ' requested explicitly and checked again. The row keeps this second result
                        ' even when it is unreachable too.
                        If Not Convert.ToBoolean(drMandant.Item("PrintserverReachable")) Then
                            drMandant.Item("PrintserverPath") = GetPrintserverPathFromMandant(omandantenDaten, True)
                            drMandant.Item("PrintserverReachable") = CheckPrintserver(drMandant.Item("PrintserverPath"))
                        End If
                        ' Only rows from this method carry "X5" in Type.
                        drMandant.Item("Type") = "X5"
                        ar.Add(drMandant.Item("PrintserverPath"))
                        dtMandanten.Rows.Add(drMandant)
                        ar.Add("daten gesammlt:")
                    Else
                    End If
                Else
                    ar.Add("  Mandant nicht gesetted")
                    ar.Add(omandantenDaten.LastErrorMsg & " Mandant ID: " & i)
                    AddError(omandantenDaten.LastErrorMsg & "Mandant ID: " & i)
                End If
                ' The empty entry separates the per-client trace blocks.
                ar.Add("")
            Next
        Catch ex As Exception
            AddError(ex.Message)
            ar.Add(ex.Message)
            Throw ex
        Finally
            omandantenDaten = Nothing
            If dtMandanten Is Nothing Then
                dtMandanten = New DataTable("Mandantendaten")
            End If
        End Try

        Return dtMandanten
    End Function
    ''' <summary>
    ''' Selects the client with the two-argument SetMandantByIndex. If selection fails, it throws
    ''' with the component's LastErrorMsg, and nothing is written to the shared log.
    ''' </summary>
    <Description("Erhalten des Mandantenname")>
    Public Shared Function GetMandantenName(ByVal MandantIndex As Integer) As String
        Dim omandant As Object
        Dim Name As String = ""

        Try
            omandant = CreateObject("TD_Mandant.clsMandantenDialog")

            If Not omandant.SetMandantByIndex("PP32", Convert.ToSingle(MandantIndex)) Then
                Throw New Exception(omandant.LastErrorMsg)
            End If

            Name = omandant.GetMandantenDaten.MandantenName
        Catch ex As Exception
            Throw ex
        End Try
        Return Name
    End Function
    ''' <summary>
    ''' Same selection pattern as GetMandantenName, but returns the client's database name.
    ''' </summary>
    <Description("Erhalten des Datenbanknamen")>
    Public Shared Function GetDBName(ByVal MandantIndex As Integer) As String
        Dim omandant As Object
        Dim DBName As String = ""
        Try
            omandant = CreateObject("TD_Mandant.clsMandantenDialog")

            If Not omandant.SetMandantByIndex("PP32", Convert.ToSingle(MandantIndex)) Then
                Throw New Exception(omandant.LastErrorMsg)
            End If

            DBName = omandant.GetMandantenDaten.DBName
        Catch ex As Exception
            Throw ex
        End Try
        Return DBName
    End Function

    ''' <summary>
    ''' Selects the client and delegates to CreateDBBackup. It returns False only when CopyTo is
    ''' empty, because CreateDBBackup then exits with its default value. A failed selection or
    ''' backup throws instead.
    ''' </summary>
    <Description("Erstellt von der X5 Datenbank des Angegebenen Mandanten eine Sicherung und kopiert diese zum Zielpfad")>
    Public Shared Function SaveX5DB(ByVal MandantID As Integer, ByVal CopyTo As String) As Boolean
        Dim oMandant As Object
        Try
            oMandant = CreateObject("TD_Mandant.clsMandantenDialog")
            If Not oMandant.SetMandantByIndex("PP32", Convert.ToSingle(MandantID), False, False) Then

                Throw New Exception("Fehler beim SQL Server Backup von Mandant: " & MandantID & Environment.NewLine & oMandant.LastErrorMsg)
            End If
            SaveX5DB = CreateDBBackup(oMandant, CopyTo)
        Catch ex As Exception
            Throw ex
        Finally
            oMandant = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns the target database name when the restore succeeds, even if registering the client
    ''' then fails. It returns "" when the restore fails or when Bakfile or MandantName is empty. A
    ''' Nothing argument throws on .Length, which is logged and rethrown.
    ''' </summary>
    Public Shared Function RestoreX5DB(ByVal Bakfile As String,
                                       ByVal MandantName As String,
                                       ByVal sServer As String,
                                       ByVal sUser As String,
                                       ByVal sPasswort As String, Optional bOnlyRestore As Boolean = False) As String
        ' Name examples: "Muster" becomes "X5_Muster", and "X5_Muster" stays "X5_Muster". "X5"
        ' does not start with "X5_", so it becomes "X5_X5". A non-empty name therefore never keeps
        ' the default.
        Dim sDBName As String = "X5"
        Dim oWelrolorMandant
        Dim oWelrolorMandantenDaten
        Dim result As String = ""
        Try
            ' Called for its side effect of registering a test client. It either returns Created
            ' or throws, so an exception here ends the method before any restore is attempted.
            Select Case VerifyMinOneMandantExists(sServer, sUser, sPasswort)

                Case enmMandantVerify.Exist
                Case enmMandantVerify.Created
                Case enmMandantVerify.Failure
            End Select

            oWelrolorMandant = CreateObject("TD_Mandant.clsMandantenDialog")
            oWelrolorMandantenDaten = CreateObject("TD_Mandant.clsMandantenDaten")

            ' With an empty backup file or name, nothing is restored and result stays "".
            If Bakfile.Length = 0 Or MandantName.Length = 0 Then
            Else
                AddError("    Starte Rücksicherung Mandant: '" & Bakfile & "'")
                If Not MandantName.StartsWith("X5_") Then
                    sDBName = "X5_" & MandantName
                ElseIf Not MandantName = "X5" Then
                    sDBName = MandantName
                End If
                AddError("      Backupdatei: " & Bakfile)
                AddError("      SQL Server: " & sServer)
                AddError("      Benutzer: " & sUser)
                ' The password is masked in the log here, while the other connection values are
                ' logged as given.
                AddError("      Passwort: ********")
                AddError("      Datenbank: " & sDBName)
                AddError("")
                AddError("")
                AddError("      Verbinde zum SQL Server")
                ' Bakfile is non-empty in this branch, so the Substring(0, 1) in the normalisation
                ' below cannot fail.
                clsServerInfo.GetConnection(sServer, sUser, sPasswort)
                ' Every doubled backslash becomes a single one, except the leading pair of a UNC
                ' path.
                Bakfile = Bakfile.Substring(0, 1) & Bakfile.Substring(1).Replace("\\", "\")
                ' MandantenName keeps the name as passed in, not the "X5_"-prefixed database name.
                oWelrolorMandantenDaten.DBName = sDBName
                oWelrolorMandantenDaten.DBPassword = sPasswort
                oWelrolorMandantenDaten.DBServerName = sServer
                oWelrolorMandantenDaten.DBUser = sUser
                oWelrolorMandantenDaten.MandantenName = MandantName
                AddError("      Stelle Mandant wieder her")
                ' A failed restore is only logged, and the method returns "" without throwing.
                If Not oWelrolorMandant.RestoreDatabaseFromFile(Bakfile, oWelrolorMandantenDaten, sDBName) Then
                    result = ""
                    AddError("Konnte Datenbank nicht zurücksichern: " & Bakfile)
                    AddError(oWelrolorMandant.LastErrorMsg)

                Else
                    Dim okay As Boolean
                    Dim filtered As DataRow()
                    ' This enumerates all clients again, with Progress events, only to learn
                    ' whether the name is already registered. Single quotes are doubled for the
                    ' filter expression.
                    filtered = GetX5Mandanten.Select("Mandantenname LIKE '" & Replace(oWelrolorMandantenDaten.MandantenName, "'", "''") & "'")
                    ' okay becomes True only when at least one registered client has this exact
                    ' name, which is the same as filtered.Length > 0.
                    For Each row As DataRow In filtered
                        okay = True
                    Next
                    ' The client is registered unless the name already exists and bOnlyRestore is
                    ' True. With bOnlyRestore False, CreateMandant runs even for an existing name.
                    If Not okay Or Not bOnlyRestore Then
                        AddError("      Datenrücksicherung von " & Bakfile & " nach " & sDBName & " erfolgreich...lege nun Mandant an")
                        ' A registration failure is only logged. result is still set to the
                        ' database name below.
                        If Not oWelrolorMandant.CreateMandant(oWelrolorMandantenDaten, "PP32") Then
                            AddError("        Mandantanlage Fehlgeschlagen: " & oWelrolorMandantenDaten.MandantenName)
                            AddError("          -->" & oWelrolorMandant.LastErrorMsg)
                        Else
                            AddError("      Mandant erfolgreich angelegt: " & oWelrolorMandantenDaten.MandantenName)
                        End If
                        result = sDBName
                    Else
                        AddError("      Datenrücksicherung von " & Bakfile & " nach " & sDBName & " erfolgreich")
                        AddError("      Mandant wird nicht erstellt, da der Mandant schon vorhanden ist.")
                        result = sDBName
                    End If

                End If

            End If
        Catch ex As Exception
            ' The stack trace is logged before rethrowing, so the shared log keeps it even if the
            ' caller discards the exception.
            AddError("Fehler: ")
            AddError(ex.Message)
            AddError("Trace: " & ex.StackTrace)
            AddError("-------")
            Throw ex
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Makes sure the WELROLORDataConfig.ini file exists, creating it empty if needed. It then
    ''' registers a client named "DasiTest" against the master database under the key "dasi" and
    ''' selects index 1 there. It returns Created on success and throws with the component's message
    ''' and error number on failure.
    ''' </summary>
    Private Shared Function VerifyMinOneMandantExists(ByVal sServer As String, ByVal sUser As String, ByVal sPasswort As String) As enmMandantVerify

        Dim oMandant, omandantdaten As Object
        Dim bOK As Boolean = False
        Try
            oMandant = CreateObject("TD_Mandant.clsMandantenDialog")
            omandantdaten = CreateObject("TD_Mandant.clsMandantenDaten")
            ' File.CreateText throws DirectoryNotFoundException when the WELROLOR folder itself is
            ' missing. The empty file is closed at once so the handle is released.
            If Not IO.File.Exists(WELROLOR.Tools.clsPath.GemeinsameDokumente & "\WELROLOR\WELROLORDataConfig.ini") Then
                IO.File.CreateText(WELROLOR.Tools.clsPath.GemeinsameDokumente & "\WELROLOR\WELROLORDataConfig.ini").Close()
            End If

            omandantdaten.DBName = "master"
            omandantdaten.DBPassword = sPasswort
            omandantdaten.DBServerName = sServer
            omandantdaten.DBUser = sUser
            omandantdaten.MandantenName = "DasiTest"

            bOK = oMandant.CreateMandant(omandantdaten, "dasi")
            ' The selection result is not checked, and it runs before bOK is evaluated.
            oMandant.setMandantByIndex("dasi", 1)
            If bOK = False Then
                VerifyMinOneMandantExists = enmMandantVerify.Failure
                Throw New Exception("Ein Fehler trat in der Mandantenkomponente auf:" &
                                    oMandant.lasterrorMSG &
                                    " Fehlernummer:" &
                                    oMandant.lasterrornumber)
            Else
                VerifyMinOneMandantExists = enmMandantVerify.Created
            End If
        Catch ex As Exception
            Throw ex
        Finally
            oMandant = Nothing
            omandantdaten = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Names the backup after the database and today's date as yyyyMMdd. For example, DBName
    ''' "X5_Muster" in month 3 on day 5 gives "X5_Muster_&lt;year&gt;0305.bak". The backup is
    ''' written to the server-side backup folder and then copied to savepath. It returns whether the
    ''' copy exists at savepath. A missing backup folder or a backup file that was not produced
    ''' throws.
    ''' </summary>
    Private Shared Function CreateDBBackup(ByVal oMandantendialog As Object, ByVal savepath As String) As Boolean
        Dim sbakfile As String = ""
        Dim spath As String = ""
        Dim bCreated As Boolean = False
        Dim sBackupPath As String = ""
        Try

            ' An empty savepath returns False without any backup. A Nothing savepath throws on
            ' .Length.
            If savepath.Length = 0 Then
                Exit Function
            Else
                spath = savepath
                If spath.EndsWith("\") Then
                    spath = spath.Substring(0, spath.Length - 1)
                End If

                ' {0:00} pads month and day to two digits, so one backup name exists per database
                ' and day.
                sbakfile = oMandantendialog.GetMandantenDaten.DBName & "_" & Now.Year & String.Format("{0:00}", Now.Month) & String.Format("{0:00}", Now.Day) & ".bak"

                ' The component's own backup path is preferred. Only an empty answer falls back to
                ' the registry and the sysdatabases lookup.
                sBackupPath = oMandantendialog.getbackuppath
                AddError("Ermittelter Pfad der Backupsicherung: '" & sBackupPath & "'")
                If sBackupPath.Length = 0 Then
                    sBackupPath = GetBackupPathFromRegistry(oMandantendialog)
                    AddError("Ermittelter Pfad der Backupsicherung II: '" & sBackupPath & "'")
                End If

                ' Under late binding, a non-zero Length counts as True, so only a non-empty path
                ' starts the backup.
                If sBackupPath.Length Then

                    AddError("Starte Backup")
                    ' BACKUP TO DISK is written by the SQL Server service on its own machine. A
                    ' failed ExecuteSQL counts as a missing file below, so an earlier file of the
                    ' same name is not taken for this backup. The existence check is made from this
                    ' process, so the path must be reachable from here. Single quotes in the file
                    ' name are doubled for the SQL literal.
                    If oMandantendialog.GetConnection.ExecuteSQL(Convert.ToString("BACKUP DATABASE """ & oMandantendialog.GetMandantenDaten.DBName &
                                                                       """ TO DISK = '" & Replace(sBackupPath & "\" & sbakfile, "'", "''") &
                                                                       "' WITH FORMAT, INIT,  NAME = N'X5_Test4-Full Database Backup', SKIP, NOREWIND, NOUNLOAD,  STATS = 10")) Then
                        bCreated = True
                    End If
                    AddError("Backup beendet")

                    AddError("Prüfe auf Existierende Backupdatei: " & sBackupPath & "\" & sbakfile)
                    If bCreated AndAlso IO.File.Exists(sBackupPath & "\" & sbakfile) Then
                        ' A second backup on the same day replaces the earlier copy of that name.
                        IO.File.Copy(sBackupPath & "\" & sbakfile, savepath & "\" & sbakfile, True)
                    Else
                        ' The same text is logged and thrown, and the connection's last error is
                        ' appended to the exception message.
                        AddError("102210002: Datei(X5 Datenbankbackup nicht existent (Backuppfad konnte nicht ermittelt werden):" & sBackupPath & "\" & sbakfile)
                        AddError(oMandantendialog.GetConnection.LastErrorMsg)
                        Throw New Exception("Datei(X5 Datenbankbackup nicht existent (Backuppfad konnte nicht ermittelt werden):" & sBackupPath & "\" & sbakfile & Environment.NewLine &
                                            oMandantendialog.GetConnection.LastErrorMsg, New Exception("102210002"))
                    End If
                Else
                    AddError("102210003: Mandantenpfad konnte nicht ermittelt werden: " & sBackupPath & "\" & sbakfile)
                    Throw New Exception("Es konnte kein Mandantenpfad ermittelt werden.", New Exception("102210003"))
                End If
                ' File.Copy has already overwritten any older copy, so this reflects the file just
                ' copied.
                CreateDBBackup = IO.File.Exists(savepath & "\" & sbakfile)
            End If
        Catch ex As Exception
            Throw ex
        Finally
        End Try
    End Function
    ''' <summary>
    ''' In default mode, reads Objektpfad01 from the first row of the client's Mandanten table.
    ''' Further rows are only reported in the log. If that folder does not exist, it calls itself in
    ''' UNC mode, which reads Wert from the Parameter row with key FormularOrdner.UNC and does not
    ''' recurse again, so there is at most one nested call. It never throws: exceptions are logged,
    ''' and an empty result becomes the placeholder text.
    ''' </summary>
    Private Shared Function GetPrintserverPathFromMandant(ByVal omandantenDialog As Object, Optional UNCPath As Boolean = False) As String
        Dim rs As Object = Nothing
        Dim returnValue As String = ""
        Try
            If Not omandantenDialog Is Nothing Then
                ' The recordset is created only for a non-Nothing dialog. Otherwise returnValue
                ' stays empty and becomes the placeholder in Finally.
                rs = CreateObject("TD_DBObjects.clsRecordset")
                If UNCPath = False Then
                    ' When this query fails, there is no UNC fallback, because the recursive call
                    ' sits only in the success branch.
                    If Not rs.OpenRecordset("SELECT * FROM Mandanten", , , , omandantenDialog.GetConnection) Then
                        AddError("Fehler beim Ausführen eines SQLs: " & rs.LastErrorMsg)
                        AddError(" SQL: " & rs.LastSQL)
                    Else

                        If Not rs Is Nothing Then
                            If Not rs.RecordCount = 0 Then
                                rs.MoveFirst()
                                ' Walks RecordCount rows but keeps the first value. Every later
                                ' row adds a warning that names the path in use.
                                For i As Integer = 0 To rs.RecordCount - 1 Step 1
                                    If returnValue.Length = 0 Then
                                        returnValue = rs.Fields("Objektpfad01").Value
                                    Else
                                        AddError("Beim Mandant " & omandantenDialog.GetMandantenDaten.MandantenName & " sind mehrere Printserverpfade angelegt!")
                                        AddError(" Es wird folgender Pfad genutzt: " & returnValue)
                                        AddError(" Bitte Prüfen Sie dies!")
                                    End If
                                    rs.MoveNext()
                                Next
                            Else

                                AddError("Mandantenpfad nicht ermittelbar")
                                ' The placeholder is not an existing folder, so the check below
                                ' also sends this case into UNC mode.
                                returnValue = "Mandantenpfad nicht ermittelbar"
                            End If

                        Else
                            AddError("Fehler beim Ausführen eines SQLs: " & rs.LastErrorMsg)
                            AddError(" SQL: " & rs.LastSQL)
                        End If
                        ' Runs for an unreachable path as well as for the placeholder, so the
                        ' caller receives the UNC result instead.
                        If Not IO.Directory.Exists(returnValue) Then
                            returnValue = GetPrintserverPathFromMandant(omandantenDialog, True)
                        End If
                    End If
                Else
                    If Not rs.OpenRecordset("SELECT * FROM Parameter WHERE schluessel = 'FormularOrdner.UNC'", , , , omandantenDialog.GetConnection) Then
                        AddError("Fehler beim Ausführen eines SQLs: " & rs.LastErrorMsg)
                        AddError(" SQL: " & rs.LastSQL)
                    Else

                        If Not rs Is Nothing Then
                            If Not rs.RecordCount = 0 Then
                                rs.MoveFirst()
                                For i As Integer = 0 To rs.RecordCount - 1 Step 1
                                    If returnValue.Length = 0 Then
                                        returnValue = rs.Fields("Wert").Value
                                        ' In UNC mode, an unreachable folder is still returned. It
                                        ' is only reported in the log.
                                        If Not IO.Directory.Exists(returnValue) Then

                                            AddError("Beim Mandant " & omandantenDialog.GetMandantenDaten.MandantenName & " ist der Printserverpfade nicht verfügbar! Prüfen Sie die Ordnerangabe unter Stammdaten -> Mandantendaten")
                                            AddError(" Es wird folgender Pfad genutzt: " & returnValue)
                                            AddError(" Bitte Prüfen Sie dies!")
                                        End If
                                    Else
                                        AddError("Beim Mandant " & omandantenDialog.GetMandantenDaten.MandantenName & " sind mehrere Printserverpfade angelegt!")
                                        AddError(" Es wird folgender Pfad genutzt: " & returnValue)
                                        AddError(" Bitte Prüfen Sie dies!")
                                    End If
                                    rs.MoveNext()
                                Next
                            Else
                                AddError("Mandantenpfad nicht ermittelbar")
                                returnValue = "Mandantenpfad nicht ermittelbar"
                            End If

                        Else
                            AddError("Fehler beim Ausführen eines SQLs: " & rs.LastErrorMsg)
                            AddError(" SQL: " & rs.LastSQL)
                        End If
                    End If

                End If
            End If

        Catch ex As Exception
            AddError(ex.Message)
        Finally

            If Not rs Is Nothing Then
                If rs.State = 1 Then
                    rs.CloseRecordset()
                End If
                rs = Nothing
            End If
            ' Guarantees a non-empty return value. Callers can only detect failure by the
            ' placeholder text or through CheckPrintserver.
            If returnValue = "" Then
                returnValue = "Mandantenpfad nicht ermittelbar"
            End If
        End Try
        Return returnValue
    End Function
    ''' <summary>
    ''' Looks first for a registry value named backuppath (case-insensitive, last match wins) under
    ''' the client key in HKLM. If none is found, it asks sysdatabases for the database's file path
    ''' and uses the "backup" folder next to its data folder. Example: "C:\SQL\DATA\X5_Muster.mdf"
    ''' gives "C:\SQL\backup". It returns "" when the query fails or finds no rows, and
    ''' CreateDBBackup then throws for the missing path.
    ''' </summary>
    Private Shared Function GetBackupPathFromRegistry(ByVal oMandantDialog As Object) As String
        Dim returnvalue As String = ""
        Dim spath As String = ""
        Dim oreg As New WELROLOR.Registry.clsRegistry
        Dim rst = CreateObject("TD_DBObjects.clsRecordset")
        Try
            If oreg.LoadKey(WELROLOR.Registry.clsRegistry.Registry.HKey_Local_Maschine, "SOFTWARE\WELROLOR Data GmbH\Mandanten\PP32") Then
                For Each key As String In oreg.Values
                    ' Registry value names are compared lowercased, so "BackupPath" and
                    ' "backuppath" both match.
                    If key.ToLower = "backuppath" Then
                        returnvalue = oreg.Value(key)
                    End If
                Next

            End If
            If returnvalue.Length = 0 Then
                rst = CreateObject("TD_DBObjects.clsRecordset")
                ' LIKE treats "_" in the database name as a wildcard, so several rows can match.
                ' The last row read wins. Single quotes are doubled for the SQL literal.
                If Not rst.OpenRecordset("SELECT * FROM master..sysdatabases WHERE name LIKE '" & Replace(oMandantDialog.GetMandantenDaten.DBName, "'", "''") & "'", , , , oMandantDialog.getconnection) Then
                    Return ""
                End If
                ' Every matching row is read. spath ends up holding the filename of the last row.
                For i As Integer = 0 To rst.RecordCount - 1 Step 1
                    spath = rst.Fields("filename").Value
                    rst.MoveNext()
                Next
                Dim ifs As System.IO.FileInfo
                ' A non-zero Length counts as True here. An empty filename leaves returnvalue
                ' empty.
                If spath.Length Then
                    ifs = New System.IO.FileInfo(spath)
                    ' A data file in a drive root has no parent folder, so no backup folder can be
                    ' derived and an exception is thrown.
                    If Not ifs.Directory.Parent Is Nothing Then
                        Dim iparentdir As IO.DirectoryInfo = ifs.Directory.Parent
                        ' The filename comes from the SQL Server's machine, but existence is
                        ' checked on this machine. For a remote server, this passes only when the
                        ' same path exists locally.
                        If IO.Directory.Exists(iparentdir.FullName & "\backup") Then
                            returnvalue = iparentdir.FullName & "\backup"
                        Else
                            AddError("Der Backupordner des MSSQL Server ist nicht Existent.")
                            Throw New Exception("Der Backupordner des MSSQL Server ist nicht erreichbar." & Environment.NewLine & "Prüfen Sie bitte Ihre Benutzerrechte!", New Exception("102210001"))
                        End If

                    Else
                        AddError("Der Backupordner des MSSQL Server ist nicht Existent.")
                        Throw New Exception("Der Backupordner des MSSQL Server ist nicht erreichbar." & Environment.NewLine & "Prüfen Sie bitte Ihre Benutzerrechte!", New Exception("102210001"))

                    End If
                End If

            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return returnvalue
    End Function
    ''' <summary>
    ''' Selects the client and sets Objektpfad01 in every row of its Mandanten table, since the
    ''' UPDATE has no WHERE clause. It returns True only when ExecuteSQL reports success. It never
    ''' throws: an ID above 32767 overflows Convert.ToInt16 and is logged like any other exception.
    ''' </summary>
    Public Shared Function SetPrintserverPathFromMandant(ByVal ID As Integer, ByVal NewPath As String) As Boolean
        Dim omandantenDaten As Object
        Dim returnValue As Boolean = False
        Try
            omandantenDaten = CreateObject("TD_Mandant.clsMandantenDialog")
            AddError("Wähle Mandant mit der ID " & ID)
            If omandantenDaten.SetMandantByIndex("PP32", Convert.ToInt16(ID)) Then
                AddError("  Mandant erfolgreich gewählt")
                If Not omandantenDaten Is Nothing Then
                    AddError("  Setzte nun neuen X5Printserver Pfad")
                    ' Single quotes in the new path are doubled so the SQL string literal stays
                    ' intact.
                    If Not omandantenDaten.GetConnection.ExecuteSQL("UPDATE Mandanten SET Objektpfad01 = '" & Replace(NewPath, "'", "''") & "'") Then
                        AddError("  Konnt neuen X5Printserver Pfad '" & NewPath & "' nicht setzten:")
                        AddError("    Fehlerbeschreibung: ")
                        AddError("      " & omandantenDaten.GetConnection.LastErrorMsg)
                        returnValue = False
                    Else
                        AddError("  X5Printserver Pfad erfolgreich gesetzt auf " & NewPath)
                        returnValue = True
                    End If
                Else
                    AddError("  Fehler bei der Mandantenauswahl:")
                    AddError(omandantenDaten.LastErrorMsg)
                    AddError("  ---")
                End If

            Else
                AddError("  Fehler bei der Mandantenauswahl:")
                AddError(omandantenDaten.LastErrorMsg)
                AddError("  ---")
            End If
        Catch ex As Exception
            AddError(ex.Message)
            AddError(ex.Message)
        End Try
        Return returnValue
    End Function
    ''' <summary>
    ''' Column schema shared by GetMandantInfo and GetX5Mandanten. Values assigned to the String
    ''' columns are converted by the DataRow. PrintserverReachable and DBServerIsLocal are Boolean,
    ''' and Type is filled only by GetX5Mandanten.
    ''' </summary>
    Private Shared Function CreateDataTable() As DataTable
        Dim dtMandanten As DataTable = New DataTable("Mandantendaten")
        Try
            dtMandanten.Columns.Add("Mandantenname", GetType(String))
            dtMandanten.Columns.Add("ID", GetType(String))
            dtMandanten.Columns.Add("catalog", GetType(String))
            dtMandanten.Columns.Add("DBUser", GetType(String))
            dtMandanten.Columns.Add("DBServer", GetType(String))
            dtMandanten.Columns.Add("DBPath", GetType(String))
            dtMandanten.Columns.Add("dbPW", GetType(String))
            dtMandanten.Columns.Add("PrintserverPath", GetType(String))
            dtMandanten.Columns.Add("PrintserverReachable", GetType(Boolean))
            dtMandanten.Columns.Add("DBServerIsLocal", GetType(Boolean))
            dtMandanten.Columns.Add("Type", GetType(String))
        Catch ex As Exception
            Throw ex
        Finally
            If dtMandanten Is Nothing Then
                dtMandanten = New DataTable("Mandantendaten")
            End If
        End Try
        Return dtMandanten
    End Function
    ''' <summary>
    ''' Returns True only if the folder exists as seen from this process. Directory.Exists gives
    ''' False rather than an exception for empty, Nothing, malformed or inaccessible paths,
    ''' including the placeholder text.
    ''' </summary>
    <Description("Prüft ob der Printserverordner erreichbar ist")>
    Private Shared Function CheckPrintserver(ByVal sPrintserverPath As String) As Boolean
        Dim returnValue As Boolean = False
        Try
            AddError("Prüfe Printserverpfad '" & sPrintserverPath & "'")
            If IO.Directory.Exists(sPrintserverPath) Then
                returnValue = True
            Else
                AddError("Printserverpfad nicht erreichbar ('" & sPrintserverPath & "')")
            End If

        Catch ex As Exception
            AddError("-----")
            AddError("Fehler:")
            AddError(ex.Message)
            AddError("Trace: " & ex.StackTrace)
        End Try
        Return returnValue
    End Function
    <Description("Prüfen ob genannter SQL Server Local ist")>
    Private Shared Function CheckSQLServer(ByVal sSQLServer As String) As Boolean
        Dim hostname As String = ""
        Dim instance As String = ""
        Dim returnValue As Boolean = False
        Try

            AddError("Prüfe ob Mandant auf Lokalem Server liegt (" & sSQLServer & ")")

            ' The split happens at every backslash, so only the first segment is used as host.
            If sSQLServer.Contains("\") Then
                hostname = sSQLServer.Split("\"c)(0)
                If sSQLServer.Split("\"c).Length >= 2 Then
                    instance = sSQLServer.Split("\"c)(1)
                End If
            Else
                hostname = sSQLServer
            End If
            If WELROLOR.Tools.clsVB6.IsNumeric(hostname.Replace(".", "")) Then
                'Hostname ist eine IPv4
                If Not System.Net.IPAddress.Loopback.ToString = hostname Then
                    For Each entry In WELROLOR.Network.clsNetwork.GetHostsAdresses
                        ' The comparison is plain string equality, so any difference in notation
                        ' counts as not local.
                        If hostname = entry.ToString Then
                            returnValue = True
                        End If
                    Next
                Else
                    returnValue = True
                End If
            Else
                'IPv6? or hostname
                If hostname.ToLower.Contains(WELROLOR.Network.clsNetwork.GetHostName.ToLower) Or hostname.ToLower.Contains("localhost") Then
                    returnValue = True
                End If
            End If
        Catch ex As Exception

        End Try
        Return returnValue
    End Function

    ''' <summary>
    ''' Prefixes each entry with the current time in the culture's default date format. A Nothing
    ''' txt leaves just the timestamp and a space.
    ''' </summary>
    Private Shared Sub AddError(ByVal txt As Object)
        If marError Is Nothing Then
            marError = New ArrayList
        End If
        marError.Add(CStr(Date.Now) & " " & txt)
    End Sub
End Class
