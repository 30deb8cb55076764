' Fetches HTTP resources either into a local file or into memory, and reports each stage through
' the progress event. DownloadviaHTTP streams the response body to disk in 1024-byte chunks. The
' two GetHTTPSite overloads add query arguments to the URL and read the page. One returns raw
' chunks or split lines in an ArrayList, and the other returns the whole text as one string. Every
' status update goes through sendProgress, which derives a percentage before raising the event.
' The shared Replace helpers swap a fixed set of characters to and from the markers listed in
' them.
Imports System.Net
Imports System.IO

Public Class clsHTTP
#Region "Events"
    ''' <summary>
    ''' Subscribers receive value and maximum as passed to sendProgress, plus the percentage derived
    ''' from them; maximum is either 100 for fixed stages or the byte count reported by the server.
    ''' </summary>
    Public Event progress(ByVal value As Integer, ByVal maximum As Integer, ByVal Percent As Double, ByVal text As String)
#End Region

    <System.ComponentModel.Description("Herunterladen von Daten aus dem Internet oder Netzwerk per HTTP Protokoll"), System.ComponentModel.Category("HTTP")> _
    Public Function DownloadviaHTTP(ByVal sUrl As String, ByVal localFile As String, ByVal LocalFolder As String) As String
        Dim objResponse As HttpWebResponse
        Dim readStream As BinaryReader
        Dim writeStream As BinaryWriter
        ' The array bounds give 1025 elements, but each read fills at most chunkSize (1024) of
        ' them.
        Dim inBuffer(1024) As [Byte]
        Dim FStream As System.IO.FileStream
        Dim byteCount As Integer
        Dim fileLen As Integer
        Const chunkSize As Integer = 1024
        sendProgress(0, 100, "Download Datei " & localFile)
        Try
            sendProgress(0, 100, "Bereite Download vor... " & localFile)
            ' GetResponse sends the request, so server failures surface here; a WebException
            ' matches neither specific Catch and is rethrown by the general one.
            objResponse = CType(DirectCast(HttpWebRequest.Create(sUrl), HttpWebRequest).GetResponse(), HttpWebResponse)
            ' ContentLength is -1 when the server sends no length, so the reported maximum and
            ' percentage then come out negative.
            sendProgress(0, CInt(objResponse.ContentLength), "Download Datei " & localFile)
            ' DirectoryNotFoundException derives from IOException, so this is rewrapped as an "IO
            ' Fehler" exception by the second Catch.
            If Not System.IO.Directory.Exists(LocalFolder) Then Throw New IO.DirectoryNotFoundException("Pfad " & LocalFolder & " nicht gefunden!")
            ' FileMode.Create replaces any existing file of that name.
            FStream = New System.IO.FileStream(LocalFolder & "\" & localFile, System.IO.FileMode.Create)
            readStream = New System.IO.BinaryReader(objResponse.GetResponseStream())
            writeStream = New IO.BinaryWriter(FStream)
            fileLen = 0
            ' Read returns 0 only at end of stream, so the last pass writes nothing and repeats
            ' the final total. For a 2500-byte body read in full chunks, progress values are 1024,
            ' 2048, 2500, 2500.
            Do
                byteCount = readStream.Read(inBuffer, 0, chunkSize)
                writeStream.Write(inBuffer, 0, byteCount)
                fileLen += byteCount
                sendProgress(fileLen, CInt(objResponse.ContentLength), "Download Datei " & localFile)
            Loop While byteCount <> 0
            FStream.Close()
            readStream.Close()
            writeStream.Close()
            Return LocalFolder & "\" & localFile
        Catch ex As HttpListenerException
            Throw New Exception("HTTP Fehler: " & ex.Message, ex)
        Catch ex As IO.IOException
            Throw New Exception("IO Fehler: " & ex.Message, ex)
        Catch ex As Exception
            Throw ex
        Finally
            ' Runs on success and on failure, so the file handle and response are released even
            ' when writing or reading throws.
            If FStream IsNot Nothing Then FStream.Close()
            If objResponse IsNot Nothing Then objResponse.Close()
            objResponse = Nothing
            readStream = Nothing
            writeStream = Nothing
            FStream = Nothing
        End Try
    End Function

    <System.ComponentModel.Description("Auslesen einer Website"), System.ComponentModel.Category("HTTP")> _
    Public Function GetHTTPSite(ByVal sUrl As String, ByVal parameter As ArrayList, ByVal Readable As Boolean) As ArrayList
        Dim sQuery As String = ""
        Dim WS As New System.Net.WebClient
        Dim responseStream As IO.Stream
        Dim max As Integer = 0
        Dim count As Integer
        Dim b(1024) As [Byte]
        Dim pos As Integer = 0
        Dim FileContent As ArrayList = Nothing
        Dim FileContentCorrected As ArrayList = Nothing
        Dim tZeile As String = ""

        Try
            If parameter IsNot Nothing Then
                ' Items are joined as they stand, with no escaping; {"a=1","b=2"} yields
                ' "?a=1&b=2".
                For Each ln As String In parameter
                    If sQuery = "" Then
                        sQuery = "?" & ln
                    Else
                        sQuery &= "&" & ln
                    End If
                Next
            End If
            sendProgress(0, 100, "Verbinden mit" & sUrl)
            responseStream = WS.OpenRead(sUrl & sQuery)
            sendProgress(0, 100, "ermittel Daten....")
            Do
                count = responseStream.Read(b, 0, 1024)
                If FileContent Is Nothing Then FileContent = New ArrayList
                ' byteToString converts the whole buffer, and Substring keeps only the count bytes
                ' just read. Each byte becomes one character, so a multibyte character is split
                ' into several characters.
                If count > 0 Then FileContent.Add(byteToString(b).Substring(0, count))
                pos += count
                Try
                    ' Network streams usually cannot report Length; the error is swallowed and max
                    ' stays 0.
                    max = CInt(responseStream.Length)
                Catch ex As Exception

                End Try
                sendProgress(pos, max, "empfange Daten ...")
            Loop While count <> 0
            ' Lines are rebuilt across chunk boundaries because tZeile persists between chunks. LF
            ' is dropped and CR ends a line, so "a\r\nb" gives "a" and "b", and "a\r\rb" gives an
            ' empty middle entry. If no non-LF character arrives, the result stays Nothing.
            If Readable Then
                For Each zln As String In FileContent
                    For Each c1 As Char In zln
                        If c1 <> vbLf Then
                            If FileContentCorrected Is Nothing Then FileContentCorrected = New ArrayList
                            If CStr(c1) = Environment.NewLine Or c1 = ControlChars.Cr Then
                                FileContentCorrected.Add(tZeile)
                                tZeile = ""
                            Else
                                tZeile &= CStr(c1)
                            End If
                        End If
                    Next
                Next
                ' Keeps trailing text that had no line ending.
                If tZeile.Length <> 0 Then
                    FileContentCorrected.Add(tZeile)
                    tZeile = ""
                End If
            Else
                ' The unsplit result holds raw 1024-byte-or-shorter chunks, not lines; an empty
                ' body gives an empty list.
                FileContentCorrected = FileContent
            End If
            Return FileContentCorrected
        Catch ex As Net.WebException
            Throw New Exception(ex.Message, ex)
        Catch ex As Exception
            Throw ex
        Finally
            ' Closes the stream and disposes the WebClient whether or not reading succeeded.
            If responseStream IsNot Nothing Then responseStream.Close()
            WS.Dispose()
            WS = Nothing
            responseStream = Nothing
        End Try
    End Function


    <System.ComponentModel.Description("Auslesen einer Website"), System.ComponentModel.Category("HTTP")> _
    Public Function GetHTTPSite(ByVal sUrl As String, ByVal parameter As ArrayList) As String
        Dim sQuery As String = ""
        Dim responseStream As System.IO.Stream
        Dim FileContent As String = ""
        Try
            sendProgress(0, 100, "Bereite Verbindung vor.. " & sUrl)
            If parameter IsNot Nothing Then
                For Each ln As String In parameter
                    If sQuery = "" Then
                        sQuery = "?" & ln
                    Else
                        sQuery &= "&" & ln
                    End If
                Next
            End If
            sendProgress(25, 100, "Aufrufen der Seite " & sUrl)
            ' Progress here is reported in fixed steps (0, 25, 50, 100) because the page is read
            ' in one call.
            responseStream = WebRequest.Create(sUrl & sQuery).GetResponse.GetResponseStream
            ' StreamReader decodes text using its default encoding detection, unlike the
            ' byte-per-character conversion in the other overload.
            Dim sr As New IO.StreamReader(responseStream)
            sendProgress(50, 100, "Laden der Seite " & sUrl)
            FileContent = sr.ReadToEnd
            sr.Close()
            sendProgress(100, 100, "Laden der Seite " & sUrl)
            Return FileContent
        Catch ex As System.Net.WebException
            Throw New System.Exception(ex.Message, ex)
        Catch ex As Exception
            Throw ex
        Finally
            responseStream = Nothing
        End Try
    End Function

#Region "Unterfunktionen"
    <System.Runtime.InteropServices.ComVisible(False)> _
    <System.ComponentModel.Description("Wandelt ein reelen Text in HTML um"), System.ComponentModel.Category("HTTP")> _
    Public Shared Function ReplaceNonHTML2HTML(ByVal str As String) As String
        Try
            str = str.Replace("&", "&amp")
            str = str.Replace(">", "&gt")
            str = str.Replace("<", "&lt")
            str = str.Replace("#", "%23")
            str = str.Replace(" ", "%20")
            str = str.Replace(Environment.NewLine, "<br />")
            str = str.Replace(ControlChars.Quote, "&quot")
            str = str.Replace("ä", "&auml")
            str = str.Replace("ü", "&uuml")
            str = str.Replace("ö", "&ouml")
            str = str.Replace("Ä", "&Auml")
            str = str.Replace("Ü", "&Uuml")
            str = str.Replace("Ö", "&Ouml")
        Catch ex As Exception

        End Try
        Return str
    End Function

    <System.Runtime.InteropServices.ComVisible(False)> _
    <System.ComponentModel.Description("Wandelt einen HTML text in rellen text um"), System.ComponentModel.Category("HTTP")> _
    Public Shared Function ReplaceHTML2NonHTML(ByVal str As String) As String
        Try
            str = str.Replace("&amp", "&")
            str = str.Replace("&gt", ">")
            str = str.Replace("&lt", "<")
            str = str.Replace("%23", "#")
            str = str.Replace("%20", " ")
            str = str.Replace("<br />", Environment.NewLine)
            str = str.Replace("&quot", ControlChars.Quote)
            str = str.Replace("&auml", "ä")
            str = str.Replace("&uuml", "ü")
            str = str.Replace("&ouml", "ö")
            str = str.Replace("&Auml", "Ä")
            str = str.Replace("&Uuml", "Ü")
            str = str.Replace("&Ouml", "Ö")
        Catch ex As Exception

        End Try
        Return str
    End Function


    <System.ComponentModel.Description("Wandelt ein Bytearray in ein String um"), System.ComponentModel.Category("HTTP")> _
    Private Function byteToString(ByVal buffer() As [Byte]) As String
        Dim byteString As String = ""
        Dim i As Integer
        For i = buffer.GetLowerBound(0) To buffer.GetUpperBound(0)
            byteString = byteString + Convert.ToChar(buffer(i))
        Next
        Return byteString
    End Function

    <System.ComponentModel.Description("Wirft ein Event an der Parentklasse/Form um den Benutzer zu Informieren"), System.ComponentModel.Category("HTTP")> _
    Private Sub sendProgress(ByVal value As Integer, ByVal maximum As Integer, ByVal text As String)
        ' Because value*100.0 is a Double, a zero maximum gives Infinity or NaN rather than an
        ' error; 512 of 2048 gives 25.
        On Error Resume Next
        Dim percent As Double
        percent = value * 100.0 / maximum
        RaiseEvent progress(value, maximum, percent, text)
    End Sub
#End Region
End Class
