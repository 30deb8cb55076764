Imports System.ComponentModel
Imports WELROLOR.Tools.clsPath
Imports WELROLOR.Backup.X5Backup
Public Class clsOption
    ''' <summary>
    ''' Text used as the opening of every exception thrown while reading a legacy .bjb or .job file.
    ''' The other messages are appended to it, and the inner exception carries a code.
    ''' </summary>
    Private TDBACKUP_ERR_NICHT_UNTERSTUETZTE_BJB_DATEI_TXT As String = "Bei der angegebenen Backupkonfigurationsdatei handelt es sich um eine alte Backupdatei!" & Environment.NewLine & "Bitte konfigurieren Sie das Backupprogramm erneut!" & Environment.NewLine & Environment.NewLine & "Es wurde versucht die Konfiguration zu importieren, allerdings nutzen Sie eine nicht mehr unterstütze Version der Konfigurationsdatei." & _
    Environment.NewLine
    ''' <summary>
    ''' These three flags go to the SaveCatalogs, savePrintserver and OtherFiles columns of the
    ''' BackupConfiguration table when written, and are read back from the same columns.
    ''' </summary>
    Private mblnX5Catalog As Boolean
    Private mblnX5Printserver As Boolean
    Private mblnOtherFiles As Boolean
    ''' <summary>
    ''' Folder paths are stored as strings. SaveDirectorys writes them to table "tabordner", column
    ''' "ordner", and ReadOptions rebuilds this list from that table.
    ''' </summary>
    Private marOtherFolders As ArrayList
    ''' <summary>
    ''' Database names are written to table "X5Catalogs". ReadOptions sets this field to Nothing
    ''' before it reads a file, so the X5Catalogs getter recreates it on demand.
    ''' </summary>
    Private marX5Catalogs As ArrayList
    ''' <summary>
    ''' Always built by CreatePrintserverTable, so its columns keep that method's names and order.
    ''' ReadOptions depends on that order when it copies rows by index.
    ''' </summary>
    Private mdtX5Printserver As DataTable

    ''' <summary>
    ''' The constructor does not initialise this field, so it stays Nothing until X5KasseDB is read
    ''' or a "Pos" table is loaded. SavePosCatalogs accepts Nothing and then writes an empty table.
    ''' </summary>
    Private marX5POS As ArrayList

    ''' <summary>
    ''' The constructor does not touch this flag, so its default of True comes only from this
    ''' initialiser.
    ''' </summary>
    Private mblnEncrypt As Boolean = True
    Private mblnSaveFTP As Boolean
    Private mblnSaveTERRAFTP As Boolean
    Private mblnSaveOnCD As Boolean
    ''' <summary>
    ''' Index of the optical recorder, persisted as the integer column OpticalRecorder.
    ''' </summary>
    Private mintCDRecorder As Integer
    Private mblnSaveOnDisk As Boolean
    ''' <summary>
    ''' Backup target path. It may contain the placeholder "{actualdate}", which the BackupPath
    ''' getter turns into the current date.
    ''' </summary>
    Private mstrDisk As String
    Private mstrFTPServer As String
    Private mstrFTPUser As String
    Private mstrFTPPasswort As String
    ''' <summary>
    ''' This flag and the three fields below are written by neither WriteOptions nor ReadOptions.
    ''' They live only in memory for the lifetime of the object.
    ''' </summary>
    Private mblnWELROLORTresorIntern As Boolean
    Private mblnAutokonfig As Boolean
    ''' <summary>
    ''' Default network drive letter, returned until NetzlaufwerkBuchstabe is set.
    ''' </summary>
    Private mcNetzlaufwerkBuchstabe As Char = "T"
    Private mstrPathForAutokonfig As String = ""

    ''' <summary>
    ''' Defaults: catalogs and printserver data are backed up, the target is a local file, and FTP,
    ''' the optical drive and other folders are off.
    ''' </summary>
    Public Sub New()
        mblnX5Catalog = True
        mblnX5Printserver = True
        mblnOtherFiles = False
        marOtherFolders = New ArrayList
        marX5Catalogs = New ArrayList
        mdtX5Printserver = CreatePrintserverTable()
        mblnSaveFTP = False
        mblnSaveTERRAFTP = False
        mblnSaveOnCD = False
        mblnSaveOnDisk = True
        mblnAutokonfig = False
        mstrFTPServer = ""
        mstrFTPUser = ""
        mstrFTPPasswort = ""
        ' The zip name gets the current date and time from Date.Now.ToString. Dots become dashes,
        ' and colons and spaces are removed, so a time part such as 13:45:10 ends up as 134510.
        ' Desktop comes from the imported clsPath.
        mstrDisk = Desktop & "\WELROLOR Sicherung" & Date.Now.ToString.Replace(".", "-").Replace(":", "").Replace(" ", "") & ".zip"
        mintCDRecorder = 0
    End Sub

    ''' <summary>
    ''' Description and Category are System.ComponentModel attributes. Designers such as
    ''' PropertyGrid read them for help text and grouping.
    ''' </summary>
    <Description("Interner TERRAtresor Server"), Category("FTP")> _
   Public Property WELROLORTresorIntern() As Boolean
        Get
            Return mblnWELROLORTresorIntern
        End Get
        Set(ByVal value As Boolean)
            mblnWELROLORTresorIntern = value
        End Set
    End Property
    <Description("X5 Datenbank sSichern"), Category("Backupeinstellung")> _
    Public Property SaveX5Catalog() As Boolean
        Get
            Return mblnX5Catalog
        End Get
        Set(ByVal value As Boolean)
            mblnX5Catalog = value
        End Set
    End Property
    <Description("X5 Printserver sichern"), Category("Backupeinstellung")> _
    Public Property SaveX5PrintServer() As Boolean
        Get
            Return mblnX5Printserver
        End Get
        Set(ByVal value As Boolean)
            mblnX5Printserver = value
        End Set
    End Property
    <Description("Bestimmt ob das Archive verschlüsselt wird")> _
    Public Property Encrypt() As Boolean
        Get
            Return mblnEncrypt
        End Get
        Set(ByVal value As Boolean)
            mblnEncrypt = value
        End Set
    End Property
    <Description("Andere Dateien zusätzlich sichern"), Category("Backupeinstellung")> _
    Public Property SaveOtherFiles() As Boolean
        Get
            Return mblnOtherFiles
        End Get
        Set(ByVal value As Boolean)
            mblnOtherFiles = value
        End Set
    End Property
    ''' <summary>
    ''' ToArray builds a new String array on each call, so editing the result does not change the
    ''' stored list; use OtherFolders for that. An element that is not a String makes ToArray throw
    ''' InvalidCastException.
    ''' </summary>
    <Description("Ordner die noch zu sichern sind"), Category("Backupeinstellung")> _
    Public ReadOnly Property Ordner() As String()
        Get


            Return marOtherFolders.ToArray(GetType(String))
        End Get
    End Property

    <Description("Speichern auf einem FTP Server"), Category("Sicherungsoptionen")> _
    Public Property FTP() As Boolean
        Get
            Return mblnSaveFTP
        End Get
        Set(ByVal value As Boolean)
            mblnSaveFTP = value
        End Set
    End Property
    <Description("WELROLOR Tresor nutzen"), Category("Sicherungsoptionen")> _
    Public Property WELROLORTresor() As Boolean
        Get
            Return mblnSaveTERRAFTP
        End Get
        Set(ByVal value As Boolean)
            mblnSaveTERRAFTP = value
        End Set
    End Property
    <Description("Auf CD,DVD oder anderen Optischen Datenträger sichern"), Category("Sicherungsoptionen")> _
    Public Property CD() As Boolean
        Get
            Return mblnSaveOnCD
        End Get
        Set(ByVal value As Boolean)
            mblnSaveOnCD = value
        End Set
    End Property
    <Description("Sicherung auf einem lokalen Laufwerk ablegen (USB Stick, USB Festplatte, 2te Festplatte)"), Category("Sicherungsoptionen")> _
    Public Property OnDisk() As Boolean
        Get
            Return mblnSaveOnDisk
        End Get
        Set(ByVal value As Boolean)
            mblnSaveOnDisk = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the live list, so callers add database names to it directly. ReadOptions also uses
    ''' this getter to append the DBName of a legacy file.
    ''' </summary>
    <Description("Datenbanken die zu sichern sind")> _
    Public ReadOnly Property X5Catalogs() As ArrayList
        Get
            If marX5Catalogs Is Nothing Then
                marX5Catalogs = New ArrayList
            End If
            Return marX5Catalogs
        End Get
    End Property
    ''' <summary>
    ''' Live list of POS entries. WriteOptions saves it as table "Pos", column "X5Pos".
    ''' </summary>
    Public ReadOnly Property X5KasseDB() As ArrayList
        Get
            If marX5POS Is Nothing Then
                marX5POS = New ArrayList
            End If
            Return marX5POS
        End Get
    End Property
    ''' <summary>
    ''' Returns the live table. AddPrintserver appends rows to it, and WriteOptions copies them into
    ''' a fresh table before saving.
    ''' </summary>
    <Description("Printserverdaten die gesichert werden sollen")> _
    Public ReadOnly Property Printserver() As DataTable
        Get
            If mdtX5Printserver Is Nothing Then
                mdtX5Printserver = CreatePrintserverTable()
            End If
            Return mdtX5Printserver
            End Get
    End Property
    ''' <summary>
    ''' Live list behind Ordner. Adding folders here is what changes the saved "tabordner" table.
    ''' </summary>
    Public ReadOnly Property OtherFolders() As ArrayList
        Get
            If marOtherFolders Is Nothing Then
                marOtherFolders = New ArrayList
            End If
            Return marOtherFolders
        End Get
    End Property
    ''' <summary>
    ''' The getter replaces "{actualdate}" with Year-Month-Day without zero padding, so month 3 and
    ''' day 7 give "-3-7". It stores the result back into the field, so after the first read the
    ''' placeholder is gone until the setter or WriteOptions puts it back.
    ''' </summary>
    <Description("Setzten oder Erhalten des Sicherungspfades")> _
    Public Property BackupPath() As String
        Get
            mstrDisk = mstrDisk.Replace("{actualdate}", Now.Year & "-" & Now.Month & "-" & Now.Day)
            Return mstrDisk
        End Get
        Set(ByVal value As String)
            ' Only the current date string is turned back into the placeholder. A path that holds
            ' an earlier day's date keeps that literal date.
            If value.Contains(Now.Year & "-" & Now.Month & "-" & Now.Day) Then
                value = value.Replace(Now.Year & "-" & Now.Month & "-" & Now.Day, "{actualdate}")
            End If
            mstrDisk = value
        End Set
    End Property
    Public Property CDRecorder() As Integer
        Get
            Return mintCDRecorder
        End Get
        Set(ByVal value As Integer)
            mintCDRecorder = value
        End Set
    End Property
    Public Property FTPServer() As String
        Get
            Return mstrFTPServer
        End Get
        Set(ByVal value As String)
            If value.StartsWith("ftp", StringComparison.OrdinalIgnoreCase) Then
                mstrFTPServer = value
            Else
                mstrFTPServer = "FTP://" & value
            End If
        End Set
    End Property
    Public Property FTPUser() As String
        Get
            Return mstrFTPUser
        End Get
        Set(ByVal value As String)
            mstrFTPUser = value
        End Set
    End Property
    Public Property FTPPasswort() As String
        Get
            Return mstrFTPPasswort

        End Get

        Set(ByVal value As String)
            mstrFTPPasswort = value

        End Set
    End Property
    ''' <summary>
    ''' Like NetzlaufwerkBuchstabe and AutoConfigPath, this value is not part of the saved
    ''' configuration.
    ''' </summary>
    <Description("Nur bei der Restorefunction zu beachten, gibt an ob die Restorefunktion eine automatische Clientkonfigurationsdatei erstellt")> _
   Public Property AutoClientKonfiguration() As Boolean
        Get
            Return mblnAutokonfig

        End Get
        Set(ByVal value As Boolean)
            mblnAutokonfig = value

        End Set
    End Property
    <Description("Nur bei der Restorefunction zu beachten, gibt den Netzlaufwerksbuchstaben an oder setzt ihn")> _
    Public Property NetzlaufwerkBuchstabe() As Char
        Get
            Return mcNetzlaufwerkBuchstabe
        End Get
        Set(ByVal value As Char)
            mcNetzlaufwerkBuchstabe = value
        End Set
    End Property
    ''' <summary>
    ''' A non-empty path gets a trailing backslash, so "Ziel" is returned as "Ziel\". The getter
    ''' also stores the change. An empty path stays empty.
    ''' </summary>
    <Description("Nur bei der Restorefunction zu beachten, gibt an ob die Restorefunktion eine automatische Clientkonfigurationsdatei erstellt")> _
  Public Property AutoConfigPath() As String
        Get
            If mstrPathForAutokonfig.Length <> 0 AndAlso Not mstrPathForAutokonfig.EndsWith("\") Then
                mstrPathForAutokonfig = mstrPathForAutokonfig & "\"
            End If
            Return mstrPathForAutokonfig
        End Get
        Set(ByVal value As String)
            mstrPathForAutokonfig = value
        End Set
    End Property
    ''' <summary>
    ''' The target is the folder, or WELROLORGemeinsamConfigFolder when the folder is empty, joined
    ''' to the file name with exactly one backslash. "job1" is written as "job1.buj" because
    ''' WriteOptions adds the extension. Write errors come back as exceptions rather than False.
    ''' </summary>
    Public Function SaveOptions(Optional ByVal Path As String = "", Optional ByVal Filename As String = "default.buj") As Boolean
        Dim strFilepath As String = ""
        Dim strXMLFilename As String = ""
        If Path.Length = 0 Then
            strFilepath = WELROLORGemeinsamConfigFolder
        Else
            strFilepath = Path
        End If
        strXMLFilename = Filename
        If strFilepath.EndsWith("\") Then
            strXMLFilename = strFilepath & Filename
        Else
            strXMLFilename = strFilepath & "\" & Filename
        End If
        ' False is returned only when no folder could be determined, meaning both Path and the
        ' shared config folder are empty.
        If strFilepath.Length <> 0 Then

            Return WriteOptions(strXMLFilename)
        End If
        Return False
    End Function
    ''' <summary>
    ''' Same folder resolution as SaveOptions, but ReadOptions joins the parts itself, and no ".buj"
    ''' extension is added when loading.
    ''' </summary>
    Public Function LoadOptions(Optional ByVal Path As String = "", Optional ByVal Filename As String = "default.buj") As Boolean
        Dim strFilepath As String = ""
        Dim strXMLFilename As String = ""
        If Path.Length = 0 Then
            strFilepath = WELROLORGemeinsamConfigFolder
        Else
            strFilepath = Path
        End If
        ' An empty name counts as the default file. This matters for the existence check below,
        ' which only exempts "default.buj" in the default folder.
        If Filename.Length = 0 Then Filename = "default.buj"
        strXMLFilename = Filename
        ' Only a missing default file is written (ReadOptions); any other missing file fails
        ' the load and leaves the settings as they are.
        If (Path.Length <> 0 Or Filename <> "default.buj") AndAlso Not IO.File.Exists(IO.Path.Combine(strFilepath, Filename)) Then Return False
        ' For the default file, ReadOptions still runs when the file is missing, and it then
        ' writes the current settings to that file.
        If strFilepath.Length <> 0 Then
            Return ReadOptions(strFilepath, strXMLFilename)
        End If
        Return False
    End Function
    ''' <summary>
    ''' Overload taking a full path. FileInfo splits it into the directory and the name that
    ''' ReadOptions expects. A missing file skips ReadOptions and returns the Boolean default.
    ''' </summary>
    Public Function LoadOptions(ByVal sFilename As String) As Boolean
        If sFilename.Length <> 0 Then
            Dim fi As New IO.FileInfo(sFilename)
            If fi.Exists Then
                Return ReadOptions(fi.Directory.ToString, fi.Name)
            End If
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Appends one printserver row for a client ID. Because failures are rethrown, a normal return
    ''' is always True, and ReadOptions relies on that through Not AddPrintserver.
    ''' </summary>
    Public Function AddPrintserver(ByVal mandantID As Integer, ByVal formularpfad As String, ByVal artikelbilder As Boolean, ByVal Dokumente As Boolean, ByVal Grabbilder As Boolean, ByVal formulare As Boolean) As Boolean
        AddPrintserver = False
        Try
            If mdtX5Printserver Is Nothing Then
                mdtX5Printserver = CreatePrintserverTable()
            End If
            Dim datrow As DataRow = mdtX5Printserver.NewRow
            datrow("MandantID") = mandantID
            datrow("FormularPfad") = formularpfad
            datrow("Artikelbilder") = artikelbilder
            datrow("Dokumente") = Dokumente
            datrow("Grabbilder") = Grabbilder
            datrow("Formulare") = formulare
            ' The lowercase "mandantname" still matches the column "Mandantname", because
            ' DataTable column lookup falls back to a case-insensitive match. ReadOptions applies
            ' the same backslash-to-underscore replacement to loaded names.
            datrow("mandantname") = clsX5MandantenInfo.GetMandantenName(mandantID).Replace("\", "_")

            mdtX5Printserver.Rows.Add(datrow)
            AddPrintserver = True
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Builds a DataSet named "X5.Backup" holding the tables BackupConfiguration (one row),
    ''' X5Catalogs, tabordner, Pos and X5Printserver, then writes it as XML. ReadOptions identifies
    ''' each part by exactly these table names.
    ''' </summary>
    Private Function WriteOptions(ByVal Filename As String) As Boolean
        Dim ds As New DataSet("X5.Backup")
        Dim dtOptions As DataTable = Nothing
        Dim dtX5CAtalogs As DataTable = Nothing
        Dim dtOtherFiles As DataTable = Nothing
        Dim dtpos As DataTable = Nothing
        Dim datrow As DataRow
        WriteOptions = False
        Try
            If dtOptions Is Nothing Then
                dtOptions = CreateAllgemeinTable()
            End If
            datrow = dtOptions.NewRow
            datrow("SaveCatalogs") = mblnX5Catalog
            datrow("savePrintserver") = mblnX5Printserver
            datrow("OtherFiles") = mblnOtherFiles
            datrow("saveFTP") = mblnSaveFTP
            datrow("SaveWELROLOR") = mblnSaveTERRAFTP
            datrow("SaveOptical") = mblnSaveOnCD
            datrow("SaveDisk") = mblnSaveOnDisk
            ' Today's date is stored as "{actualdate}", so a configuration loaded on a later day
            ' gets that day's date through the BackupPath getter.
            datrow("DiskPath") = mstrDisk.Replace(Now.Year & "-" & Now.Month & "-" & Now.Day, "{actualdate}")
            datrow("encrypt") = mblnEncrypt
            datrow("OpticalRecorder") = mintCDRecorder
            datrow("FTPServer") = mstrFTPServer
            datrow("FTPUser") = mstrFTPUser
            datrow("FTPPassword") = mstrFTPPasswort

            dtOptions.Rows.Add(datrow)
            ' Each list is converted into its own new table. A list of Nothing gives an empty
            ' table, so the file still contains the table element.
            dtX5CAtalogs = SaveCatalogs(marX5Catalogs)
            dtOtherFiles = SaveDirectorys(marOtherFolders)
            dtpos = SavePosCatalogs(marX5POS)
            If mdtX5Printserver Is Nothing Then
                CreatePrintserverTable()
            End If
            ds.Tables.Add(dtOptions)
            ds.Tables.Add(dtX5CAtalogs)
            ds.Tables.Add(dtOtherFiles)
            ds.Tables.Add(dtpos)
            ' Rows are copied into a fresh table instead of adding mdtX5Printserver itself. A
            ' DataTable can belong to only one DataSet, and the live table stays free for later
            ' saves.
            Dim dtPrintserver As DataTable = CreatePrintserverTable()
            For Each row As DataRow In mdtX5Printserver.Rows
                datrow = dtPrintserver.NewRow
                ' Values are copied by column name. This works because both tables come from
                ' CreatePrintserverTable.
                For Each col As DataColumn In mdtX5Printserver.Columns
                    datrow(col.ColumnName) = row(col)
                Next
                dtPrintserver.Rows.Add(datrow)
            Next
            ds.Tables.Add(dtPrintserver)
            ' Any name that does not end in ".buj" gets the extension, even when it already has
            ' another one.
            If Not Filename.EndsWith(".buj") Then Filename = Filename & ".buj"
            ' WriteXml with only a file name writes data without a schema. When the file is read
            ' back, the column types are therefore inferred as text.
            ds.WriteXml(Filename)
            WriteOptions = True
        Catch ex As Exception
            Throw ex

        End Try

    End Function
    ''' <summary>
    ''' Reads two formats. One is the table format written by WriteOptions. The other is the legacy
    ''' .bjb/.job format, where every setting is a separate table whose second column holds the
    ''' value. A missing file triggers SaveOptions instead, and the call still returns True.
    ''' </summary>
    Private Function ReadOptions(ByVal Path As String, ByVal filename As String) As Boolean
        Dim ds As New DataSet()
        Dim row As DataRow = Nothing
        Dim strfilename As String = ""
        ' The catalog list is cleared before reading, so it reflects only the file. POS entries
        ' and printserver rows are handled separately below.
        marX5Catalogs = Nothing
        Try
            If Path.EndsWith("\") Then
                strfilename = Path & filename
            Else
                strfilename = Path & "\" & filename
            End If
            If IO.File.Exists(strfilename) Then
                ' The reader refuses DTDs and resolves no external resources while the XML is
                ' parsed.
                Dim xmlSettings As New Xml.XmlReaderSettings
                xmlSettings.DtdProcessing = Xml.DtdProcessing.Prohibit
                xmlSettings.XmlResolver = Nothing
                Using xmlReader As Xml.XmlReader = Xml.XmlReader.Create(strfilename, xmlSettings)
                    ds.ReadXml(xmlReader)
                End Using
                ' The extension test is case-sensitive on the end of the full path, so "alt.BJB"
                ' is read with the table format.
                If Not (strfilename.EndsWith("bjb") Or strfilename.EndsWith("job")) Then

                    Dim dt As DataTable

                    For Each dt In ds.Tables
                        If dt.TableName = "BackupConfiguration" Then
                            ' An empty BackupConfiguration table aborts the load. With several
                            ' rows, each row overwrites the fields, so the last row wins.
                            If dt.Rows.Count = 0 Then
                                Throw New Exception("Es ist ein Fehler in der Konfigurationsdatei festgestellt worden: Allgemeine Konfiguration", New Exception(TDBACKUP_ERR_DEFEKTE_BUJ_DATEI))
                            Else
                                For Each row In dt.Rows
                                    ' Values come back as text because no schema was saved. The
                                    ' assignments rely on Visual Basic's implicit conversion from
                                    ' "true"/"false" to Boolean. A missing column among these
                                    ' first eight throws and aborts the whole load.
                                    mblnX5Catalog = row("SaveCatalogs")
                                    mblnX5Printserver = row("savePrintserver")
                                    mblnOtherFiles = row("OtherFiles")
                                    mblnSaveFTP = row("saveFTP")
                                    mblnSaveTERRAFTP = row("SaveWELROLOR")
                                    mblnSaveOnCD = row("SaveOptical")
                                    mblnSaveOnDisk = row("SaveDisk")
                                    mstrDisk = row("DiskPath")
                                    ' These columns may be absent in older files. The first
                                    ' missing column throws into the empty Catch, so it and every
                                    ' assignment after it keep their previous values. For example,
                                    ' a file without OpticalRecorder also leaves the FTP settings
                                    ' and encrypt unchanged.
                                    Try
                                        mintCDRecorder = row("OpticalRecorder")
                                        mstrFTPServer = row("FTPServer")
                                        mstrFTPUser = row("FTPUser")
                                        mstrFTPPasswort = row("FTPPassword")
                                        mblnEncrypt = row("encrypt")
                                    Catch ex As Exception


                                    End Try
                                Next
                            End If
                        ElseIf dt.TableName = "X5Catalogs" Then
                            ' Catalog names are appended as they are, duplicates included. An
                            ' empty table still leaves an empty list instead of Nothing.
                            If dt.Rows.Count <> 0 Then
                                For Each row In dt.Rows
                                    If marX5Catalogs Is Nothing Then marX5Catalogs = New ArrayList
                                    marX5Catalogs.Add(row("X5Catalog"))
                                Next
                            Else
                                marX5Catalogs = New ArrayList
                            End If
                        ElseIf dt.TableName = "Pos" Then
                            ' Unlike catalogs, POS entries skip duplicates. The list is not
                            ' cleared before reading, so entries already in memory are kept and
                            ' merged with those in the file.
                            If dt.Rows.Count <> 0 Then
                                For Each row In dt.Rows
                                    If marX5POS Is Nothing Then marX5POS = New ArrayList
                                    If Not marX5POS.Contains(row("X5Pos")) Then
                                        marX5POS.Add(row("X5Pos"))

                                    End If
                                Next
                            Else
                                marX5POS = New ArrayList

                            End If
                        ElseIf dt.TableName = "X5Printserver" Then
                            ' The printserver table is replaced, and cells are copied by position.
                            ' This requires the file's columns to appear in the order
                            ' CreatePrintserverTable defines, which is how WriteOptions writes
                            ' them. More columns than the schema has would throw.
                            mdtX5Printserver = CreatePrintserverTable()
                            For Each row In dt.Rows
                                Dim datrow As DataRow = mdtX5Printserver.NewRow
                                Dim i As Integer
                                For i = 0 To row.Table.Columns.Count - 1
                                    ' The name column is matched without regard to case, and
                                    ' backslashes become underscores just as in AddPrintserver.
                                    If row.Table.Columns(i).ColumnName.ToLower = "mandantname" Then

                                        datrow(i) = row(i).ToString.Replace("\", "_")
                                    Else
                                        datrow(i) = row(i)

                                    End If
                                Next
                                mdtX5Printserver.Rows.Add(datrow)
                            Next
                        ElseIf dt.TableName = "tabordner" Then
                            ' The folder list is replaced. Rows whose folder cell is DBNull, such
                            ' as an element without "ordner", are skipped.
                            marOtherFolders = New ArrayList

                            For Each row In dt.Rows
                                If marOtherFolders Is Nothing Then marOtherFolders = New ArrayList
                                If Not TypeOf (row(0)) Is DBNull Then
                                    marOtherFolders.Add(row(0))
                                End If
                            Next

                        End If
                    Next
                Else
                    'Lesen der Bjb


                    Dim dbversion As Long = 0
                    ' wrongversion is never reset once set, so one malformed table makes every
                    ' later check throw. bFound is reset before each lookup, so a missing table
                    ' also fails its check.
                    Dim wrongversion As Boolean = False
                    Dim bFound As Boolean = False
                    Dim iMandantID As Integer = 0
                    Dim sDBName As String = ""
                    Dim sMandantName As String = ""
                    'Backupversion 
                    bFound = False
                    If ds.Tables.Contains("Version") Then
                        For Each dr As DataRow In ds.Tables("Version").Rows
                            bFound = True
                            ' Each legacy table must have exactly two columns, with the value in
                            ' the second. Only the value 2 is accepted as the format version, so a
                            ' Version value of 1 is rejected at the next check.
                            If dr.Table.Columns.Count = 2 Then
                                dbversion = dr(1)
                                wrongversion = False
                            Else
                                wrongversion = True
                            End If
                        Next
                    End If
                    If bFound = False Or wrongversion = True Then
                        Throw New Exception(TDBACKUP_ERR_NICHT_UNTERSTUETZTE_BJB_DATEI_TXT & " Die Version, die Sie nutzen ist inkompatibel!", New Exception(TDBACKUP_ERR_NICHT_UNTERSTUETZTE_BJB_DATEI))

                    End If
                    If dbversion <> 2 Then
                        Throw New Exception(TDBACKUP_ERR_NICHT_UNTERSTUETZTE_BJB_DATEI_TXT, New Exception(TDBACKUP_ERR_NICHT_UNTERSTUETZTE_BJB_DATEI))
                    End If

                    'FTP Paßwort
                    bFound = False
                    If ds.Tables.Contains("sFTPPasswort") Then
                        For Each dr As DataRow In ds.Tables("sFTPPasswort").Rows
                            bFound = True
                            If dr.Table.Columns.Count = 2 Then
                                FTPPasswort = dr(1)
                            Else
                                wrongversion = True
                            End If
                        Next
                    End If
                    If bFound = False Or wrongversion = True Then
                        Throw New Exception(TDBACKUP_ERR_NICHT_UNTERSTUETZTE_BJB_DATEI_TXT & "Fehler beim Einlesen der FTP Konfiguration", New Exception(101610000002))
                    End If
                    'FTP path 
                    bFound = False
                    ' sFTPPath is assigned to BackupPath. sTargetPath is read later and also goes
                    ' to BackupPath, so when both exist the target path wins.
                    If ds.Tables.Contains("sFTPPath") Then
                        For Each dr As DataRow In ds.Tables("sFTPPath").Rows
                            bFound = True
                            If dr.Table.Columns.Count = 2 Then
                                BackupPath = dr(1)
                            Else
                                wrongversion = True
                            End If
                        Next
                    End If
                    If bFound = False Or wrongversion = True Then
                        Throw New Exception(TDBACKUP_ERR_NICHT_UNTERSTUETZTE_BJB_DATEI_TXT & "Fehler beim Einlesen der FTP Konfiguration", New Exception(101610000002))
                    End If
                    'FTP Server
                    bFound = False
                    If ds.Tables.Contains("sFTPServer") Then
                        For Each dr As DataRow In ds.Tables("sFTPServer").Rows
                            bFound = True
                            If dr.Table.Columns.Count = 2 Then
                                FTPServer = dr(1)
                            Else
                                wrongversion = True
                            End If
                        Next
                    End If
                    If bFound = False Or wrongversion = True Then
                        Throw New Exception(TDBACKUP_ERR_NICHT_UNTERSTUETZTE_BJB_DATEI_TXT & "Fehler beim Einlesen der FTP Konfiguration", New Exception(101610000002))

                    End If
                    'FTP User
                    bFound = False
                    If ds.Tables.Contains("sFTPUserName") Then
                        For Each dr As DataRow In ds.Tables("sFTPUserName").Rows
                            bFound = True
                            If dr.Table.Columns.Count = 2 Then
                                FTPUser = dr(1)
                            Else
                                wrongversion = True
                            End If
                        Next
                    End If
                    If bFound = False Or wrongversion = True Then

                        Throw New Exception(TDBACKUP_ERR_NICHT_UNTERSTUETZTE_BJB_DATEI_TXT & "Fehler beim Einlesen der FTP Konfiguration", New Exception(101610000002))
                    End If
                    'Brenner enabled
                    bFound = False
                    If ds.Tables.Contains("buseCDR") Then
                        For Each dr As DataRow In ds.Tables("buseCDR").Rows
                            bFound = True
                            If dr.Table.Columns.Count = 2 Then
                                ' Only the exact text "Wahr" switches the option on. Any other
                                ' value, including "True", turns it off.
                                If dr(1).ToString = "Wahr" Then
                                    CD = True
                                Else
                                    CD = False
                                End If

                            Else
                                wrongversion = True
                            End If
                        Next
                    End If
                    If bFound = False Or wrongversion = True Then
                        Throw New Exception(TDBACKUP_ERR_NICHT_UNTERSTUETZTE_BJB_DATEI_TXT & "Fehler beim Einlesen der Konfiguration des CD/DVD Brenners", New Exception(101610000003))
                    End If
                    'Brenner Deviceindex
                    bFound = False
                    If ds.Tables.Contains("lDeviceIndex") Then
                        For Each dr As DataRow In ds.Tables("lDeviceIndex").Rows
                            bFound = True
                            If dr.Table.Columns.Count = 2 Then

                                ' The device index is stored as text and converted implicitly to
                                ' Integer; non-numeric text throws.
                                CDRecorder = dr(1)

                            Else
                                wrongversion = True
                            End If
                        Next
                    End If
                    If bFound = False Or wrongversion = True Then
                        Throw New Exception(TDBACKUP_ERR_NICHT_UNTERSTUETZTE_BJB_DATEI_TXT & "Fehler beim Einlesen der Konfiguration des CD/DVD Brenners", New Exception(101610000003))
                    End If
                    'ftp Enabled
                    bFound = False
                    If ds.Tables.Contains("buseFTPAccount") Then
                        For Each dr As DataRow In ds.Tables("buseFTPAccount").Rows
                            bFound = True
                            If dr.Table.Columns.Count = 2 Then

                                If dr(1).ToString = "Wahr" Then
                                    FTP = True
                                Else
                                    FTP = False
                                End If
                            Else
                                wrongversion = True
                            End If
                        Next
                    End If
                    If bFound = False Or wrongversion = True Then
                        Throw New Exception(TDBACKUP_ERR_NICHT_UNTERSTUETZTE_BJB_DATEI_TXT & "Fehler beim Einlesen der FTP Konfiguration.", New Exception(101610000002))
                    End If
                    'Target Path
                    bFound = False
                    If ds.Tables.Contains("sTargetPath") Then
                        For Each dr As DataRow In ds.Tables("sTargetPath").Rows
                            bFound = True
                            If dr.Table.Columns.Count = 2 Then
                                BackupPath = dr(1)
                            Else
                                wrongversion = True
                            End If
                        Next
                    End If
                    If bFound = False Or wrongversion = True Then

                        Throw New Exception(TDBACKUP_ERR_NICHT_UNTERSTUETZTE_BJB_DATEI_TXT & "Fehler beim Einlesen des Sicherungszieles.", New Exception(101610000004))
                    End If



                    'Backup Databases
                    bFound = False
                    ' When databases are enabled, bFound is reset so that the check below fails
                    ' unless a DBName table exists. When they are disabled, bFound stays True from
                    ' the outer row and no DBName is needed.
                    If ds.Tables.Contains("bBackupDatabases") Then
                        For Each dr As DataRow In ds.Tables("bBackupDatabases").Rows
                            bFound = True
                            If dr.Table.Columns.Count = 2 Then

                                If dr(1).ToString = "Wahr" Then
                                    SaveX5Catalog = True
                                    bFound = False
                                    If ds.Tables.Contains("DBName") Then

                                        For Each dr2 As DataRow In ds.Tables("DBName").Rows
                                            bFound = True
                                            If dr2.Table.Columns.Count = 2 Then
                                                ' The database name also serves as the client name,
                                                ' unless a ClientName table further down overrides
                                                ' it.
                                                sMandantName = dr2(1)
                                                sDBName = dr2(1)
                                            Else
                                                wrongversion = True
                                            End If
                                        Next

                                    End If
                                Else
                                    SaveX5Catalog = False
                                End If
                                    Else
                                        wrongversion = True
                                    End If
                        Next
                    End If
                    If bFound = False Or wrongversion = True Then

                        Throw New Exception(TDBACKUP_ERR_NICHT_UNTERSTUETZTE_BJB_DATEI_TXT & "Konnte angegebenen Mandanten nicht ermitteln.", New Exception(101610000005))
                    End If
                    'Save Printserver (Grafiken, CSV Printserver Formulare)
                    bFound = False
                    ' ClientName is optional. Without it, the client name stays the DBName value,
                    ' and if neither was present the next check throws.
                    If ds.Tables.Contains("ClientName") Then

                        For Each dr2 As DataRow In ds.Tables("ClientName").Rows
                            bFound = True
                            If dr2.Table.Columns.Count = 2 Then
                                sMandantName = dr2(1)
                            Else
                                wrongversion = True
                            End If
                        Next

                    End If
                    If sMandantName.Length = 0 Then
                        Throw New Exception("Der Mandant ist nicht aus der Konfiguration des Datensicherungsassistenten 1.0 ermittelbar!", New Exception(101610000007))
                    End If

                    ' bFound is not reset here and is already True from the database check, so a
                    ' file without bbackupOtherData passes the final check and leaves
                    ' SaveX5PrintServer unchanged.
                    If ds.Tables.Contains("bbackupOtherData") Then
                        For Each dr As DataRow In ds.Tables("bbackupOtherData").Rows
                            bFound = True
                            If dr.Table.Columns.Count = 2 Then
                                If dr(1).ToString = "Wahr" Then


                                    SaveX5PrintServer = True
                                    If sMandantName.Length Then
                                        ' The client ID is the first client whose name equals
                                        ' sMandantName exactly. If no client matches, iMandantID
                                        ' stays 0 and no printserver rows are added, without an
                                        ' error.
                                        For Each drMandant As DataRow In clsX5MandantenInfo.GetX5Mandanten(Nothing).Rows
                                            If drMandant("Mandantenname") = sMandantName Then
                                                iMandantID = drMandant("ID")


                                                Exit For
                                            End If
                                        Next
                                        If wrongversion = False AndAlso iMandantID > 0 Then
                                            If ds.Tables.Contains("DocumentPath") Then

                                                For Each dr2 As DataRow In ds.Tables("DocumentPath").Rows
                                                    bFound = True
                                                    If dr2.Table.Columns.Count = 2 Then
                                                        ' Every DocumentPath row becomes a printserver entry
                                                        ' with all four content flags set to True.
                                                        wrongversion = Not AddPrintserver(iMandantID, dr2(1), True, True, True, True)
                                                    Else
                                                        wrongversion = True
                                                        Throw New Exception(TDBACKUP_ERR_NICHT_UNTERSTUETZTE_BJB_DATEI_TXT & "Die Version, die Sie nutzen ist inkompatibel!", New Exception(TDBACKUP_ERR_NICHT_UNTERSTUETZTE_BJB_DATEI))

                                                    End If
                                                Next
                                            End If
                                        End If
                                    Else
                                        Throw New Exception("Der Mandant der laut Backupdatei gesichert / wieder hergestellt werden soll, ist nicht vorhanden.", New Exception(101610000006))
                                    End If

                                Else
                                    SaveX5PrintServer = False
                                End If
                            Else
                                wrongversion = True
                                Throw New Exception(TDBACKUP_ERR_NICHT_UNTERSTUETZTE_BJB_DATEI_TXT & "Die Version, die Sie nutzen ist inkompatibel!", New Exception(TDBACKUP_ERR_NICHT_UNTERSTUETZTE_BJB_DATEI))
                            End If
                        Next
                    End If
                    If bFound = False Or wrongversion = True Then
                        Throw New Exception(TDBACKUP_ERR_NICHT_UNTERSTUETZTE_BJB_DATEI_TXT, New Exception(TDBACKUP_ERR_NICHT_UNTERSTUETZTE_BJB_DATEI))
                    End If
                    ' The list was reset to Nothing at the start, so the getter creates it before
                    ' the legacy database name is added.
                    If sDBName.Length <> 0 Then
                        X5Catalogs.Add(sDBName)
                    End If
                End If
            Else
                ' Only reached for the default file, because of the guard in LoadOptions. The
                ' in-memory settings, usually the constructor defaults, are written to default.buj
                ' in WELROLORGemeinsamConfigFolder.
                SaveOptions()
            End If


            ReadOptions = True
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Schema of the general settings row. WriteOptions and ReadOptions address these columns by
    ''' name, so renaming one here breaks both the writing and the reading of saved files.
    ''' </summary>
    Private Function CreateAllgemeinTable() As DataTable
        Dim dt As DataTable = Nothing
        Try
            dt = New DataTable("BackupConfiguration")
            dt.Columns.Add("SaveCatalogs", GetType(Boolean))
            dt.Columns.Add("SavePos", GetType(Boolean))
            dt.Columns.Add("savePrintserver", GetType(Boolean))
            dt.Columns.Add("OtherFiles", GetType(Boolean))
            dt.Columns.Add("encrypt", GetType(Boolean))

            dt.Columns.Add("saveFTP", GetType(Boolean))
            dt.Columns.Add("SaveWELROLOR", GetType(Boolean))

            dt.Columns.Add("SaveOptical", GetType(Boolean))
            dt.Columns.Add("SaveDisk", GetType(Boolean))
            dt.Columns.Add("DiskPath", GetType(String))
            dt.Columns.Add("OpticalRecorder", GetType(Integer))
            dt.Columns.Add("FTPServer", GetType(String))
            dt.Columns.Add("FTPUser", GetType(String))
            dt.Columns.Add("FTPPassword", GetType(String))


        Catch ex As Exception
            Throw ex
        Finally
            If dt Is Nothing Then dt = New DataTable("BackupConfiguration")

        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Column order matters. ReadOptions copies loaded printserver rows by index into this schema,
    ''' and WriteOptions writes the columns in this order.
    ''' </summary>
    Private Function CreatePrintserverTable() As DataTable
        Dim dt As DataTable = Nothing
        Try
            dt = New DataTable("X5Printserver")
            dt.Columns.Add("MandantID", GetType(Integer))
            dt.Columns.Add("FormularPfad", GetType(String))
            dt.Columns.Add("Artikelbilder", GetType(Boolean))
            dt.Columns.Add("Dokumente", GetType(Boolean))
            dt.Columns.Add("Grabbilder", GetType(Boolean))
            dt.Columns.Add("Formulare", GetType(Boolean))
            dt.Columns.Add("Mandantname", GetType(String))

        Catch ex As Exception
            Throw ex
        Finally
            If dt Is Nothing Then dt = New DataTable("X5Printserver")

        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Declared without a return type, so it returns Object, which holds the "Pos" table. Each
    ''' element is cast to String by the loop, and anything else throws InvalidCastException.
    ''' </summary>
    Private Function SavePosCatalogs(ByVal ar As ArrayList)
        Dim dt As New DataTable("Pos")
        Try
            dt.Columns.Add("X5Pos", GetType(String))
            If ar Is Nothing = False Then
                For Each o As String In ar
                    Dim datrow As DataRow
                    datrow = dt.NewRow
                    datrow("X5Pos") = o

                    dt.Rows.Add(datrow)
                Next

            End If
        Catch ex As Exception
            Throw ex
        Finally

            If dt Is Nothing Then dt = New DataTable("Pos")
        End Try
        Return dt

    End Function
    ''' <summary>
    ''' Same pattern for database names. Nothing gives an empty table, and a non-string element
    ''' throws.
    ''' </summary>
    Private Function SaveCatalogs(ByVal ar As ArrayList) As DataTable
        Dim dt As New DataTable("X5Catalogs")
        Try
            dt.Columns.Add("X5Catalog", GetType(String))
            If ar Is Nothing = False Then
                For Each o As String In ar
                    Dim datrow As DataRow
                    datrow = dt.NewRow
                    datrow("X5Catalog") = o

                    dt.Rows.Add(datrow)
                Next

            End If
        Catch ex As Exception
            Throw ex
        Finally

            If dt Is Nothing Then dt = New DataTable("X5Catalogs")
        End Try
        Return dt

    End Function
    ''' <summary>
    ''' Unlike the other two, this swallows exceptions. A non-string element stops the loop, and the
    ''' table returns with only the rows added before it.
    ''' </summary>
    Private Function SaveDirectorys(ByVal ar As ArrayList) As DataTable
        Dim dt As New DataTable("tabordner")
        Try
            dt.Columns.Add("ordner", GetType(String))
            If ar Is Nothing = False Then
                For Each o As String In ar
                    Dim datrow As DataRow
                    datrow = dt.NewRow
                    datrow("ordner") = o

                    dt.Rows.Add(datrow)
                Next

            End If
        Catch ex As Exception
        Finally

            If dt Is Nothing Then dt = New DataTable("tabordner")
        End Try
        Return dt

    End Function
End Class
