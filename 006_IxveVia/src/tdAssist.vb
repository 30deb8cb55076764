Namespace Global.tdAssistent

    ''' <summary>
    ''' Assistent: zeigt die Seiten von AssistTabs einzeln, mit Zurück und Weiter darunter.
    ''' </summary>
    Public Class tdAssist
        Inherits UserControl

        Public Enum eChangedWay
            Forward
            Backward
        End Enum

        ''' <summary>
        ''' Vor dem Wechsel von Seite iStep; abort = True bleibt auf der Seite.
        ''' </summary>
        Public Event CheckStep(ByVal iStep As Integer, ByRef abort As Boolean, ByVal way As eChangedWay)
        ''' <summary>
        ''' Nach dem Wechsel auf Seite iStep.
        ''' </summary>
        Public Event ContentChanged(ByVal iStep As Integer, ByVal way As eChangedWay)

        ''' <summary>
        ''' The buttons are added forward first into a right-to-left flow, so Forward ends up at the
        ''' right edge with Backward to its left.
        ''' </summary>
        Private WithEvents cmdBackward As New Button
        Private WithEvents cmdForward As New Button
        Private pnlButtons As New FlowLayoutPanel
        Private pnlSeite As New Panel
        Private moTabs As TabControl
        ''' <summary>
        ''' There is one panel per tab page, in tab order. A page's index in this list is its step
        ''' number.
        ''' </summary>
        Private marSeiten As New List(Of Panel)
        Private miStep As Integer = 0
        Private mblnLifeMode As Boolean = False
        ''' <summary>
        ''' This is True only while CheckStep is being raised. A NextStep or BackStep called from a
        ''' handler is then counted in miWeitere instead of being run.
        ''' </summary>
        Private mblnCheckStep As Boolean = False
        ''' <summary>
        ''' This counts the nested NextStep or BackStep calls made during the current CheckStep.
        ''' Each one moves the pending change one page further.
        ''' </summary>
        Private miWeitere As Integer = 0

        Public Sub New()
            cmdBackward.Text = "< Zurück"
            cmdForward.Text = "Weiter >"
            cmdBackward.Size = New Size(85, 23)
            cmdForward.Size = New Size(85, 23)
            pnlButtons.FlowDirection = FlowDirection.RightToLeft
            pnlButtons.Dock = DockStyle.Bottom
            pnlButtons.Height = 32
            pnlButtons.Controls.Add(cmdForward)
            pnlButtons.Controls.Add(cmdBackward)
            pnlSeite.Dock = DockStyle.Fill
            ' The fill panel is added before the bottom-docked panel. WinForms docks the
            ' last-added control first, so the buttons take the bottom strip and the page area
            ' fills what is left.
            Controls.Add(pnlSeite)
            Controls.Add(pnlButtons)
        End Sub

        ''' <summary>
        ''' clsLanguage übersetzt den Assistenten an diesem Namen.
        ''' </summary>
        Public Overrides Function ToString() As String
            ' Every instance returns the same string, so every wizard shares one translation
            ' entry.
            Return GetType(tdAssist).FullName
        End Function

        ''' <summary>
        ''' This is read only when LifeMode becomes True. Assigning another TabControl afterwards
        ''' does not change the pages already taken.
        ''' </summary>
        Public Property AssistTabs As TabControl
            Get
                Return moTabs
            End Get
            Set(ByVal value As TabControl)
                moTabs = value
            End Set
        End Property

        ''' <summary>
        ''' True: die Seiten von AssistTabs werden übernommen, Seite 0 gezeigt und, sobald das Formular
        ''' geladen ist, ContentChanged(0) gemeldet.
        ''' </summary>
        Public Property LifeMode As Boolean
            Get
                Return mblnLifeMode
            End Get
            Set(ByVal value As Boolean)
                mblnLifeMode = value
                ' Pages are taken only while none are held, so a second True does nothing. Setting
                ' False later does not return the controls to their tab pages.
                If value AndAlso moTabs IsNot Nothing AndAlso marSeiten.Count = 0 Then
                    For Each oPage As TabPage In moTabs.TabPages
                        Dim pnl As New Panel With {.Dock = DockStyle.Fill, .Visible = False}
                        ' Adding a control to the panel removes it from the tab page, so index 0
                        ' always holds the next one and the tab page ends up empty. A For Each
                        ' over oPage.Controls would change the collection it walks.
                        Do While oPage.Controls.Count > 0
                            pnl.Controls.Add(oPage.Controls(0))
                        Loop
                        pnlSeite.Controls.Add(pnl)
                        marSeiten.Add(pnl)
                    Next
                    ZeigeSeite(0)
                    ' If the control is not yet on a form, no handler is attached and the initial
                    ' ContentChanged is never raised.
                    If FindForm() IsNot Nothing Then AddHandler FindForm().Shown, AddressOf Form_Shown
                End If
            End Set
        End Property

        ''' <summary>
        ''' NextStep and BackStep do not check this flag. It only blocks the button, which raises no
        ''' Click while disabled.
        ''' </summary>
        Public Property ForwardEnabled As Boolean
            Get
                Return cmdForward.Enabled
            End Get
            Set(ByVal value As Boolean)
                cmdForward.Enabled = value
            End Set
        End Property

        Public Property BackwardEnabled As Boolean
            Get
                Return cmdBackward.Enabled
            End Get
            Set(ByVal value As Boolean)
                cmdBackward.Enabled = value
            End Set
        End Property

        ''' <summary>
        ''' Callers can use PerformClick on this button, which goes through the same Click path as a
        ''' user.
        ''' </summary>
        Public ReadOnly Property ForwardButton As Button
            Get
                Return cmdForward
            End Get
        End Property

        Public Sub NextStep()
            Wechsel(eChangedWay.Forward)
        End Sub

        Public Sub BackStep()
            Wechsel(eChangedWay.Backward)
        End Sub

        Private Sub Wechsel(ByVal way As eChangedWay)
            ' A change runs in this order: CheckStep may veto it, nested step calls widen it, the
            ' target is clamped, the page is shown, and ContentChanged reports the new step.
            Dim abort As Boolean = False
            ' Ein Wechsel, den CheckStep selbst verlangt, führt eine Seite weiter.
            If mblnCheckStep Then
                miWeitere += 1
                Exit Sub
            End If
            mblnCheckStep = True
            miWeitere = 0
            Try
                RaiseEvent CheckStep(miStep, abort, way)
            Finally
                mblnCheckStep = False
            End Try
            ' Nested calls counted before an abort are dropped. miWeitere is reset at the start of
            ' the next change.
            If abort Then Exit Sub

            ' For example, going forward from step 3 with one nested NextStep gives 3 + 2 * 1 = 5.
            ' Nested calls always count in the outer direction, even a BackStep made during a
            ' forward change.
            Dim iNeu As Integer = miStep + (1 + miWeitere) * If(way = eChangedWay.Forward, 1, -1)
            ' The result is clamped to 0..Count-1. With 6 pages and step 5 going forward, 6
            ' becomes 5, which equals miStep, so nothing changes and ContentChanged is not raised.
            ' With no pages, Min gives -1 and Max lifts it to 0.
            iNeu = Math.Max(0, Math.Min(marSeiten.Count - 1, iNeu))
            If iNeu = miStep Then Exit Sub
            ZeigeSeite(iNeu)
            RaiseEvent ContentChanged(miStep, way)
        End Sub

        Private Sub ZeigeSeite(ByVal iStep As Integer)
            ' This sets the step and visibility only and raises no event. An index outside the
            ' list hides every page but still becomes miStep.
            miStep = iStep
            For i As Integer = 0 To marSeiten.Count - 1
                marSeiten(i).Visible = (i = iStep)
            Next
        End Sub

        Private Sub Form_Shown(ByVal sender As Object, ByVal e As EventArgs)
            ' The handler is removed first so that only the form's first Shown reports. It reports
            ' the current step, which is not 0 if a change happened before the form was shown.
            RemoveHandler DirectCast(sender, Form).Shown, AddressOf Form_Shown
            RaiseEvent ContentChanged(miStep, eChangedWay.Forward)
        End Sub

        Private Sub cmdForward_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdForward.Click
            NextStep()
        End Sub

        Private Sub cmdBackward_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBackward.Click
            BackStep()
        End Sub
    End Class

End Namespace
