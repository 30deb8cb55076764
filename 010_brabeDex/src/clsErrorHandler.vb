''' <summary>
''' Fehlerbehandlung: zeigt einen Fehler im Fehlerfenster (frmError) und sendet auf Wunsch seine Daten an den
''' Fehlerdienst neben dem FAQ (faq.example).
''' </summary>
Public Class clsErrorHandler

    Public Event SendStart()
    ''' <summary>
    ''' Fortschritt des Sendens in Prozent (0..100).
    ''' </summary>
    Public Event Sendprogress(ByVal percent As Double)
    Public Event Sendend(ByVal failure As Boolean)

    Private Const ERRORSERVICE As String = "http://faq.example/X6/index.php"

    Private WithEvents moHTTP As WELROLOR.Network.clsHTTP
    Private mstrText As String = ""
    Private mlngErr As Long = 0
    Private mstrFunktion As String = ""
    Private mstrModul As String = ""
    Private mstrExe As String = ""
    Private mstrKomplett As String = ""

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Anzeigen eines Fehlers. Ist lErr 0, gilt die Fehlernummer, die der Code als Meldung der inneren
    ''' Exception mitgibt (z.B. New Exception("...", New Exception(101400000004))). lZusatz wird von allen
    ''' Aufrufern mit 0 übergeben und nicht ausgewertet.
    ''' </summary>
    Public Function ShowError(ByVal parent As Form, ByVal ex As Exception, ByVal lErr As Long, ByVal lZusatz As Long, ByVal style As MsgBoxStyle) As MsgBoxResult
        mstrText = ex.Message
        mlngErr = lErr
        If mlngErr = 0 AndAlso ex.InnerException IsNot Nothing AndAlso IsNumeric(ex.InnerException.Message) Then
            mlngErr = CLng(ex.InnerException.Message)
        End If
        If ex.TargetSite IsNot Nothing Then
            mstrFunktion = ex.TargetSite.Name
            mstrModul = ex.TargetSite.DeclaringType.FullName
        Else
            mstrModul = ex.Source
        End If
        mstrExe = Application.ExecutablePath
        mstrKomplett = ex.ToString

        Return New frmError(Me).ShowError(mstrText, mlngErr, mstrFunktion, mstrModul, mstrExe, style, parent)
    End Function

    ''' <summary>
    ''' Senden der Daten des angezeigten Fehlers (mit der vollständigen Exception) an den Fehlerdienst über
    ''' HTTP. frmError übergibt beide Schalter mit True; der Code zeigt keine andere Bedeutung.
    ''' </summary>
    Public Sub SendCompleteErrorData(ByVal blnSchalter1 As Boolean, ByVal blnSchalter2 As Boolean)
        Dim arParameter As New ArrayList
        RaiseEvent SendStart()
        Try
            arParameter.Add("errnr=" & mlngErr)
            arParameter.Add("errfnkt=" & WELROLOR.Network.clsHTTP.ReplaceNonHTML2HTML(mstrFunktion))
            arParameter.Add("modul=" & WELROLOR.Network.clsHTTP.ReplaceNonHTML2HTML(mstrModul))
            arParameter.Add("exe=" & WELROLOR.Network.clsHTTP.ReplaceNonHTML2HTML(mstrExe))
            arParameter.Add("exmessage=" & WELROLOR.Network.clsHTTP.ReplaceNonHTML2HTML(mstrText))
            arParameter.Add("exdetails=" & Uri.EscapeDataString(mstrKomplett))
            moHTTP = New WELROLOR.Network.clsHTTP
            moHTTP.GetHTTPSite(ERRORSERVICE, arParameter)
            RaiseEvent Sendend(False)
        Catch ex As Exception
            RaiseEvent Sendend(True)
        End Try
    End Sub

    Private Sub moHTTP_progress(ByVal value As Integer, ByVal maximum As Integer, ByVal Percent As Double, ByVal text As String) Handles moHTTP.progress
        RaiseEvent Sendprogress(Percent)
    End Sub

End Class
