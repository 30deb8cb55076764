Imports WELROLOR.Language
Imports System.IO

Public Class LanguageTests
    Implements IDisposable

    ''' <summary>
    ''' A new test instance, and so a new unique temp folder, is created for every test.
    ''' </summary>
    Private ReadOnly mstrTemp As String = Path.Combine(Path.GetTempPath, "WELROLORLanguageTests" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' The controls carry their keys as Text; translation replaces each key with its text. The
    ''' label is placed inside a group box so that nested controls get translated too.
    ''' </summary>
    Private ReadOnly moForm As New Form With {.Text = "frmMain"}
    Private ReadOnly moButton As New Button With {.Text = "btnOk"}
    Private ReadOnly moLabel As New Label With {.Text = "lblInfo"}

    Public Sub New()
        ' std holds the standard language files; language is where the translated files end up, as
        ' the first test checks.
        Directory.CreateDirectory(mstrTemp & "/std")
        Directory.CreateDirectory(mstrTemp & "/language")
        ' Key and text pairs; both languages use the same keys, so switching between them works in
        ' both directions.
        SchreibeSprache("german", {"btnOk", "OK", "lblInfo", "Bitte warten", "endtext", "Wollen Sie beenden?", "frmMain", "Sprachen"})
        SchreibeSprache("englisch", {"btnOk", "OK", "lblInfo", "Please wait", "endtext", "Do you want to quit?", "frmMain", "Languages"})
        Dim grp As New GroupBox With {.Text = "grpLizenz"}
        grp.Controls.Add(moLabel)
        moForm.Controls.AddRange({moButton, grp})
    End Sub

    ''' <summary>
    ''' paare alternates key and text and must have an even length, since an odd one would index
    ''' past the end on the last pair.
    ''' </summary>
    Private Sub SchreibeSprache(name As String, paare As String())
        Dim dt As New DataTable(name)
        dt.Columns.Add("Key")
        dt.Columns.Add("realtext")
        For i As Integer = 0 To paare.Length - 1 Step 2
            dt.Rows.Add(paare(i), paare(i + 1))
        Next
        ' Writes the table to std with the extension .lng, e.g. std/german.lng, with columns Key
        ' and realtext.
        dt.WriteXml(mstrTemp & "/std/" & name & ".lng")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        moForm.Dispose()
        Directory.Delete(mstrTemp, True)
    End Sub

    <Fact>
    Public Sub TranslateWindowTakesTheStandardFileAndChangeLanguageSwitches()
        ' The paths use backslashes although the folders were made with "/", and the assertions
        ' need them to reach the same files.
        Dim oLanguage As New clsLanguage(moForm, "german", mstrTemp & "\language", mstrTemp & "\std")
        Dim strGewechselt As String = ""
        ' Stores the switch as old>new.
        AddHandler oLanguage.LanguageChanged, Sub(neu, alt) strGewechselt = alt & ">" & neu

        ' The language folder is still empty, so the texts must come from std, and afterwards
        ' german.lng must also exist in language.
        Assert.True(oLanguage.translateWindow(Nothing, False, False))
        Assert.Equal("Bitte warten", moLabel.Text)
        Assert.Equal("Sprachen", moForm.Text)
        Assert.True(File.Exists(mstrTemp & "/language/german.lng"))
        Assert.Equal("Wollen Sie beenden?", oLanguage.Translatetext("endtext"))
        ' A key that is not in the table comes back unchanged.
        Assert.Equal("unbekannt", oLanguage.Translatetext("unbekannt"))

        ' The controls now show German texts rather than keys, yet ChangeLanguage must still
        ' translate them to English and raise LanguageChanged with new and old names.
        oLanguage.ChangeLanguage("englisch")
        Assert.Equal("german>englisch", strGewechselt)
        Assert.Equal("Please wait", moLabel.Text)
        Assert.Equal("Languages", moForm.Text)
        Assert.Equal("Do you want to quit?", oLanguage.Translatetext("endtext"))
    End Sub

    <Fact>
    Public Sub TranslateWindowFromOneLanguageToAnotherAfterTheFirstTranslation()
        Dim oLanguage As New clsLanguage(moForm, "german", mstrTemp & "\language", mstrTemp & "\std")
        oLanguage.translateWindow()
        ' The second call maps the German texts back to the keys: "Bitte warten" becomes "Please
        ' wait".
        oLanguage.translateWindow(Nothing, "german", "englisch")
        Assert.Equal("Please wait", moLabel.Text)
    End Sub

    <Fact>
    Public Sub TranslateWindowKeepsListItemsThatAreNoTextOrBound()
        Dim cmbText As New ComboBox
        ' Only the string item is a key to translate; the Integer and the Version must stay as
        ' they are.
        cmbText.Items.AddRange({"lblInfo", 7, New Version(1, 2)})
        Dim cmbBound As New ComboBox
        Dim lstBound As New ListBox
        moForm.Controls.AddRange({cmbText, cmbBound, lstBound})
        ' WinForms does not let Items of a data-bound list be changed, so bound lists must keep
        ' their items.
        cmbBound.DataSource = New List(Of String) From {"lblInfo"}
        lstBound.DataSource = New List(Of String) From {"lblInfo"}

        Call New clsLanguage(moForm, "german", mstrTemp & "\language", mstrTemp & "\std").translateWindow()
        Assert.Equal({"Bitte warten", 7, New Version(1, 2)}, cmbText.Items.Cast(Of Object))
        Assert.Equal({"lblInfo"}, cmbBound.Items.Cast(Of Object))
        Assert.Equal({"lblInfo"}, lstBound.Items.Cast(Of Object))
    End Sub

    <Fact>
    Public Sub TranslateWindowWithoutAnyFileThrows()
        ' Both folders point at language, which has no french file, so the call must throw and
        ' leave the label text unchanged.
        Dim oLanguage As New clsLanguage(moForm, "french", mstrTemp & "\language", mstrTemp & "\language")
        Assert.ThrowsAny(Of Exception)(Function() oLanguage.translateWindow())
        Assert.Equal("lblInfo", moLabel.Text)
    End Sub

    <Fact>
    Public Sub EditorEditsAddsAndSavesRows()
        ' Set inside the Idle handler and checked only after ShowEdit has returned.
        Dim blnBedienbar As Boolean
        ' The timer fills in frmEingabe once it is visible: first a key with a translation, then a
        ' key with CheckBox1 cleared.
        Dim tmr As New Timer With {.Interval = 100}
        AddHandler tmr.Tick, Sub()
                                 For Each frm As frmEingabe In Application.OpenForms.OfType(Of frmEingabe).Where(Function(f) f.Visible).ToList
                                     ' Stopped before the clicks so that no further tick handles
                                     ' the same form.
                                     tmr.Stop()
                                     frm.txtstandart.Text = "infoAntivirus"
                                     frm.txtlang.Text = "Virus scanner found"
                                     frm.Button1.PerformClick()
                                     frm.txtstandart.Text = "endheader"
                                     frm.CheckBox1.Checked = False
                                     frm.Button1.PerformClick()
                                 Next
                             End Sub
        ' der Editor ist selbst modal: bedient wird er, sobald er offen ist
        Dim Bediene As EventHandler = Sub()
                                          Dim frm = Application.OpenForms.OfType(Of frmLanguageEditorlinux).FirstOrDefault
                                          If frm Is Nothing OrElse Not frm.Visible Then Return
                                          RemoveHandler Application.Idle, Bediene
                                          Dim oEditor As clsLanguageEditor = frm.GetType.GetProperty("moEditor", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(frm)
                                          ' Rows keep the file's order, so Rows(1) is lblInfo and
                                          ' its English text becomes "Wait please".
                                          oEditor.Readfile(mstrTemp & "\std\englisch.lng").Rows(1).Item(1) = "Wait please"
                                          tmr.Start()
                                          frm.NeueZeilenEingebenToolStripMenuItem.PerformClick()
                                          ' Records whether the editor is usable again after the
                                          ' input window has closed.
                                          blnBedienbar = frm.Enabled
                                          ' The private save path is set without an extension; as
                                          ' with german.lng in the next test, saving is expected
                                          ' to add .lng.
                                          frm.GetType.GetField("mstrSaveFile", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(frm, mstrTemp & "/language/englisch")
                                          frm.SprachdateiSpeichernToolStripMenuItem.PerformClick()
                                          frm.Enabled = True ' ein gesperrter Editor hielte den Test sonst auf
                                          frm.Close()
                                      End Sub
        AddHandler Application.Idle, Bediene
        ' ShowEdit blocks until Bediene closes the editor.
        Call New clsLanguage(moForm, "englisch", mstrTemp & "\language", mstrTemp & "\std").ShowEdit(mstrTemp & "\language")

        Assert.True(blnBedienbar)
        ' No form and an empty std path, so the texts can come only from the saved file in
        ' language.
        Dim oLanguage As New clsLanguage(Nothing, "englisch", mstrTemp & "\language", "")
        oLanguage.translateWindow()
        Assert.Equal("Wait please", oLanguage.Translatetext("lblInfo"))
        Assert.Equal("Virus scanner found", oLanguage.Translatetext("infoAntivirus"))
        Assert.Equal("endheader", oLanguage.Translatetext("endheader"))
    End Sub

    ''' <summary>
    ''' Opens the editor without blocking, takes its private moEditor, loads German, and pumps
    ''' messages so the grid shows the rows.
    ''' </summary>
    Private Function ZeigeEditor(ByRef oEditor As clsLanguageEditor) As frmLanguageEditorlinux
        Dim frm As New frmLanguageEditorlinux(mstrTemp & "\language", mstrTemp & "\std")
        frm.Show()
        oEditor = frm.GetType.GetProperty("moEditor", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(frm)
        oEditor.Readfile(mstrTemp & "\std\german.lng")
        Application.DoEvents()
        Return frm
    End Function

    <Fact>
    Public Sub EditorAsksToSaveOnlyChangesAndSavesToTheRightFile()
        Dim oEditor As clsLanguageEditor = Nothing
        Dim frm As frmLanguageEditorlinux = ZeigeEditor(oEditor)
        Dim fldGeaendert As Reflection.FieldInfo = frm.GetType.GetField("mblnChanged", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Try
            ' a row added with "Übernehmen" is a change
            frm.txtstandart.Text = "infoAntivirus"
            frm.txtUebersetzt.Text = "Virenscanner gefunden"
            frm.cmdrowSave.PerformClick()
            ' The four rows from the file plus the new one make five.
            Assert.Equal(5, oEditor.LanguageTable.Rows.Count)
            Assert.True(fldGeaendert.GetValue(frm))

            ' once saved, it is none any more
            frm.GetType.GetField("mstrSaveFile", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(frm, mstrTemp & "/language/german")
            frm.SprachdateiSpeichernToolStripMenuItem.PerformClick()
            Assert.True(File.Exists(mstrTemp & "/language/german.lng"))
            Assert.False(fldGeaendert.GetValue(frm))

            ' "Speichern unter" cancelled writes nothing, not even to the file chosen before
            frm.sfd.FileName = mstrTemp & "/language/vorher.lng"
            Dim strDatei As String = Nothing
            Dim tmr As New Timer With {.Interval = 100}
            AddHandler tmr.Tick, Sub()
                                     ' Any visible form other than the editor is taken to be the
                                     ' file dialog.
                                     For Each dlg As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible AndAlso f IsNot frm).ToList
                                         tmr.Stop()
                                         ' With strDatei still Nothing the dialog is cancelled;
                                         ' once it is set, the path is typed in and accepted.
                                         If strDatei Is Nothing Then
                                             dlg.CancelButton.PerformClick()
                                         Else
                                             ' the file name box shows the dialog's FileName
                                             dlg.Controls.OfType(Of ComboBox).Single(Function(c) c.Text = frm.ofd.FileName).Text = strDatei
                                             dlg.AcceptButton.PerformClick()
                                         End If
                                     Next
                                 End Sub
            tmr.Start()
            frm.SprachdateiSpeichernAlsToolStripMenuItem.PerformClick()
            Assert.False(File.Exists(mstrTemp & "/language/vorher.lng"))

            ' a file opened afterwards is saved to itself, not to the file saved before
            strDatei = mstrTemp & "/std/englisch.lng"
            tmr.Start()
            frm.SprachdateiÖffnenToolStripMenuItem.PerformClick()
            tmr.Dispose()
            ' Rows(1) is lblInfo, now with its English text.
            Assert.Equal("Please wait", oEditor.LanguageTable.Rows(1)(1))
            oEditor.LanguageTable.Rows(1)(1) = "Wait please"
            ' A plain save must write to the opened file, std/englisch.lng, while german.lng keeps
            ' "Bitte warten".
            frm.SprachdateiSpeichernToolStripMenuItem.PerformClick()
            Assert.Contains("Bitte warten", File.ReadAllText(mstrTemp & "/language/german.lng"))
            Assert.Contains("Wait please", File.ReadAllText(mstrTemp & "/std/englisch.lng"))
        Finally
            frm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub EditorShowsAndSavesTheClickedRowOfASortedGrid()
        Dim oEditor As clsLanguageEditor = Nothing
        Dim frm As frmLanguageEditorlinux = ZeigeEditor(oEditor)
        Try
            ' Sorted descending by key, lblInfo comes before frmMain, endtext and btnOk, so
            ' display row 0 is lblInfo.
            frm.DataGridView1.Sort(frm.DataGridView1.Columns(0), System.ComponentModel.ListSortDirection.Descending)
            Application.DoEvents()
            Dim rct As Drawing.Rectangle = frm.DataGridView1.GetCellDisplayRectangle(0, 0, False)
            ' OnMouseUp is protected and is invoked by reflection at a point 5 pixels inside cell
            ' 0,0.
            GetType(Control).GetMethod("OnMouseUp", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(frm.DataGridView1, {New MouseEventArgs(MouseButtons.Left, 1, rct.X + 5, rct.Y + 5, 0)})
            Assert.Equal("lblInfo", frm.txtstandart.Text)

            frm.txtUebersetzt.Text = "Einen Moment"
            frm.cmdrowSave.PerformClick()
            ' The table keeps its file order, and only lblInfo's text changed, so the sorted grid
            ' row was mapped back to the right table row.
            Assert.Equal({"OK", "Einen Moment", "Wollen Sie beenden?", "Sprachen"}, oEditor.LanguageTable.Rows.Cast(Of DataRow).Select(Function(r) r(1).ToString))
        Finally
            frm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub EditorCopiesAndPastesTheWholeFile()
        ' The editor class on its own, without a form.
        Dim oEditor As New clsLanguageEditor(mstrTemp & "\language", mstrTemp & "\std")
        oEditor.Readfile(mstrTemp & "\std\german.lng")
        oEditor.CopyGermanToClipboard()
        ' Each row's text is followed by a line break, so splitting gives the four texts plus an
        ' empty last element.
        Assert.Equal({"OK", "Bitte warten", "Wollen Sie beenden?", "Sprachen", ""}, Clipboard.GetText.Split({Environment.NewLine}, StringSplitOptions.None))

        Clipboard.SetText(String.Join(Environment.NewLine, {"Oui", "Attendez", "Quitter?", "Langues"}))
        ' The pasted lines are assigned to the rows by position.
        oEditor.CopyLanguagedFromClipboard()
        Assert.Equal({"Oui", "Attendez", "Quitter?", "Langues"}, oEditor.LanguageTable.Rows.Cast(Of DataRow).Select(Function(r) r(1).ToString).ToArray)

        ' the copy's own text, with a line break after every row, translated in place
        oEditor.CopyGermanToClipboard()
        ' Edits the copied text in place; after pasting, row 3, frmMain, must carry the replaced
        ' word.
        Clipboard.SetText(Clipboard.GetText.Replace("Sprachen", "Lingue"))
        oEditor.CopyLanguagedFromClipboard()
        Assert.Equal("Lingue", oEditor.LanguageTable.Rows(3)(1))
    End Sub
End Class
