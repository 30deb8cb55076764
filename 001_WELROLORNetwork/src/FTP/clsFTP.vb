Imports WELROLOR
Imports System.IO
Imports WELROLOR.Tools
Imports System.ComponentModel
Imports WELROLOR.Tools.clsVB6
Imports WELROLOR.Tools.clsMath.eUmwandlungspraefix
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Runtime.CompilerServices

Namespace FTP
''' <summary>
''' Queues FTP jobs in mdtFiles through the AddFile and AddFolder methods; DoFileEvents then runs
''' them in table order against mstrHost with one FtpWebRequest per job. List, GetFolder and
''' ParseFileList read directory listings. Progress, remaining time and errors go back to the owner
''' through the progress and ErrorMsg events. Both events take Abort by reference, so a handler can
''' set mblnAbort and stop the running transfer between blocks or before the next command. Error
''' texts are also collected in marErrors for the Errors property.
''' </summary>
Public Class clsFTP
    ''' <summary>
    ''' Raised by sendProgress and by the single-command methods with mblnAbort passed by reference,
    ''' so a handler that sets Abort to True stops the current loop or command.
    ''' </summary>
    Public Event progress(ByVal value As Integer, ByVal maximum As Integer, ByVal Percent As Double, ByVal text As String, ByRef Abort As Boolean)
    Public Event Starting()
    Public Event Ending()
    ''' <summary>
    ''' Raised by AddError with mblnAbort and mblnMoreMessages by reference, and raised again
    ''' directly by DoFileEvents when a job throws; a handler that sets Abort stops the jobs that
    ''' follow.
    ''' </summary>
    Public Event ErrorMsg(ByVal ex As Exception, ByRef Abort As Boolean, ByRef moreMessages As Boolean)
    Private oFTP As FtpWebRequest

    ''' <summary>
    ''' Erfolgreich is -1, so a Boolean True converted to this enum means success and False (0)
    ''' means AbgebrochenAutomatisch. DeleteFile, RemoveDirectory and the MKD branch of DoFileEvents
    ''' rely on that conversion.
    ''' </summary>
    Enum FTPResults
        Erfolgreich = -1
        AbgebrochenAutomatisch = 0
        AbgebrochenUser = 2
    End Enum
    Private mstrHost As String = ""                 'FTPServer  -> wird automatisch an Host angehängt wenn ftp:// nicht vorhanden
    Private mstrUser As String = ""                 'user
    Private mstrPW As String = ""                   'password
    ''' <summary>
    ''' Default folder prefix for queued remote names when the caller passes no folder; see the Add
    ''' methods for which default applies.
    ''' </summary>
    Private mstrRemoteFolder As String = "/"        'Directory
    Private mstrLocalFolder As String = ""          'lokales Verzeichnis  = c:\test
    Private mintPort As Integer = 21                'port
    ''' <summary>
    ''' Job queue created by Initial with one row per command: remote path, local path and method
    ''' (RETR, STOR, DELE, RMD or MKD). DoFileEvents removes the rows it has run.
    ''' </summary>
    Private mdtFiles As DataTable                    'DataTable zur Verwaltung

    Private mblnKeepAlive As Boolean = True
    Private mblnUseBinary As Boolean = True
    Private mblnUsePassiv As Boolean = True
    ''' <summary>
    ''' Divisor in BerechnerUebertragungsZeit. It starts at 50 and is overwritten with the current
    ''' adaptive block size by DownloadFile and UploadFile.
    ''' </summary>
    Private mintByteBlock As Integer = 50
    ''' <summary>
    ''' Holds at most three byte counts, newest first, as kept by AddReadedBytes.
    ''' </summary>
    Private marBytesReaded As ArrayList
    ''' <summary>
    ''' Estimated remaining time in OLE date units, where 1.0 is one day; averaged by
    ''' BerechnerUebertragungsZeit and formatted by TimeRemain.
    ''' </summary>
    Private mdblTimeRemain As Double = 0
    Private mdblFileStart As Double = 0
    ''' <summary>
    ''' Up to 50 recent estimates that are averaged; the list starts over once it reaches 50
    ''' entries.
    ''' </summary>
    Private marTimeRemain As ArrayList          'ArrayList Speicher für die letzten Übertragungshantiemen
    Private marErrors As ArrayList
    Private mblnAbort As Boolean = False
    Private mblnMoreMessages As Boolean = True
    ''' <summary>
    ''' Set by DoFileEvents when a job returns anything other than Erfolgreich; it stops the
    ''' remaining jobs of that batch.
    ''' </summary>
    Private mblnAbortAfterError As Boolean = False
    ''' <summary>
    ''' When True, DownloadFile skips the extra listing that finds the file size, and progress then
    ''' shows 0 percent.
    ''' </summary>
    Private mblnDoNotShowProgress As Boolean = False

    <Description("Initialisieren der Klasse"), Category("FTP")>
    Public Sub New()
        Try
            Initial()
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    <Description("Initialisieren der Klasse"), Category("FTP")>
    Public Sub New(ByVal sServer As String)
        Try
            mstrHost = sServer
            If mstrHost.ToLower.StartsWith("ftp://") = False Then mstrHost = "FTP://" & mstrHost
            Initial()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

  
    ''' <summary>
    ''' mdblTimeRemain is in days. The rounded whole part is prefixed as days, and the time-of-day
    ''' part of FromOADate supplies the clock text. Example: 1.25 gives "1 Tage " plus the long time
    ''' for 06:00:00. A value of exactly 0 shows the calculating message instead.
    ''' </summary>
    ReadOnly Property TimeRemain As String
        Get
            Dim ret As String = ""
            If CLng(mdblTimeRemain) > 0 Then
                ret = CLng(mdblTimeRemain) & " Tage "
            End If

            If mdblTimeRemain <> 0 Then
                Try
                    ret &= Date.FromOADate(mdblTimeRemain).ToLongTimeString
                Catch ex As Exception
                    ret &= "Keine Zeitangabe"
                End Try
            Else
                ret = "Berechne Voraussichtliche dauer"
            End If
            Return ret
        End Get
     End Property

    <Description("Initialisieren der Klasse"), Category("FTP")>
    Public Sub New(sServer As String, sUser As String, sPW As String, _
                   Optional ByVal iPort As Integer = 21, Optional ByVal sInitialRemoteFolder As String = "/")
        Try
            mstrHost = sServer
            mstrPW = sPW
            mstrUser = sUser
            mstrRemoteFolder = sInitialRemoteFolder
            mintPort = iPort
            ' The same scheme rule as the one-argument constructor. Port and start folder are only
            ' stored here; requests are built from mstrHost and the remote path.
            If mstrHost.ToLower.StartsWith("ftp://") = False Then mstrHost = "FTP://" & mstrHost
            Initial()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#Region "Properties"
    <Description("Name oder IP des FTP Server's"), Category("FTP Server Einstellung")>
    Public Property Host As String
        Get
            Host = mstrHost
        End Get
        Set(value As String)
            mstrHost = value
            If mstrHost.ToLower.StartsWith("ftp://") = False Then mstrHost = "FTP://" & mstrHost
        End Set
    End Property

    <Description("Name des Benutzers für den FTP Server"), Category("FTP Server Einstellung")>
    Public Property User As String
        Get
            User = mstrUser
        End Get
        Set(value As String)
            mstrUser = value
        End Set
    End Property

    <Description("Passwort des Benutzers für den FTP Server"), Category("FTP Server Einstellung")>
    Public Property Password As String
        Get
            Password = mstrPW
        End Get
        Set(value As String)
            mstrPW = value
        End Set
    End Property

    <Description("Pfad auf den FTP Server"), Category("FTP Server Einstellung")>
    Public Property RemotePath As String
        Get
            RemotePath = mstrRemoteFolder
        End Get
        Set(value As String)
            mstrRemoteFolder = value
        End Set
    End Property

    <Description("Lokaler DownloadPfad für Dateien"), Category("FTP Server Einstellung")>
    Public Property LocalPath As String
        Get
            LocalPath = mstrLocalFolder
        End Get
        Set(value As String)
            mstrLocalFolder = value
        End Set
    End Property

    <Description("Passiver Modus aktivieren / deaktivieren"), Category("FTP Konfiguration")>
    Public Property UsePassive As Boolean
        Get
            UsePassive = mblnUsePassiv
        End Get
        Set(value As Boolean)
            mblnUsePassiv = value
        End Set
    End Property

    <Description("Port des FTP Servers(standard: 21)"), Category("FTP Server Einstellung")>
    Public Property HostPort As Integer
        Get
            HostPort = mintPort
        End Get
        Set(value As Integer)
            mintPort = value
        End Set
    End Property

    <Description("Hält die Verbidnung offen"), Category("FTP Konfiguration")>
    Public Property KeepAlive As Boolean
        Get
            KeepAlive = mblnKeepAlive
        End Get
        Set(value As Boolean)
            mblnKeepAlive = value
        End Set
    End Property

    <Description("Nutzen von Binärer Datenübertragung"), Category("FTP Konfiguration")>
    Public Property UseBinary As Boolean
        Get
            UseBinary = mblnUseBinary
        End Get
        Set(value As Boolean)
            mblnUseBinary = value
        End Set
    End Property

    ''' <summary>
    ''' DoFileEvents resets this to False when it starts, so set it while a batch runs. The transfer
    ''' loops check it after every block, and the single-command methods check it just before
    ''' sending.
    ''' </summary>
    <Description("Auf true setzten um den aktuellen vorgang abzubrechen, bzw ist true wenn Vorgang abgebrochen wurde(Benutzer)"), Category("FTP")>
    Public Property Abort As Boolean
        Get
            Abort = mblnAbort
        End Get
        Set(value As Boolean)
            mblnAbort = value
        End Set
    End Property

    <Description("Ist true wenn der gesamtvorgang nach einem Fehler sofort abgebrochen werden soll. Ansonsten werden alle anderen Dateien weiter bearbeitet."), Category("FTP")>
    ReadOnly Property AbortAfterError As Boolean
        Get
            AbortAfterError = mblnAbortAfterError
        End Get
    End Property

    <Description("Log aller Fehlermeldungen"), Category("FTP")>
    Public ReadOnly Property Errors As String()
        Get
            If marErrors Is Nothing Then marErrors = New ArrayList
            Return CType(marErrors.ToArray(GetType(String)), String())
        End Get
    End Property

    <Description("Gleichzeitig zu Übertragende bytes"), Category("FTP Konfiguration")>
    Public Property ByteBlock As Integer
        Get
            ByteBlock = mintByteBlock
        End Get
        Set(value As Integer)
            mintByteBlock = value
        End Set
    End Property

#End Region

#Region "Überladenes Methoden"
    <Description("Hinzufügen von Dateien zum runterladen"), Category("FTP")>
    Public Sub AddFileToDownload(ByVal RemoteFile As String, ByVal LocalFile As String, _
                                 Optional ByVal Remotepath As String = "", _
                                 Optional ByVal LocalPath As String = "")
        ' Constructors already call Initial, so this branch only runs if the table was never
        ' created.
        If mdtFiles Is Nothing Then
            Try
                Call Initial()              'Tabelle Initialisieren
            Catch ex As Exception
                Throw ex
            End Try
        End If

        If mdtFiles IsNot Nothing Then
            Dim dr As DataRow
            dr = mdtFiles.NewRow
            'Nachsicht überprüfung und setzten des Remote Pfad
            If Remotepath.Length = 0 Then
                If mstrRemoteFolder.EndsWith("/") = False Then
                    dr.Item("RemoteFile") = mstrRemoteFolder & "/" & RemoteFile
                Else
                    dr.Item("RemoteFile") = mstrRemoteFolder & RemoteFile
                End If
            Else
                If Remotepath.EndsWith("/") = False Then
                    dr.Item("RemoteFile") = Remotepath & "/" & RemoteFile
                Else
                    dr.Item("RemoteFile") = Remotepath & RemoteFile
                End If
            End If

            'Nachsicht überprüfung und setzten des lokalen Pfad
            If LocalPath.Length <> 0 Then
                If LocalPath.EndsWith("\") = False Then
                    dr.Item("localfile") = LocalPath & "\" & LocalFile
                Else
                    dr.Item("localfile") = LocalPath & LocalFile
                End If
            ElseIf mstrLocalFolder.Length <> 0 Then
                If mstrLocalFolder.EndsWith("\") = False Then
                    dr.Item("localfile") = mstrLocalFolder & "\" & LocalFile
                Else
                    dr.Item("localfile") = mstrLocalFolder & LocalFile
                End If
            Else
                dr.Item("localfile") = LocalFile
            End If

            ' DataTable column lookup ignores case when the name is unique, so 'methode' and
            ' 'localfile' reach the columns that Initial creates.
            dr.Item("methode") = "RETR"
            ' A failing Add is only logged here, while AddFileToUpload lets the same failure
            ' escape to the caller.
            Try
                mdtFiles.Rows.Add(dr)       'Neue Zeile einfügen
            Catch ex As Exception
                AddError("", "", ex, "")
            End Try
        Else
            Throw New Exception("Beim Initialisieren ist ein unbekannter Fehler aufgetreten. Prüfen Sie Ihre .NET Installation", New Exception("100670000001"))
        End If
    End Sub

    <Description("Hinzufügen von Dateien zum Hochladen"), Category("FTP")>
    Public Sub AddFileToUpload(ByVal RemoteFile As String, ByVal LocalFile As String, _
                               Optional ByVal Remotepath As String = "", _
                               Optional ByVal LocalPath As String = "")

        If mdtFiles Is Nothing Then
            Try
                Call Initial()              'Tabelle Initialisieren
            Catch ex As Exception
                Throw ex
            End Try
        End If

        If mdtFiles IsNot Nothing Then
            Dim dr As DataRow
            dr = mdtFiles.NewRow
            'Nachsicht überprüfung und setzten des Remote Pfad
            If Remotepath.Length = 0 Then
                If mstrRemoteFolder.EndsWith("/") = False Then
                    dr.Item("RemoteFile") = mstrRemoteFolder & "/" & RemoteFile
                Else
                    dr.Item("RemoteFile") = mstrRemoteFolder & RemoteFile
                End If
            Else
                If Remotepath.EndsWith("/") = False Then
                    dr.Item("RemoteFile") = Remotepath & "/" & RemoteFile
                Else
                    dr.Item("RemoteFile") = Remotepath & RemoteFile
                End If
            End If

            'Nachsicht überprüfung und setzten des lokalen Pfad
            If LocalPath.Length <> 0 Then
                If LocalPath.EndsWith("\") = False Then
                    dr.Item("localfile") = LocalPath & "\" & LocalFile
                Else
                    dr.Item("localfile") = LocalPath & LocalFile
                End If
            ElseIf mstrLocalFolder.Length <> 0 Then
                If mstrLocalFolder.EndsWith("\") = False Then
                    dr.Item("localfile") = mstrLocalFolder & "\" & LocalFile
                Else
                    dr.Item("localfile") = mstrLocalFolder & LocalFile
                End If
            Else
                dr.Item("localfile") = LocalFile
            End If

            dr.Item("methode") = "STOR"
            mdtFiles.Rows.Add(dr)               'Neue Zeile einfügen
        Else
            Throw New Exception("Beim Initialisieren ist ein unbekannter Fehler aufgetreten. Prüfen Sie Ihre .NET Installation", New Exception("100670000001"))
        End If
    End Sub

    <Description("Hinzufügen von Dateien zum Löschen vom Server"), Category("FTP")>
    Public Sub AddFileToDelete(sRemoteFile As String, Optional sRemotePath As String = "/")
        If mdtFiles Is Nothing Then
            Try
                Call Initial()              'Tabelle Initialisieren
            Catch ex As Exception
                Throw ex
            End Try
        End If

        If mdtFiles IsNot Nothing Then
            Dim dr As DataRow
            dr = mdtFiles.NewRow
            'Nachsicht überprüfung und setzten des Remote Pfad
            If sRemotePath.Length = 0 Then
                If mstrRemoteFolder.EndsWith("/") = False Then
                    dr.Item("RemoteFile") = mstrRemoteFolder & "/" & sRemoteFile
                Else
                    dr.Item("RemoteFile") = mstrRemoteFolder & sRemoteFile
                End If
            Else
                If sRemotePath.EndsWith("/") = False Then
                    dr.Item("RemoteFile") = sRemotePath & "/" & sRemoteFile
                Else
                    dr.Item("RemoteFile") = sRemotePath & sRemoteFile
                End If
            End If

            ' Every '//' is reduced to '/'. Example: the default path '/' with name '/old.txt'
            ' gives '//old.txt', which is stored as '/old.txt'.
            dr.Item("RemoteFile") = dr.Item("RemoteFile").ToString.Replace("//", "/")
            dr.Item("methode") = "DELE"
            mdtFiles.Rows.Add(dr)               'Neue Zeile einfügen
        Else
            Throw New Exception("Beim Initialisieren ist ein unbekannter Fehler aufgetreten. Prüfen Sie Ihre .NET Installation", New Exception("100670000001"))
        End If

    End Sub


    <Description("Hinzufügen von Ordner zum Löschen vom Server"), Category("FTP")>
    Public Sub AddFolderToDelete(sRemoteFolder As String, Optional sRemotePath As String = "/")
        If mdtFiles Is Nothing Then
            Try
                Call Initial()              'Tabelle Initialisieren
            Catch ex As Exception
                Throw ex
            End Try
        End If

        If mdtFiles IsNot Nothing Then
            Dim dr As DataRow
            dr = mdtFiles.NewRow
            'Nachsicht überprüfung und setzten des Remote Pfad
            If sRemotePath.Length = 0 Then
                If mstrRemoteFolder.EndsWith("/") = False Then
                    dr.Item("RemoteFile") = mstrRemoteFolder & "/" & sRemoteFolder
                Else
                    dr.Item("RemoteFile") = mstrRemoteFolder & sRemoteFolder
                End If
            Else
                If sRemotePath.EndsWith("/") = False Then
                    dr.Item("RemoteFile") = sRemotePath & "/" & sRemoteFolder
                Else
                    dr.Item("RemoteFile") = sRemotePath & sRemoteFolder
                End If
            End If


            dr.Item("methode") = "RMD"
            mdtFiles.Rows.Add(dr)               'Neue Zeile einfügen
        Else
            Throw New Exception("Beim Initialisieren ist ein unbekannter Fehler aufgetreten. Prüfen Sie Ihre .NET Installation", New Exception("100670000001"))
        End If
    End Sub
    <Description("Hinzufügen von Ordner zum erstellen vom Server"), Category("FTP")>
    Public Sub AddFolderToCreate(sRemoteFolder As String, Optional sRemotePath As String = "/")
        If mdtFiles Is Nothing Then
            Try
                Call Initial()              'Tabelle Initialisieren
            Catch ex As Exception
                Throw ex
            End Try
        End If

        If mdtFiles IsNot Nothing Then
            Dim dr As DataRow
            dr = mdtFiles.NewRow
            'Nachsicht überprüfung und setzten des Remote Pfad
            If sRemotePath.Length = 0 Then
                If mstrRemoteFolder.EndsWith("/") = False Then
                    dr.Item("RemoteFile") = mstrRemoteFolder & "/" & sRemoteFolder
                Else
                    dr.Item("RemoteFile") = mstrRemoteFolder & sRemoteFolder
                End If
            Else
                If sRemotePath.EndsWith("/") = False Then
                    dr.Item("RemoteFile") = sRemotePath & "/" & sRemoteFolder
                Else
                    dr.Item("RemoteFile") = sRemotePath & sRemoteFolder
                End If
            End If


            dr.Item("methode") = "MKD"
            mdtFiles.Rows.Add(dr)               'Neue Zeile einfügen
        Else
            Throw New Exception("Beim Initialisieren ist ein unbekannter Fehler aufgetreten. Prüfen Sie Ihre .NET Installation", New Exception("100670000001"))
        End If
    End Sub

    <Description("Auflisten von Dateien und Ordnern des Host"), Category("FTP")>
    Public Function List(ByVal folder As String) As DataTable
        RaiseEvent Starting()
        Try
            Return GetFolder(folder)
        Catch ex As Exception
            AddError(ex)
            Throw GetFTPError(ex, 0)
        Finally
            RaiseEvent Ending()

        End Try
    End Function

    ''' <summary>
    ''' Runs the queued jobs in table order and returns the result of the last job that ran, or the
    ''' reason the batch stopped. Rows that ran are removed from the queue only when no exception
    ''' escapes. An empty queue skips both loops and returns AbgebrochenAutomatisch. NoProgressCheck
    ''' suppresses the size lookup in downloads.
    ''' </summary>
    Public Function DoFileEvents(Optional ByVal NoProgressCheck As Boolean = False) As FTPResults
        Dim completeByteLenght As Long = 0
        Dim ret As FTPResults = FTPResults.AbgebrochenAutomatisch
        Dim removedatarows As ArrayList = Nothing

        ' Both flags are cleared, so an Abort set before the call has no effect on the new batch.
        mblnAbort = False
        mblnAbortAfterError = False
        mblnDoNotShowProgress = NoProgressCheck

        RaiseEvent Starting()

        Try
            If mdtFiles IsNot Nothing Then
                Call sendProgress(0, 100, "Vorbereiten der Übertragung")
                For Each dr As DataRow In mdtFiles.Rows
                    If dr.Item("methode") <> "RETR" Then
                        If dr.Item("methode") = "STOR" Then
                            completeByteLenght += GetLocalFileSize(dr.Item("localfile"))
                        End If
                    End If
                Next

                ' This callback is process-wide. GetFolder installs CheckCertificatePolicy, and
                ' clearing it here returns later requests to the framework's default certificate
                ' validation.
                System.Net.ServicePointManager.ServerCertificateValidationCallback = Nothing

                For Each dr As DataRow In mdtFiles.Rows
                    ' The flags are checked before each row, so a failing or aborted job completes
                    ' its own row and prevents the next one from starting.
                    If (mblnAbort = False) And (mblnAbortAfterError = False) Then
                        Try
                            If dr.Item("methode") = "RETR" Then
                                ret = DownloadFile(dr.Item("remotefile"), dr.Item("localfile"))
                            ElseIf dr.Item("methode") = "STOR" Then
                                ret = UploadFile(dr.Item("remotefile"), dr.Item("localfile"))
                                ' A STOR that returns AbgebrochenAutomatisch without throwing,
                                ' such as when no user name is set, is tried once more. An
                                ' exception from UploadFile skips this retry and goes to the
                                ' Catch.
                                If ret = FTPResults.AbgebrochenAutomatisch Then       'Noch einmal versuchen hochzuladen
                                    ret = UploadFile(dr.Item("remotefile"), dr.Item("localfile"))
                                End If
                            ElseIf dr.Item("methode") = "RMD" Then
                                ret = RemoveDirectory(dr.Item("remotefile"))
                            ElseIf dr.Item("methode") = "DELE" Then
                                ret = DeleteFile(dr.Item("remotefile"))
                            ElseIf dr.Item("methode") = "MKD" Then
                                ' CreateDirectory returns Boolean. True converts to -1
                                ' (Erfolgreich) and False to 0 (AbgebrochenAutomatisch).
                                ret = CreateDirectory(dr.Item("remotefile"))
                            End If

                            If ret <> FTPResults.Erfolgreich Then
                                mblnAbortAfterError = True
                            End If

                            ' Rows cannot be removed while For Each walks mdtFiles.Rows, so they
                            ' are collected and removed after the loop. Failed rows are collected
                            ' too and leave the queue with the successful ones.
                            If removedatarows Is Nothing Then
                                removedatarows = New ArrayList
                            End If
                            removedatarows.Add(dr)
                        Catch ex As Exception

                            ' ErrorMsg fires twice here: once inside AddError and once directly
                            ' with moreMessages False. Rethrowing skips the removal after the
                            ' loop, so every row stays queued, including the ones that already
                            ' ran.
                            Dim mEx As Exception
                            If Me.Abort = True Then
                                'Abort!
                                mEx = New Exception("Abbruch, des Hochladen, durch Benutzer.")
                            Else
                                'Error
                                mEx = ex
                            End If
                            AddError(mEx)
                            RaiseEvent ErrorMsg(mEx, mblnAbort, False)
                            Throw ex
                        End Try
                    ElseIf (mblnAbort = True) And (mblnAbortAfterError = True) Then
                        'Bereits alle Informationen hochgeladen
                        ret = FTPResults.AbgebrochenAutomatisch
                        ' This is reached only when a flag was set by the previous row. With both
                        ' flags set the batch ends as AbgebrochenAutomatisch, so an error outranks
                        ' a user abort.
                        Exit For
                    ElseIf (mblnAbortAfterError = True) Then
                        'Allen weiteren Vorgängen welche noch anstehen, abbrechen!
                        ret = FTPResults.AbgebrochenAutomatisch
                        Exit For
                    ElseIf (mblnAbort = True) Then
                        'Durch Benutzer Abgebrochen
                        ret = FTPResults.AbgebrochenUser
                        ' A user abort without an error flag is the only path that returns
                        ' AbgebrochenUser.
                        Exit For
                    Else
                        Exit For
                    End If
                Next

                'Alle bearbeiten Dateien aus der Liste entfernen!
                If removedatarows IsNot Nothing Then
                    ' Removal happens only after the loop finished without an exception.
                    For Each drr As DataRow In removedatarows
                        mdtFiles.Rows.Remove(drr)
                    Next
                End If

            Else
                'Cannot perform batch-download unless there is a datatable with at least 1 row
                Dim mEx As New Exception("Es wurden keine Dateien zum bearbeiten angegeben", New Exception("100670000002"))
                ' This branch runs only when no table exists. An existing but empty queue does not
                ' come here.
                AddError(mEx)
                ret = FTPResults.AbgebrochenAutomatisch
            End If
        Catch ex As Exception
            Throw ex
        Finally

            'Alle bearbeiten Dateien aus der Liste entfernen!
            If removedatarows IsNot Nothing Then
                ' Only the helper list is emptied here. The rows themselves were removed from
                ' mdtFiles above, or they remain queued when an exception ended the batch.
                Dim l As Long = removedatarows.Count - 1
                Do While l >= 0
                    removedatarows.RemoveAt(l)
                    l -= 1
                Loop
            End If
            RaiseEvent Ending()
        End Try
        Return ret
    End Function
#End Region

    ''' <summary>
    ''' Tests the account step by step: list '/users/&lt;user&gt;', upload a temp file, download it
    ''' back, then delete it remotely. A listing failure with '550' in its message, or any failing
    ''' step, is noted in a German summary. The result is True whenever the listing succeeded.
    ''' Otherwise it is the outcome of the last batch that returned normally.
    ''' </summary>
    Public Function CheckConnection() As Boolean
        Dim oFile As System.IO.FileInfo
        Dim ret As Boolean = False
        Dim sRechte As String = ""
        Dim blnList As Boolean = False
        Dim blnUpload As Boolean = False
        Dim blnDownload As Boolean = False
        Dim blnDelete As Boolean = False
        ' A fresh GUID gives the test file a name that cannot collide with existing remote files.
        Dim sGuid As String = Guid.NewGuid.ToString

        Try
            ' The error log is reset, so Errors afterwards shows only the messages from this
            ' check.
            marErrors = Nothing     'Fehler Resetten!

            'Erstellen einer Temporären Datei zum hochladen
            oFile = New System.IO.FileInfo(Path.GetTempPath & "\" & sGuid)
            ' A small text file is written so that the upload and download steps have real content
            ' to move.
            Dim oWirterText As StreamWriter = File.CreateText(oFile.FullName)
            oWirterText.Write("Follow the white rabbit")
            oWirterText.Close()

            'COLLECT rights
            Try
                ' Initial discards any jobs the caller had queued; each test step starts from an
                ' empty queue.
                Initial()
                List("/users/" & mstrUser)
                blnList = True
            Catch exc As Exception
                If exc.Message.Contains("550") Then
                    '{"The remote server returned an error: (550) Fehler beim Auflisten von Verzeichnisangaben."}
                    sRechte &= "Keine Rechte zum Lesen des '/' Ordners" & Environment.NewLine
                End If
            End Try

            Try
                Initial()
                '   Ganz oben: user > Verzeichnis j. Benutzer 
                '   Ganz oben: Temp(globaler Usertemp)> user>Gesamttemp
                '   Verzeichnis j. Benutzers: Temp(verzeichnis d. Users) > Gesamttemp
                '   Gesamttemp< 2 Dateien

                'Versuch: Ganz oben:User > verzeichnis des Benutzers
                AddFileToUpload("users/" & mstrUser & "/" & oFile.Name, oFile.Name, RemotePath, oFile.Directory.FullName)
                ' ret records whether the upload succeeded, but blnUpload is set whenever no
                ' exception occurred, even when ret is False.
                ret = DoFileEvents(False) = FTPResults.Erfolgreich

                If ret = True Then
                    sRechte &= "Rechte zum hochladen von Dateien vorhanden" & Environment.NewLine
                End If
                blnUpload = True
            Catch exc As Exception
                If exc.Message.Contains("550") Then
                    '{"The remote server returned an error: (550) Fehler beim Auflisten von Verzeichnisangaben."}
                    sRechte &= "Keine Rechte zum Hochladen von Dateien" & Environment.NewLine
                End If
            End Try

            Try
                Initial()
                ' The download goes to the same temp path, so FileMode.Create in DownloadFile
                ' overwrites the file that was just uploaded.
                AddFileToDownload("users/" & mstrUser & "/" & oFile.Name, oFile.Name, RemotePath, oFile.Directory.FullName)
                ret = DoFileEvents(False) = FTPResults.Erfolgreich
                sRechte &= "Rechte zum herunterladen von Dateien vorhanden" & Environment.NewLine
                blnDownload = True
            Catch exc As Exception
                If exc.Message.Contains("550") Then
                    '{"The remote server returned an error: (550) Fehler beim Auflisten von Verzeichnisangaben."}
                    sRechte &= "Keine Rechte zum Herunterladen von Dateien" & Environment.NewLine
                End If
            End Try

            Try
                ' No Initial here because a normal download run empties the queue. If the download
                ' step threw, its RETR row is still queued and runs again before the DELE. The
                ' path becomes 'users/<user>/<guid>', and DeleteFile prefixes it with '/'.
                AddFileToDelete(oFile.Name, "users/" & mstrUser)
                ret = DoFileEvents(False) = FTPResults.Erfolgreich
                sRechte &= "Rechte zum entfernen von Dateien vorhanden" & Environment.NewLine
                blnDelete = True
            Catch exc As Exception
                If exc.Message.Contains("550") Then
                    '{"The remote server returned an error: (550) Fehler beim Auflisten von Verzeichnisangaben."}
                    sRechte &= "Keine Rechte zum Entfernen von Dateien" & Environment.NewLine
                End If
            End Try

            ' The summary error is logged only when none of upload, download and delete completed
            ' without an exception.
            If blnList Then
                ret = True

                If Not (blnDelete Or blnDownload Or blnUpload) Then
                    AddError(New Exception("Bei den Verbindungstests sind einige Fehler aufgetreten:" & Environment.NewLine & sRechte))
                End If
            End If

        Catch ex As Exception
            Throw ex
        Finally
            oFile = Nothing
            Call GC.Collect()
        End Try
        Return ret
    End Function

#Region "Klassen Funktionen"
#Region "Interne Methoden"


    <Description("Initialisieren der FTP Klasse"), Category("FTP")>
    Private Sub Initial()
        Try
            mdtFiles = New DataTable("Download")
            mdtFiles.Columns.Add("RemoteFile", GetType(System.String))
            mdtFiles.Columns.Add("localfile", GetType(System.String))
            mdtFiles.Columns.Add("Methode", GetType(System.String))
            mdtFiles.Columns.Add("Filesize", GetType(System.Int64), CStr(0))
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    <Description("Download der angegebenen Datei"), Category("FTP")>
    Private Function DownloadFile(ByVal remoteFile As String, ByVal localfile As String) As FTPResults
        Dim RequestFTP As FtpWebRequest = Nothing       'Verarbeitungsobjekt 
        Dim ftpSTR As System.IO.Stream = Nothing          'Stream 
        Dim ResponseFTP As FtpWebResponse = Nothing         'Informationsobjekt
        Dim ret As FTPResults = FTPResults.Erfolgreich
        Dim oFileSTR As FileStream = Nothing
        Dim tempArray As Byte()
        Dim ReadedBytes As Long = 0
        Dim blockSizeReaded As Long = -1
        ' The block size starts at 1 KiB and changes in 512-byte steps. It is copied into
        ' mintByteBlock only for the time estimate.
        Dim BlockSize As Long = 1024
        Dim positiveBytes As Long = 0
        Dim fileSize As Long
        Dim dblFileStart As Double
        Dim dblLetzteDauer As Double
        Try
            If mstrHost.Length = 0 Then
                AddError(New Exception("Es wurde kein FTP Server angegeben!", New Exception("100670000005")))
                ret = FTPResults.AbgebrochenAutomatisch
                Exit Try
            ElseIf remoteFile.Length = 0 Then
                AddError(New Exception("Es wurde keine Remote Datei angegeben!", New Exception("100670000006")))
                ret = FTPResults.AbgebrochenAutomatisch
                Exit Try
            Else
                If remoteFile.Substring(0, 1) <> "/" Then remoteFile = "/" & remoteFile
                If mstrHost.ToLower.StartsWith("ftp://") = False Then mstrHost = "FTP://" & mstrHost
                RequestFTP = CType(FtpWebRequest.Create(mstrHost & remoteFile), FtpWebRequest)
            End If


            ' The request already exists at this point, but it is dropped without being sent when
            ' no user name is set.
            If mstrUser.Length = 0 Then
                AddError(New Exception("Es wurde kein gültiger Benutzername angegeben!", New Exception("100670000004")))
                ret = FTPResults.AbgebrochenAutomatisch
                Exit Try
            End If

            RequestFTP.KeepAlive = mblnKeepAlive
            ' Downloads are always binary, regardless of the UseBinary property.
            RequestFTP.UseBinary = True
            RequestFTP.Method = "RETR"
            RequestFTP.UsePassive = mblnUsePassiv
            RequestFTP.Credentials = New NetworkCredential(mstrUser, mstrPW)

            ' Server errors such as 550 surface here as a WebException and go to the Catch.
            ResponseFTP = CType(RequestFTP.GetResponse(), FtpWebResponse)
            ftpSTR = ResponseFTP.GetResponseStream

            Try
                ' The size comes from a separate LIST of the parent folder, issued while the RETR
                ' data stream is still open. If the file is missing from the listing, the size is
                ' -1. A failed lookup is logged and the download continues with the size at 0.
                If mblnDoNotShowProgress = False Then
                    fileSize = GetFileSizeFromServer(remoteFile)
                Else
                    fileSize = 0
                End If
            Catch ex As Exception
                AddError(remoteFile, localfile, ex, "Beim ermitteln der Dateilänge")
            End Try


            'Hier DownloadFile In localfile Datei kopieren
            oFileSTR = New FileStream(localfile, FileMode.Create)
            ' The local file has just been created or truncated by FileMode.Create. The start time
            ' is cleared again in Finally.
            mdblFileStart = Date.Now.ToOADate

            ' blockSizeReaded starts at -1, so the loop runs at least once. Read returns 0 at end
            ' of stream, which ends it, and an abort leaves through the check at the bottom of
            ' each pass.
            While (blockSizeReaded <> 0) Or mblnAbort 'Solange ungleich 0 heißt, bis Bytes >0
                tempArray = New [Byte](BlockSize - 1) {}
                blockSizeReaded = ftpSTR.Read(tempArray, 0, tempArray.Length)
                ' The final Read of 0 bytes still passes this test: it writes nothing and sends
                ' one last progress report with the full count.
                If blockSizeReaded >= 0 Then
                    oFileSTR.Write(tempArray, 0, CInt(blockSizeReaded))
                    ReadedBytes += blockSizeReaded
                    Call sendProgress(ReadedBytes, fileSize, "Download Datei " & remoteFile & " (" & String.Format("{0:00.00,}", (fileSize - ReadedBytes) / 1024 / 1024) & "MB)")
                    positiveBytes += blockSizeReaded
                    Call BerechnerUebertragungsZeit(ReadedBytes, oFileSTR.Length)
                    ' After each 1 KiB or more, the time since the last adjustment is compared
                    ' with the previous interval: slower grows the block by 512, faster shrinks it
                    ' by 512. On the first pass dblFileStart is still 0, so the interval is the
                    ' whole OLE date. The block grows from 1024 to 1536, and that large value
                    ' becomes the baseline.
                    If positiveBytes >= 1024 Then
                        If dblLetzteDauer < Date.Now.ToOADate - dblFileStart Then
                            BlockSize += 512
                        ElseIf dblLetzteDauer > Date.Now.ToOADate - dblFileStart Then
                            BlockSize -= 512
                        End If

                        ' A block that shrinks to 50 bytes or less is reset to 1024.
                        If BlockSize <= 50 Then BlockSize = 1024

                        dblLetzteDauer = Date.Now.ToOADate - dblFileStart       'Weil THREAD/PROZESS/ZEIT abhängig
                        dblFileStart = Date.Now.ToOADate
                        positiveBytes = 0
                        mintByteBlock = CInt(BlockSize)
                    End If

                End If
                If mblnAbort Then Exit While
            End While

            'Schließen des Files
            oFileSTR.Close()
            ' An aborted loop also ends here as Erfolgreich and keeps the partial local file.
            ' DoFileEvents then reports AbgebrochenUser through its mblnAbort check.
            ret = FTPResults.Erfolgreich
        Catch ex As Exception
            ' The original exception is what gets logged; the return value tells DoFileEvents that
            ' the job failed.
            GetFTPError(ex, 2)
            AddError(ex)
            ret = FTPResults.AbgebrochenAutomatisch
            Exit Try
        Finally
            If oFileSTR IsNot Nothing Then
                Try
                    oFileSTR.Close()
                Catch oca As Exception

                End Try
            End If

            mdblFileStart = 0
            ' Closing the data stream ends the response, so ResponseFTP is cleared and its own
            ' Close below is skipped.
            If ftpSTR IsNot Nothing Then
                Call ftpSTR.Flush()
                Call ftpSTR.Close()
                ResponseFTP = Nothing
            End If

            If ResponseFTP IsNot Nothing Then
                'Information-Objekt schließen
                Call ResponseFTP.Close()
                ResponseFTP = Nothing
            End If
            Try
                ' RequestFTP is Nothing when a host or file check exited early; the enclosing Try
                ' absorbs the resulting exception.
                RequestFTP.KeepAlive = False
                RequestFTP = Nothing
                ftpSTR = Nothing
                oFileSTR = Nothing
            Catch ex As Exception

            End Try
            Call GC.Collect()
        End Try
        Return ret
    End Function

    <Description("Entfernen einer Datei vom Server")>
    Private Function DeleteFile(RemoteFile As String) As FTPResults
        Dim ret As FTPResults = FTPResults.Erfolgreich
        Dim RequestFTP As FtpWebRequest = Nothing       'Verarbeitungsobjekt 
        Dim ResponseFTP As FtpWebResponse = Nothing     'Informationsobjekt 

        Try
            ' Progress is raised before the command, so a handler can set Abort and cancel the
            ' deletion before it is sent.
            RaiseEvent progress(0, 100, 0, "Entferne Datei " & RemoteFile, mblnAbort)

            If mstrHost.Length = 0 Then
                AddError(New Exception("Es wurde kein FTP Server angegeben!", New Exception("100670000005")))
                ret = FTPResults.AbgebrochenAutomatisch
                Exit Try
            ElseIf RemoteFile.Length = 0 Then
                AddError(New Exception("Es wurde keine Remote Datei angegeben!", New Exception("100670000006")))
                ret = FTPResults.AbgebrochenAutomatisch
                Exit Try
            Else
                ' The host itself is not prefixed here; it relies on the scheme added by the
                ' constructors or the Host setter.
                If RemoteFile.Substring(0, 1) <> "/" Then RemoteFile = "/" & RemoteFile
                RequestFTP = CType(FtpWebRequest.Create(mstrHost & RemoteFile), FtpWebRequest)
            End If


            If mstrUser.Length = 0 Then
                AddError(New Exception("Es wurde kein gültiger Benutzername angegeben!", New Exception("100670000004")))
                ret = FTPResults.AbgebrochenAutomatisch
                Exit Try
            End If

            RequestFTP.KeepAlive = mblnKeepAlive
            RequestFTP.UsePassive = mblnUsePassiv
            RequestFTP.UseBinary = True

            'Add credentials and make the request ( log in ftp server )
            RequestFTP.Credentials = New NetworkCredential(mstrUser, mstrPW)
            RequestFTP.Method = "DELE"

            If mblnAbort = False Then
                ResponseFTP = CType(RequestFTP.GetResponse(), FtpWebResponse)
                ' The comparison yields a Boolean. Status 250 (FileActionOK) gives True, converted
                ' to -1 Erfolgreich; any other status gives False, which is
                ' AbgebrochenAutomatisch.
                ret = ResponseFTP.StatusCode = FtpStatusCode.FileActionOK
            Else
                ret = FTPResults.AbgebrochenUser
                Exit Try
            End If

        Catch ex As Exception

            AddError(ex)
            ret = FTPResults.AbgebrochenAutomatisch
            ' The 550 case is mapped to the message about missing rights or a missing file, with
            ' function code 7.
            Throw GetFTPError(ex, 7)

        Finally
            If ResponseFTP IsNot Nothing Then ResponseFTP.Close()
            RequestFTP = Nothing
            Call GC.Collect()
        End Try

        Return ret
    End Function

    <Description("Entfernen eines Ordners")>
    Private Function RemoveDirectory(RemoteFile As String) As FTPResults
        Dim ret As FTPResults = FTPResults.Erfolgreich
        Dim RequestFTP As FtpWebRequest = Nothing       'Verarbeitungsobjekt 
        Dim ResponseFTP As FtpWebResponse = Nothing     'Informationsobjekt 

        Try
            RaiseEvent progress(0, 100, 0, "Entferne Ordner: " & RemoteFile, mblnAbort)

            If mstrHost.Length = 0 Then
                AddError(New Exception("Es wurde kein FTP Server angegeben!", New Exception("100670000005")))
                ret = FTPResults.AbgebrochenAutomatisch
                Exit Try
            ElseIf RemoteFile.Length = 0 Then
                AddError(New Exception("Es wurde keine Remote Datei angegeben!", New Exception("100670000006")))
                ret = FTPResults.AbgebrochenAutomatisch
                Exit Try
            Else
                If RemoteFile.Substring(0, 1) <> "/" Then RemoteFile = "/" & RemoteFile
                RequestFTP = CType(FtpWebRequest.Create(mstrHost & RemoteFile), FtpWebRequest)
            End If


            If mstrUser.Length = 0 Then
                AddError(New Exception("Es wurde kein gültiger Benutzername angegeben!", New Exception("100670000004")))
                ret = FTPResults.AbgebrochenAutomatisch
                Exit Try
            End If

            RequestFTP.KeepAlive = mblnKeepAlive
            RequestFTP.UseBinary = mblnUseBinary
            RequestFTP.UsePassive = mblnUsePassiv

            'Add credentials and make the request
            RequestFTP.Credentials = New NetworkCredential(mstrUser, mstrPW)
            RequestFTP.Method = "RMD"

            If mblnAbort = False Then
                ResponseFTP = CType(RequestFTP.GetResponse(), FtpWebResponse)
                ret = ResponseFTP.StatusCode = FtpStatusCode.FileActionOK
            Else
                ret = FTPResults.AbgebrochenUser
                Exit Try
            End If

        Catch ex As Exception

            AddError(ex)
            ret = FTPResults.AbgebrochenAutomatisch
            Throw GetFTPError(ex, 6)

        Finally
            If ResponseFTP IsNot Nothing Then ResponseFTP.Close()
            RequestFTP = Nothing
            Call GC.Collect()
        End Try

        Return ret
    End Function
    <Description("erstellen eines Ordners")>
    Private Function CreateDirectory(RemoteFile As String) As Boolean
        Dim ret As FTPResults = FTPResults.Erfolgreich
        Dim RequestFTP As FtpWebRequest = Nothing
        Dim ResponseFTP As FtpWebResponse = Nothing

        Try
            RaiseEvent progress(0, 100, 0, "Erstelle Ordner: " & RemoteFile, mblnAbort)

            If mstrHost.Length = 0 Then
                AddError(New Exception("Es wurde kein FTP Server angegeben!", New Exception("100670000005")))
                ret = FTPResults.AbgebrochenAutomatisch
                Exit Try
            ElseIf RemoteFile.Length = 0 Then
                AddError(New Exception("Es wurde keine Remote Datei angegeben!", New Exception("100670000006")))
                ret = FTPResults.AbgebrochenAutomatisch
                Exit Try
            Else
                If RemoteFile.Substring(0, 1) <> "/" Then RemoteFile = "/" & RemoteFile
                RequestFTP = CType(FtpWebRequest.Create(mstrHost & RemoteFile), FtpWebRequest)
            End If


            If mstrUser.Length = 0 Then
                AddError(New Exception("Es wurde kein gültiger Benutzername angegeben!", New Exception("100670000004")))
                ret = FTPResults.AbgebrochenAutomatisch
                Exit Try
            End If


            'Add credentials and make the request
            RequestFTP.Credentials = New NetworkCredential(mstrUser, mstrPW)
            RequestFTP.KeepAlive = mblnKeepAlive
            RequestFTP.UseBinary = True
            RequestFTP.Method = "MKD"

            If mblnAbort = False Then
                ResponseFTP = CType(RequestFTP.GetResponse(), FtpWebResponse)
                ' Only status 257 (PathnameCreated) counts as success here; an existing folder or
                ' any other reply gives False.
                ret = ResponseFTP.StatusCode = FtpStatusCode.PathnameCreated
            Else
                ret = FTPResults.AbgebrochenUser
                Exit Try
            End If

        Catch ex As Exception

            AddError(ex)
            ret = FTPResults.AbgebrochenAutomatisch
            Throw GetFTPError(ex, 6)

        Finally
            If ResponseFTP IsNot Nothing Then ResponseFTP.Close()
            RequestFTP = Nothing
            Call GC.Collect()
        End Try

        Return (ret <> FTPResults.AbgebrochenAutomatisch)
    End Function

    <Description("Hochladen der angegebenen Datei"), Category("FTP")>
    Private Function UploadFile(ByVal remoteFile As String, ByVal localfile As String) As FTPResults

        Dim RequestFTP As FtpWebRequest                 'Verarbeitungsobjekt 
        Dim ret As FTPResults = FTPResults.Erfolgreich
        Dim ftpSTR As System.IO.Stream = Nothing        'Stream 
        Dim LokalFile As FileStream = Nothing           'Lokale Datei welche hochgaladen wird
        Dim tempArray As Byte()
        Dim ReadedBytes As Long = 0
        Dim blockSizeReaded As Long = -1
        Dim BlockSize As Long = 1024
        Dim positiveBytes As Long = 0
        Dim dblFileStart As Double
        Dim dblLetzteDauer As Double

        Try
            If mstrHost.Length = 0 Then
                AddError(New Exception("Es wurde kein FTP Server angegeben!", New Exception("100670000005")))
                ret = FTPResults.AbgebrochenAutomatisch
            ElseIf remoteFile.Length = 0 Then
                AddError(New Exception("Es wurde keine Remote Datei angegeben!", New Exception("100670000006")))
                ret = FTPResults.AbgebrochenAutomatisch
            Else
                ' Backslashes are dropped, not converted: 'in\a.txt' becomes 'ina.txt'.
                remoteFile = remoteFile.Replace("\", "")
                If remoteFile.Substring(0, 1) <> "/" Then remoteFile = "/" & remoteFile
                If mstrHost.ToLower.StartsWith("ftp://") = False Then mstrHost = "FTP://" & mstrHost
                RequestFTP = CType(FtpWebRequest.Create(mstrHost & remoteFile), FtpWebRequest)


                If mstrUser.Length = 0 Then
                    AddError(New Exception("Es wurde kein gültiger Benutzername angegeben!", New Exception("100670000004")))
                    ret = FTPResults.AbgebrochenAutomatisch
                End If

                ' Running the transfer only when ret is still Erfolgreich lets a missing user name
                ' skip it without an exception.
                If ret <> FTPResults.AbgebrochenAutomatisch Then

                    RequestFTP.KeepAlive = mblnKeepAlive
                    RequestFTP.UseBinary = mblnUseBinary
                    RequestFTP.Method = "STOR"
                    RequestFTP.UsePassive = mblnUsePassiv
                    RequestFTP.Credentials = New NetworkCredential(mstrUser, mstrPW)
                    ' A missing local file throws here and ends up as the rethrown mapped
                    ' exception.
                    LokalFile = New FileStream(localfile, FileMode.Open, FileAccess.Read)

                    ftpSTR = Nothing
                    mdblFileStart = Date.Now.ToOADate

                    ' Uploads always request SSL, so the server must support it. GetFolder sets
                    ' EnableSsl to False for listings.
                    RequestFTP.EnableSsl = True

                    ' This uses the same -1 start and end-of-stream rule as the download loop,
                    ' except that the local file is the source.
                    While (blockSizeReaded <> 0) Or mblnAbort
                        tempArray = New [Byte](BlockSize - 1) {}
                        blockSizeReaded = LokalFile.Read(tempArray, 0, tempArray.Length)

                        If blockSizeReaded > 0 Then
                            ' The request stream is opened on the first non-empty block, so the
                            ' server connection for the data starts only once there is data to
                            ' send.
                            If ftpSTR Is Nothing Then ftpSTR = RequestFTP.GetRequestStream()
                            ftpSTR.Write(tempArray, 0, CInt(blockSizeReaded))
                            ' Progress is reported before this block is counted, so each report
                            ' lags one block behind the bytes actually sent.
                            Call sendProgress(ReadedBytes, LokalFile.Length, "Upload Datei " & remoteFile & "(" & String.Format("{0:00.00,}", (LokalFile.Length - ReadedBytes) / 1024 / 1024) & "MB)")
                            ReadedBytes += blockSizeReaded
                            Call BerechnerUebertragungsZeit(ReadedBytes, LokalFile.Length)
                            positiveBytes += blockSizeReaded

                            Try
                                ' Logging happens only when the log file already exists; creating
                                ' the file enables it. Errors while writing it are ignored.
                                If System.IO.File.Exists(clsPath.WELROLORLog & "\terraftplog.log") Then
                                    Dim sw As New StreamWriter(clsPath.WELROLORLog & "\terraftplog.log", True)
                                    sw.WriteLine(Date.Now & " " & LokalFile.Length & "/ " & _
                                                 ReadedBytes & "(" & WELROLOR.Tools.clsMath.GetReadableSize(ReadedBytes, 1024, WELROLOR.Tools.clsMath.eUmwandlungspraefix.Automatisch) & ")  Block:" & blockSizeReaded & _
                                                 "Bytes | dauer ca. " & Me.TimeRemain & " LastData (" & tempArray.Length & ")")
                                    sw.Close()
                                End If
                            Catch exc As Exception

                            End Try

                            ' The adjustment rule matches the download loop, with an extra cap: a
                            ' block above 524288 bytes (512 KiB) is reset to 1024.
                            If positiveBytes >= 1024 Then
                                If dblLetzteDauer < Date.Now.ToOADate - dblFileStart Then
                                    BlockSize += 512
                                ElseIf dblLetzteDauer > Date.Now.ToOADate - dblFileStart Then
                                    BlockSize -= 512
                                End If

                                If BlockSize <= 50 Then
                                    BlockSize = 1024
                                ElseIf BlockSize > 524288 Then
                                    BlockSize = 1024
                                End If

                                dblLetzteDauer = Date.Now.ToOADate - dblFileStart       'Weil THREAD/PROZESS/ZEIT abhängig
                                dblFileStart = Date.Now.ToOADate
                                mintByteBlock = CInt(BlockSize)
                                positiveBytes = 0
                            End If

                        End If

                        If mblnAbort Then Exit While
                    End While
                    ' An empty local file never opens the stream inside the loop, so it is opened
                    ' here to create a zero-byte file on the server.
                    If ftpSTR Is Nothing And Not mblnAbort Then ftpSTR = RequestFTP.GetRequestStream() 'leere Datei

                    If LokalFile IsNot Nothing Then
                        Call LokalFile.Flush()
                    End If


                    If LokalFile IsNot Nothing Then Call LokalFile.Close()

                    ' Closing the request stream completes the STOR. A failure at this point, such
                    ' as a server rejection, is rethrown to the Catch after disposing the stream.
                    If ftpSTR IsNot Nothing Then
                        Try
                            Call ftpSTR.Close()
                        Catch ex As Exception
                            ftpSTR.Dispose()
                            ftpSTR = Nothing
                            Throw
                        End Try
                    End If

                    ' An abort ends as AbgebrochenUser, which DoFileEvents does not retry since
                    ' the retry only handles AbgebrochenAutomatisch.
                    If Not mblnAbort Then
                        ret = FTPResults.Erfolgreich
                    Else
                        ret = FTPResults.AbgebrochenUser
                    End If
                End If
            End If

        Catch ex As Exception

            AddError(ex)
            ret = FTPResults.AbgebrochenAutomatisch
            Throw GetFTPError(ex, 1)

        Finally
            mdblFileStart = 0

            If LokalFile IsNot Nothing Then
                Try
                    Call LokalFile.Close()
                Catch ex2 As Exception

                End Try
                LokalFile = Nothing
            End If

            If ftpSTR IsNot Nothing Then
                Try
                    Call ftpSTR.Close()
                Catch eex As Exception

                End Try
                Call ftpSTR.Close()
            End If
            RequestFTP = Nothing
            ftpSTR = Nothing
            LokalFile = Nothing
            Call GC.Collect()
        End Try

        Return ret
    End Function

    <Description("erhalten der Ordner und Dateien vom Host"), Category("FTP")>
    Private Function GetFolder(ByVal folder As String) As DataTable
        Dim reqFTP As FtpWebRequest = Nothing
        Dim stream As Stream = Nothing
        Dim reader As StreamReader = Nothing
        Dim tab As DataTable = Nothing
        Dim response As FtpWebResponse = Nothing

        Try
            ' Example: 'pub' becomes '/pub/'. An empty string makes Substring throw, and it leaves
            ' as the mapped exception for function 5.
            If folder.Substring(0, 1) <> "/" Then folder = "/" & folder
            If folder.Substring(folder.Length - 1, 1) <> "/" Then folder = folder & "/"

            reqFTP = CType(FtpWebRequest.Create(mstrHost & folder), FtpWebRequest)

            reqFTP.Method = "LIST"
            reqFTP.UseBinary = mblnUseBinary
            reqFTP.KeepAlive = mblnKeepAlive
            reqFTP.UsePassive = mblnUsePassiv
            reqFTP.Credentials = New NetworkCredential(mstrUser, mstrPW)
            reqFTP.EnableSsl = False
            ' The callback stays installed process-wide until DoFileEvents clears it. It accepts
            ' only certificates without policy errors.
            System.Net.ServicePointManager.ServerCertificateValidationCallback = New System.Net.Security.RemoteCertificateValidationCallback(AddressOf CheckCertificatePolicy)
            response = CType(reqFTP.GetResponse(), FtpWebResponse)

            stream = response.GetResponseStream()
            ' Lines are decoded as UTF-8 without byte-order-mark detection.
            reader = New StreamReader(stream, System.Text.Encoding.UTF8, False)

            Dim oneLine As String = ""
            While Not reader.EndOfStream
                oneLine = reader.ReadLine() ' line format without date
                If oneLine Is Nothing Then
                    oneLine = ""
                    Exit While
                End If

                If tab Is Nothing Then
                    tab = New DataTable(folder)
                    tab.Columns.Add("length", GetType(System.Int64))
                    tab.Columns.Add("name", GetType(System.String))
                    tab.Columns.Add("type", GetType(System.String))
                    tab.Columns.Add("rights", GetType(System.String))
                    tab.Columns.Add("owner", GetType(System.String))
                    tab.Columns.Add("owner group", GetType(System.String))
                    tab.Columns.Add("changed", GetType(System.String))
                    tab.Columns.Add("Datum", GetType(System.DateTime))
                End If


                Dim dr As DataRow
                dr = tab.NewRow
                ' ParseFileList runs twice per line. Rows whose parsed name is empty are skipped
                ' before they are added to the table.
                If ParseFileList(oneLine).Count > 0 Then
                    Dim ar As ArrayList = ParseFileList(oneLine)
                    ' Parsed list order: 0 name, 1 size text, 2 'directory' or 'file', 3 date
                    ' text.
                    dr.Item("name") = ar(0) 'Daten leer?
                    If String.IsNullOrEmpty(dr.Item("Name").ToString) Then Continue While 'Daten Leer?
                    dr.Item("length") = ar(1)
                    dr.Item("type") = ar(2)
                    ' Convert.ToDateTime uses the current culture, so a 'day.month.year' string
                    ' parses only where that order is accepted. Otherwise the column holds OLE
                    ' date 0.
                    Try
                        dr.Item("Datum") = Convert.ToDateTime(ar(3))
                    Catch ex As Exception
                        Try
                            dr.Item("Datum") = Convert.ToDateTime(ar(3))
                        Catch soex As Exception
                            dr.Item("Datum") = Date.FromOADate(0)
                        End Try
                    End Try
                    ar = Nothing
                    tab.Rows.Add(dr)
                End If
            End While
            ' Shutdown response and streams
        Catch ex As Exception
            AddError(ex)
            Throw GetFTPError(ex, 5)
        Finally
            If tab Is Nothing Then tab = New DataTable
            If reader IsNot Nothing Then
                Call reader.Close()
                reader = Nothing
            End If

            If stream IsNot Nothing Then
                Call stream.Dispose()
                stream = Nothing
            End If

            If response IsNot Nothing Then
                Call response.Close()
                response = Nothing
            End If

            If reqFTP IsNot Nothing Then
                reqFTP = Nothing
            End If
            Call GC.Collect()
        End Try
        Return tab
    End Function
    <Description("Erhalten der Dateigröße einer Datei die auf dem Server liegt")>
    Public Function GetFileSizeFromServer(sFile As String) As Long
        Dim ret As Long = -1
        Try
            ' The cut is at the last '/'. A path without '/' gives an empty folder, which makes
            ' GetFolder throw.
            For Each dr As DataRow In GetFolder(sFile.Substring(0, sFile.LastIndexOf("/") + 1)).Rows
                If dr.Item("name").ToString = sFile.Substring(sFile.LastIndexOf("/") + 1) Then ret = CLng(dr.Item("length"))
            Next
        Catch ex As Exception
            Throw GetFTPError(ex, 4)
        End Try


        Return ret
    End Function

    <Description("Parsen von Linux und Windows rückgaben"), Category("FTP")>
    Private Function ParseFileList(s As String) As ArrayList
        Dim al As ArrayList = Nothing
        Dim Permissions As String = ""
        Dim sName As String = ""
        Dim dtLastChanged As String
        Dim sFeld As String
        Dim sSize As String = ""
        Dim iElement As Integer = 0
        Dim blnNameFolgt As Boolean
        Dim blnLinux As Boolean
        Dim counter As Integer
        Dim blnNachUhrzeit As Boolean

        Try
            ' Finally replaces a Nothing result with an empty list, so callers always get a list
            ' back.
            If s.Length = 0 Then Exit Try
            al = New ArrayList

            ' A 10-character first token, as in 'drwxr-xr-x', selects the Unix branch. A Windows
            ' first token in MM-DD-YY form has 8 characters and goes to the other branch.
            If s.Split(" ")(0).Length = 10 Then ' Dirty hack
                'Linux
                'Lese Rechte
                Permissions = s.Split(" ")(0)
                sFeld = ""
                ' Non-empty tokens are counted, and double spaces are skipped. In ls -l order
                ' (permissions, links, owner, group, size) the fifth token is the size. The last
                ' token is never processed in this loop because no space follows it.
                For Each ctr As Char In s
                    If ctr = " " Then
                        If sFeld = "" Then
                        Else
                            iElement += 1
                            If iElement = 5 Then
                                If IsNumeric(sFeld) Then
                                    'Size
                                    sSize = sFeld
                                End If
                            End If
                            ' A token made only of '-' and permission letters replaces
                            ' Permissions, so its first character later decides between directory
                            ' and file.
                            If sFeld.Contains("-") Then
                                If sFeld.Replace("-", "").Replace("r", "").Replace("w", "").Replace("x", "").Replace("s", "").Replace("l", "").Replace("c", "").Replace("b", "").Replace("s", "").Replace("p", "").Length = 0 Then
                                    Permissions = sFeld
                                End If
                            End If

                            If blnNameFolgt = False Then
                                sFeld = ""
                            ElseIf sFeld.Length <> 0 Then
                                sName &= sFeld & " "
                            End If
                        End If
                    Else
                        sFeld &= ctr
                    End If
                Next

                'Lese Datum Variante 1
                For Each i In s.Split(" ")
                    ' Tokens after the first clock-like token, such as '12:30', are appended to
                    ' sName with a leading space. Splitting on single spaces also produces empty
                    ' tokens, which add extra spaces to the name.
                    If blnNachUhrzeit = False Then
                        If i.Contains(":") Then
                            If IsNumeric(i.Replace(":", "")) Then
                                blnNachUhrzeit = True
                            End If
                        End If
                    Else
                        If i = " " Then
                        Else
                            sName &= " " & i
                        End If
                    End If
                Next

                Try

                    ' The date is expected at column 42. Any exception in this block, such as a
                    ' line that is too short, leaves the date empty, and the default is used
                    ' later.
                    Dim datumident = s.Substring(42, 13)
                    Dim datummonat As Int16 = 0
                    Dim datumtag As Int16 = 0
                    Dim datumjahr As Int16 = 0


                    'In Standardschema bringen
                    datumident = datumident.ToLower
                    ' If column 42 does not start with a month letter, the window moves right up
                    ' to 10 characters until it does.
                    If datumident.StartsWith("j") = False And _
                       datumident.StartsWith("f") = False And _
                       datumident.StartsWith("m") = False And _
                       datumident.StartsWith("a") = False And _
                       datumident.StartsWith("s") = False And _
                       datumident.StartsWith("n") = False And _
                       datumident.StartsWith("o") = False And _
                       datumident.StartsWith("d") = False Then
                        counter = 0
                        Do Until datumident.StartsWith("j") = True Or datumident.StartsWith("f") = True Or datumident.StartsWith("m") = True Or datumident.StartsWith("a") = True Or datumident.StartsWith("s") = True Or datumident.StartsWith("n") = True Or datumident.StartsWith("o") = True Or datumident.StartsWith("d") = True
                            counter += 1
                            datumident = s.Substring(42 + counter, 13)
                            datumident = datumident.ToLower
                            If counter >= 10 Then Exit Do
                        Loop
                    End If

                    ' A month name that matches no case leaves the month at 0.
                    Select Case datumident.Substring(0, 3).ToLower
                        Case "jan"
                            datummonat = 1
                        Case "ja"
                            datummonat = 1
                        Case "feb"
                            datummonat = 2
                        Case "mar"
                            datummonat = 3
                        Case "apr"
                            datummonat = 4
                        Case "may"
                            datummonat = 5
                        Case "jun"
                            datummonat = 6
                        Case "jul"
                            datummonat = 7
                        Case "aug"
                            datummonat = 8
                        Case "sep"
                            datummonat = 9
                        Case "oct"
                            datummonat = 10
                        Case "nov"
                            datummonat = 11
                        Case "dec"
                            datummonat = 12
                    End Select

                    ' Characters 4-5 hold the day and 8-11 hold the year or a time. Example: 'Mar
                    ' 7 12:30' gives month 3 and day 7, and because of the ':' the year is the
                    ' current one.
                    datumtag = Convert.ToInt16(datumident.Substring(4, 2).Trim)
                    If datumident.Substring(8, 4).Trim.Contains(":") = True Then
                        datumjahr = CShort(Date.Now.Year)
                    Else
                        datumjahr = Convert.ToInt16(datumident.Substring(8, 4).Trim)
                    End If

                    ' Built as day.month.year without padding, for example 7.3 plus the year.
                    dtLastChanged = datumtag & "." & datummonat & "." & datumjahr


                Catch ex As Exception

                End Try

                'Lese Dateinamen
                Try
                    ' The name is taken from column 55 to the end when the line is that long;
                    ' shorter lines keep the name built from tokens.
                    sName = s.Substring(55, s.Length - 55)
                Catch exc As Exception

                End Try


                ' A name that contains spaces is reduced to the last piece containing '.zip';
                ' names without such a piece are kept as they are.
                If sName.Contains(" ") Then
                    For Each piece As String In sName.Split(" ")
                        If piece.Contains(".zip") Then
                            sName = piece
                        End If
                    Next
                End If


                blnLinux = True
            Else
                'windows
                sFeld = ""
                ' Example: 'MM-DD-YY  HH:MMAM  1234 a b.txt'. The date token is kept as the date,
                ' the time token is skipped, and the third token '1234' becomes the size. The
                ' remaining 'a ' and 'b.txt' form the name 'a b.txt'.
                For Each ctr1 As Char In s
                    If ctr1 = " " Then
                        If sFeld = "" Then
                        Else
                            iElement += 1

                            If sFeld.Contains("-") Then
                                If IsNumeric(sFeld.Replace("-", "")) Then
                                    dtLastChanged = sFeld
                                End If
                            ElseIf sFeld.Contains("AM") Or sFeld.Contains("PM") Then
                                If sFeld.Contains(":") Then
                                    If IsNumeric(sFeld.Replace("AM", "").Replace("PM", "").Replace(":", "")) Then
                                    End If
                                End If
                            Else
                                ' A numeric token counts as the size only in third position, so
                                ' numbers appearing inside the name are not mistaken for it.
                                If IsNumeric(sFeld) Then
                                    'Size
                                    If iElement = 3 Then
                                        sSize = sFeld
                                        blnNameFolgt = True
                                        sFeld = ""
                                    End If
                                Else
                                    ' '<DIR>' leaves the size empty, which later makes the type
                                    ' 'directory'.
                                    If sFeld.ToLower.Contains("<dir>") Then
                                        sSize = ""
                                        blnNameFolgt = True
                                        sFeld = ""
                                    End If
                                End If
                            End If

                            If blnNameFolgt = False Then
                                sFeld = ""
                            ElseIf sFeld.Length <> 0 Then
                                sName &= sFeld & " "
                            End If
                        End If
                    Else
                        sFeld &= ctr1
                    End If
                Next
                ' The last token has no trailing space, so it is appended here without one.
                If sFeld.Length <> 0 Then
                    sName &= sFeld
                End If
            End If


            al = New ArrayList
            ' Only one leading space is removed; the Unix token path can leave more.
            If sName.StartsWith(" ") Then sName = sName.Substring(1, sName.Length - 1)
            al.Add(sName)
            ' An empty size becomes "0", so the Int64 length column always receives a number.
            If sSize = "" Then
                al.Add("0")
            Else
                al.Add(sSize)
            End If

            If blnLinux = False Then
                If sSize.Length = 0 Then
                    al.Add("directory")
                Else
                    al.Add("file")
                End If
            Else
                If Permissions.StartsWith("d") Then
                    al.Add("directory")
                Else
                    al.Add("file")
                End If
            End If

            ' A missing or empty date becomes the short-date text of OLE date 0.
            If dtLastChanged = Nothing Then
                al.Add(Date.FromOADate(0).ToShortDateString)
            ElseIf dtLastChanged.Length = 0 Then
                al.Add(Date.FromOADate(0).ToShortDateString)
            Else
                al.Add(dtLastChanged)
            End If

        Catch ex As Exception
            Throw ex
        Finally
            If al Is Nothing Then al = New ArrayList
            Call GC.Collect()
        End Try

        Return al

    End Function
#End Region

    Private Sub AddError(ByVal remoteFile As String, ByVal localfile As String, ByVal ex As Exception, Optional ByVal txt As String = "")
        ' On Error Resume Next keeps logging from ever throwing into the caller's error handling.
        On Error Resume Next
        Dim errmsg As String
        If txt <> "" Then errmsg = txt Else errmsg = ex.Message
        ' Paths are appended only when at least one of them is non-empty.
        If (remoteFile = "" And localfile = "") = False Then
            errmsg = errmsg & Environment.NewLine & "Remotfile: " & remoteFile & Environment.NewLine
            errmsg = errmsg & "localfile: " & localfile & Environment.NewLine
        End If

        If marErrors Is Nothing Then marErrors = New ArrayList
        marErrors.Add(errmsg)
        ' The original exception is passed to the event, even when txt replaced its message in the
        ' log.
        RaiseEvent ErrorMsg(ex, mblnAbort, mblnMoreMessages)
    End Sub

    Private Sub AddError(ByVal ex As Exception)
        AddError("", "", ex, "")
    End Sub

    <Description("Wirft ein Event an der Parentklasse/Form um den Benutzer zu Informieren"), Category("FTP")>
    Private Sub sendProgress(value As Long, maximum As Long, text As String)
        On Error Resume Next

        Dim dblSegment As Double
        Dim ctr As Integer
        Dim sPunkte As String = ""
        Static sLastText As String
        Static iCounter As Integer

        If sLastText Is Nothing Then sLastText = ""
        ' The counter cycles from 0 to 4 while the same text repeats. At most one dot is built,
        ' and it is cleared before the event, so the text passes through unchanged.
        If sLastText = text Then
            If iCounter <= 3 Then
                iCounter += 1
            Else
                iCounter = 0
            End If

            For ctr = 1 To iCounter
                sPunkte &= "."
                Exit For
            Next
        Else
            sLastText = text
            sPunkte = ""
            iCounter = 0
        End If

        'Prozente Berechnen
        If maximum <> 0 Then
            ' Example: 1048576 of 4194304 bytes gives 25.0. A maximum of 0 gives 0, which avoids a
            ' division by zero.
            dblSegment = value * 100.0 / maximum
        Else
            dblSegment = 0
        End If

        ' A maximum above 65535 is rescaled to a 0-100 range so that CInt and progress controls
        ' get small values. In the example above, value becomes 25 and maximum 100.
        If maximum > 65535 Then
            maximum = 100
            value = CLng(dblSegment)
        End If
        sPunkte = ""
        'ShowProgress 
        RaiseEvent progress(CInt(value), CInt(maximum), dblSegment, text & sPunkte, mblnAbort)
    End Sub

    Private Function GetLocalFileSize(sfile As String) As Long
        ' Returns 0 for a missing file; read failures are logged under a fixed message, and 0 is
        ' returned.
        Dim iSize As Long = 0
        Try
            If IO.File.Exists(sfile) Then
                With New IO.FileInfo(sfile)
                    iSize = .Length
                End With
            End If
        Catch ex As Exception
            AddError("", "", New Exception("ermitteln der Größe der Datei '" & sfile & "' fehlgeschlagen", New Exception("100670000003")), "")
        End Try

        Return iSize
    End Function

    Private Function GetFTPError(ex As Exception, Optional ifunction As Integer = 0) As Exception
        ' Maps an exception whose message contains '550' to a German explanation for the calling
        ' function: 1 upload, 2 download, 4 size lookup, 5 listing, 6 folder commands, 7 file
        ' delete, any other code a generic text. The code string is placed in the inner exception.
        ' Other exceptions, and code 3, are returned unchanged, and Nothing becomes a descriptive
        ' exception.
        Dim ret As New Exception("Unbekannter FTP Fehler in Funktion " & ifunction)
        Try
            If ex IsNot Nothing Then
                ret = ex
                Select Case ifunction
                    Case 1
                        '{"The remote server returned an error: (550) Fehler beim Auflisten von Verzeichnisangaben."}
                        If ex.Message.Contains("550") Then
                            ret = New Exception("Der Server hat den Fehler '550' zurückgegeben, Sie besitzen nicht die erforderlichen Rechte um auf diesen Ordner zu schreiben!", New Exception("100670000006"))
                        End If
                    Case 2
                        '{"The remote server returned an error: (550) Fehler beim Auflisten von Verzeichnisangaben."}
                        If ex.Message.Contains("550") Then
                            ret = New Exception("Der Server hat den Fehler '550' zurückgegeben, Sie besitzen entweder nicht die erforderlichen Rechte um auf diesen Ordner zuzugreifen oder die Datei ist nicht vorhanden!", New Exception("100670000007"))
                        End If
                    Case 3
                    Case 4
                        '{"The remote server returned an error: (550) Fehler beim Auflisten von Verzeichnisangaben."}
                        If ex.Message.Contains("550") Then
                            ret = New Exception("Der Server hat den Fehler '550' zurückgegeben, Sie besitzen entweder nicht die erforderlichen Rechte um auf diesen Ordner zuzugreifen oder die Datei ist nicht vorhanden!", New Exception("100670000007"))
                        End If
                    Case 5
                        '{"The remote server returned an error: (550) Fehler beim Auflisten von Verzeichnisangaben."}
                        If ex.Message.Contains("550") Then
                            ret = New Exception("Der Server hat den Fehler '550' zurückgegeben, Sie besitzen entweder nicht die erforderlichen Rechte um auf diesen Ordner zuzugreifen oder die Datei ist nicht vorhanden!", New Exception("100670000007"))
                        End If
                    Case 6
                        '{"The remote server returned an error: (550) Fehler beim Auflisten von Verzeichnisangaben."}
                        If ex.Message.Contains("550") Then
                            ret = New Exception("Der Server hat den Fehler '550' zurückgegeben, Sie besitzen entweder nicht die erforderlichen Rechte um diesen Ordner zu entfernen oder der Ordner ist nicht vorhanden!", New Exception("100670000008"))
                        End If
                    Case 7
                        '{"The remote server returned an error: (550) Fehler beim Auflisten von Verzeichnisangaben."}
                        If ex.Message.Contains("550") Then
                            ret = New Exception("Der Server hat den Fehler '550' zurückgegeben, Sie besitzen entweder nicht die erforderlichen Rechte um diese Datei zu entfernen oder die Datei ist nicht vorhanden!", New Exception("100670000009"))
                        End If

                    Case Else
                        If ex.Message.Contains("550") Then
                            ret = New Exception("Der Server hat den Fehler '550' zurückgegeben, Sie besitzen entweder nicht die erforderlichen Rechte um auf diesen Ordner zuzugreifen oder die Datei ist nicht vorhanden!")
                        Else
                            ret = ex
                        End If
                End Select
                If ex Is ret Then
                    If TypeOf (ex) Is Net.WebException Then
                        If CType(ex, WebException).Response IsNot Nothing Then

                        End If
                    End If
                End If
            Else
                ret = New Exception("Übergebener Fehler ist nothing")
            End If
        Catch exc As Exception
            ret = ex

        Finally
            If ret Is Nothing Then ret = New Exception("Unbekannter Fehler in Funktion" & ifunction)
        End Try

        Return ret
    End Function

    Private Sub AddReadedBytes(ByVal readedBytes As Long)
        ' Keeps a rolling list of at most three byte counts with the newest first. Example: [a, b,
        ' c] plus d gives [d, a, b].
        Dim alNewBytes As New ArrayList

        Try
            If marBytesReaded Is Nothing Then marBytesReaded = New ArrayList
            alNewBytes.Add(readedBytes)
            If (marBytesReaded.Count - 1) >= 0 Then
                For q As Integer = 0 To marBytesReaded.Count - 1
                    If alNewBytes.Count = 3 Then Exit For
                    alNewBytes.Add(marBytesReaded.Item(q))
                Next
            End If

            marBytesReaded = alNewBytes
        Catch ex As Exception
        End Try


    End Sub

    Private Sub BerechnerUebertragungsZeit(ByVal readedbytes As Long, ByVal FileLenght As Long)
        ' Estimates the remaining time as the interval since the previous call multiplied by the
        ' number of blocks left, then averages it with earlier estimates.
        Dim dblRestzeit As Double
        ' A static local initialized at the first call for this instance, so the first interval is
        ' about 0. Between files it also spans the pause between transfers.
        Static dblFS As Double = Date.Now.ToOADate
        Dim dblRestzeitSumme As Double
        Dim cnter As Long = 0
        Try
            dblRestzeit = Date.Now.ToOADate - dblFS

            ' Example: 0.00001 days between calls, 10240 bytes left and a 1024-byte block give 10
            ' × 0.00001 = 0.0001 days.
            dblRestzeit = dblRestzeit * ((FileLenght - readedbytes) / mintByteBlock)
            mdblTimeRemain = dblRestzeit
            If marTimeRemain Is Nothing Then marTimeRemain = New ArrayList

            ' Once 50 samples are stored, the list starts over, so the average covers at most the
            ' last 50 calls.
            If marTimeRemain.Count >= 50 Then marTimeRemain = New ArrayList

            marTimeRemain.Add(mdblTimeRemain)

            For Each obj As Object In marTimeRemain
                cnter += 1
                dblRestzeitSumme += CDbl(obj)
            Next
            dblRestzeitSumme /= cnter
            mdblTimeRemain = dblRestzeitSumme

            dblFS = Date.Now.ToOADate
        Catch ex As Exception

        End Try

    End Sub


    Private Function CheckCertificatePolicy(ByVal sender As Object, ByVal cert As X509Certificate, ByVal chain As X509Chain, _
    ByVal ssl As SslPolicyErrors) As Boolean
        Return ssl = SslPolicyErrors.None
    End Function
#End Region

End Class
End Namespace
