' Wraps SharpZipLib to build a zip archive from a list of files and to list or extract an
' archive's entries, reporting to the caller through events and an in-memory log. A caller fills
' Files (directly, through the constructor or through AddDirectory), sets ZipFile and calls
' Compress, or calls DeCompress, DeCompressFiles or Browse. Each run raises StartProgress first,
' then Progress and FileProgress while working, and in most outcomes EndProgress last. Questions
' such as overwriting an existing archive or target file go out through Message, whose ByRef
' answer steers the run, and Progress handlers can stop a run through its ByRef Abort argument.
' State shared between runs lives in fields: the abort flag, the password, the base path stripped
' from entry names, the buffer timing and the log, none of which a run resets.
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Zip.Compression
Imports ICSharpCode.SharpZipLib.Zip.Compression.Streams
Public Class clsZip


    ''' <summary>
    ''' OLE Automation date, in days as a Double, at which the current read chunk started; Compress
    ''' compares chunk durations to resize its read buffer.
    ''' </summary>
    Private mdblStartZip As Double
    Private mdblEndZip As Double
    ''' <summary>
    ''' Duration in days of the previous chunk; it is kept across files and runs, so the first chunk
    ''' of a run is compared with the last chunk of the previous run, or with 0 on a new instance.
    ''' </summary>
    Private mdblLastDifference As Double
    ''' <summary>
    ''' Bytes counted since the last buffer-size adjustment; it adds the whole buffer length rather
    ''' than the bytes read, so with a buffer of at least 1024 it passes the threshold after every
    ''' chunk.
    ''' </summary>
    Private mlngbyteZip As Integer
    ''' <summary>
    ''' Passed to ZipOutputStream.SetLevel when an archive is created; SharpZipLib accepts levels 0
    ''' to 9.
    ''' </summary>
    Private mintCompressionLevel As Integer = 5

#Region "Events"
    ''' <summary>
    ''' Percent is computed from different counters at each call site, and FileToCompress and
    ''' CompressedFile sometimes carry status text rather than paths; a handler can set Abort to
    ''' True to stop a run at its next check, except in AddDirectory.
    ''' </summary>
    Event Progress(ByVal percent As Double, ByVal FileToCompress As String, ByVal CompressedFile As String, ByVal FileSize As Long, ByVal CompressedFileSize As Long, ByVal Method As eZipMethod, ByRef Abort As Boolean)
    ''' <summary>
    ''' Raised per chunk written during Compress; readspeed is the current read-buffer size in
    ''' bytes, not a measured rate.
    ''' </summary>
    Event FileProgress(ByVal percent As Double, ByVal readspeed As Integer)
    Event StartProgress(ByVal Method As eZipMethod)
    Event EndProgress(ByVal Success As eZipSucces)
    ''' <summary>
    ''' Err carries one of the ZIP_ERR codes; the handler answers through UserResponse, whose
    ''' incoming value is whatever the raising method last held, Yes (0) on the first question.
    ''' </summary>
    Event Message(ByVal File As String, ByVal Err As Long, ByRef UserResponse As eZipUserResponse)
#End Region
#Region "Variablen"
    ''' <summary>
    ''' Created on first use by LogFile or AddLog, and shared by both.
    ''' </summary>
    Dim marLog As ArrayList
    Dim marError As ArrayList
    ''' <summary>
    ''' May be the caller's own list when passed to the constructor, so changes made on either side
    ''' show in both.
    ''' </summary>
    Dim marFiles As ArrayList
    Dim mstrZipFile As String
    Dim mstrPW As String
    ''' <summary>
    ''' Backs AbortOnError: when True, exceptions caught in the private Compress, the private
    ''' DeCompress and DeCompressFiles are rethrown and GetGesamtSize asks about missing files
    ''' through Message; when False they are only logged.
    ''' </summary>
    Dim mblnShowFailure As Boolean = False
    ''' <summary>
    ''' Inside the class this is only ever set to True; it goes back to False only through the Abort
    ''' setter or a Progress handler writing back through the ByRef argument, so it must be cleared
    ''' before another run or that run stops at its first check.
    ''' </summary>
    Dim mblnAbort As Boolean = False
    Dim mblnOverwriteFiles As Boolean = False
    ''' <summary>
    ''' When True, entries keep each file's full path; when False the prefix in mstrOriginalPath is
    ''' stripped from entry names.
    ''' </summary>
    Dim mblnSaveOriginalPath As Boolean = False
    ''' <summary>
    ''' Prefix removed from entry names; set by AddDirectory or, if still empty, from the first file
    ''' compressed, and kept for later runs on the same instance.
    ''' </summary>
    Dim mstrOriginalPath As String = ""
#End Region
#Region "Enumerations"
    ''' <summary>
    ''' Reported by EndProgress at the end of a run.
    ''' </summary>
    Enum eZipSucces
        Succesful = 0
        Abort = 1
        Failure = 2
    End Enum
    ''' <summary>
    ''' Answers a Message handler returns; Yes is 0, the default of an unassigned variable, so a
    ''' question nobody answers counts as Yes. The _AllFiles variants are reused for later conflicts
    ''' in DeCompress and DeCompressFiles.
    ''' </summary>
    Enum eZipUserResponse
        Yes = 0
        No = 1
        Abort = 2
        Retry = 3
        Yes_AllFiles = 4
        No_AllFiles = 5
        Abort_AllFiles = 6
        Retry_AllFiles = 7
    End Enum
    ''' <summary>
    ''' Tells Progress and StartProgress handlers which phase is running; prepare covers list
    ''' building, size totals and conflict checks.
    ''' </summary>
    Enum eZipMethod
        Compress = 0
        Decompress = 1
        prepare = 2
        browse = 3
    End Enum
#End Region
#Region "Properties"
    ''' <summary>
    ''' Builds a new String array from marError on each read, so editing the result does not change
    ''' the stored list.
    ''' </summary>
    ReadOnly Property Errors As String()
        Get
            If marError Is Nothing Then
                marError = New ArrayList
            End If
            Return marError.ToArray(GetType(String))
        End Get
    End Property
    ''' <summary>
    ''' Returns the live list, not a copy: AddDirectory and callers add to it, and the parameterless
    ''' Compress reads it.
    ''' </summary>
    ReadOnly Property Files As ArrayList
        Get
            If marFiles Is Nothing Then
                marFiles = New ArrayList
            End If
            Return marFiles
        End Get
    End Property
    Property ZipFile As String
        Get
            Return mstrZipFile
        End Get
        Set(value As String)
            mstrZipFile = value
        End Set
    End Property
    Property AbortOnError As Boolean
        Get
            Return mblnShowFailure
        End Get
        Set(value As Boolean)
            mblnShowFailure = value
        End Set
    End Property
    Property Abort As Boolean
        Get
            Return mblnAbort
        End Get
        Set(value As Boolean)
            mblnAbort = value
        End Set
    End Property
    ''' <summary>
    ''' Given to ZipOutputStream in Compress, to ZipFile and FastZip in DeCompress, and to FastZip
    ''' in DeCompressFiles.
    ''' </summary>
    Property Password As String
        Get
            Return mstrPW
        End Get
        Set(value As String)
            mstrPW = value
        End Set
    End Property
    ''' <summary>
    ''' Live list: AddLog appends one timestamped line per message and nothing in the class trims
    ''' it, so it grows across runs until the caller clears it.
    ''' </summary>
    ReadOnly Property LogFile As ArrayList
        Get
            If marLog Is Nothing Then
                marLog = New ArrayList
            End If
            Return marLog
        End Get
    End Property
    Property OverwriteFiles As Boolean
        Get
            Return mblnOverwriteFiles
        End Get
        Set(value As Boolean)
            mblnOverwriteFiles = value
        End Set
    End Property
    Property SaveOriginalPath As Boolean
        Get
            Return mblnSaveOriginalPath
        End Get
        Set(value As Boolean)
            mblnSaveOriginalPath = value
        End Set
    End Property
    Property CompressionLevel As Integer
        Get
            Return mintCompressionLevel
        End Get
        Set(value As Integer)
            mintCompressionLevel = value
        End Set
    End Property
#End Region
#Region "New()"
    Public Sub New()

    End Sub
    ''' <summary>
    ''' A Nothing list leaves Files to be created lazily; a Nothing CompressToZip throws
    ''' NullReferenceException on .Length, while an empty one leaves ZipFile unset.
    ''' </summary>
    Public Sub New(ByVal arFilesToZip As ArrayList, ByVal CompressToZip As String)
        If Not arFilesToZip Is Nothing Then
            marFiles = arFilesToZip
        End If
        ' Length converts to Boolean, so any non-zero length is True.
        If CompressToZip.Length Then
            mstrZipFile = CompressToZip
        End If
    End Sub
#End Region
#Region "Methods"
#Region "Public"


    ''' <summary>
    ''' Adds the files directly inside DirectoryPath to Files and, with WithUnderDirectorys,
    ''' recurses into every subfolder, raising a prepare-phase Progress per file and per folder with
    ''' status text in the file argument. Only the outermost call records DirectoryPath as the base
    ''' path, because recursive calls pass SaveRelativPath False; so for C:\data holding sub\a.txt,
    ''' the entry name later becomes sub\a.txt when SaveOriginalPath is False.
    ''' </summary>
    Function AddDirectory(ByVal DirectoryPath As String, Optional ByVal WithUnderDirectorys As Boolean = False, Optional ByVal SaveRelativPath As Boolean = True) As Long
        Dim lngSize As Long = 0
        Dim blnDummy As Boolean
        Try
            For Each file As String In System.IO.Directory.GetFiles(DirectoryPath)
                Files.Add(file)
                ' The Abort argument goes to a local that this method does not check, so the scan
                ' continues whatever the handler answers.
                RaiseEvent Progress(0, "Füge Datei hinzu " + file, "", lngSize, 0, eZipMethod.prepare, blnDummy)
            Next
            If SaveRelativPath Then
                ' Set after the files are added and replacing any earlier base path, so the last
                ' outermost call with SaveRelativPath True decides the base for the whole archive.
                mstrOriginalPath = DirectoryPath
            End If
            If WithUnderDirectorys Then
                For Each directory As String In System.IO.Directory.GetDirectories(DirectoryPath)

                    lngSize += AddDirectory(directory, WithUnderDirectorys, False)
                    RaiseEvent Progress(0, "Füge Ordner hinzu " + directory, "", lngSize, 0, eZipMethod.prepare, blnDummy)
                Next
            End If
        Catch ex As Exception
            Throw ex
        End Try


        Return lngSize
    End Function

    ''' <summary>
    ''' Validates Files and ZipFile, then runs the private overload. Every failure found here is
    ''' logged and thrown whatever AbortOnError says; a False return without an exception means the
    ''' private run failed quietly or stopped on abort.
    ''' </summary>
    Function Compress() As Boolean
        Dim Success As Boolean = False
        Try
            If Not marFiles Is Nothing Then
                ' Count converts to Boolean, so an empty list takes the Else branch.
                If marFiles.Count Then
                    ' In Visual Basic Nothing compares equal to "", so an unset ZipFile also takes
                    ' the Else branch.
                    If Not mstrZipFile = "" Then
                        Success = Compress(marFiles, mstrZipFile)
                    Else
                        AddLog("ERR: " & ZIP_ERR_NO_COMPRESSED_FILE)
                        Throw New Exception("Es wurde keine Zieldatei angegeben!", New Exception(ZIP_ERR_NO_COMPRESSED_FILE))
                    End If
                Else
                    AddLog("ERR: " & ZIP_ERR_NO_FILES_TO_COMPRESS)
                    Throw New Exception("Es wurden keine Dateien zum Komprimieren angegeben!", New Exception(ZIP_ERR_NO_FILES_TO_COMPRESS))
                End If
            Else

                AddLog("ERR: " & ZIP_ERR_NO_FILES_TO_COMPRESS)
                Throw New Exception("Es wurden keine Dateien zum Komprimieren angegeben!", New Exception(ZIP_ERR_NO_FILES_TO_COMPRESS))
            End If

        Catch ex As Exception
            ' The validation exceptions thrown above are caught here too, so they are logged a
            ' second time, with their stack trace, before being rethrown.
            AddLog("ERR: " & ex.Message)
            AddLog("Trace: " & Environment.NewLine)
            AddLog(ex.StackTrace)
            Throw ex
        End Try
        Return Success
    End Function

    ''' <summary>
    ''' Uses ZipFile as the archive; a Nothing Destinationfolder raises NullReferenceException,
    ''' which is logged and rethrown like the checks below.
    ''' </summary>
    Function DeCompress(ByVal Destinationfolder As String) As Boolean
        Dim Success As Boolean = False
        Try
            If Not mstrZipFile = "" Then
                If Destinationfolder.Length Then
                    ' The private overload creates the folder when it does not exist.
                    Success = DeCompress(mstrZipFile, Destinationfolder)
                Else
                    AddLog("ERR: " & ZIP_ERR_NO_DIRECTORY)
                    Throw New Exception("Es wurde keine Zieldatei angegeben!", New Exception(ZIP_ERR_NO_COMPRESSED_FILE))
                End If
            Else
                AddLog("ERR: " & ZIP_ERR_NO_COMPRESSED_FILE)
                Throw New Exception("Es wurde keine Zieldatei angegeben!", New Exception(ZIP_ERR_NO_COMPRESSED_FILE))
            End If
        Catch ex As Exception
            AddLog("ERR: " & ex.Message)
            AddLog("Trace: " & Environment.NewLine)
            AddLog(ex.StackTrace)
            Throw ex
        End Try
        Return Success
    End Function
#End Region
#Region "Private"

    ''' <summary>
    ''' Creates ZipFile, writes each listed file as one entry in list order and returns True once
    ''' the list has been walked, even if some files were skipped after an error. Order: ask about
    ''' an existing archive, create it, total the input sizes (GetGesamtSize can set the abort
    ''' flag), then stream each file in chunks whose size adapts to read time. Errors outside a
    ''' single file are logged and rethrown only when AbortOnError is True; otherwise False is
    ''' returned.
    ''' </summary>
    Private Function Compress(ByRef arFiles As ArrayList, ByVal ZipFile As String) As Boolean
        Dim Success As Boolean = False
        Dim lngActCount As Long = 0
        Dim lngGesamtSize As Long = 0
        Dim lngComprSize As Long = 0
        ' Starts as Yes (0); if no Message handler changes it, an existing archive is deleted.
        Dim UserResponse As eZipUserResponse

        Dim afInfo As IO.FileInfo = Nothing
        Dim ZStream As ZipOutputStream = Nothing
        Dim ZipEntry As ZipEntry = Nothing
        Dim ZFilestream As IO.FileStream = Nothing
        Dim RelativZipPath As String = ""
        Dim ZipSizeAct As Long = 0
        ' Current read-buffer size in bytes, starting at 1024 and moving in 1024-byte steps.
        Dim intSpeed As Long = 1024
        Try
            AddLog("Compressing: " & ZipFile)
            RaiseEvent StartProgress(eZipMethod.Compress)
            AddLog("  Prüfe ob Datei existiert")
            If IO.File.Exists(ZipFile) Then
                AddLog(ZIP_ERR_FILE_EXIST & ": " & ZipFile)
                RaiseEvent Message(ZipFile, ZIP_ERR_FILE_EXIST, UserResponse) '"Datei bereits vorhanden, soll archiv überschrieben werden?")

                AddLog("    -->User: " & UserResponse)
                If UserResponse = eZipUserResponse.Abort Then
                    mblnAbort = True
                ElseIf UserResponse = eZipUserResponse.Yes Then
                    AddLog("    -->" & ZIP_ERR_FILE_EXIST & " Try to Delete: " & ZipFile)
                    IO.File.Delete(ZipFile)
                End If
            Else
                AddLog("    Datei nicht vorhanden, kann erstellt werden.")
            End If
            If Not mblnAbort Then

                AddLog("  Erstelle Datei " & ZipFile)

                ' The ZipOutputStream wraps the new file and is disposed in Finally on every path.
                ZStream = New ZipOutputStream(IO.File.Create(ZipFile))
                ZStream.SetLevel(mintCompressionLevel)

                AddLog("  Berechne Größe der zu komprimierenden Dateien(" & arFiles.Count & ")")
                ' GetGesamtSize walks marFiles, which is the same list as arFiles when called from
                ' the public Compress.
                lngGesamtSize = GetGesamtSize(arFiles)
                AddLog("    Gesamtgröße: " & GetReadableFullSize(lngGesamtSize) & " (" & lngGesamtSize & "byte)")

                ' Exit Function inside Try still runs Finally and returns the function's default
                ' False; the archive created above remains on disk.
                If mblnAbort Then
                    'Userabbruch
                    AddLog("  ->User: " & ZIP_USER_ABORT)
                    Exit Function
                End If

                lngActCount = 0
                ZStream.Password = mstrPW
                For Each filetozip As String In arFiles
                    Try
                        afInfo = New System.IO.FileInfo(filetozip)

                        lngActCount += 1
                        ' Percent is based on the file count and is raised before the file is
                        ' written: with 4 files the calls report 25, 50, 75 and 100. The
                        ' compressed size reported is lngComprSize, taken from ZStream.Length
                        ' after the previous file, so it is 0 on the first call.
                        RaiseEvent Progress((lngActCount * 100) / arFiles.Count, "", GetReadableFullSize(lngComprSize), lngGesamtSize, lngComprSize, eZipMethod.Compress, mblnAbort)


                        If mblnAbort Then
                            'Userabbruch
                            AddLog("->User: " & ZIP_USER_ABORT)
                            Exit Function
                        End If


                        ' Opened before the entry is added so the entry size can be taken from it;
                        ' a failure here falls to the per-file Catch and the file is skipped.
                        ZFilestream = IO.File.OpenRead(afInfo.FullName)

                        If Not mblnSaveOriginalPath Then
                            'relativen Pfad speichern
                            If mstrOriginalPath.Length = 0 Then
                                ' Falls back to the first file's folder, and the field keeps that
                                ' value for the rest of this run and for later runs.
                                mstrOriginalPath = afInfo.Directory.FullName
                            End If
                            ' Replace removes every case-sensitive occurrence of the base path,
                            ' and a file outside it keeps its full path. Example: base C:\a and
                            ' file C:\a\b\y.txt give \b\y.txt, trimmed below to b\y.txt.
                            RelativZipPath = afInfo.FullName.Replace(mstrOriginalPath, "")
                            If RelativZipPath.StartsWith("\") Or RelativZipPath.StartsWith("/") Then
                                RelativZipPath = RelativZipPath.Substring(1)
                            End If
                        Else
                            'nicht relativen Pfad speichern
                            RelativZipPath = afInfo.FullName
                            AddLog(" Speichern der kompletten Pfadinformationen")
                        End If


                        ZipEntry = New ZipEntry(RelativZipPath)
                        ' The entry time is the moment of compression, not the file's own
                        ' timestamp.
                        ZipEntry.DateTime = Date.Now
                        ZipEntry.Size = ZFilestream.Length

                        ZStream.PutNextEntry(ZipEntry)
                        ' Starts at -1 so the While condition, true for any non-zero value, holds
                        ' on entry; the loop ends when Read returns 0.
                        Dim amount As Long = -1
                        mdblStartZip = Date.Now.ToOADate
                        While amount
                            ' A new buffer is allocated per chunk because intSpeed can change
                            ' between chunks.
                            Dim buffer(intSpeed - 1) As Byte
                            amount = ZFilestream.Read(buffer, 0, buffer.Length)
                            If amount > 0 Then
                                ZStream.Write(buffer, 0, amount)
                                ' ZipSizeAct is declared outside the file loop, so it counts the
                                ' bytes read across all files of this call.
                                ZipSizeAct += amount
                                mlngbyteZip += buffer.Length
                                ' After each chunk the buffer grows by 1024 bytes if this chunk
                                ' took longer than the previous one, and otherwise shrinks by
                                ' 1024, never below 1024. Example: at 2048, a slower chunk raises
                                ' it to 3072, while an equal or faster one drops it to 1024.
                                If mlngbyteZip >= 1024 Then

                                    If mdblLastDifference < (Date.Now.ToOADate - mdblStartZip) Then
                                        intSpeed += 1024
                                    Else
                                        intSpeed -= 1024
                                        If intSpeed < 1024 Then
                                            intSpeed = 1024
                                        End If
                                    End If
                                    ' Durations are in days because ToOADate is used; only their
                                    ' comparison matters.
                                    mdblLastDifference = Date.Now.ToOADate - mdblStartZip
                                    mdblStartZip = Date.Now.ToOADate
                                    mlngbyteZip = 0
                                End If
                                ' Percent divides the running ZipSizeAct by the current file's
                                ' length.
                                RaiseEvent FileProgress((ZipSizeAct * 100) / ZFilestream.Length, intSpeed)

                            End If
                        End While
                        ZFilestream.Close()
                        lngComprSize = ZStream.Length
                    Catch ex As Exception
                        ' Any failure on one file, including an unreadable path, is logged and the
                        ' loop moves on to the next file.
                        AddLog("Fehler bei Datei: " & afInfo.FullName & " Zugriff auf Pfad oder Datei war nicht möglich. Datei wird übersprungen")
                    End Try
                Next
                ' Finish writes the archive's central directory; Success is set only after Finish
                ' and Close succeed.
                ZStream.Finish()
                ZStream.Close()

                Success = True
            Else
                AddLog(" Benutzerbedingter Abbruch")
            End If



        Catch ex As Exception
            AddLog("ERR: " & ex.Message)
            AddLog("Trace: " & Environment.NewLine)
            AddLog(ex.StackTrace)
            If mblnShowFailure Then
                Throw ex
            End If
        Finally
            ' Runs on every path, including the early Exit Function on abort.
            If Not ZStream Is Nothing Then
                ZStream.Dispose()
                ZStream = Nothing
            End If


            ' On a user abort no EndProgress is raised, only a log line, so a handler waiting for
            ' EndProgress gets none after an abort.
            If Not Success Then
                If Not mblnAbort Then
                    If UserResponse = eZipUserResponse.Abort Then
                        RaiseEvent EndProgress(eZipSucces.Abort)
                    Else
                        RaiseEvent EndProgress(eZipSucces.Failure)
                    End If

                Else
                    AddLog("Benutzerabbruch")

                End If
            Else
                RaiseEvent EndProgress(eZipSucces.Succesful)
            End If

            afInfo = Nothing
            ZStream = Nothing
            ZipEntry = Nothing
            ZFilestream = Nothing

            GC.Collect()
        End Try
        Return Success
    End Function
    ''' <summary>
    ''' There are two passes. The first one only checks existing target files and asks the caller
    ''' about them, so an abort happens before anything is extracted. The second pass extracts
    ''' every entry but those whose overwrite the caller declined.
    ''' </summary>
    Private Function DeCompress(ByVal Zipfile As String, ByVal DestinationFolder As String) As Boolean
        Dim Success As Boolean = False
        Dim CurrentZipFile As ZipFile
        Dim fiZipEntry As IO.FileInfo
        Dim lngZipCount As Long = 0
        Dim lngZipSize As Long = 0
        Dim lngZipEntrySize As Long = 0
        Dim lngZipEntryCompressSizeSize As Long = 0

        ' Starts as Yes (0) and keeps its last value between entries: a plain answer leads to a
        ' new question at the next conflict, while an _AllFiles answer is reused for every later
        ' one.
        Dim UserRespnoseAllFiles As eZipUserResponse

        ' Names the caller declined to overwrite; the list is created only when the first one is
        ' declined.
        Dim FileNotToDecomress As ArrayList = Nothing
        Dim fastz As FastZip = Nothing

        Try
            RaiseEvent StartProgress(eZipMethod.Decompress)
            If Not (Zipfile.Length = 0) Then
                If IO.File.Exists(Zipfile) Then
                    CurrentZipFile = New ZipFile(Zipfile)
                    RaiseEvent Progress(0, "Prüfe Archive", "", 0, New IO.FileInfo(Zipfile).Length, eZipMethod.prepare, mblnAbort)
                    ' An empty folder is not created here; the public overload rejects it before
                    ' this point.
                    If Not DestinationFolder.Length = 0 Then
                        If Not IO.Directory.Exists(DestinationFolder) Then
                            AddLog("Create Destinationfolder")
                            IO.Directory.CreateDirectory(DestinationFolder)
                            AddLog("Create Destinationfolder ... complete")
                        Else
                            AddLog("Destinationfolder exist")
                        End If
                    End If

                    AddLog("Decompress Files to " & DestinationFolder)
                    CurrentZipFile.Password = mstrPW
                    For Each Zentry As ZipEntry In CurrentZipFile
                        lngZipCount += 1
                        ' Sum of compressed sizes, used in the second pass as the denominator of
                        ' the extraction percentage.
                        lngZipSize += Zentry.CompressedSize
                        lngZipEntrySize += CurrentZipFile.Count

                        ' Used only for its Name, the last path segment, in log lines and
                        ' Progress.
                        fiZipEntry = New IO.FileInfo(Zentry.Name)

                        AddLog("-" & DestinationFolder & "\" & fiZipEntry.Name)
                        ' Conflicts are checked where the entry is written, with its folder in the
                        ' archive below DestinationFolder.
                        If IO.File.Exists(DestinationFolder & "\" & Zentry.Name) Then
                            AddLog("-- " & ZIP_ERR_FILE_EXIST & ":" & DestinationFolder & "\" & Zentry.Name)
                            ' Only an answer without _AllFiles leads to a new question.
                            If Not (UserRespnoseAllFiles = eZipUserResponse.Abort_AllFiles Or UserRespnoseAllFiles = eZipUserResponse.No_AllFiles Or UserRespnoseAllFiles = eZipUserResponse.Retry_AllFiles Or UserRespnoseAllFiles = eZipUserResponse.Yes_AllFiles) Then
                                RaiseEvent Message(Zentry.Name, ZIP_ERR_FILE_EXIST, UserRespnoseAllFiles) '"Datei bereits vorhanden, soll diese Überschrieben werden?")

                            End If
                            AddLog("->User: " & UserRespnoseAllFiles & "(" & DestinationFolder & "\" & Zentry.Name & ")")
                            Select Case UserRespnoseAllFiles
                                ' Yes, Yes_AllFiles, Retry and Retry_AllFiles record nothing, so
                                ' the entry is extracted in the second pass as if there were no
                                ' conflict.
                                Case eZipUserResponse.Yes

                                ' Abort only sets the flag; the loop still visits the remaining
                                ' entries, and may still ask about them, before the check after
                                ' the loop.
                                Case eZipUserResponse.Abort
                                    mblnAbort = True
                                Case eZipUserResponse.Abort_AllFiles
                                    mblnAbort = True
                                Case eZipUserResponse.No
                                    If FileNotToDecomress Is Nothing Then
                                        FileNotToDecomress = New ArrayList
                                    End If
                                    FileNotToDecomress.Add(Zentry.Name)

                                Case eZipUserResponse.No_AllFiles
                                    If FileNotToDecomress Is Nothing Then
                                        FileNotToDecomress = New ArrayList
                                    End If
                                    FileNotToDecomress.Add(Zentry.Name)
                                Case Else

                            End Select
                        End If

                        ' Prepare-phase percent by entry count: entry 3 of 12 gives 25.
                        RaiseEvent Progress((lngZipCount * 100) / CurrentZipFile.Count, fiZipEntry.Name, fiZipEntry.Name, 0, 0, eZipMethod.prepare, mblnAbort)


                    Next
                    ' Exit Function skips all extraction and returns False; Finally then raises
                    ' EndProgress(Abort).
                    If mblnAbort Then
                        Exit Function
                    End If
                    fastz = New FastZip
                    For Each Zentry As ZipEntry In CurrentZipFile
                        ' Percent of compressed bytes handled before this entry: with entries of
                        ' 300 and 700 compressed bytes the calls report 0 and 30. If every entry
                        ' has compressed size 0, 0 * 100 / 0 is Double NaN rather than an
                        ' exception.
                        RaiseEvent Progress((lngZipEntryCompressSizeSize * 100) / lngZipSize, Zentry.Name, CurrentZipFile.Name, Zentry.Size, Zentry.CompressedSize, eZipMethod.Decompress, mblnAbort)


                        If mblnAbort Then
                            Exit Function
                        End If

                        Dim info As New IO.FileInfo(Zentry.Name)

                        fastz.Password = mstrPW

                        ' Entry names that resolve outside DestinationFolder, for example
                        ' ..\x.txt, are logged and not written.
                        If Not IsInsideFolder(DestinationFolder, DestinationFolder & "\" & Zentry.Name) Then
                            AddLog(ZIP_ERR_ITEM_UNKNOWN & ":" & Zentry.Name)
                        ElseIf Zentry.IsDirectory Then
                            IO.Directory.CreateDirectory(DestinationFolder & "\" & Zentry.Name)
                        ElseIf Not FileNotToDecomress Is Nothing AndAlso FileNotToDecomress.Contains(Zentry.Name) Then
                            ' Declined in the check pass: the existing file stays.

                        ElseIf Zentry.IsFile Then
                            Try
                                ' The target is DestinationFolder itself, since info.Name has no
                                ' folder part; ExactEntryFilter limits this call to the one entry,
                                ' and each call reads the archive again.
                                fastz.ExtractZip(Zipfile, New IO.FileInfo(DestinationFolder & "\" & info.Name).Directory.ToString, ExactEntryFilter(Zentry.Name))

                            Catch ex As Exception
                                Throw ex
                            End Try
                        Else
                            AddLog(ZIP_ERR_ITEM_UNKNOWN & ":" & Zentry.Name)

                        End If
                        ' Added whether the entry was written, skipped or declined, so the next
                        ' percentage counts it.
                        lngZipEntryCompressSizeSize += Zentry.CompressedSize
                    Next
                    ' Reached once the loop finishes; skipped or outside entries do not make the
                    ' result False.
                    Success = True
                Else
                    AddLog(ZIP_ERR_FILE_DONT_EXIST & ":" & Zipfile)
                    ' A missing archive throws only with AbortOnError; otherwise the method
                    ' returns False and EndProgress reports Failure.
                    If mblnShowFailure Then
                        Throw New Exception("Datei nicht vorhanden (" & Zipfile & ")", New Exception(ZIP_ERR_FILE_DONT_EXIST))
                    End If
                End If
            Else
                AddLog(ZIP_ERR_FILE_DONT_EXIST & ":" & Zipfile)
                If mblnShowFailure Then
                    Throw New Exception("Datei nicht vorhanden (" & Zipfile & ")", New Exception(ZIP_ERR_FILE_DONT_EXIST))
                End If
            End If
        Catch ex As Exception
            AddLog("ERR: " & ex.Message)
            AddLog("Trace: " & Environment.NewLine)
            AddLog(ex.StackTrace)
            If mblnShowFailure Then
                Throw ex
            End If

        Finally
            ' EndProgress reports Abort whenever the flag is set, even if it was set before this
            ' call.
            If Not mblnAbort Then
                If Success Then
                    RaiseEvent EndProgress(eZipSucces.Succesful)
                Else
                    RaiseEvent EndProgress(eZipSucces.Failure)
                End If
            Else
                RaiseEvent EndProgress(eZipSucces.Abort)
            End If

            CurrentZipFile = Nothing
            fiZipEntry = Nothing
            FileNotToDecomress = Nothing
            fastz = Nothing
            GC.Collect()
        End Try
        Return Success
    End Function
    ''' <summary>
    ''' Variant of the private DeCompress limited to the names in FilelistToDecompress, compared
    ''' with ArrayList.Contains, so they must match entry names exactly, including case and
    ''' separator. It takes the archive path directly rather than ZipFile. A missing archive or an
    ''' empty or Nothing list is only logged, never thrown; only exceptions reach the AbortOnError
    ''' check.
    ''' </summary>
    Public Function DeCompressFiles(ByVal Zipfile As String, ByVal Destinationfolder As String, ByVal FilelistToDecompress As ArrayList) As Boolean
        Dim Success As Boolean = False
        Dim CurrentZipFile As ZipFile
        Dim fiZipEntry As IO.FileInfo
        Dim lngZipCount As Long = 0
        Dim lngZipSize As Long = 0
        Dim lngZipEntrySize As Long = 0
        Dim lngZipEntryCompressSizeSize As Long = 0

        Dim UserRespnoseAllFiles As eZipUserResponse

        Dim FileNotToDecomress As ArrayList = Nothing
        Dim fastz As FastZip = Nothing

        Try
            RaiseEvent StartProgress(eZipMethod.Decompress)
            If Not FilelistToDecompress Is Nothing Then
                ' Count converts to Boolean, so an empty list is logged like a Nothing one.
                If FilelistToDecompress.Count Then
                    If Not (Zipfile.Length = 0) Then
                        If IO.File.Exists(Zipfile) Then
                            CurrentZipFile = New ZipFile(Zipfile)
                            RaiseEvent Progress(0, "Prüfe Archive", "", 0, New IO.FileInfo(Zipfile).Length, eZipMethod.prepare, mblnAbort)
                            If Not Destinationfolder.Length = 0 Then
                                If Not IO.Directory.Exists(Destinationfolder) Then
                                    AddLog("Create Destinationfolder")
                                    IO.Directory.CreateDirectory(Destinationfolder)
                                    AddLog("Create Destinationfolder ... complete")
                                Else
                                    AddLog("Destinationfolder exist")
                                End If
                            End If

                            AddLog("Decompress Files to " & Destinationfolder)
                            For Each Zentry As ZipEntry In CurrentZipFile

                                ' Entries not listed are neither counted nor asked about.
                                If FilelistToDecompress.Contains(Zentry.Name) Then
                                    lngZipCount += 1
                                    lngZipSize += Zentry.CompressedSize
                                    lngZipEntrySize += CurrentZipFile.Count

                                    fiZipEntry = New IO.FileInfo(Zentry.Name)

                                    AddLog("-" & Destinationfolder & "\" & fiZipEntry.Name)
                                    If IO.File.Exists(Destinationfolder & "\" & Zentry.Name) Then
                                        AddLog("-- " & ZIP_ERR_FILE_EXIST & ":" & Destinationfolder & "\" & Zentry.Name)
                                        If Not (UserRespnoseAllFiles = eZipUserResponse.Abort_AllFiles Or UserRespnoseAllFiles = eZipUserResponse.No_AllFiles Or UserRespnoseAllFiles = eZipUserResponse.Retry_AllFiles Or UserRespnoseAllFiles = eZipUserResponse.Yes_AllFiles) Then
                                            RaiseEvent Message(Zentry.Name, ZIP_ERR_FILE_EXIST, UserRespnoseAllFiles) '"Datei bereits vorhanden, soll diese Überschrieben werden?")

                                        End If
                                        AddLog("->User: " & UserRespnoseAllFiles & "(" & Destinationfolder & "\" & Zentry.Name & ")")
                                        Select Case UserRespnoseAllFiles
                                            Case eZipUserResponse.Yes

                                            Case eZipUserResponse.Abort
                                                mblnAbort = True
                                            Case eZipUserResponse.Abort_AllFiles
                                                mblnAbort = True
                                            Case eZipUserResponse.No
                                                If FileNotToDecomress Is Nothing Then
                                                    FileNotToDecomress = New ArrayList
                                                End If
                                                FileNotToDecomress.Add(Zentry.Name)

                                            Case eZipUserResponse.No_AllFiles
                                                If FileNotToDecomress Is Nothing Then
                                                    FileNotToDecomress = New ArrayList
                                                End If
                                                FileNotToDecomress.Add(Zentry.Name)
                                            Case Else

                                        End Select
                                    End If

                                    ' Divides by the archive's total entry count, not the number
                                    ' selected: with 2 of 10 entries listed, the prepare phase
                                    ' ends at 20.
                                    RaiseEvent Progress((lngZipCount * 100) / CurrentZipFile.Count, fiZipEntry.Name, fiZipEntry.Name, 0, 0, eZipMethod.prepare, mblnAbort)
                                End If

                            Next
                            If mblnAbort Then
                                Exit Function
                            End If
                            fastz = New FastZip
                            For Each Zentry As ZipEntry In CurrentZipFile
                                If FilelistToDecompress.Contains(Zentry.Name) Then

                                    ' lngZipSize covers only the selected entries, so this
                                    ' percentage runs over the selection.
                                    RaiseEvent Progress((lngZipEntryCompressSizeSize * 100) / lngZipSize, Zentry.Name, CurrentZipFile.Name, Zentry.Size, Zentry.CompressedSize, eZipMethod.Decompress, mblnAbort)


                                    If mblnAbort Then
                                        Exit Function
                                    End If

                                    Dim info As New IO.FileInfo(Zentry.Name)

                                    fastz.Password = mstrPW
                                    If Not FileNotToDecomress Is Nothing AndAlso FileNotToDecomress.Contains(Zentry.Name) Then
                                        ' Declined in the check pass: the existing file stays.
                                    ElseIf IsInsideFolder(Destinationfolder, Destinationfolder & "\" & Zentry.Name) Then
                                        ' Directory entries in the list also go through ExtractZip
                                        ' here, since this method has no IsDirectory branch.
                                        fastz.ExtractZip(Zipfile, New IO.FileInfo(Destinationfolder & "\" & info.Name).Directory.ToString, ExactEntryFilter(Zentry.Name))
                                    Else
                                        AddLog(ZIP_ERR_ITEM_UNKNOWN & ":" & Zentry.Name)
                                    End If
                                    lngZipEntryCompressSizeSize += Zentry.CompressedSize
                                End If
                            Next
                            Success = True
                        Else
                            AddLog(ZIP_ERR_FILE_DONT_EXIST & ":" & Zipfile)
                        End If
                    Else
                        AddLog(ZIP_ERR_FILE_DONT_EXIST & ":" & Zipfile)
                    End If
                Else
                    AddLog(ZIP_ERR_NO_FILES_TO_DECOMPRESS & ":" & Zipfile)
                End If

            Else
                AddLog(ZIP_ERR_NO_FILES_TO_DECOMPRESS & ":" & Zipfile)
            End If
        Catch ex As Exception
            AddLog("ERR: " & ex.Message)
            AddLog("Trace: " & Environment.NewLine)
            AddLog(ex.StackTrace)
            If mblnShowFailure Then
                Throw ex
            End If

        Finally
            If Not mblnAbort Then
                If Success Then
                    RaiseEvent EndProgress(eZipSucces.Succesful)
                Else
                    RaiseEvent EndProgress(eZipSucces.Failure)
                End If
            Else
                RaiseEvent EndProgress(eZipSucces.Abort)
            End If

            CurrentZipFile = Nothing
            fiZipEntry = Nothing
            FileNotToDecomress = Nothing
            fastz = Nothing
            GC.Collect()
        End Try
        Return Success
    End Function
    ''' <summary>
    ''' Sums the byte lengths of the files in marFiles that exist, raising a prepare-phase Progress
    ''' for each. A missing file adds nothing; only with AbortOnError is it logged and asked about
    ''' through Message. Any exception is swallowed and the sum so far is returned; a Nothing
    ''' argument gives 0.
    ''' </summary>
    Private Function GetGesamtSize(ByVal arFiles As ArrayList) As Long
        Dim Size As Long = 0
        Dim ActCount As Long = 0
        ' Starts as Yes (0), so the first missing file is always asked about when AbortOnError is
        ' True.
        Dim UserResponse As eZipUserResponse
        Try
            If Not arFiles Is Nothing Then
                RaiseEvent Progress(0, "Vorbereiten der Daten", ZipFile, 0, 0, eZipMethod.prepare, mblnAbort)
                For Each File As String In marFiles
                    ActCount += 1
                    RaiseEvent Progress((ActCount * 100) / marFiles.Count, "Prüfen der zu archivirenden Daten", ZipFile, 0, 0, eZipMethod.prepare, mblnAbort)
                    If IO.File.Exists(File) Then
                        Size += New IO.FileInfo(File).Length
                    Else
                        If mblnShowFailure Then
                            AddLog(ZIP_ERR_FILE_DONT_EXIST & ": " & File)
                            ' Yes_AllFiles suppresses the questions for the remaining missing
                            ' files.
                            If Not UserResponse = eZipUserResponse.Yes_AllFiles Then
                                RaiseEvent Message(File, ZIP_ERR_FILE_DONT_EXIST, UserResponse)
                                ' Only Abort and No stop the run; the other answers,
                                ' Abort_AllFiles included, let it continue without that file's
                                ' size.
                                If UserResponse = eZipUserResponse.Abort Or UserResponse = eZipUserResponse.No Then
                                    mblnAbort = True
                                End If
                            End If
                            AddLog("->User: " & UserResponse)
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
        Return Size
    End Function
    ''' <summary>
    ''' Lists the entry names of any archive path, ignoring the ZipFile property, between
    ''' StartProgress and EndProgress. It returns an empty list rather than Nothing when the archive
    ''' is missing or has no entries. A failure to open it is wrapped in a new exception, and every
    ''' exception is logged and rethrown whatever AbortOnError says, with EndProgress(Failure) still
    ''' raised from Finally.
    ''' </summary>
    <System.ComponentModel.Description("Ausgeben einer Liste aller vorhandenen Dateien im Archiv")> _
    Function Browse(ByVal Zipfile As String) As ArrayList
        Dim marLocalFiles As ArrayList = Nothing
        Dim ZipStream As ZipFile = Nothing
        Dim Success As eZipSucces = eZipSucces.Failure
        Try
            RaiseEvent StartProgress(eZipMethod.browse)
            If Not Zipfile.Length = 0 Then
                If IO.File.Exists(Zipfile) Then
                    Try
                        ZipStream = New ZipFile(Zipfile)

                    Catch ex As Exception
                        Success = eZipSucces.Failure
                        Throw New Exception("Archivedatei konnte nicht geöffnet werden!", ex)
                    End Try

                    For Each Zentry As ZipEntry In ZipStream
                        ' The list is created lazily; Finally supplies an empty one when nothing
                        ' was added.
                        If marLocalFiles Is Nothing Then
                            marLocalFiles = New ArrayList
                        End If
                        marLocalFiles.Add(Zentry.Name)
                    Next
                    Success = eZipSucces.Succesful
                Else
                    AddLog(ZIP_ERR_FILE_DONT_EXIST & ":" & Zipfile)
                    Success = eZipSucces.Failure
                End If
            Else
                AddLog(ZIP_ERR_FILE_DONT_EXIST & ":" & Zipfile)
                Success = eZipSucces.Failure
            End If
        Catch ex As Exception
            AddLog("---")
            AddLog("Fehler: ")
            AddLog(ex.Message)
            AddLog(ex.StackTrace)
            AddLog("---")
            Success = eZipSucces.Failure
            Throw ex
        Finally
            If marLocalFiles Is Nothing Then
                marLocalFiles = New ArrayList
            End If
            RaiseEvent EndProgress(Success)
        End Try
        Return marLocalFiles
    End Function
    ''' <summary>
    ''' Turns a byte count into a figure rounded to two decimals with a binary unit, dividing by
    ''' 1024 until it drops below 1024: 1536 gives 1.5 KB and 5000000 gives 4.77 MB. The number is
    ''' formatted with the current culture, so the decimal separator may be a comma.
    ''' </summary>
    Private Function GetReadableFullSize(ByVal size As Long) As String
        Dim fullFormatedSize As String = "N.A."
        Dim tmpsize As Double = 0
        Dim scaler As Integer = 0
        tmpsize = size
        ' A size of 0 skips the loop and yields 0 Byte; a negative size also stays at scaler 0,
        ' because the loop condition fails at once, so -5000 gives -5000 Byte.
        If tmpsize Then
            While (tmpsize = 0) Or (tmpsize >= 1024)
                tmpsize = tmpsize / 1024
                scaler += 1
            End While
        End If
        Select Case scaler
            Case 0
                fullFormatedSize = Math.Round(CDec(tmpsize), 2).ToString & " Byte"
            Case 1
                fullFormatedSize = Math.Round(CDec(tmpsize), 2).ToString & " KB"
            Case 2
                fullFormatedSize = Math.Round(CDec(tmpsize), 2).ToString & " MB"
            Case 3
                fullFormatedSize = Math.Round(CDec(tmpsize), 2).ToString & " GB"
            Case 4
                fullFormatedSize = Math.Round(CDec(tmpsize), 2).ToString & " TB"
            Case 5
                fullFormatedSize = Math.Round(CDec(tmpsize), 2).ToString & " PB"
            Case 6
                fullFormatedSize = Math.Round(CDec(tmpsize), 2).ToString & " EB"
            Case 7
                fullFormatedSize = Math.Round(CDec(tmpsize), 2).ToString & " ZB"
            Case 8
                fullFormatedSize = Math.Round(CDec(tmpsize), 2).ToString & " YB"

        End Select
        Return fullFormatedSize
    End Function
    ''' <summary>
    ''' FastZip's file filter is a ";" list of regular expressions searched in the full entry name:
    ''' anchored and escaped, it matches exactly the entry of that name.
    ''' </summary>
    Private Function ExactEntryFilter(ByVal EntryName As String) As String
        ' Example: sub/a+b.txt becomes ^sub/a\+b\.txt$. Regex.Escape leaves ";" alone, so it is
        ' escaped by hand to keep the list splitter from cutting the name in two.
        Return "^" & Text.RegularExpressions.Regex.Escape(EntryName).Replace(";", "\;") & "$"
    End Function
    ''' <summary>
    ''' Resolves both paths to absolute form, collapsing .. segments and resolving relative paths
    ''' against the current directory, then checks that the target starts with the folder plus a
    ''' separator. The trailing \ keeps C:\out from matching C:\outside\x.txt; the comparison
    ''' ignores case.
    ''' </summary>
    Private Function IsInsideFolder(ByVal Folder As String, ByVal TargetPath As String) As Boolean
        Dim basePath As String = IO.Path.GetFullPath(Folder & "\")
        Dim fullPath As String = IO.Path.GetFullPath(TargetPath)
        Return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
    End Function
    ''' <summary>
    ''' Each line is prefixed with the current date and time in the current culture's default
    ''' format; exceptions while logging are swallowed so they do not interrupt a run.
    ''' </summary>
    Private Sub AddLog(ByVal txt As String)
        Try
            If marLog Is Nothing Then
                marLog = New ArrayList
            End If
            marLog.Add(Date.Now & " " & txt)
        Catch ex As Exception

        End Try
    End Sub
#End Region
#End Region
End Class
