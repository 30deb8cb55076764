''' <summary>
''' Inputbox
''' </summary>
<System.ComponentModel.Description("WELROLOR Inputbox")> _
<System.ComponentModel.Category("Inputbox")> _
Public Class dlgInput

    Private mblnEverOKButton As Boolean = False 'SET TO TRUE IF no Input is needed
    ''' <summary>
    ''' Defaults to True, so the parameterless constructor gives touch-sized buttons.
    ''' </summary>
    Private mblnTouchStyle As Boolean = True 'SET To TRUE if Touch usaged

    ''' <summary>
    ''' Initialisiert neu
    ''' </summary>
    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Initialisiert neu
    ''' </summary>
    Public Sub New(ByVal Touchstyle As Boolean)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.mblnTouchStyle = Touchstyle
    End Sub

    ''' <summary>
    ''' Ist False wenn eine eingabe erzwungen wird
    ''' </summary>
    <System.ComponentModel.Description("Ist False wenn eine eingabe erzwungen wird")> _
<System.ComponentModel.Category("WELROLOR Inputbox")> _
 Public Property EveryOKButton() As Boolean
        Get
            Return Me.mblnEverOKButton
        End Get
        Set(ByVal value As Boolean)
            ' ShowInput overwrites this from EingabeErforderlich, so a value set beforehand has no
            ' effect there.
            Me.mblnEverOKButton = value
        End Set
    End Property

    ''' <summary>
    ''' Itext der Anzeige
    ''' </summary>
    <System.ComponentModel.Description("Prompt")> _
<System.ComponentModel.Category("WELROLOR Inputbox")> _
 Public Property EingabeAufforderung() As String
        Get
            Return Me.lblText.Text
        End Get
        Set(ByVal value As String)
            Me.lblText.Text = value
        End Set
    End Property


    ''' <summary>
    ''' enthält benutzereingabe/default wert
    ''' </summary>
    <System.ComponentModel.Description("Benutzereingabe/default wert")> _
<System.ComponentModel.Category("WELROLOR Inputbox")> _
 Public Property Eingabe() As String
        Get
            Return Me.txtEingabe.Text
        End Get
        Set(ByVal value As String)
            Me.txtEingabe.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Bestimmt, ob das Eingabefeld Multinine fähig ist
    ''' </summary>
    <System.ComponentModel.Description("Bestimmt, ob das Eingabefeld Multinine fähig ist")> _
    <System.ComponentModel.Category("WELROLOR Inputbox")> _
    Public Property Multiline() As Boolean
        Get
            Return Me.txtEingabe.Multiline
        End Get
        Set(ByVal value As Boolean)
            Me.txtEingabe.Multiline = value
        End Set
    End Property

    ''' <summary>
    ''' Zeigt die Inputbox
    ''' </summary>
    ''' <param name="Prompt">Der Text</param>
    ''' <param name="Title">Der Titel</param>
    ''' <param name="DefaultEingabe">Die Eingabe</param>
    ''' <param name="parent">der Parent</param>
    ''' <param name="EingabeErforderlich">Wenn True ist eine Eingabe derzeit erforderlich</param>
    ''' <param name="Multiline">Mehrzeilige Eingabe möglich ?</param>
    ''' <param name="Touchstyle">Optimiert für Touchscreen</param>
    ''' <returns>die Eingabe</returns>
    Public Function ShowInput(ByVal Prompt As String, Optional ByVal Title As String = "WELROLOR Eingabe", _
                              Optional ByVal DefaultEingabe As String = "", Optional ByVal parent As Form = Nothing, _
                              Optional ByVal EingabeErforderlich As Boolean = True, _
                              Optional ByVal Multiline As Boolean = False, Optional ByVal Touchstyle As Boolean = False) As String

        Try
            Me.Text = Title
            Me.lblText.Text = Prompt
            Me.txtEingabe.Text = DefaultEingabe
            ' True here means OK is enabled even with an empty entry.
            Me.mblnEverOKButton = Not (EingabeErforderlich)
            Me.txtEingabe.Multiline = Multiline
            ' The parameter can only switch touch style on. Once True, it stays True for later
            ' calls.
            If Me.mblnTouchStyle = False Then Me.mblnTouchStyle = Touchstyle
            ' SetControls runs while the form is shown. The form must be hidden again because
            ' ShowDialog refuses an already visible form.
            Me.Visible = True
            Me.SetControls()
            Me.Visible = False
            ' Unter Mono sperrt ShowDialog jedes offene Formular, auch dieses, solange sein Handle besteht.
            Me.DestroyHandle()
            ' The entry text is returned whether the dialog closed with OK or Abort.
            Me.ShowDialog(parent)
        Catch ex As Exception
            Throw ex
        End Try
        'get the return value
        Return Me.txtEingabe.Text
    End Function

    ''' <summary>
    ''' Setzt alles neu
    ''' </summary>
    Private Sub SetControls()
        Dim boolSetToTouchstyle = True

        ' This replaces what TextChanged set while the default text was assigned. With a required
        ' entry, OK starts enabled only when a default is given.
        Me.cmdOK.Enabled = Me.mblnEverOKButton Or Me.txtEingabe.Text.Length > 0

        ' A non-zero length counts as True. The hint is added only for a non-empty multiline
        ' prompt.
        If Me.lblText.Text.Length Then
            If (txtEingabe.Multiline) Then

                Me.lblText.Text = Me.lblText.Text & System.Environment.NewLine & "Zur Entereingabe bitte strg+Enter drücken."
            End If
        End If

        Select Case Me.mblnTouchStyle
            Case boolSetToTouchstyle
                Me.cmdOK.Height = 46
                Me.cmdOK.Width = 150
                Me.cmdAbort.Width = 150
                Me.cmdAbort.Height = 46


            Case Else
                'normal buttons
                Me.cmdOK.Height = 23
                Me.cmdOK.Width = 75
                Me.cmdAbort.Width = 75
                Me.cmdAbort.Height = 23

        End Select

        ' E.g. a font height of 13 gives 20 * 13 / 8.25 ≈ 31.5. The single-line height becomes 32,
        ' and four lines give 126.
        Dim stdCharheight As Single = 20 * txtEingabe.Font.Height / 8.25

        Me.txtEingabe.Top = Me.lblText.Top + Me.lblText.Height + 50

        If (txtEingabe.Multiline) Then
            Me.txtEingabe.ScrollBars = Windows.Forms.ScrollBars.Both
            Me.txtEingabe.AcceptsReturn = True
            Me.txtEingabe.AcceptsTab = False
            Me.txtEingabe.Height = 4 * stdCharheight

        Else
            Me.txtEingabe.Height = stdCharheight
        End If

        ' Both buttons sit directly under the text box and share one top edge.
        Me.cmdOK.Top = Me.txtEingabe.Top + Me.txtEingabe.Height
        Me.cmdAbort.Top = Me.txtEingabe.Top + Me.txtEingabe.Height

        ' Width includes the border, so Abort ends 10 pixels inside the outer edge. OK sits 10
        ' pixels left of Abort.
        Me.cmdAbort.Left = Me.Width - Me.cmdAbort.Width - 10
        Me.cmdOK.Left = Me.cmdAbort.Left - 10 - Me.cmdOK.Width

        ' Only a first guess; the loop below corrects it against the client area.
        Me.Height = Me.cmdAbort.Top + Me.cmdAbort.Height - 10

        Do
            ' Setting Height need not give the requested client height. This repeats until the
            ' client area reaches the buttons' bottom plus 10 pixels.
            Me.Height = Me.Height + (Me.cmdOK.Top + Me.cmdOK.Height + 10 - Me.ClientRectangle.Height)
        Loop While (Me.cmdOK.Top + Me.cmdOK.Height + 10 - Me.ClientRectangle.Height > 0)

    End Sub

    ''' <summary>
    ''' Wird aufgerufen, wenn eine OK Button wenn der Benutzerzeichen tippt hat
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub txtEingabe_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEingabe.TextChanged
        ' When an entry is not required, OK keeps the state SetControls gave it.
        If txtEingabe.Text.Length Then
            If Not (mblnEverOKButton) Then
                cmdOK.Enabled = True
            End If
        Else
            If Not (mblnEverOKButton) Then
                cmdOK.Enabled = False
            End If
        End If

    End Sub

End Class
