''' <summary>
''' Translates the texts of a Windows Forms window through a language table read from an XML .lng
''' file, whose rows map a key to its realtext. OpenFile loads the file, falling back to the
''' standard folder. The result is cached in odtLanguage, and translateWindow walks the form with
''' TranslateControl, which hands each text to GetTextFromVar for lookup. A revert pass maps
''' realtexts back to keys, so a language switch first reverts with the old table, then clears the
''' cache and translates forward with the new one; ChangeLanguage keeps that order and then raises
''' LanguageChanged.
''' </summary>
Public Class clsLanguage

    ''' <summary>
    ''' Raised only by ChangeLanguage after the new language has been applied, with the new name
    ''' first and the previous one second.
    ''' </summary>
    Event LanguageChanged(Language As String, LastLanguage As String)

    Private moForm As System.Windows.Forms.Form
    Private mstrLanguageFolder As String = ""
    ''' <summary>
    ''' Names the .lng file to load, without extension; it stays "German" when the constructor gets
    ''' an empty language.
    ''' </summary>
    Private mstrLanguage As String = "German"
    ''' <summary>
    ''' Folder searched when a language file is missing from mstrLanguageFolder; an empty value
    ''' disables that fallback.
    ''' </summary>
    Private mstrstandart As String = ""
    Private mstrLastLanguage As String = "German"
    ''' <summary>
    ''' Cached lookup table with key and realtext columns; Nothing until the first load, reset by
    ''' ChangeLanguage and replaced by the two-language translateWindow.
    ''' </summary>
    Private odtLanguage As DataTable

#Region "Properties"
    Public ReadOnly Property Language As String
        Get
            Return mstrLanguage
        End Get
    End Property

    Public ReadOnly Property LanguageFolder As String
        Get
            Return mstrLanguageFolder
        End Get
    End Property

    Public ReadOnly Property LanguageFolderStandart As String
        Get
            Return mstrstandart
        End Get
    End Property

#End Region

    Public Sub New(ByVal Form As System.Windows.Forms.Form, ByVal Language As String, ByVal LanguageFolder As String, ByVal standartLanguageFolder As String)
        moForm = Form
        mstrLanguageFolder = LanguageFolder
        ' An empty name keeps the default German instead of producing a file name of just ".lng".
        If Language.Length <> 0 Then mstrLanguage = Language
        mstrstandart = standartLanguageFolder
    End Sub

    Public Function translateWindow(Optional ByVal Form As Object = Nothing, Optional ByVal Revert As Boolean = False, Optional IgnoreText As Boolean = False) As Boolean
        Try
            Dim c As Control
            Dim str As String = ""

            ' Without an argument the window given to the constructor is used; if both are
            ' missing, only the table is loaded and nothing is translated.
            If Form Is Nothing AndAlso moForm IsNot Nothing Then
                Form = moForm
            End If

            ' The file is read only once and later calls reuse the cached table. With an empty
            ' folder the path becomes a backslash plus the file name, e.g. "\German.lng".
            If odtLanguage Is Nothing Then
                If mstrLanguageFolder.Length <> 0 Then
                    str = mstrLanguageFolder
                End If
                odtLanguage = OpenFile(str + "\" + mstrLanguage + ".lng")
            End If

            If odtLanguage IsNot Nothing Then

                If Form IsNot Nothing Then
                    ' The caption goes through the same lookup; with Revert its realtext is mapped
                    ' back to its key.
                    Form.text = GetTextFromVar(Form.text, Revert)
                    For Each c In Form.Controls
                        TranslateControl(c, Revert, IgnoreText)
                    Next
                End If

                Return True
            Else
                Throw New Exception("Languagedatei konnte nicht ermittelt werden.")
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Sub translateWindow(ByVal Form As Object, ByVal FromLanguage As String, ByVal toLanguage As String, Optional ignoreText As Boolean = False)
        Dim str As String = ""
        Try
            If Form Is Nothing AndAlso moForm IsNot Nothing Then
                Form = moForm
            End If
            ' With either language empty the call does nothing.
            If FromLanguage.Length <> 0 AndAlso toLanguage.Length <> 0 Then
                If mstrLanguageFolder.Length <> 0 Then
                    str = mstrLanguageFolder
                End If
                ' The window is first reverted to keys using the FromLanguage file.
                odtLanguage = OpenFile(str + "\" + FromLanguage + ".lng")

                If odtLanguage IsNot Nothing Then

                    If Form IsNot Nothing Then
                        ' Only the controls are reverted and translated in this overload; the
                        ' form's own caption is not passed through the lookup.
                        For Each c As Control In Form.controls
                            TranslateControl(c, True, ignoreText)
                        Next
                    End If
                End If

                ' The toLanguage file drives the forward pass and stays cached, as after the first
                ' translation. mstrLanguage is not changed here.
                If mstrLanguageFolder.Length <> 0 Then
                    str = mstrLanguageFolder
                End If
                odtLanguage = OpenFile(str + "\" + toLanguage + ".lng")

                If odtLanguage IsNot Nothing Then

                    If Form IsNot Nothing Then
                        For Each c As Control In Form.Controls
                            TranslateControl(c, False, ignoreText)
                        Next
                    End If
                Else
                    Throw New Exception("Languagedatei konnte nicht ermittelt werden.")
                End If

            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub ChangeLanguage(ByVal Language As String)
        Try
            If moForm IsNot Nothing Then
                ' The window is reverted with the still-cached old table before it is dropped,
                ' because the new table looks up keys and would leave the old realtexts as they
                ' are. If no table is loaded yet, this call loads the current language first.
                translateWindow(, True)
            End If
            mstrLastLanguage = mstrLanguage
            mstrLanguage = Language

            ' Clearing the cache makes the next translateWindow load the file of the new language.
            odtLanguage = Nothing
            translateWindow()
            ' An exception while loading skips the event but leaves mstrLanguage already set to
            ' the new name.
            RaiseEvent LanguageChanged(mstrLanguage, mstrLastLanguage)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Function Translatetext(ByVal TextToTranslate As String) As String
        ' Uses whatever table is cached; before the first translateWindow call none is loaded and
        ' the text comes back unchanged.
        Return GetTextFromVar(TextToTranslate)
    End Function

    Private Sub TranslateControl(ByVal control As Object, Optional ByVal Revert As Boolean = False, Optional ignoreText As Boolean = False)
        Try

            ' The order of the type tests matters: MenuStrip is tested before its base ToolStrip
            ' and TabPage before its base Panel, so those get their items and children walked.
            ' Types not listed are left unchanged and their children are not visited.
            If TypeOf control Is Button Then
                DirectCast(control, Button).Text = GetTextFromVar(DirectCast(control, Button).Text, Revert)
            ElseIf TypeOf control Is CheckBox Then
                DirectCast(control, CheckBox).Text = GetTextFromVar(DirectCast(control, CheckBox).Text, Revert)
            ElseIf TypeOf control Is ComboBox Then
                For i As Integer = 0 To DirectCast(control, ComboBox).Items.Count - 1
                    ' Only string items of a box without data source are translated, as in the ListBox.
                    If DirectCast(control, ComboBox).DataSource Is Nothing AndAlso TypeOf DirectCast(control, ComboBox).Items(i) Is String Then
                        DirectCast(control, ComboBox).Items(i) = GetTextFromVar(DirectCast(control, ComboBox).Items(i), Revert)
                    End If
                Next
            ElseIf TypeOf control Is Label Then
                DirectCast(control, Label).Text = GetTextFromVar(DirectCast(control, Label).Text, Revert)
            ElseIf TypeOf control Is LinkLabel Then
                DirectCast(control, LinkLabel).Text = GetTextFromVar(DirectCast(control, LinkLabel).Text, Revert)
            ElseIf TypeOf control Is ListView Then
                For Each item As ListViewItem In DirectCast(control, ListView).Items
                    item.Text = GetTextFromVar(item.Text, Revert)
                Next
            ElseIf TypeOf control Is MenuStrip Then
                DirectCast(control, MenuStrip).Text = GetTextFromVar(DirectCast(control, MenuStrip).Text, Revert)
                ' Top-level menu items are walked together with their drop-down items,
                ' recursively.
                For Each item As ToolStripMenuItem In DirectCast(control, MenuStrip).Items
                    TranslateControl(item, Revert, ignoreText)
                Next
            ElseIf TypeOf control Is MenuItem Then
                DirectCast(control, MenuItem).Text = GetTextFromVar(DirectCast(control, MenuItem).Text, Revert)
                For Each item As MenuItem In DirectCast(control, MenuItem).MenuItems
                    TranslateControl(item, Revert, ignoreText)
                Next
            ElseIf TypeOf control Is TabControl Then
                For i As Integer = 0 To DirectCast(control, TabControl).TabPages.Count - 1
                    TranslateControl(DirectCast(control, TabControl).TabPages(i), Revert, ignoreText)
                Next
            ElseIf TypeOf control Is TabPage Then
                DirectCast(control, TabPage).Text = GetTextFromVar(DirectCast(control, TabPage).Text, Revert)
                For i As Integer = 0 To DirectCast(control, TabPage).Controls.Count - 1
                    TranslateControl(DirectCast(control, TabPage).Controls(i), Revert, ignoreText)
                Next
            ElseIf TypeOf control Is TextBox Then
                ' ignoreText keeps user-entered TextBox content from being looked up.
                If Not ignoreText Then
                    control.Text = GetTextFromVar(control.Text, Revert)
                End If
            ElseIf TypeOf control Is ToolStrip Then
                control.Text = GetTextFromVar(control.Text, Revert)
            ElseIf TypeOf control Is ToolStripContainer Then
                control.Text = GetTextFromVar(control.Text, Revert)
            ElseIf TypeOf control Is RadioButton Then
                control.Text = GetTextFromVar(control.Text, Revert)
            ElseIf TypeOf control Is ToolStripMenuItem Then
                DirectCast(control, ToolStripMenuItem).Text = GetTextFromVar(DirectCast(control, ToolStripMenuItem).Text, Revert)
                For Each item In DirectCast(control, ToolStripMenuItem).DropDownItems
                    ' Separators carry no text and are skipped.
                    If Not TypeOf item Is ToolStripSeparator Then
                        TranslateControl(item, Revert, ignoreText)
                    End If
                Next
            ElseIf TypeOf control Is GroupBox Then
                control.text = GetTextFromVar(DirectCast(control, GroupBox).Text, Revert)

                For Each item In DirectCast(control, GroupBox).Controls
                    TranslateControl(item, Revert, ignoreText)
                Next
            ElseIf TypeOf control Is ListBox Then
                Dim i As Long
                For i = 0 To DirectCast(control, ListBox).Items.Count - 1
                    ' Only string items of a box without data source are translated. Other item
                    ' objects keep their values.
                    If DirectCast(control, ListBox).DataSource Is Nothing AndAlso TypeOf DirectCast(control, ListBox).Items(i) Is String Then
                        DirectCast(control, ListBox).Items(i) = GetTextFromVar(DirectCast(control, ListBox).Items(i), Revert)
                    End If

                Next
            ElseIf TypeOf control Is Panel Then
                For Each item In DirectCast(control, Panel).Controls
                    TranslateControl(item, Revert, ignoreText)
                Next
            ElseIf TypeOf control Is SplitContainer Then
                For Each item In DirectCast(control, SplitContainer).Panel1.Controls
                    TranslateControl(item, Revert, ignoreText)
                Next
                For Each item In DirectCast(control, SplitContainer).Panel2.Controls
                    TranslateControl(item, Revert, ignoreText)
                Next
            ElseIf TypeOf control Is TreeView Then
                ' Nodes go through the TreeNode branch, which only descends into child nodes.
                For Each item In DirectCast(control, TreeView).Nodes
                    TranslateControl(item, Revert, ignoreText)
                Next
            ElseIf TypeOf control Is TreeNode Then
                For Each item In DirectCast(control, TreeNode).Nodes
                    TranslateControl(item, Revert, ignoreText)
                Next
            ElseIf control.ToString = "tdAssistent.tdAssist" Then
                control.text = GetTextFromVar(control.text, Revert)
                For Each ctr As Object In control.Controls
                    TranslateControl(ctr, Revert, ignoreText)
                Next
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Function OpenFile(ByVal str As String) As DataTable
        ' Starts with an empty table, and the Finally block keeps the result from being Nothing,
        ' so callers get either a table or an exception.
        OpenFile = New DataTable
        Try
            Dim file As New IO.FileInfo(str)
            If file.Exists Then
                Dim ds As New DataSet("Languages")
                ds.ReadXml(str)
                ' Exactly one table is required; a file with zero or several tables is rejected.
                If ds.Tables.Count <> 1 Then
                    Throw New Exception("Keine standart WELROLOR languagefile")
                End If
                OpenFile = ds.Tables(0)

                ' The table is named after the file without its four-character extension, e.g.
                ' "English.lng" gives "English".
                OpenFile.TableName = file.Name.Substring(0, file.Name.Length - 4)

            ElseIf mstrstandart <> "" Then
                ' Fallback example: a missing "C:\lang\English.lng" with standard folder "D:\std"
                ' is looked up as "D:\std\English.lng".
                Dim _file As New IO.FileInfo(mstrstandart + "\" + file.Name)
                If _file.Exists Then
                    ' The nested call finds an existing file and loads it through the first
                    ' branch.
                    OpenFile = OpenFile(_file.FullName)
                    ' The standard file is copied over the requested path, overwriting, when the
                    ' language folder exists, so later loads find it there.
                    If IO.Directory.Exists(mstrLanguageFolder) Then
                        IO.File.Copy(_file.FullName, str, True)
                    End If
                Else
                    ' As a last resort the standard folder's german.lng is loaded; the cached
                    ' table then holds German texts while mstrLanguage keeps the requested name.
                    _file = New IO.FileInfo(mstrstandart + "\german.lng")
                    If _file.Exists Then
                        OpenFile = OpenFile(_file.FullName)
                    Else
                        Throw New Exception("Sprachdatei konnte nicht gefunden werden." + Environment.NewLine + "Auch die standart Sprache konnte nicht ermittelt werden.")
                    End If
                End If

            Else
                Throw New Exception("Sprachdatei konnte nicht gefunden werden!" + Environment.NewLine + "Zudem wurde kein standartpfad für Sprachdateien angegeben.")
            End If
        Catch ex As IO.IOException
            ' File access errors are rethrown as a plain Exception carrying the original message
            ' after a prefix.
            Throw New Exception("Dateizugriffsfehler: " + ex.Message)
        Catch ex As Exception
            Throw ex
        Finally
            If OpenFile Is Nothing Then
                OpenFile = New DataTable
            End If
        End Try
    End Function

    Private Function GetTextFromVar(ByVal Variablename As String, Optional ByVal Revert As Boolean = False) As String
        GetTextFromVar = ""
        Try
            If odtLanguage IsNot Nothing Then
                ' Single quotes are doubled so the text can sit inside the quoted literal of a
                ' DataTable.Select filter, e.g. O'Neil becomes O''Neil.
                Dim strFilterValue As String = If(Variablename, "").Replace("'", "''")

                If Not Revert Then
                    Dim r As DataRow
                    ' Forward: the first row whose key equals the text gives its realtext, e.g.
                    ' key "btnOk" with realtext "OK" turns "btnOk" into "OK".
                    For Each r In odtLanguage.Select("Key='" + strFilterValue + "'")
                        GetTextFromVar = r.Item("realtext")
                        Exit For
                    Next
                Else
                    Dim r As DataRow
                    ' Revert: the first row whose realtext matches gives its key; when several
                    ' keys share a realtext, the first row decides.
                    For Each r In odtLanguage.Select("realtext='" + strFilterValue + "'")
                        GetTextFromVar = r.Item("key")
                        Exit For
                    Next
                End If
            End If
        Catch ex As Exception
            Throw ex
        Finally
            ' A missing match or an empty realtext returns the input, so unknown texts stay as
            ' they are.
            If GetTextFromVar.Length = 0 Then
                GetTextFromVar = Variablename
            End If
        End Try
    End Function

    Public Sub ShowEdit(LanguagePath As String)
        ' Opens the editor modally with the given path and the standard folder; the cached table
        ' is not reloaded afterwards.
        Dim formLanguage As New frmLanguageEditorlinux(LanguagePath, mstrstandart)
        formLanguage.ShowDialog()
    End Sub

End Class
