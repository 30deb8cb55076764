''' <summary>
''' Holds one language table of key/text rows in memory, loads it from and writes it to .lng XML
''' files, and lets the user add rows or pass the text column through the clipboard. Readfile is the
''' central loader: NewLanguageFile and CopyGermanToClipboard both go through it, and it records the
''' file it read in mstrSaveFile, which the clipboard copy later reads back. Each method that loads
''' or changes rows of the shared modtLanguage table raises LanguageHasChanged afterwards. SaveFile
''' writes whatever modtLanguage holds at that moment and returns False while no table exists.
''' </summary>
Friend Class clsLanguageEditor
	Public Event LanguageHasChanged()
	Private mstrLanguagePath As String = ""
	Private mstrSaveFile As String = ""
	Private mstrLanguageStandartPath As String = ""
	Private modtLanguage As Data.DataTable
       Public ReadOnly Property LanguageTable() As Data.DataTable
           Get
               If modtLanguage Is Nothing Then
                   modtLanguage = New Data.DataTable
               End If
               Return modtLanguage
           End Get
       End Property

       Public Function NewLanguageFile() As Data.DataTable
           Dim dt As Data.DataTable = Nothing
           Try
               ' When the standard folder has german.lng, its rows become the new language's
               ' starting text: Readfile installs them in modtLanguage, then SaveFile writes that
               ' table as englisch.lng, resolved against the current working directory, with the
               ' table name englisch.
               If IO.File.Exists(mstrLanguageStandartPath & "\german.lng") = True Then
                   ' Deutsch als standart eintragen
                   dt = Readfile(mstrLanguageStandartPath & "\german.lng")
                   If Me.SaveFile("englisch") = False Then
                       Throw New Exception("Neuanlage wird abgebrochen")
                   End If
               Else
                   ' Without a german template the new table has only the Key and realtext columns
                   ' and no rows, and nothing is written to disk.
                   dt = CreateNewLanguageTable()
               End If

           Catch ex As Exception
               Throw ex
           Finally
               ' Guarantees a non-null table even while an exception is propagating.
               If dt Is Nothing Then
                   dt = New Data.DataTable
               End If
           End Try

           ' LanguageTable festlegen
           modtLanguage = dt
           RaiseEvent LanguageHasChanged()

           Return dt
       End Function
       Public Sub AddDatensatz()
           Dim frm As frmEingabe = Nothing
           Dim dtr As DataRow
           Try
               If Not modtLanguage Is Nothing Then
                   frm = New frmEingabe
                   ' The dialog closes itself without being disposed, so ShowDialog returns with
                   ' all rows saved so far, even after Abbrechen.
                   frm.ShowDialog()
                   ' Copies by column position, so the dialog's txt and lang columns land in the
                   ' first two columns of the language table, whatever those are named.
                   For Each er As DataRow In frm.Eingaben.Rows
                       dtr = modtLanguage.NewRow
                       dtr(0) = er(0)
                       dtr(1) = er(1)
                       modtLanguage.Rows.Add(dtr)
                   Next

                   RaiseEvent LanguageHasChanged()
               End If
           Catch ex As Exception
               Throw ex
           End Try
       End Sub
       Public Sub CopyGermanToClipboard()
           Dim str As String
           Try
               str = ""
               ' Reads the rows from the file last loaded, not from the in-memory table; because
               ' Readfile also installs its result, modtLanguage is replaced by the file contents
               ' and LanguageHasChanged fires.
               For Each rw As DataRow In Readfile(mstrSaveFile).Rows
                   ' Rows with empty text are left out, so the copied line count can be lower than
                   ' the table's row count.
                   If rw(1).ToString.Length <> 0 Then
                       ' Only texts starting with % have their line breaks escaped as <newline>;
                       ' other multi-line texts spread over several clipboard lines.
                       If rw(1).ToString.Substring(0, 1) <> "%" Then
                           str = str & rw(1) & Environment.NewLine
                       Else
                           str &= rw(1).ToString.Replace(Environment.NewLine, "<newline>") & Environment.NewLine
                       End If

                   End If
               Next
               Clipboard.SetText(str, TextDataFormat.UnicodeText)
           Catch ex As Exception
               Throw ex
           End Try
       End Sub
       Public Sub CopyLanguagedFromClipboard()
           Dim str As String = ""
           Dim cSplit As Char
           ' A Char keeps only the first character of NewLine, so every piece after the first
           ' still starts with the rest of NewLine (the LF of CRLF), which the Substring strips.
           cSplit = Environment.NewLine
           Try
               str = Clipboard.GetText
               ' The copy ends every row with NewLine; the last one starts no further line.
               If str.EndsWith(Environment.NewLine) Then str = str.Substring(0, str.Length - Environment.NewLine.Length)
               If Not modtLanguage Is Nothing Then
                   ' Texts are assigned by position only when the piece count equals the row
                   ' count; otherwise no row changes, yet the event below still fires.
                   If modtLanguage.Rows.Count = str.Split(cSplit).Length Then
                       For i As Integer = 0 To str.Split(cSplit).Length - 1
                           If i = 0 Then
                               modtLanguage.Rows(i).Item(1) = str.Split(cSplit)(i).ToString.Replace("<newline>", Environment.NewLine)
                           Else
                               ' Example with CRLF: A, CR LF, B, CR LF is trimmed to A, CR LF, B,
                               ' splits on CR into A and LF B, and Substring(1) turns the second
                               ' piece into B; where NewLine is a single character, Substring(0)
                               ' keeps the piece whole.
                               modtLanguage.Rows(i).Item(1) = str.Split(cSplit)(i).ToString.Replace("<newline>", Environment.NewLine).Substring(Environment.NewLine.Length - 1)
                           End If
                       Next
                   End If
                   RaiseEvent LanguageHasChanged()
               End If
           Catch ex As Exception
               Throw ex
           End Try
       End Sub

	''' <summary>
	''' Finally always installs the result, an empty table on failure, and raises
	''' LanguageHasChanged; the error then goes on to the caller.
	''' </summary>
	Public Function Readfile(ByVal str As String) As Data.DataTable
           Dim infLanguage As IO.FileInfo
           Dim dtR As New Data.DataTable
           Try
               infLanguage = New IO.FileInfo(str)
               If infLanguage.Exists = True Then

                   ' Datei auslesen
                   Dim dSet As New DataSet("Languages")

                   dSet.ReadXml(str)

                   ' ReadXml builds one table per repeated element kind, so a file with any other
                   ' structure, or none, is refused.
                   If dSet.Tables.Count <> 1 Then
                       Throw New Exception("Keine standart WELROLOR languagefile")
                   Else
                       dtR = dSet.Tables.Item(0)
                       ' Drops the last four characters of the name, e.g. german.lng gives german;
                       ' a name shorter than four characters makes Substring throw.
                       dtR.TableName = infLanguage.Name.Substring(0, infLanguage.Name.Length - 4)
                       ' Only a file actually read is recorded here; the fallbacks below reach
                       ' this line through recursion, so mstrSaveFile then points into the
                       ' standard folder.
                       mstrSaveFile = infLanguage.FullName
                   End If
               ElseIf mstrLanguageStandartPath <> "" Then
                   ' Prüfung ob der Standartpfad die gesuchte datei hat.
                   infLanguage = New IO.FileInfo(mstrLanguageStandartPath & "\" & infLanguage.Name)
                   If infLanguage.Exists = True Then
                       ' The recursive call installs the table and raises the event itself, and
                       ' the outer Finally does so again, so subscribers see two notifications.
                       dtR = Readfile(infLanguage.FullName)
                       If IO.Directory.Exists(mstrLanguageStandartPath) = True Then
                           ' Puts an overwriting copy of the standard file at the requested path,
                           ' so the next call finds it there directly.
                           IO.File.Copy(infLanguage.FullName, str, True)
                       End If
                   Else
                       infLanguage = New IO.FileInfo(mstrLanguageStandartPath & "\german.lng")
                       If infLanguage.Exists = True Then
                           ' A german fallback is read but not copied to the requested path.
                           dtR = Readfile(infLanguage.FullName)
                       Else
                           Throw New Exception("Sprachdatei konnte nicht gefunden werden." & Environment.NewLine & "Auch die standart Sprache konnte nicht ermittelt werden.")
                       End If
                   End If

               Else
                   Throw New Exception("Sprachdatei konnte nicht gefunden werden!" & Environment.NewLine & "Zudem wurde kein standartpfad für Sprachdateien angegeben.")
               End If

           Catch ex As Exception
               Throw ex
           Finally
               If dtR Is Nothing Then
                   dtR = New Data.DataTable
               End If
               modtLanguage = dtR
               RaiseEvent LanguageHasChanged()
           End Try
           Return dtR
	End Function
       Public Function SaveFile(ByVal str As String) As Boolean
           Dim InfoFile As IO.FileInfo
           Dim blnPruef As Boolean = False

           Try
               If modtLanguage Is Nothing = False Then
                   If str.Length = 0 Then
                       Return False
                   End If


                   ' The .lng suffix is added unless the name is longer than four characters and
                   ' already ends in it; e.g. englisch becomes englisch.lng, and .lng alone
                   ' becomes .lng.lng.
                   If str.Length > 4 Then
                       If str.Substring(str.Length - 4) = ".lng" Then
                           blnPruef = True
                       End If
                   End If
                   If blnPruef = False Then
                       str &= ".lng"
                   End If

                   InfoFile = New IO.FileInfo(str)

                   ' The table name written into the XML is the file name without .lng, matching
                   ' what Readfile assigns when reading.
                   modtLanguage.TableName = InfoFile.Name.Substring(0, InfoFile.Name.Length - 4)
                   modtLanguage.WriteXml(InfoFile.FullName)

                   Return True
               End If
           Catch ex As Exception
               Throw ex
           End Try
           Return False
       End Function
       Private Function CreateNewLanguageTable() As Data.DataTable

           Dim _Language As New DataTable("Text")
           With _Language
               .Columns.Add("Key", GetType(String))
               .Columns.Add("realtext", GetType(String))
           End With

           Return _Language
       End Function

       Public Sub New(ByVal pfad As String, ByVal standartPath As String)
           mstrLanguagePath = pfad
           ' standartPath is the folder searched for german.lng and for fallback copies of missing
           ' language files.
           mstrLanguageStandartPath = standartPath
       End Sub
End Class
