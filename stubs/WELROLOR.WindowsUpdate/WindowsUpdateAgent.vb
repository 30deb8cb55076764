' Stand-in for the Windows Update Agent, the Windows service that 006's CheckWinUpdates asks for pending updates.
' This machine has no such service: the stand-in reports as many pending updates as the environment variable
' WINDOWSUPDATE_PENDING gives (default none).
Public Class WindowsUpdateAgent

    ''' <summary>True: search online; the stand-in has nothing to search and only keeps the flag.</summary>
    Public Property SearchOnlineForWindowsUpdates As Boolean = True

    ''' <summary>Number of pending updates.</summary>
    Public Function CheckForWindowsUpdates() As Long
        Dim strAnzahl As String = Environment.GetEnvironmentVariable("WINDOWSUPDATE_PENDING")
        If String.IsNullOrEmpty(strAnzahl) Then Return 0
        Return CLng(strAnzahl)
    End Function

End Class
