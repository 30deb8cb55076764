Imports WELROLOR.Zip
Imports System.IO

Public Class ZipTests
    Implements IDisposable

    ''' <summary>
    ''' Everything lives below one unique temp folder per test instance, so Dispose removes sources,
    ''' archive and extracted files in one call.
    ''' </summary>
    Private ReadOnly mstrTemp As String = Path.Combine(Path.GetTempPath, "WELROLORZipTests" & Guid.NewGuid.ToString("N"))
    Private ReadOnly mstrQuelle As String = Path.Combine(mstrTemp, "Quelle")
    Private ReadOnly mstrZip As String = mstrTemp & "\dasi.zip"

    Public Sub New()
        Directory.CreateDirectory(mstrQuelle & "\Unter")
        File.WriteAllText(mstrQuelle & "\mandant.conf", "Mandant=PP32")
        File.WriteAllText(mstrQuelle & "\Unter\daten.txt", "Daten")
        ' names that are no plain pattern for FastZip's file filter: "a.txt" lies within "data.txt", "(alt)" is a group
        For Each s As String In {"a.txt", "data.txt", "DBMandant (alt).zip"}
            File.WriteAllText(mstrQuelle & "\" & s, s)
        Next
        Dim oZip As New clsZip
        ' The archive is built in the constructor, so every test starts from a fresh password
        ' protected archive of the same five files.
        oZip.AddDirectory(mstrQuelle, True, True)
        oZip.ZipFile = mstrZip
        oZip.Password = "geheim"
        ' Compress reports success as True; a failure stops every test at construction.
        Assert.True(oZip.Compress())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(mstrTemp, True)
    End Sub

    <Fact>
    Public Sub CompressBrowseAndDeCompressWithPassword()
        Dim arEintraege = (New clsZip).Browse(mstrZip)
        ' Browse names nested entries with "/"; ordinal order sorts upper case before lower case,
        ' so "DBMandant (alt).zip" and "Unter/daten.txt" come before "a.txt".
        Assert.Equal({"DBMandant (alt).zip", "Unter/daten.txt", "a.txt", "data.txt", "mandant.conf"}, arEintraege.Cast(Of String).OrderBy(Function(s) s, StringComparer.Ordinal).ToArray)

        Dim oZip As New clsZip With {.ZipFile = mstrZip, .Password = "geheim"}
        ' The folder of each entry is recreated below the target, so Unter/daten.txt lands in
        ' Ziel\Unter.
        Assert.True(oZip.DeCompress(mstrTemp & "\Ziel"))
        Assert.Equal("Mandant=PP32", File.ReadAllText(mstrTemp & "\Ziel\mandant.conf"))
        Assert.Equal("Daten", File.ReadAllText(mstrTemp & "\Ziel\Unter\daten.txt"))
        Assert.Equal("DBMandant (alt).zip", File.ReadAllText(mstrTemp & "\Ziel\DBMandant (alt).zip"))
    End Sub

    <Fact>
    Public Sub DeCompressFilesExtractsOnlyTheChosenEntries()
        Dim oZip As New clsZip With {.Password = "geheim"}
        ' Only the two named entries may come out: data.txt must stay behind although its name
        ' contains "a.txt", and the parentheses must match literally.
        Assert.True(oZip.DeCompressFiles(mstrZip, mstrTemp & "\Dasi", New ArrayList From {"a.txt", "DBMandant (alt).zip"}))
        Assert.Equal({"DBMandant (alt).zip", "a.txt"}, Directory.GetFileSystemEntries(mstrTemp & "/Dasi").Select(AddressOf Path.GetFileName).OrderBy(Function(s) s, StringComparer.Ordinal))
    End Sub

    <Fact>
    Public Sub DeCompressAndDeCompressFilesKeepTheFilesTheUserWouldNotOverwrite()
        For Each s As String In {"\Ziel\Unter", "\Dasi"}
            Directory.CreateDirectory(mstrTemp & s)
        Next
        For Each s As String In {"\Ziel\a.txt", "\Ziel\Unter\daten.txt", "\Dasi\a.txt", "\Dasi\daten.txt"}
            File.WriteAllText(mstrTemp & s, "alt")
        Next
        Dim arGefragt As New ArrayList
        Dim oZip As New clsZip With {.ZipFile = mstrZip, .Password = "geheim"}
        ' The handler records each file it is asked about and answers No, so the existing file
        ' keeps its content.
        AddHandler oZip.Message, Sub(Datei As String, lngErr As Long, ByRef Antwort As clsZip.eZipUserResponse)
                                     arGefragt.Add(Datei)
                                     Antwort = clsZip.eZipUserResponse.No
                                 End Sub
        ' the entry Unter/daten.txt is asked for at Ziel\Unter\daten.txt, where it is written
        Assert.True(oZip.DeCompress(mstrTemp & "\Ziel"))
        ' mandant.conf is not asked about because no file existed in its place; it is written
        ' normally.
        Assert.Equal({"Unter/daten.txt", "a.txt"}, arGefragt.Cast(Of String).OrderBy(Function(s) s, StringComparer.Ordinal))
        Assert.Equal("alt", File.ReadAllText(mstrTemp & "\Ziel\a.txt"))
        Assert.Equal("alt", File.ReadAllText(mstrTemp & "\Ziel\Unter\daten.txt"))
        Assert.Equal("Mandant=PP32", File.ReadAllText(mstrTemp & "\Ziel\mandant.conf"))

        ' No_AllFiles declines this conflict and every later one; Dasi\daten.txt is no conflict of Unter/daten.txt
        oZip = New clsZip With {.Password = "geheim"}
        ' The answer covers the first conflict, Dasi\a.txt, and any after it.
        AddHandler oZip.Message, Sub(Datei As String, lngErr As Long, ByRef Antwort As clsZip.eZipUserResponse) Antwort = clsZip.eZipUserResponse.No_AllFiles
        Assert.True(oZip.DeCompressFiles(mstrZip, mstrTemp & "\Dasi", New ArrayList From {"a.txt", "Unter/daten.txt"}))
        Assert.Equal("alt", File.ReadAllText(mstrTemp & "\Dasi\a.txt"))
        ' The older top-level Dasi\daten.txt is no target of Unter/daten.txt, which is written
        ' below Dasi\Unter without a question.
        Assert.Equal("Daten", File.ReadAllText(mstrTemp & "\Dasi\Unter\daten.txt"))
    End Sub

    <Fact>
    Public Sub DeCompressWithWrongPasswordFails()
        Dim oZip As New clsZip With {.ZipFile = mstrZip, .Password = "falsch"}
        ' A wrong password makes DeCompress return False instead of throwing.
        Assert.False(oZip.DeCompress(mstrTemp & "\Ziel"))
    End Sub
End Class
