' Stand-in for the programs on the sample install medium of 006 (the installer wizard): the setups
' (install\setup.exe) and CD Tools (CDTools.exe, a copy of this program).
' As a setup it installs what its arguments name:
'   setup.exe "<folder below Program Files>" <file> [...]: creates the folder with the file and notes the call in setup.log;
'   setup.exe ... /instancename="NAME" ... (SQL Server Express): creates the instance folder with sqlservr.exe and SQLAGENT.EXE.
' Like 32-bit setups they install into Program Files (x86) on a 64-bit system. Under Mono the Windows folders lie below
' $WELROLOR_WINDOWS (default ~/WELROLOR-Windows), as in WELROLOR.Tools.clsPath.
' Without arguments (CD Tools) it notes its start in started.txt in $WELROLOR_STUBS_STATE (default ~/.welrolor-stubs).
Imports System.IO

Module Setup

    Function Main(ByVal args() As String) As Integer
        If args.Length = 0 Then
            Dim strState As String = Environment.GetEnvironmentVariable("WELROLOR_STUBS_STATE")
            If String.IsNullOrEmpty(strState) Then strState = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".welrolor-stubs")
            Directory.CreateDirectory(strState)
            File.AppendAllText(Path.Combine(strState, "started.txt"), Environment.GetCommandLineArgs()(0) & Environment.NewLine)
            Return 0
        End If

        Dim strInstanz As String = ""
        For Each strArg As String In args
            If strArg.ToLower.StartsWith("/instancename=") Then strInstanz = strArg.Substring(14).Trim(""""c)
        Next
        If strInstanz.Length <> 0 Then
            ' SQL Server: die Instanz und die gemeinsamen Dateien
            Dim strBinn As String = Path.Combine(ProgrammOrdner(True), "Microsoft SQL Server", "MSSQL10." & strInstanz, "MSSQL", "Binn")
            Directory.CreateDirectory(strBinn)
            Directory.CreateDirectory(Path.Combine(ProgrammOrdner(False), "Microsoft SQL Server"))
            File.WriteAllText(Path.Combine(strBinn, "sqlservr.exe"), "")
            File.WriteAllText(Path.Combine(strBinn, "SQLAGENT.EXE"), "")
            Return 0
        End If

        If args.Length < 2 Then
            Console.Error.WriteLine("setup: folder and file expected")
            Return 1
        End If
        Dim strZiel As String = Path.Combine(ProgrammOrdner(True), args(0).Replace("\"c, Path.DirectorySeparatorChar))
        Directory.CreateDirectory(strZiel)
        File.WriteAllText(Path.Combine(strZiel, args(1)), "")
        File.AppendAllText(Path.Combine(strZiel, "setup.log"), String.Join(" ", args) & Environment.NewLine)
        Return 0
    End Function

    Private Function ProgrammOrdner(ByVal bX86 As Boolean) As String
        Dim bOrdnerX86 As Boolean = bX86 AndAlso Environment.Is64BitOperatingSystem
        If Environment.OSVersion.Platform <> PlatformID.Unix Then
            Return Environment.GetFolderPath(If(bOrdnerX86, Environment.SpecialFolder.ProgramFilesX86, Environment.SpecialFolder.ProgramFiles))
        End If
        Dim strStamm As String = Environment.GetEnvironmentVariable("WELROLOR_WINDOWS")
        If String.IsNullOrEmpty(strStamm) Then strStamm = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "WELROLOR-Windows")
        Return Path.Combine(strStamm, If(bOrdnerX86, "Program Files (x86)", "Program Files"))
    End Function

End Module
