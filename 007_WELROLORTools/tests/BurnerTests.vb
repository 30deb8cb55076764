Imports WELROLOR.Tools.Burner

''' <summary>
''' Brennen auf den Stellvertreter-Rekorder: die Abbilddatei, die WELROLOR_BRENNER nennt.
''' </summary>
Public Class BurnerTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test gets its own freshly created
    ''' folder. mstrAbbild is declared after mstrOrdner because field initializers run in order, and
    ''' it needs the folder path.
    ''' </summary>
    Private ReadOnly mstrOrdner As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath, "WELROLORBurner." & Guid.NewGuid.ToString("N"))).FullName
    Private ReadOnly mstrAbbild As String = IO.Path.Combine(mstrOrdner, "medium.iso")

    Public Sub New()
        ' The image file itself is not created here. Tests create it when they want a medium, and
        ' while it is absent DiscInserted reports no disc.
        Environment.SetEnvironmentVariable("WELROLOR_BRENNER", mstrAbbild)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs after each test: the variable is cleared, and deleting the folder tree also removes
        ' the image and any extracted files.
        Environment.SetEnvironmentVariable("WELROLOR_BRENNER", Nothing)
        IO.Directory.Delete(mstrOrdner, True)
    End Sub

    <Fact>
    Public Sub BurnBrenntDieDateienAufDasMedium()
        IO.File.WriteAllText(mstrOrdner & "/dasi.zip", "Sicherung vom Montag")
        IO.File.WriteAllText(mstrOrdner & "/info.txt", "Info")
        IO.File.WriteAllBytes(mstrAbbild, New Byte() {}) ' leeres Medium

        Dim oBurner As New clsBurner
        Dim blnStart, blnFailed As Boolean
        ' Starts at -1 so that the assertion of 100 fails if Progressing never fires.
        Dim dblProzent As Double = -1
        ' EndProgress sets this event, so the test waits on it instead of assuming the burn has
        ' finished when Burn returns.
        Dim oEnde As New Threading.ManualResetEvent(False)
        AddHandler oBurner.StartProgress, Sub() blnStart = True
        AddHandler oBurner.Progressing, Sub(p As Double, s As Integer, t As String, ByRef a As Boolean) dblProzent = p
        AddHandler oBurner.EndProgress, Sub(f As Boolean, m As String, n As Long)
                                            blnFailed = f
                                            oEnde.Set()
                                        End Sub
        oBurner.setRecorder(0)
        ' The second argument is the folder on the medium. dasi.zip lands at the root and info.txt
        ' under Info, as the extraction below checks.
        oBurner.AddFile(mstrOrdner & "\dasi.zip", "\")
        oBurner.AddFile(mstrOrdner & "\info.txt", "\Info")
        ' True because the image file exists here as an empty file.
        Assert.True(oBurner.DiscInserted)
        oBurner.Burn()

        ' WaitOne returns False after 60 seconds, so a burn that never ends fails the test instead
        ' of hanging it.
        Assert.True(oEnde.WaitOne(60000))
        Assert.True(blnStart)
        Assert.Equal(100, dblProzent)
        ' On failure the assertion message lists the burner's collected errors.
        Assert.False(blnFailed, String.Join(" ", oBurner.Errors))

        ' vom Medium zurücklesen
        Dim strZiel = IO.Path.Combine(mstrOrdner, "gelesen")
        ' Reads the written image back with xorriso and extracts its whole tree into strZiel.
        Dim psi As New ProcessStartInfo("xorriso", "-osirrox on -indev stdio:" & mstrAbbild & " -extract / " & strZiel) With {.UseShellExecute = False, .RedirectStandardError = True}
        Using p = Process.Start(psi)
            ' Standard error is drained before waiting, otherwise a full redirected pipe could
            ' block xorriso and WaitForExit would never return.
            p.StandardError.ReadToEnd()
            p.WaitForExit()
        End Using
        Assert.Equal("Sicherung vom Montag", IO.File.ReadAllText(strZiel & "/dasi.zip"))
        Assert.Equal("Info", IO.File.ReadAllText(strZiel & "/Info/info.txt"))
    End Sub

    <Fact>
    Public Sub BurnOhneOderMitSchreibgeschuetztemMediumGibtDenCode()
        ' No image file exists yet in this test, so the burner sees no medium.
        Dim oBurner As New clsBurner
        oBurner.AddFile(GetType(clsBurner).Assembly.Location, "\")
        Assert.False(oBurner.DiscInserted)
        ' Burn throws an Exception whose inner exception carries the expected code as its message.
        Dim ex = Assert.Throws(Of Exception)(Sub() oBurner.Burn())
        Assert.Equal("101500000011", ex.InnerException.Message)

        ' Now an empty medium exists but is read-only. The FileInfo initializer sets the attribute
        ' on the file at once, which gives a different code.
        IO.File.WriteAllBytes(mstrAbbild, New Byte() {})
        Dim fi As New IO.FileInfo(mstrAbbild) With {.IsReadOnly = True}
        ex = Assert.Throws(Of Exception)(Sub() oBurner.Burn())
        Assert.Equal("101500000012", ex.InnerException.Message)
    End Sub
End Class
