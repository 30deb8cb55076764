' Stand-in for the maker's error service on the FAQ server: brabeDex.clsErrorHandler.SendCompleteErrorData sends the
' data of an error as a GET to http://faq.example/X6/index.php?errnr=...&errfnkt=...&modul=...&exe=...&exmessage=...
' This stand-in listens on faq.example:80 (an /etc/hosts line from .ci/servers.sh points it at 127.0.0.2, beside the
' web server on 127.0.0.1), keeps each request it receives as one line "<time> <path and query>" in errors.txt of
' its folder and answers "OK".
' Start: mono ErrorService.exe [folder]   (default folder /var/lib/welrolor-errorservice)
Public Class ErrorService
    Public Const Adresse As String = "http://faq.example:80/X6/"

    Private ReadOnly mstrDatei As String
    Private moListener As Net.HttpListener

    Public Sub New(ByVal Ordner As String)
        IO.Directory.CreateDirectory(Ordner)
        mstrDatei = IO.Path.Combine(Ordner, "errors.txt")
    End Sub

    Public Sub Start()
        moListener = New Net.HttpListener
        moListener.Prefixes.Add(Adresse)
        moListener.Start()
        moListener.BeginGetContext(AddressOf Empfangen, Nothing)
    End Sub

    Public Sub [Stop]()
        moListener.Close()
    End Sub

    Private Sub Empfangen(ByVal ar As IAsyncResult)
        Dim oKontext As Net.HttpListenerContext
        Try
            oKontext = moListener.EndGetContext(ar)
            moListener.BeginGetContext(AddressOf Empfangen, Nothing)
        Catch ex As Exception
            Return ' gestoppt
        End Try
        SyncLock Me
            IO.File.AppendAllText(mstrDatei, Date.Now.ToString("s") & " " & oKontext.Request.RawUrl & vbLf)
        End SyncLock
        Dim arAntwort As Byte() = Text.Encoding.ASCII.GetBytes("OK")
        oKontext.Response.OutputStream.Write(arAntwort, 0, arAntwort.Length)
        oKontext.Response.Close()
    End Sub

    Public Shared Sub Main(ByVal args As String())
        Dim oDienst As New ErrorService(If(args.Length > 0, args(0), "/var/lib/welrolor-errorservice"))
        oDienst.Start()
        Console.WriteLine("Fehlerdienst auf " & Adresse & ", Ablage " & oDienst.mstrDatei)
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Class
