Imports System.Reflection
Imports System.Threading

''' <summary>
''' Führt Fenster in Tests: jeder Lauf auf einem eigenen STA Thread (Application.Exit der Programme
''' beendet nur dessen Nachrichtenschleife), modale Dialoge werden beantwortet.
''' </summary>
Public Module Fenster

    Public Sub ImThread(ByVal aktion As Action)
        Dim oFehler As Exception = Nothing
        Dim t As New Thread(Sub()
                                Try
                                    aktion()
                                Catch ex As Exception
                                    oFehler = ex
                                End Try
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        If Not t.Join(120000) Then Throw New TimeoutException("Fenster antwortet nicht")
        If oFehler IsNot Nothing Then Throw New Exception(oFehler.Message, oFehler)
    End Sub

    ''' <summary>
    ''' Beantwortet jeden modalen Dialog, der während aktion aufgeht, mit antwort und gibt deren Titel zurück.
    ''' </summary>
    Public Function Beantworte(ByVal antwort As DialogResult, ByVal aktion As Action) As List(Of String)
        Dim titel As New List(Of String)
        Dim vorher As List(Of Form) = Application.OpenForms.Cast(Of Form).ToList
        Dim t As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                                   If Not vorher.Contains(f) AndAlso f.Modal AndAlso f.Visible Then
                                       titel.Add(f.Text)
                                       f.DialogResult = antwort
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            aktion()
        Finally
            t.Stop()
            t.Dispose()
        End Try
        Return titel
    End Function

    ''' <summary>
    ''' Lässt das Fenster arbeiten, bis bedingung gilt (höchstens 20 s).
    ''' </summary>
    Public Sub Warte(ByVal bedingung As Func(Of Boolean))
        Dim bis As Date = Now.AddSeconds(20)
        While Not bedingung() AndAlso Now < bis
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>
    ''' Ein Feld oder Steuerelement (Friend/Private) eines Fensters.
    ''' </summary>
    Public Function Feld(ByVal o As Object, ByVal sName As String) As Object
        Const f As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
        Dim p As PropertyInfo = o.GetType.GetProperty(sName, f)
        If p IsNot Nothing Then Return p.GetValue(o)
        Return o.GetType.GetField(sName, f).GetValue(o)
    End Function

End Module
