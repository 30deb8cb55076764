' Shows an error dialog that lists the message, error number, function, module and file name, and
' returns the button the user picked as a MsgBoxResult. ShowError fills the labels, builds an info
' link for nonzero error numbers, adds the buttons for the chosen style to pnlControls and shows
' itself modally. Optionally it first lays a dimmed cover over a parent form. Each button's Click
' stores its Tag in _Result, which ShowError returns once the dialog closes. The send button
' passes the error data to the error handler, whose SendStart, Sendprogress and Sendend events
' drive the wait panel and progress bar.
Imports System.ComponentModel

''' <summary>
''' Fehlermeldungsfenster
''' </summary>
Public Class frmError

    ''' <summary>
    ''' Declared WithEvents so the three send handlers below bind to it; it may stay Nothing, which
    ''' cmdsendData_Click checks.
    ''' </summary>
    Private WithEvents moErrorHandler As clsErrorHandler = Nothing

    Private Const BUTTONWIDTH As Integer = 75
    Private Const BUTTONHEIGHT As Integer = 23
    ''' <summary>
    ''' Set only by buttonclick, so closing the dialog without a button leaves the value from any
    ''' earlier pick.
    ''' </summary>
    Private _Result As MsgBoxResult
    Private mWELROLORLink As String = "http://faq.example"

    <Description("Instanziierung der Klasse")> _
    Public Sub New(ByRef oErrorHandler As clsErrorHandler)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        moErrorHandler = oErrorHandler
    End Sub

    <Description("Anzeigen der Fehlermeldung")> _
    Public Function ShowError(txt As String,
                              lErr As Long,
                              funktionname As String,
                              modulname As String,
                              modulexe As String,
                              buttonstyle As MsgBoxStyle,
                              Optional parentform As Form = Nothing) As MsgBoxResult

        Dim bgform As Form = Nothing
        Dim oButton As Button = Nothing
        Dim buttoncount As Integer = 2
        Dim ButtonsWidth As Integer = 0

        Try

            ' Null names become empty strings so the Length checks below cannot fail on Nothing.
            If funktionname Is Nothing Then funktionname = ""
            If modulexe Is Nothing Then modulexe = ""
            If modulname Is Nothing Then modulname = ""


            txtErr.Text = txt
            lblErrNr.Text = "Fehler Nr.: " & lErr


            ' Error number 0 gets no FAQ link. The link is hidden and mWELROLORLink keeps its base
            ' address.
            If lErr <> 0 Then
                ' Every value is passed through ReplaceNonHTML2HTML before being appended, and the
                ' errfnkt part is left out when no function name was given.
                mWELROLORLink = "http://faq.example/X6/index.php?errnr=" & lErr &
                    IIf(funktionname.Length <> 0, "&errfnkt=" & WELROLOR.Network.clsHTTP.ReplaceNonHTML2HTML(funktionname), "") &
                    "&modul=" & WELROLOR.Network.clsHTTP.ReplaceNonHTML2HTML(modulname) &
                    "&exe=" & WELROLOR.Network.clsHTTP.ReplaceNonHTML2HTML(modulexe) &
                    "&exmessage=" & WELROLOR.Network.clsHTTP.ReplaceNonHTML2HTML(txt)

            Else
                lblLink.Visible = False
            End If

            lblFunktion.Text = "In Funktion: " & IIf(funktionname.Length = 0, "Keine Angabe", funktionname)
            ' IIf evaluates both branches, which is harmless here because neither has side
            ' effects; error number 0 leaves the header as just "Fehler: ".
            lblHeader.Text = "Fehler: " & IIf(lErr = 0, "", lErr)
            lblmodul.Text = "In Modul: " & IIf(modulname.Length = 0, "Keine Angabe", modulname)
            lblExe.Text = "Dateiname: " & IIf(modulexe.Length = 0, "Keine Angabe", modulexe)
            lblLink.Text = "Weitere Informationen über diesen Fehler"

            ' Any other style adds no buttons, so the user can only close the window and _Result
            ' is not set.
            Select Case buttonstyle
                Case MsgBoxStyle.AbortRetryIgnore
                    buttoncount = 3
                    ' Buttons are 75 wide with 15 between them, so three need 3*75 + 2*15 = 255;
                    ' each step is 255/3 = 85. With a form width of 400, the Left values are 125,
                    ' 210 and 295.
                    ButtonsWidth = buttoncount * BUTTONWIDTH + (buttoncount - 1) * 15

                    oButton = New Button
                    ' Setting DialogResult makes a click close the modal dialog, while buttonclick
                    ' records the Tag that ShowError returns.
                    oButton.DialogResult = Windows.Forms.DialogResult.Abort
                    oButton.Text = "Abbruch"
                    oButton.Tag = MsgBoxResult.Abort
                    oButton.Top = 6
                    oButton.Width = BUTTONWIDTH
                    oButton.Height = BUTTONHEIGHT
                    oButton.Left = (Me.Width / 2 - oButton.Width) + (ButtonsWidth / buttoncount) * 0
                    AddHandler oButton.Click, AddressOf buttonclick
                    pnlControls.Controls.Add(oButton)

                    oButton = New Button
                    oButton.DialogResult = Windows.Forms.DialogResult.Retry
                    oButton.Text = "wiederholen"
                    oButton.Tag = MsgBoxResult.Retry
                    oButton.Top = 6
                    oButton.Width = BUTTONWIDTH
                    oButton.Height = BUTTONHEIGHT
                    oButton.Left = (Me.Width / 2 - oButton.Width) + (ButtonsWidth / buttoncount) * 1
                    AddHandler oButton.Click, AddressOf buttonclick
                    pnlControls.Controls.Add(oButton)

                    oButton = New Button
                    oButton.DialogResult = Windows.Forms.DialogResult.Ignore
                    oButton.Text = "Ignorieren"
                    oButton.Tag = MsgBoxResult.Ignore
                    oButton.Top = 6
                    oButton.Width = BUTTONWIDTH
                    oButton.Height = BUTTONHEIGHT
                    oButton.Left = (Me.Width / 2 - oButton.Width) + (ButtonsWidth / buttoncount) * 2
                    AddHandler oButton.Click, AddressOf buttonclick
                    pnlControls.Controls.Add(oButton)

                Case MsgBoxStyle.OkOnly
                    buttoncount = 1
                    ' With one button ButtonsWidth is 75, and the single button starts at
                    ' Me.Width/2 - 75.
                    ButtonsWidth = buttoncount * BUTTONWIDTH + (buttoncount - 1) * 15

                    oButton = New Button
                    oButton.DialogResult = Windows.Forms.DialogResult.OK
                    oButton.Text = "OK"
                    oButton.Tag = MsgBoxResult.Ok
                    oButton.Top = 6
                    oButton.Width = BUTTONWIDTH
                    oButton.Height = BUTTONHEIGHT
                    oButton.Left = (Me.Width / 2 - oButton.Width) + (ButtonsWidth / buttoncount) * 0
                    AddHandler oButton.Click, AddressOf buttonclick
                    pnlControls.Controls.Add(oButton)

                Case MsgBoxStyle.YesNo
                    buttoncount = 2
                    ' Two buttons need 2*75 + 15 = 165, so the step is 82.5; with width 400 the
                    ' second Left is 207.5, which the Integer conversion rounds to 208.
                    ButtonsWidth = buttoncount * BUTTONWIDTH + (buttoncount - 1) * 15

                    oButton = New Button
                    oButton.DialogResult = Windows.Forms.DialogResult.Yes
                    oButton.Text = "Ja"
                    oButton.Tag = MsgBoxResult.Yes
                    oButton.Top = 6
                    oButton.Width = BUTTONWIDTH
                    oButton.Height = BUTTONHEIGHT
                    oButton.Left = (Me.Width / 2 - oButton.Width) + (ButtonsWidth / buttoncount) * 0
                    AddHandler oButton.Click, AddressOf buttonclick
                    pnlControls.Controls.Add(oButton)

                    oButton = New Button
                    oButton.DialogResult = Windows.Forms.DialogResult.No
                    oButton.Text = "Nein"
                    oButton.Tag = MsgBoxResult.No
                    oButton.Top = 6
                    oButton.Width = BUTTONWIDTH
                    oButton.Height = BUTTONHEIGHT
                    oButton.Left = (Me.Width / 2 - oButton.Width) + (ButtonsWidth / buttoncount) * 1
                    AddHandler oButton.Click, AddressOf buttonclick
                    pnlControls.Controls.Add(oButton)
            End Select

            pnlwait.Visible = False

            ' The wait panel stays hidden and vertically centered until SendStart shows it.
            pnlwait.Top = Me.Height / 2 - pnlwait.Height / 2

            If parentform Is Nothing Then
                Me.ShowDialog()
            Else
                ' A borderless, disabled, 60% opaque black form is laid over the parent's bounds
                ' and used as the owner, so the parent looks dimmed and CenterParent centers the
                ' dialog over it.
                bgform = New Form
                bgform.ShowInTaskbar = False
                bgform.FormBorderStyle = Windows.Forms.FormBorderStyle.None
                bgform.Enabled = False
                bgform.Visible = True
                bgform.Opacity = 0.6
                bgform.Top = parentform.Top
                bgform.Left = parentform.Left
                bgform.Width = parentform.Width
                bgform.Height = parentform.Height
                bgform.BackColor = Color.Black

                Me.StartPosition = FormStartPosition.CenterParent
                Me.ShowDialog(bgform)
            End If


            ' Reached only after ShowDialog returns, so it holds whatever the clicked button
            ' stored.
            Return _Result
        Catch ex As Exception
            ' After an exception the function falls through without Return and yields the default
            ' MsgBoxResult value.
            MsgBox(ex.Message)
        Finally
            ' The cover is hidden and disposed on every exit path, including after an exception.
            If Not bgform Is Nothing Then
                bgform.Visible = False
                bgform.Dispose()
            End If
        End Try


    End Function

    ''' <summary>
    ''' The Tag holds the MsgBoxResult that was set when the button was created, so the cast
    ''' recovers the user's choice.
    ''' </summary>
    Private Sub buttonclick(sender As Object, e As EventArgs)
        If TypeOf sender Is Button Then
            _Result = CType(CType(sender, Button).Tag, MsgBoxResult)
        End If
    End Sub

    Private Sub lblLink_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lblLink.LinkClicked
        ' Opens either the base link or the error-specific one built in ShowError, depending on
        ' whether the error number was nonzero.
        Process.Start(mWELROLORLink)
    End Sub

    ''' <summary>
    ''' Nothing happens when the form was built without an error handler; progress and completion
    ''' arrive through the events below.
    ''' </summary>
    Private Sub cmdsendData_Click(sender As Object, e As EventArgs) Handles cmdsendData.Click
        If Not moErrorHandler Is Nothing Then
            moErrorHandler.SendCompleteErrorData(True, True)
        End If
    End Sub
    Private Sub moErrorHandler_Sendend(failure As Boolean) Handles moErrorHandler.Sendend
        ' Completion hides the wait panel before the result message, whether the send succeeded or
        ' failed.
        pnlwait.Visible = False
        If failure = False Then
            MsgBox("Die Daten wurden erfolgreich versendet!")
        Else
            MsgBox("Bei der Übertragung ist ein Fehler festgestellt aufgetreten, versuchen Sie es zu einem späteren Zeitpunkt erneut!")
        End If
    End Sub

    Private Sub moErrorHandler_Sendprogress(percent As Double) Handles moErrorHandler.Sendprogress
        ProgressBar1.Style = ProgressBarStyle.Continuous
        ' Value is an Integer, so percent is rounded and must lie within the bar's Minimum and
        ' Maximum, or the ProgressBar throws.
        ProgressBar1.Value = percent
    End Sub

    Private Sub moErrorHandler_SendStart() Handles moErrorHandler.SendStart
        ProgressBar1.Value = 0
        pnlwait.Visible = True
        ' Refresh paints the wait panel and reset bar right away, before the send work proceeds.
        Me.Refresh()
    End Sub
End Class
