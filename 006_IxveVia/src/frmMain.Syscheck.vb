' Runs the installer's system check and gathers client ("Mandant") database settings. It first
' walks the installable-programs table to learn whether the local SQL Server Express entry is
' marked installed, and if so probes that local instance with up to three logins. It then reads
' client settings either from an ini file in the shared documents folder or from the registry;
' both sources become flat "software\...\Name=Value" lines. ReadMandantFromPelmeVexConfig turns
' those lines into client objects with help from GetMandantDaten. Each client database is opened
' to read its print server path, and the list is kept in marMandanten, while prgSyscheck climbs
' from 20 to 100 and DoEvents keeps the form responsive.
Imports System.Data.SqlClient
Imports WELROLOR.Registry
Imports WELROLOR.Network
Imports WELROLOR.Tools
Imports WELROLOR.Language
Imports System.IO


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Builds a demo client through late-bound COM objects created by ProgID, so every property and
    ''' method call is resolved at run time. Any exception, such as an unregistered ProgID or a
    ''' failing COM call, ends up in the log rather than reaching the caller.
    ''' </summary>
    Private Sub CreateDemoMandant()
        Try
            Dim oCreator As Object = CreateObject("TD_Mandant.clsMandantenDialog")
            Dim oMandant As Object = CreateObject("TD_Mandant.clsMandantenDaten")
            oMandant.DBName = "X5"
            oMandant.DBPassword = "<SA_PASSWORD_1>"
            ' The server name is this machine's host name plus a named instance, so the demo
            ' database is always created on the local server.
            oMandant.DBServerName = clsNetwork.GetHostName + "\TERRAX5"
            oMandant.DBUser = "sa"
            oMandant.MandantenName = "X5 Testdaten"
            ' createmandant's result is used as a Boolean, and lasterrormsg is read only when
            ' creation reports failure.
            If oCreator.createmandant(oMandant, "PP32") Then
                AddLog("X5 Testmandant angelegt")
            Else
                AddLog("X5 Testmandant konnte nicht angelegt werden:" & oCreator.lasterrormsg)
            End If
        Catch ex As Exception
            AddLog("Erstellen der Com Verweise für die Mandantendaten fehlgeschlagen: " + Environment.NewLine + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Progress callback that uses only percent. The maximum is pinned to 100, so percent must lie
    ''' in 0..100 or ProgressBar.Value throws. The Double is converted to Integer on assignment, so
    ''' 42.6 shows as 43.
    ''' </summary>
    Private Sub DownloadNotification(ByVal value As Integer, ByVal max As Integer, ByVal percent As Double, ByVal txt As String)

        prgInstallstate.Maximum = 100
        prgInstallstate.Value = percent
        Application.DoEvents()
    End Sub

    Private Function Syscheck() As Boolean
        Dim bSQLServerInstalled As Boolean = False

        AddLog("Starte Systemcheck")
        prgSyscheck.Value = 20

        Dim DatFehler As DataTable
        Dim rowNew As DataRow

        ' Result table with component name, state image, success flag and suggested fix; the local
        ' SQL Server probe below fills its single row, rowNew.
        DatFehler = New DataTable("Systemcheck")
        DatFehler.Columns.Add("Komponente", GetType(System.String))
        DatFehler.Columns.Add("Erfolg", GetType(System.Drawing.Image))
        DatFehler.Columns.Add("Erfolgreich", GetType(System.Boolean))
        DatFehler.Columns.Add("Erforderliche Lösung", GetType(System.String))

        rowNew = DatFehler.NewRow
        Dim iControlNumber As Integer = 0


        If Not modsProgrammsCanInstall Is Nothing Then
            For Each rRow As DataRow In modsProgrammsCanInstall.Tables("programs").Rows
                iControlNumber += 1

                ' The programs stage moves the bar from 20 to 40. With 3 program rows, the first
                ' pass gives 20 + 20/3 = 26.67, stored as 27, and the last pass gives exactly 40.
                prgSyscheck.Value = 20 + (iControlNumber * 20) / modsProgrammsCanInstall.Tables("programs").Rows.Count
                Me.Refresh()
                Application.DoEvents()

                ' bSQLServerInstalled becomes True only when the SQL Server Express entry is marked
                ' installed, and only then is the local server probed.
                If rRow.Item("programname") = "MS SQL Server 2008 Express Edition" Then
                    ' isinstalled is converted to Boolean implicitly, so the column must hold
                    ' something convertible, such as a Boolean or "True".
                    If rRow.Item("isinstalled") Then
                        bSQLServerInstalled = True
                    End If
                End If

            Next
        End If

        prgSyscheck.Value = 40
        Dim con As SqlConnection
        AddLog("Prüfe Installation SQL Server")

        ' Each fallback below runs when CheckSQLServerVerbindung throws, as it does for a rejected
        ' login.
        If bSQLServerInstalled Then

            ' The component name is written before any probe, so the row names the local server
            ' even when every attempt fails.
            rowNew.Item("Komponente") = "Lokaler Microsoft SQL Server"
            Dim bVerbindung As Boolean = False
            ' The probes form a chain: a throw from one attempt starts the next. Their progress
            ' steps give 40 + 20/3 = 47, 40 + 40/3 = 53 and 40 + 60/3 = 60, so the bar shows how
            ' far down the chain the check went.
            Try
                Dim iCurrentStep As Integer = 1
                bVerbindung = CheckSQLServerVerbindung("localhost\TERRAX5", "sa", "<SA_PASSWORD_1>")
                rowNew.Item("Erfolg") = imgState.Images.Item(1)
                rowNew.Item("Erfolgreich") = bVerbindung

                ' The step variable is declared separately in each Try block, so each block
                ' computes its own position.
                prgSyscheck.Value = 40 + ((iCurrentStep * 20) / 3)

                Me.Refresh()
                Application.DoEvents()
            Catch ex As Exception
                Try
                    Dim iCurrentStep As Integer = 2
                    bVerbindung = CheckSQLServerVerbindung("localhost\TERRAX5", "sa", "<SA_PASSWORD_2>")
                    rowNew.Item("Erfolg") = imgState.Images.Item(1)
                    rowNew.Item("Erfolgreich") = bVerbindung
                    prgSyscheck.Value = 40 + ((iCurrentStep * 20) / 3)
                    Me.Refresh()
                    Application.DoEvents()
                Catch ex1 As Exception
                    Try
                        Dim iCurrentStep As Integer = 3
                        ' The third attempt passes an empty catalog and sets bTrusted. bVerbindung
                        ' is still False here because neither earlier call returned normally, so
                        ' Erfolgreich records False even in the success branch.
                        If CheckSQLServerVerbindung("localhost\TERRAX5", "sa", "<SA_PASSWORD_3>", "", True) Then
                            rowNew.Item("Erfolg") = imgState.Images.Item(1)
                            rowNew.Item("Erfolgreich") = bVerbindung
                            rowNew.Item("Erforderliche Lösung") = "Der Installationsassistent konnte sich nicht mit den Standart WELROLOR Logindaten am Lokalen SQL Server Anmelden."
                            lblSQLFailureInfo.Text = "Der Installationsassistent konnte sich nicht mit den Standart WELROLOR Logindaten am Lokalen SQL Server Anmelden."
                            ' Pre-fills the SQL connection panel with the default server, user and
                            ' password so the user only has to correct what differs.
                            txtSQLConPW.Text = "<SA_PASSWORD_3>"
                            txtSQLConServer.Text = "localhost\TERRAX5"
                            txtSQLConUser.Text = "sa"

                            pnlSQLConfig.Visible = True
                        Else
                            rowNew.Item("Erfolg") = imgState.Images.Item(0)
                            rowNew.Item("Erfolgreich") = bVerbindung
                            rowNew.Item("Erforderliche Lösung") = "Der Installationsassistent konnte sich nicht Lokalen SQL Server verbinden. Wenn dieser Computer als 2 Arbeitsplatz fungiert, ist dies kein Problem!"
                        End If
                        prgSyscheck.Value = 40 + ((iCurrentStep * 20) / 3)
                        Me.Refresh()
                        Application.DoEvents()
                    Catch ex2 As Exception
                        ' Reached when the trusted attempt also throws; the text explains that
                        ' this is acceptable on a second workstation.
                        rowNew.Item("Erfolg") = imgState.Images.Item(0)
                        rowNew.Item("Erfolgreich") = bVerbindung
                        rowNew.Item("Erforderliche Lösung") = "Der Installationsassistent konnte sich nicht Lokalen SQL Server verbinden. Wenn dieser Computer als 2 Arbeitsplatz fungiert, ist dies kein Problem!"
                    End Try

                End Try
            End Try
        End If

        prgSyscheck.Value = 60
        Me.Refresh()
        Application.DoEvents()
        AddLog("Prüfe vorhandene X5 installation und Konfiguration")

        Dim strLoadedFile As String = ""
        Dim arFile As New ArrayList
        Dim arMandanten As ArrayList
        ' An ini file in the shared documents folder takes precedence, and the registry is read
        ' only when that file is absent.
        If System.IO.File.Exists(clsPath.GemeinsameDokumente & "\Welrolor\WELROLORDataConfig.ini") Then
            AddLog("X5 Konfiguration gefunden")
            Try
                AddLog("Lade X5 Konfiguration: " & clsPath.GemeinsameDokumente & "\Welrolor\WELROLORDataConfig.ini")
                Dim objReader As System.IO.TextReader = System.IO.File.OpenText(clsPath.GemeinsameDokumente & "\Welrolor\WELROLORDataConfig.ini")
                ' Reads until ReadLine returns Nothing at end of file, adding only real lines, so
                ' an empty file yields an empty list.
                Do
                    strLoadedFile = objReader.ReadLine()
                    If strLoadedFile Is Nothing = False Then
                        arFile.Add(strLoadedFile)
                    End If
                Loop Until strLoadedFile Is Nothing
                arMandanten = ReadMandantFromPelmeVexConfig(arFile)
                AddLog("Lade X5 Konfiguration: Erfolgreich beendet")
            Catch ex As Exception
                AddLog("Lade X5 Konfiguration: Fehler:" & Environment.NewLine & " -->" & ex.Message)
                ' Nothing here makes the client loop below skip entirely, so a broken ini file
                ' leaves marMandanten unchanged.
                arMandanten = Nothing
                AddLog("Überspringe Mandantensuche...")
            End Try

        Else
            AddLog("Versuche X5 Konfiguration aus Registry zu ermitteln")

            ' ReadMandantenFromRegistry always returns a list, empty when nothing is found, so the
            ' loop below runs zero times in that case.
            arMandanten = ReadMandantenFromRegistry()
        End If

        prgSyscheck.Value = 80

        If Not arMandanten Is Nothing Then
            For i As Integer = 0 To arMandanten.Count - 1
                AddLog("Prüfe Mandant " & i & " von " & arMandanten.Count)

                ' The client stage restarts the bar at 60 and advances it per client. With 4
                ' clients, i = 0..3 gives 60, 65, 70 and 75.
                prgSyscheck.Value = 60 + ((i * 20) / arMandanten.Count)
                Me.Refresh()
                Application.DoEvents()
                AddLog("Verbinde mit Mandant " & i)
                ' Items come out of the ArrayList as Object, so these clsMandant properties are
                ' resolved by late binding.
                AddLog(" - DB Server: " & arMandanten.Item(i).DBServername)
                AddLog(" - DB Benutzer: " & arMandanten.Item(i).DBUser)
                AddLog(" - DB Name: " & arMandanten.Item(i).DBName)
                Try
                    ' OpenSQLServer keeps its default noMessage = True here, so a failed Open
                    ' returns an unopened connection instead of throwing. The State check below
                    ' catches that case, and this Catch mainly sees failures while building the
                    ' connection.
                    con = OpenSQLServer(arMandanten.Item(i).DBServername, arMandanten.Item(i).DBUser, arMandanten.Item(i).DBPAssword, arMandanten.Item(i).DBName)
                Catch ex As Exception
                    AddLog("Fehler beim Verbindungsaufbau: " & Environment.NewLine & " -->" & ex.Message)
                End Try


                If Not con Is Nothing Then
                    If con.State = ConnectionState.Open Then
                        AddLog("Datenbankverbindung erfolgreich, prüfe Printserver Pfad")
                        ' Reads the row with key 0 from the Mandanten table; its Objektpfad01
                        ' column holds the print server path.
                        Dim da As New SqlClient.SqlDataAdapter("SELECT * FROM Mandanten WHERE PK_Mandanten_ID = 0 ", con)
                        Dim dat As New DataTable
                        Dim ar As ArrayList = New ArrayList
                        Try
                            ' A failed query is swallowed and leaves dat empty, so the loop below
                            ' assigns nothing and the log prints whatever Printserverpfad already
                            ' held.
                            da.Fill(dat)
                        Catch ex As Exception

                        End Try

                        AddLog("Datenbankverbindung erfolgreich, ermittel Printserver Pfad")
                        Try

                            For Each row As DataRow In dat.Rows
                                ' Each row overwrites the path, so with several rows the last
                                ' row's value stays.
                                arMandanten.Item(i).Printserverpfad = row.Item("Objektpfad01")
                            Next
                            AddLog("Printserverpfad = " & arMandanten.Item(i).Printserverpfad)

                        Catch ex As Exception
                            AddLog("Fehler beim ermitteln des Printserverpfads: " & Environment.NewLine & "--> " & ex.Message)
                        End Try

                    Else
                        AddLog("Überspringe Datanbankpfadsuche für Mandant, da Datenbankverbindung nicht möglich ist.")
                    End If

                Else
                    AddLog("Überspringe Datanbankpfadsuche für Mandant, da Datenbankverbindung nicht möglich ist.")
                End If

            Next i
            ' The same list objects, now carrying print server paths, are kept on the form for
            ' later steps.
            marMandanten = arMandanten
        End If


        prgSyscheck.Value = 100
    End Function
    


    ''' <summary>
    ''' Collects client settings from the software key under HKEY_LOCAL_MACHINE and then from the
    ''' one under HKEY_CURRENT_USER. Machine lines come first, followed by user lines. The hive
    ''' prefix is removed so that each line starts with "software\..." exactly like an ini line,
    ''' which lets the same parser handle both sources. Errors are shown in a message box, and the
    ''' Finally block guarantees an empty list rather than Nothing.
    ''' </summary>
    Private Function ReadMandantenFromRegistry() As ArrayList
        Dim oReg As clsRegistry = New clsRegistry
        Dim arMandantenData As ArrayList = Nothing
        Dim arFile As ArrayList = Nothing

        Try
            If oReg.LoadKey("HKEY_LOCAL_MACHINE\software\Welrolor Data gmbh") = True Then

                For Each strMandatntenData As String In ReadSubReg(oReg)
                    If arFile Is Nothing = True Then
                        arFile = New ArrayList
                    End If
                    ' Removing the hive prefix turns "HKEY_LOCAL_MACHINE\software\...\DBName=db1"
                    ' into "software\...\DBName=db1", the form ReadMandantFromPelmeVexConfig
                    ' expects.
                    arFile.Add(strMandatntenData.Replace("HKEY_LOCAL_MACHINE\", ""))
                Next

            End If
            If oReg.LoadKey("HKEY_CURRENT_USER\software\Welrolor Data gmbh") = True Then

                For Each strMandatntenData As String In ReadSubReg(oReg)
                    If arFile Is Nothing = True Then
                        arFile = New ArrayList
                    End If
                    arFile.Add(strMandatntenData.Replace("HKEY_CURRENT_USER\", ""))
                Next

            End If
            If arFile Is Nothing = False Then
                ' The parser runs only when at least one registry line was found; otherwise the
                ' Finally block supplies the empty list.
                arMandantenData = ReadMandantFromPelmeVexConfig(arFile)
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        Finally

            If arMandantenData Is Nothing Then
                arMandantenData = New ArrayList
            End If

        End Try

        Return arMandantenData

    End Function
    ''' <summary>
    ''' Flattens a registry key depth-first. It recurses into each subkey first, loading it by
    ''' parent path plus "\" plus subkey name, and then adds this key's own values as
    ''' "path\name=value". A key's values therefore follow all of its descendants' lines. When
    ''' Subkeys is Nothing, that key's values are not read either. The result is never Nothing.
    ''' </summary>
    Private Function ReadSubReg(ByVal oReg As clsRegistry) As ArrayList
        Dim arMandantenData As ArrayList = Nothing

        Try
            If Not oReg.Subkeys Is Nothing Then
                For Each strMandatntenKey As String In oReg.Subkeys
                    Dim ioldreg As New clsRegistry

                    ' A fresh clsRegistry per subkey keeps the parent's loaded key intact for the
                    ' loops that follow.
                    ioldreg.LoadKey(oReg.getpath & "\" & strMandatntenKey)


                    For Each strMandatntenData As String In ReadSubReg(ioldreg)
                        If arMandantenData Is Nothing = True Then
                            arMandantenData = New ArrayList
                        End If
                        arMandantenData.Add(strMandatntenData)
                    Next
                Next

                For Each strMandatntenData As String In oReg.Values
                    If arMandantenData Is Nothing = True Then
                        arMandantenData = New ArrayList
                    End If
                    ' A value that cannot be read is skipped on its own, without dropping its
                    ' siblings.
                    Try
                        arMandantenData.Add(oReg.getpath & "\" & strMandatntenData & "=" & oReg.Value(strMandatntenData))
                    Catch ex As Exception
                    End Try
                Next
            End If
        Catch ex As Exception

        Finally

            If arMandantenData Is Nothing Then
                arMandantenData = New ArrayList
            End If

        End Try

        Return arMandantenData


    End Function
    ''' <summary>
    ''' Turns flat "software\...\Name=Value" lines into clsMandant objects. A line counts as a
    ''' client entry when, after the software key prefix, it does not start with "all" and lies
    ''' under "mandanten\pp32\id". The first three characters after "id" become the client ID, and
    ''' the text after "=" becomes its name. Each candidate is completed from its database lines by
    ''' GetMandantDaten. The result is always a list, empty when nothing matched.
    ''' </summary>
    Private Function ReadMandantFromPelmeVexConfig(ByVal arFile As ArrayList) As ArrayList

        Dim strUsingMandant As String = ""
        Dim iMandant As Long = -1
        Dim arMandant As ArrayList = Nothing
        Dim aMandant As clsMandant
        Dim iMandantFound As clsMandant
        Dim iControlNumber As Integer = 0

        Try
            If arFile Is Nothing = False Then
                iControlNumber = 0
                For Each strFileLine As String In arFile
                    iControlNumber += 1
                    prgSyscheck.Value = 60 + ((iControlNumber * 20) / arFile.Count)
                    prgSyscheck.Refresh()
                    Application.DoEvents()

                    ' Kopie der Registry
                    If strFileLine.ToLower.StartsWith("software\welrolor data gmbh\") Then
                        ' The prefix is matched without regard to case but cut off by length, so
                        ' the remainder keeps its original casing until it is lowercased below.
                        strUsingMandant = strFileLine.Substring("software\welrolor data gmbh\".Length)


                        If strUsingMandant.ToLower.StartsWith("all") = False Then

                            '**** Mandanten PP32
                            If strUsingMandant.ToLower.StartsWith("mandanten\pp32") = True Then
                                '**** gefunden
                                strUsingMandant = strUsingMandant.ToLower.Replace("mandanten\pp32\", "")

                                If strUsingMandant.StartsWith("id") Then
                                    Try
                                        strUsingMandant = strUsingMandant.Replace("id", "")

                                        ' "id001=demo" becomes "001=demo", whose first three
                                        ' characters give ID 1 through the implicit conversion to
                                        ' Long. A remainder shorter than three characters makes
                                        ' Substring throw, and the inner Catch then skips the
                                        ' line. A non-numeric prefix leaves iMandant at its
                                        ' earlier value, which is -1 before the first match.
                                        If clsVB6.IsNumeric(strUsingMandant.Substring(0, 3)) = True Then
                                            iMandant = strUsingMandant.Substring(0, 3)
                                        End If
                                        aMandant = New clsMandant
                                        aMandant.MandantID = iMandant
                                        If strUsingMandant.Split("=").Length >= 2 Then
                                            aMandant.MandantName = strUsingMandant.Split("=")(1)
                                        End If
                                        ' GetMandantDaten searches the whole line list again for
                                        ' the "pp32NNN\dbres" lines of this ID, so its cost grows
                                        ' with the square of the line count.
                                        iMandantFound = GetMandantDaten(arFile, aMandant.MandantID)
                                        ' The client is kept only when the returned object carries
                                        ' the same ID, so IDs without any database lines are
                                        ' dropped.
                                        If iMandantFound.MandantID = aMandant.MandantID Then
                                            aMandant.LastBackup = iMandantFound.LastBackup
                                            aMandant.DBUser = iMandantFound.DBUser
                                            aMandant.DBType = iMandantFound.DBType
                                            aMandant.DBServername = iMandantFound.DBServername
                                            aMandant.DBPAssword = iMandantFound.DBPAssword
                                            aMandant.DBName = iMandantFound.DBName

                                            If arMandant Is Nothing Then
                                                arMandant = New ArrayList
                                            End If
                                            arMandant.Add(aMandant)
                                        End If

                                    Catch ex As Exception

                                    End Try

                                End If




                            End If

                        End If


                    End If
                Next
            End If

        Catch ex As Exception
            MsgBox(ex.Message & Environment.NewLine & ex.StackTrace)

            AddLog(ex.Message & Environment.NewLine & ex.StackTrace)
        Finally

            ' The Finally block clears the working references and replaces Nothing with an empty
            ' list, so callers never need a null check.
            iMandantFound = Nothing
            aMandant = Nothing

            If arMandant Is Nothing Then
                arMandant = New ArrayList
            End If

        End Try
        Return arMandant
    End Function

    ''' <summary>
    ''' Builds one clsMandant from the lines under "software\...\pp32NNN\dbres\", where NNN is the
    ''' ID padded to three digits. The key before "=" picks the field, and the text after the first
    ''' "=" is its value. An empty value is logged instead of stored. The method always returns an
    ''' object, which is blank when no line matched.
    ''' </summary>
    Private Function GetMandantDaten(ByVal arFile As ArrayList, ByVal id As Long) As clsMandant
        Dim aMandant As clsMandant = Nothing
        Dim strID As String = ""

        Try
            For Each strFileLine As String In arFile

                ' Kopie der Registry
                If strFileLine.ToLower.StartsWith("software\welrolor data gmbh\pp32") = True Then
                    strID = id
                    ' Left-pads the ID with zeros, so 7 becomes "007" and 12 becomes "012".
                    Do Until strID.Length = 3
                        strID = "0" & strID
                    Loop
                    If strFileLine.ToLower.StartsWith("software\welrolor data gmbh\pp32" & strID & "\") Then
                        ' Only lines under the dbres subkey lose their prefix, in any case. Any other
                        ' line keeps its full path and matches no Case. Example: "software\welrolor
                        ' data gmbh\pp32001\dbres\DBName=X5" becomes "DBName=X5". Values keep their
                        ' case.
                        strFileLine = Replace(strFileLine, "software\welrolor data gmbh\pp32" & strID & "\dbres\", "", , , CompareMethod.Text)
                        If strFileLine.Split("=").Length >= 1 Then
                            ' The object is created on the first line for this ID, and its
                            ' MandantID is set from the padded string, such as "007".
                            If aMandant Is Nothing Then
                                aMandant = New clsMandant
                                aMandant.MandantID = strID
                            End If

                            ' A value that itself contains "=" is cut at that sign. A matched key
                            ' line with no "=" at all makes Split(...)(1) throw, and the outer
                            ' Catch then ends the whole scan.
                            Select Case strFileLine.Split("=")(0).ToLower
                                Case "dbname"
                                    If strFileLine.Split("=")(1).Length <> 0 Then
                                        aMandant.DBName = strFileLine.Split("=")(1)
                                    Else
                                        AddLog("Ein X5 Mandant ist ohne Datenbank konfiguriert")
                                    End If
                                Case "dbuser"
                                    If strFileLine.Split("=")(1).Length <> 0 Then
                                        aMandant.DBUser = strFileLine.Split("=")(1)
                                    Else
                                        AddLog("Bei einem X5 Mandanten wurde kein Datenbankbenutzer angegeben")
                                    End If
                                Case "dbpassword"
                                    If strFileLine.Split("=")(1).Length <> 0 Then
                                        aMandant.DBDecryptedPassword = strFileLine.Split("=")(1)
                                    Else
                                        AddLog("Bei einem X5 Mandanten wurde kein Datenbankpasswort angegeben")
                                    End If
                                Case "dbservername"
                                    If strFileLine.Split("=")(1).Length <> 0 Then
                                        aMandant.DBServername = strFileLine.Split("=")(1)
                                    Else
                                        AddLog("Bei einem X5 Mandanten wurde kein Datenbankserver angegeben")

                                    End If

                                ' dbpath is recognised but deliberately stored nowhere.
                                Case "dbpath"

                                Case "dbtype"
                                    If strFileLine.Split("=")(1).Length <> 0 Then
                                        aMandant.DBType = strFileLine.Split("=")(1)
                                    Else
                                        AddLog("Bei einem X5 Mandanten wurde kein Datenbanktyp angegeben")
                                    End If
                                Case "lastbackupdate"
                                    ' An empty backup date is treated as a client that has never
                                    ' been backed up.
                                    If strFileLine.Split("=")(1) <> "" Then
                                        aMandant.LastBackup = strFileLine.Split("=")(1)
                                    Else
                                        AddLog("Ein X5 Mandant wurde bisher nie gesichert")
                                    End If
                            End Select

                        End If

                    End If



                End If
            Next
        Catch ex As Exception
            AddLog("Fehler beim ermitteln der installierten X5 Mandanten: " & ex.Message)
            MsgBox(ex.Message)

        Finally

            ' A blank object stands in when nothing matched, so the caller's MandantID comparison
            ' sees a different ID instead of a Nothing reference.
            If aMandant Is Nothing Then
                aMandant = New clsMandant
            End If

        End Try
        Return aMandant
    End Function

   
    ''' <summary>
    ''' The connection is always closed and disposed here. A failed login, like any other error, is
    ''' rethrown with the translated "NoSQLConnection" text.
    ''' </summary>
    Private Function CheckSQLServerVerbindung(ByVal sSQLServer As String, ByVal sSQLUser As String, ByVal sSQLPW As String, Optional ByVal sCatalog As String = "", Optional ByVal bTrusted As Boolean = False) As Boolean
        Dim conn As SqlConnection = Nothing
        Try
            ' Passing noMessage = False makes an Open failure throw out of OpenSQLServer, which
            ' lets the installer's fallback chain move to the next login.
            conn = OpenSQLServer(sSQLServer, sSQLUser, sSQLPW, sCatalog, bTrusted, False)

            ' The state is read before Finally closes the connection, so True means the server
            ' accepted the login at that moment.
            Return conn.State = ConnectionState.Open
        Catch ex As Exception
            Throw New Exception(moLanguage.Translatetext("NoSQLConnection") & vbNewLine & ex.Message)
        Finally
            If Not conn Is Nothing Then
                If conn.State <> ConnectionState.Closed Then
                    conn.Close()
                End If
                conn.Dispose()
                conn = Nothing
            End If
        End Try
    End Function


    ''' <summary>
    ''' Opens a SqlConnection built from GetSQLConnectionstring and hands ownership to the caller,
    ''' who must close it. With noMessage True, an Open failure is swallowed and an unopened
    ''' connection comes back, so callers must check State. With noMessage False, the failure is
    ''' rethrown with the translated "NoSQLConnection" text.
    ''' </summary>
    Private Function OpenSQLServer(ByVal sSQLServer As String, ByVal sSQLUser As String, ByVal sSQLPW As String, Optional ByVal sCatalog As String = "", Optional ByVal bTrusted As Boolean = False, Optional ByVal noMessage As Boolean = True) As SqlClient.SqlConnection
        Dim conndat As SqlClient.SqlConnection

        ' The constructor runs outside the Try, so a malformed connection string throws whatever
        ' noMessage says.
        conndat = New SqlConnection(GetSQLConnectionstring(sSQLServer, sSQLUser, sSQLPW, sCatalog, bTrusted))



        Try
            conndat.Open()
        Catch ex As Exception
            If noMessage = False Then
                Throw New Exception(moLanguage.Translatetext("NoSQLConnection") & vbNewLine & ex.Message)
            End If

        End Try

        Return conndat


    End Function
End Class
