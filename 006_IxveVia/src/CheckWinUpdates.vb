Imports System.Runtime.InteropServices
Imports WELROLOR.WindowsUpdate
Public Class CheckWinUpdates

#Region "Public Events"

    ' Event wenn Updatesuche losgeht
    Public Event StartCheckWindowsUpdates()
    ' Event wenn Updatesuche fertig ist
    Public Event EndCheckWIndowsUpdates(ByVal UpdateVerfügbar As Boolean)

#End Region
#Region "Private Events"
    ''' <summary>
    ''' Überprüft Windowsupdates
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CheckUpdatesWindows()
        Try
            Dim blnUpdates As Boolean

            ' erzeuge Event damit Updateinfo zu sehen ist
            RaiseEvent StartCheckWindowsUpdates()
            ' Erzeuge Updateagent zur Abfrage ob neues Update verfügbar

            Dim WinUp As New WindowsUpdateAgent()

            ' Windowsupdate nicht online, weil sowieso bei Deklaration von nöten
            WinUp.SearchOnlineForWindowsUpdates = False
            Dim Anzahl As Long = WinUp.CheckForWindowsUpdates()

            ' sind Windowsupdates da? -> Anzahl in Abfrage, wenn ungleich 0-> True
            ' boolean wird anzahl,true oder false, je nach dem
            If Anzahl <> 0 Then
                blnUpdates = True

            Else
                ' Windowsupdates nicht verfügbar, keine weiteren Updates nötig
                blnUpdates = False
            End If
            RaiseEvent EndCheckWIndowsUpdates(blnUpdates)

        Catch ex As Exception
            ' Die Prüfung ist auch nach einem Fehler beendet; ohne Ergebnis wird zu den Updates geraten.
            RaiseEvent EndCheckWIndowsUpdates(True)
        End Try

    End Sub

#End Region

End Class
