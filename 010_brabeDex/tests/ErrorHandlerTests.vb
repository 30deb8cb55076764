Imports brabeDex
Imports System.IO

Public Class ErrorHandlerTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder, because xUnit creates a new instance for every test.
    ''' </summary>
    Private ReadOnly mstrAblage As String = Path.Combine(Path.GetTempPath, "brabeDexTests" & Guid.NewGuid.ToString("N"))
    Private mstrKopf, mstrFunktion, mstrText As String
    Private mblnLink As Boolean
    ''' <summary>
    ''' Holds the handler's events in the order they are raised. The timer reads the last entry to
    ''' tell whether sending has finished.
    ''' </summary>
    Private marGesendet As New List(Of String)

    ''' <summary>
    ''' Runs after each test and removes the folder that the error service wrote into.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(mstrAblage) Then Directory.Delete(mstrAblage, True)
    End Sub

    Private Sub SichereDatei()
        ' The inner message is a number, so ShowError, called with lErr 0, takes 102100002 as the
        ' error number.
        Throw New Exception("Datei konnte nicht gesichert werden", New Exception("102100002"))
    End Sub

    ''' <summary>
    ''' Zeigt einen Fehler aus SichereDatei über ShowError, liest das Fenster, drückt auf Wunsch "Fehler senden"
    ''' (und schließt dessen Meldung), dann den Knopf mit dem Text strKnopf.
    ''' </summary>
    Private Function ZeigeFehler(blnSenden As Boolean, strKnopf As String) As MsgBoxResult
        Dim oHandler As New clsErrorHandler
        AddHandler oHandler.SendStart, Sub() marGesendet.Add("start")
        ' A percentage outside 0..100 is stored together with its value, so the progress assertion
        ' in SendDeliversTheErrorToTheService fails for it.
        AddHandler oHandler.Sendprogress, Sub(p) marGesendet.Add(If(p >= 0 AndAlso p <= 100, "progress", "progress " & p))
        AddHandler oHandler.Sendend, Sub(failure) marGesendet.Add("end failure=" & failure)
        ' ShowError returns only after a button is chosen. The window is therefore driven by a
        ' Windows Forms timer whose ticks run in the message loop while the window is shown.
        Dim tmr As New Timer With {.Interval = 100}
        AddHandler tmr.Tick, Sub()
                                 ' A visible message box, such as the note shown after sending, is
                                 ' closed first and the tick ends, so the error window is handled
                                 ' on a later tick.
                                 For Each msg In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType.Name = "MessageBoxForm" AndAlso f.Visible).ToList
                                     msg.Close()
                                     Return
                                 Next
                                 For Each frm In Application.OpenForms.OfType(Of frmError).Where(Function(f) f.Visible).ToList
                                     mstrKopf = frm.lblHeader.Text
                                     mstrFunktion = frm.lblFunktion.Text
                                     mstrText = frm.txtErr.Text
                                     mblnLink = frm.lblLink.Visible
                                     If blnSenden Then
                                         ' The flag is cleared so that the send button is pressed
                                         ' only once.
                                         blnSenden = False
                                         ' BeginInvoke lets the tick return before the click runs,
                                         ' so the timer keeps firing during sending and can close
                                         ' its message box.
                                         frm.BeginInvoke(Sub() frm.cmdsendData.PerformClick())
                                     ElseIf marGesendet.Count = 0 OrElse marGesendet.Last.StartsWith("end") Then
                                         ' The timer stops before the click, so no later tick acts
                                         ' on the closing window.
                                         tmr.Stop()
                                         frm.pnlControls.Controls.OfType(Of Button).First(Function(b) b.Text = strKnopf).PerformClick()
                                     End If
                                 Next
                             End Sub
        tmr.Start()
        Try
            SichereDatei()
        Catch ex As Exception
            ' The result is the button chosen in the YesNo window: Yes for "Ja", No for "Nein".
            Return oHandler.ShowError(Nothing, ex, 0L, 0L, MsgBoxStyle.YesNo)
        End Try
    End Function

    <Fact>
    Public Sub ShowErrorShowsTheInnerErrorNumberAndReturnsTheChosenButton()
        Assert.Equal(MsgBoxResult.No, ZeigeFehler(False, "Nein"))
        Assert.Equal("Fehler: 102100002", mstrKopf)
        Assert.Equal("In Funktion: SichereDatei", mstrFunktion)
        Assert.Equal("Datei konnte nicht gesichert werden", mstrText)
        Assert.True(mblnLink)
    End Sub

    <Fact>
    Public Sub SendDeliversTheErrorToTheService()
        Dim oDienst As New ErrorService.ErrorService(mstrAblage)
        oDienst.Start()
        Try
            Assert.Equal(MsgBoxResult.Yes, ZeigeFehler(True, "Ja"))
        Finally
            oDienst.Stop()
        End Try
        Assert.Equal("start", marGesendet.First)
        ' Every entry between the first and the last must be a progress entry within 0..100.
        Assert.Equal({"progress"}, marGesendet.Skip(1).Take(marGesendet.Count - 2).Distinct)
        Assert.Equal("end failure=False", marGesendet.Last)
        Dim strEmpfangen = File.ReadAllText(Path.Combine(mstrAblage, "errors.txt"))
        ' The service stores the request's path and query, so the number and function name taken
        ' from the exception appear there.
        Assert.Contains("/X6/index.php?errnr=102100002&errfnkt=SichereDatei&", strEmpfangen)
        Assert.Contains("exmessage=Datei%20konnte%20nicht%20gesichert%20werden", strEmpfangen)
    End Sub

    <Fact>
    Public Sub SendWithTheServiceDownReportsFailure()
        ' No service is started, so the request fails. Progress entries are filtered out because
        ' how many arrive is not fixed.
        ZeigeFehler(True, "Ja")
        Assert.Equal({"start", "end failure=True"}, marGesendet.Where(Function(s) Not s.StartsWith("progress")))
    End Sub
End Class
