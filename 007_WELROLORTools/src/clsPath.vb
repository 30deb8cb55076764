''' <summary>
''' Ordner des Systems und der WELROLOR Programme.
''' Unter Mono (Linux) fehlen die Windows-Ordner: sie liegen dann unter einem Stammordner,
''' den die Umgebungsvariable WELROLOR_WINDOWS angibt (Standard: ~/WELROLOR-Windows),
''' mit den Windows-Namen darunter.
''' </summary>
<System.ComponentModel.Description("Ordner des Systems und der WELROLOR Programme")> _
Public Class clsPath

    ''' <summary>
    ''' Ergebnis von CheckFileVersion
    ''' </summary>
    Public Enum eFileState
        ''' <summary>
        ''' Values follow the sign of Version.CompareTo, with NichtVorhanden for a missing file.
        ''' </summary>
        NichtVorhanden = 0
        Aelter = 1
        Equal = 2
        Neuer = 3
    End Enum

    ''' <summary>
    ''' Stammordner der Windows-Ordner, die es unter Mono nicht gibt.
    ''' </summary>
    Private Shared ReadOnly Property WindowsStamm() As String
        Get
            ' Read on every call, so a process can move the whole Windows tree through its
            ' environment, as WizardTests does for each child process.
            Dim strStamm As String = Environment.GetEnvironmentVariable("WELROLOR_WINDOWS")
            If String.IsNullOrEmpty(strStamm) Then
                strStamm = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "WELROLOR-Windows")
            End If
            Return strStamm
        End Get
    End Property

    ''' <summary>
    ''' Der Ordner von Windows; unter Mono der gleichnamige Ordner unter dem Stammordner.
    ''' </summary>
    Private Shared Function GetOrdner(ByVal Ordner As Environment.SpecialFolder, ByVal WindowsName As String) As String
        ' On Unix the SpecialFolder is ignored: with the root "/tmp/x/win", "Windows\System32"
        ' becomes "/tmp/x/win/Windows/System32".
        If Environment.OSVersion.Platform = PlatformID.Unix OrElse Environment.OSVersion.Platform = PlatformID.MacOSX Then
            Return IO.Path.Combine(WindowsStamm, WindowsName.Replace("\", IO.Path.DirectorySeparatorChar))
        End If
        Return Environment.GetFolderPath(Ordner)
    End Function

    Public Shared ReadOnly Property Temp() As String
        Get
            ' GetTempPath ends with a separator, which is removed, e.g. "/tmp/" becomes "/tmp".
            Return IO.Path.GetTempPath.TrimEnd(IO.Path.DirectorySeparatorChar)
        End Get
    End Property

    Public Shared ReadOnly Property Desktop() As String
        Get
            ' Not routed through GetOrdner, so under Mono this path comes from the runtime and not
            ' from the WELROLOR_WINDOWS root.
            Return Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
        End Get
    End Property

    Public Shared ReadOnly Property ProgrammFiles() As String
        Get
            Return GetOrdner(Environment.SpecialFolder.ProgramFiles, "Program Files")
        End Get
    End Property

    Public Shared ReadOnly Property ProgrammFilesX86() As String
        Get
            Return GetOrdner(Environment.SpecialFolder.ProgramFilesX86, "Program Files (x86)")
        End Get
    End Property

    Public Shared ReadOnly Property SystemOrdner() As String
        Get
            Return GetOrdner(Environment.SpecialFolder.System, "Windows\System32")
        End Get
    End Property

    ''' <summary>
    ''' Der Systemordner der 32-Bit Programme eines 64-Bit Systems (sonst gleich SystemOrdner).
    ''' </summary>
    Public Shared ReadOnly Property SystemOrdnerX64() As String
        Get
            ' On 64-bit Windows SystemX86 is SysWOW64; under Mono it is always Windows/SysWOW64
            ' below the root, whatever the bitness.
            Return GetOrdner(Environment.SpecialFolder.SystemX86, "Windows\SysWOW64")
        End Get
    End Property

    Public Shared ReadOnly Property GemeinsameDokumente() As String
        Get
            Return GetOrdner(Environment.SpecialFolder.CommonDocuments, "Users\Public\Documents")
        End Get
    End Property

    Public Shared ReadOnly Property GemeinsameAnwendungsdaten() As String
        Get
            ' All WELROLOR folders hang below this, so under Mono they end up in
            ' <root>/ProgramData/WELROLOR.
            Return GetOrdner(Environment.SpecialFolder.CommonApplicationData, "ProgramData")
        End Get
    End Property

    Public Shared ReadOnly Property GemeinsameProgrammdateien() As String
        Get
            Return GetOrdner(Environment.SpecialFolder.CommonProgramFiles, "Program Files\Common Files")
        End Get
    End Property

    Private Shared ReadOnly Property WELROLOROrdner() As String
        Get
            Return IO.Path.Combine(GemeinsameAnwendungsdaten, "WELROLOR")
        End Get
    End Property

    Public Shared ReadOnly Property WELROLORLog() As String
        Get
            Return IO.Path.Combine(WELROLOROrdner, "Log")
        End Get
    End Property

    Public Shared ReadOnly Property WELROLORLicensePath() As String
        Get
            Return IO.Path.Combine(WELROLOROrdner, "Lizenz")
        End Get
    End Property

    Public Shared ReadOnly Property WELROLORGemeinsamConfigFolder() As String
        Get
            Return IO.Path.Combine(WELROLOROrdner, "Config")
        End Get
    End Property

    ''' <summary>
    ''' Legt die WELROLOR Ordner an, wo sie fehlen.
    ''' </summary>
    ''' <returns>True, wenn alle Ordner vorhanden sind</returns>
    Public Shared Function CheckWELROLORPath() As Boolean
        Try
            ' CreateDirectory also creates the missing parents (ProgramData, WELROLOR). Any
            ' exception, e.g. missing rights, yields False, and folders created before it remain.
            For Each strOrdner As String In New String() {WELROLORLog, WELROLORLicensePath, WELROLORGemeinsamConfigFolder}
                If Not IO.Directory.Exists(strOrdner) Then IO.Directory.CreateDirectory(strOrdner)
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Die Netzlaufwerke
    ''' </summary>
    Public Shared Function GetNetworkHDD() As IO.DriveInfo()
        Return (From di In IO.DriveInfo.GetDrives Where di.DriveType = IO.DriveType.Network).ToArray
    End Function

    ''' <summary>
    ''' Vergleicht die Version einer Datei mit der angegebenen Version.
    ''' </summary>
    Public Shared Function CheckFileVersion(ByVal File As String, ByVal Major As Integer, ByVal Minor As Integer, _
                                            ByVal Build As Integer, ByVal Revision As Integer) As eFileState
        If Not IO.File.Exists(File) Then Return eFileState.NichtVorhanden
        Dim fvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(File)
        Dim vDatei As New Version(fvi.FileMajorPart, fvi.FileMinorPart, fvi.FileBuildPart, fvi.FilePrivatePart)
        Select Case vDatei.CompareTo(New Version(Major, Minor, Build, Revision))
            Case Is < 0
                Return eFileState.Aelter
            Case 0
                Return eFileState.Equal
            Case Else
                Return eFileState.Neuer
        End Select
    End Function
End Class
