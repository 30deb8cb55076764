Imports System.Text.RegularExpressions

Namespace Burner

    ''' <summary>
    ''' Brennt Dateien auf CD/DVD, über xorriso.
    ''' Neben den Laufwerken, die xorriso findet, steht immer ein Stellvertreter-Rekorder in der Liste: eine Abbilddatei,
    ''' die die Umgebungsvariable WELROLOR_BRENNER angibt (Standard ~/WELROLOR-Brenner.iso). Fehlt die Datei, ist kein
    ''' Medium eingelegt; eine leere Datei ist ein leeres Medium, eine schreibgeschützte ein schreibgeschütztes.
    ''' </summary>
    <System.ComponentModel.Description("Brennt Dateien auf CD/DVD")> _
    Public Class clsBurner

        ''' <summary>
        ''' Raised on the caller's thread inside Burn, just before the worker thread starts, whereas
        ''' Progressing and EndProgress are raised on that worker thread, so handlers that touch
        ''' forms must marshal to the UI thread themselves.
        ''' </summary>
        Public Event StartProgress()
        ''' <summary>
        ''' The abort argument is ByRef: a handler that sets it to True makes Brennen kill xorriso,
        ''' no further Progressing follows, and the run ends with EndProgress(True, ...).
        ''' </summary>
        Public Event Progressing(ByVal Percent As Double, ByVal State As Integer, ByVal txt As String, ByRef abort As Boolean)
        Public Event EndProgress(ByVal failed As Boolean, ByVal errMsg As String, ByVal ErrNr As Long)

        ''' <summary>
        ''' State des Progressing Ereignisses
        ''' </summary>
        Private Enum eState
            ''' <summary>
            ''' Schreiben goes with every percentage parsed from xorriso's output; Fertig goes only
            ''' with the single 100 raised after exit code 0.
            ''' </summary>
            Schreiben = 1
            Fertig = 2
        End Enum

        Private marRecorders As New ArrayList
        Private mstrRecorder As String
        ''' <summary>
        ''' Each entry is {local path, absolute target path on the medium} as built by AddFile; Burn
        ''' turns every entry into one -map pair. AddFile only appends to this list.
        ''' </summary>
        Private marFiles As New List(Of String()) ' lokale Datei, Pfad auf dem Medium
        ''' <summary>
        ''' The worker thread adds to this list while callers read it through Errors, so every
        ''' access locks the list itself.
        ''' </summary>
        Private marErrors As New List(Of String)
        Private mblnShowError As Boolean = False
        Private mblnFinalizeDisc As Boolean = False

        Public Sub New()
            marRecorders.Add(StellvertreterRekorder)
            For Each m As Match In Regex.Matches(Xorriso("-devices"), "-dev '([^']+)'")
                marRecorders.Add(m.Groups(1).Value)
            Next
            mstrRecorder = marRecorders(0)
        End Sub

        ''' <summary>
        ''' The environment variable is read on every access, so IstAbbild always compares against
        ''' the current value.
        ''' </summary>
        Private Shared ReadOnly Property StellvertreterRekorder() As String
            Get
                Dim strDatei As String = Environment.GetEnvironmentVariable("WELROLOR_BRENNER")
                If String.IsNullOrEmpty(strDatei) Then
                    strDatei = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "WELROLOR-Brenner.iso")
                End If
                Return strDatei
            End Get
        End Property

        ''' <summary>
        ''' Die Rekorder (Gerätenamen; der Stellvertreter als Pfad seiner Abbilddatei)
        ''' </summary>
        Public ReadOnly Property Recorders() As ArrayList
            Get
                Return marRecorders
            End Get
        End Property

        ''' <summary>
        ''' Accepts any string: only a value equal to StellvertreterRekorder counts as the image,
        ''' and anything else is handed to xorriso as a device name.
        ''' </summary>
        Public Property Recorder() As String
            Get
                Return mstrRecorder
            End Get
            Set(ByVal value As String)
                mstrRecorder = value
            End Set
        End Property

        ''' <summary>
        ''' An index outside Recorders makes ArrayList throw ArgumentOutOfRangeException.
        ''' </summary>
        Public Sub setRecorder(ByVal Index As Integer)
            mstrRecorder = marRecorders(Index)
        End Sub

        ''' <summary>
        ''' Zeigt Fehler des Brennvorganges in einer Meldung
        ''' </summary>
        Public Property ShowError() As Boolean
            Get
                Return mblnShowError
            End Get
            Set(ByVal value As Boolean)
                mblnShowError = value
            End Set
        End Property

        ''' <summary>
        ''' True schließt das Medium ab, sonst bleibt es für weitere Sitzungen offen
        ''' </summary>
        Public Property FinalizeDisc() As Boolean
            Get
                Return mblnFinalizeDisc
            End Get
            Set(ByVal value As Boolean)
                mblnFinalizeDisc = value
            End Set
        End Property

        ''' <summary>
        ''' Returns a copy taken under the lock, so callers can enumerate it while the worker thread
        ''' is still adding lines.
        ''' </summary>
        Public ReadOnly Property Errors() As String()
            Get
                SyncLock marErrors
                    Return marErrors.ToArray
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' Fügt eine Datei hinzu, die in den Ordner discFolder des Mediums gebrannt wird
        ''' </summary>
        Public Sub AddFile(ByVal localFile As String, Optional ByVal discFolder As String = "\")
            ' "\Daten\Sub\" becomes "Daten/Sub" and then "/Daten/Sub"; the default "\" trims to
            ' nothing, so the file lands in the root.
            Dim strOrdner As String = discFolder.Replace("\", "/").Trim("/"c)
            If strOrdner.Length Then strOrdner = "/" & strOrdner
            ' "C:\x\a.txt" with discFolder "\Daten" gives target "/Daten/a.txt": backslashes are
            ' turned into the platform separator so that GetFileName finds the last part under
            ' Mono too.
            localFile = localFile.Replace("\", IO.Path.DirectorySeparatorChar)
            marFiles.Add(New String() {localFile, strOrdner & "/" & IO.Path.GetFileName(localFile)})
        End Sub

        Private Function IstAbbild() As Boolean
            Return mstrRecorder = StellvertreterRekorder
        End Function

        Private Function Adresse() As String
            ' The stdio: prefix makes xorriso write to the image as an ordinary file instead of a
            ' drive.
            If IstAbbild() Then Return InAnfuehrungszeichen("stdio:" & mstrRecorder)
            Return InAnfuehrungszeichen(mstrRecorder)
        End Function

        Private Shared Function InAnfuehrungszeichen(ByVal str As String) As String
            ' Embedded quotes are escaped with a backslash, so a path stays a single xorriso
            ' argument.
            Return """" & str.Replace("""", "\""") & """"
        End Function

        ''' <summary>
        ''' Die Zeile "Media status" von xorriso, z.B. "is blank", "is written , is appendable", "is not present"
        ''' </summary>
        Private Function MediaStatus() As String
            ' Keeps the rest of the "Media status :" line of the -toc output; without such a line
            ' the result is empty, which DiscInserted counts as inserted and Burn as not closed.
            Dim m As Match = Regex.Match(Xorriso("-outdev " & Adresse() & " -toc"), "Media status\s*:\s*(.*)")
            Return m.Groups(1).Value
        End Function

        Public ReadOnly Property DiscInserted() As Boolean
            Get
                ' For the image only the file's existence counts, without calling xorriso, so an
                ' empty file is an inserted medium.
                If IstAbbild() Then Return IO.File.Exists(mstrRecorder)
                Return Not MediaStatus().Contains("not present")
            End Get
        End Property

        ''' <summary>
        ''' Öffnet die Schublade des Rekorders (der Stellvertreter hat keine)
        ''' </summary>
        Public Sub OpenRecorder()
            If Not IstAbbild() Then Xorriso("-outdev " & Adresse() & " -eject all")
        End Sub

        ''' <summary>
        ''' Startet das Brennen im Hintergrund; Fortschritt und Ende melden die Ereignisse.
        ''' Ohne Medium (101500000011), mit schreibgeschütztem (101500000012) oder abgeschlossenem Medium (101560000011)
        ''' wird eine Exception mit dem Code als InnerException geworfen.
        ''' </summary>
        Public Sub Burn()
            ' Cleared first, so that Errors and the final message describe only this run.
            SyncLock marErrors
                marErrors.Clear()
            End SyncLock
            ' Checks run in this order: presence, write protection (image only), then closed. Each
            ' one throws before the thread exists, so none of the events is raised.
            If Not DiscInserted Then
                Throw New Exception("Im Rekorder " & mstrRecorder & " ist kein Medium eingelegt.", New Exception("101500000011"))
            End If
            If IstAbbild() AndAlso New IO.FileInfo(mstrRecorder).IsReadOnly Then
                Throw New Exception("Das Medium im Rekorder " & mstrRecorder & " ist schreibgeschützt.", New Exception("101500000012"))
            End If
            If MediaStatus().Contains("is closed") Then
                Throw New Exception("Das Medium im Rekorder " & mstrRecorder & " ist abgeschlossen.", New Exception("101560000011"))
            End If

            ' With FinalizeDisc False and one file this builds: -abort_on FAILURE -dev "/dev/sr0"
            ' -close off -map "/home/u/a.txt" "/a.txt" -commit.
            Dim strArgs As String = "-abort_on FAILURE -dev " & Adresse() & " -close " & If(mblnFinalizeDisc, "on", "off")
            For Each arDatei As String() In marFiles
                strArgs &= " -map " & InAnfuehrungszeichen(arDatei(0)) & " " & InAnfuehrungszeichen(arDatei(1))
            Next
            strArgs &= " -commit"

            RaiseEvent StartProgress()
            Dim oThread As New Threading.Thread(Sub() Brennen(strArgs))
            ' As a background thread, the burn does not keep the application alive when it exits.
            oThread.IsBackground = True
            oThread.Start()
        End Sub

        Private Sub Brennen(ByVal strArgs As String)
            ' Shared by the output handler and the evaluation after WaitForExit.
            Dim blnAbort As Boolean = False
            Dim lngErr As Long = 0
            Try
                Using p As Process = Process.Start(XorrisoStart(strArgs))
                    ' The same handler serves stdout and stderr. Lines containing FAILURE, SORRY,
                    ' FATAL or ABORT are collected as errors, and a Nothing line marks the end of
                    ' a stream.
                    Dim Zeile As DataReceivedEventHandler =
                        Sub(sender As Object, e As DataReceivedEventArgs)
                            If e.Data Is Nothing Then Return
                            If Regex.IsMatch(e.Data, "FAILURE|SORRY|FATAL|ABORT") Then
                                SyncLock marErrors
                                    marErrors.Add(e.Data)
                                End SyncLock
                            End If
                            ' A line like "42.5% done" yields 42.5, parsed with InvariantCulture
                            ' so that the dot also works under a German culture.
                            Dim m As Match = Regex.Match(e.Data, "([0-9]+(\.[0-9]+)?)%")
                            If m.Success AndAlso Not blnAbort Then
                                RaiseEvent Progressing(Double.Parse(m.Groups(1).Value, Globalization.CultureInfo.InvariantCulture), eState.Schreiben, e.Data, blnAbort)
                                If blnAbort Then p.Kill()
                            End If
                        End Sub
                    AddHandler p.OutputDataReceived, Zeile
                    AddHandler p.ErrorDataReceived, Zeile
                    p.BeginOutputReadLine()
                    p.BeginErrorReadLine()
                    ' The parameterless WaitForExit also waits until the asynchronous output
                    ' handlers have finished.
                    p.WaitForExit()
                    lngErr = p.ExitCode
                End Using
            Catch ex As Exception
                SyncLock marErrors
                    marErrors.Add(ex.Message)
                End SyncLock
                ' For example, when xorriso cannot be started: -1 forces the failure path even
                ' though the process never gave an exit code.
                If lngErr = 0 Then lngErr = -1
            End Try

            ' An abort overrides the exit code, so even a zero exit after the kill is reported as
            ' a failure.
            If blnAbort Then
                SyncLock marErrors
                    marErrors.Add("Brennvorgang abgebrochen")
                End SyncLock
            ElseIf lngErr = 0 Then
                RaiseEvent Progressing(100, eState.Fertig, "Brennvorgang beendet", blnAbort)
                RaiseEvent EndProgress(False, "", 0)
                Return
            End If

            ' ErrNr is xorriso's exit code, or -1 after an exception.
            Dim strMsg As String = "Fehler beim Brennen auf " & mstrRecorder & ": " & String.Join(Environment.NewLine, Errors)
            ' The message box blocks the worker thread, so EndProgress is only raised after the
            ' user has closed it.
            If mblnShowError Then MsgBox(strMsg, MsgBoxStyle.Critical)
            RaiseEvent EndProgress(True, strMsg, lngErr)
        End Sub

        Private Shared Function XorrisoStart(ByVal strArgs As String) As ProcessStartInfo
            Dim psi As New ProcessStartInfo("xorriso", strArgs)
            psi.UseShellExecute = False
            psi.RedirectStandardOutput = True
            psi.RedirectStandardError = True
            Return psi
        End Function

        ''' <summary>
        ''' Führt xorriso aus und gibt seine Ausgabe (stdout und stderr) zurück
        ''' </summary>
        Private Shared Function Xorriso(ByVal strArgs As String) As String
            Using p As Process = Process.Start(XorrisoStart(strArgs))
                ' Stderr is read asynchronously while stdout is read synchronously, so that
                ' neither pipe fills up and stalls xorriso; the result is stdout followed by
                ' stderr, not interleaved.
                Dim tErr As Task(Of String) = p.StandardError.ReadToEndAsync
                Dim strAusgabe As String = p.StandardOutput.ReadToEnd
                p.WaitForExit()
                Return strAusgabe & tErr.Result
            End Using
        End Function
    End Class
End Namespace
