Imports System
Imports System.IO

''' <summary>
''' Modal dialog that waits until a removable drive appears that was not there before, and returns
''' its root path.
''' </summary>
Public Class frmGetUSB

    ''' <summary>
    ''' Stays empty until a new drive is seen.
    ''' </summary>
    Private mstrUSBPath As String = ""
    Private marDrives As ArrayList
    Private mbWasHere As Boolean = False

    Private Sub frmGetUSB_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The removable drives are checked every 100 ms.
        Timer1.Interval = 100
        Timer1.Enabled = True
    End Sub

    Public Overloads Function ShowDialog(parent As Windows.Forms.Form) As String
        ' The first call only records the removable drives already present, so a stick plugged in
        ' before the dialog opens is never returned.
        GetUSBPath()

        ShowDialog()
        ShowDialog = mstrUSBPath
    End Function

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        mstrUSBPath = GetUSBPath()

        ' Any non-empty path counts as found, and closing the modal form ends ShowDialog.
        If mstrUSBPath.Length Then
            Me.Close()
        End If


    End Sub

    Private Function GetUSBPath() As String
        Static x As Integer

        x += 1
        Dim oUSBDrives As ArrayList = Nothing

        Dim bIn As Boolean = True

        GetUSBPath = ""
        '' Start context
        Try
            '' Wechselmedien prüfen
            Dim oDrives() As DriveInfo = IO.DriveInfo.GetDrives()

            '' DEvice hinzufügen
            For Each oDevice As DriveInfo In oDrives
                '' Alle Wechselmedien aufrufen
                If oUSBDrives Is Nothing Then
                    oUSBDrives = New ArrayList
                End If
                If oDevice.DriveType = DriveType.Removable Then
                    oUSBDrives.Add(oDevice)

                End If
            Next

            '' Liste der USB Laufwerke prüfen
            If marDrives Is Nothing Then
                marDrives = New ArrayList
            End If

            '' Sicherstellen das es nicht beim ersten mal schon passiert
            If mbWasHere Then

                '' Prüfen, ob der USB Anschluss genutzt ist
                If oUSBDrives.Count > 0 Then

                    '' ist es der gleiche USB-Stick, ggf. anhalten
                    If marDrives.Count Then
                        '' FAlls die MArddrives fehlen
                        For Each oItem As DriveInfo In oUSBDrives
                            '' Prüfen ob das Laufwerk gerade erst eingebunden wurde
                            For Each oMarItem As DriveInfo In marDrives
                                If oMarItem.Name = oItem.Name Then
                                    bIn = True
                                    Exit For
                                Else
                                    bIn = False
                                End If
                            Next

                            ' A drive whose name matches none in the previous snapshot is new. If
                            ' several are new, the last one wins.
                            If Not bIn Then
                                GetUSBPath = oItem.Name
                            End If


                        Next

                        ' The snapshot is replaced on every call, so a drive counts as new only on
                        ' the tick it first appears.
                        marDrives = oUSBDrives
                    Else
                        '' Haben wir hier einen USB Laufwerkstick?
                        If oUSBDrives.Count = 1 Then
                            '' jo, dan liefern wir den Namen
                            For Each oItem As DriveInfo In oUSBDrives
                                '' Prüfen ob das Laufwerk gerade erst eingebunden wurde
                                GetUSBPath = oItem.Name


                            Next

                        End If

                        ' Coming from an empty snapshot, a path was returned only if exactly one
                        ' drive is present now, so two at once give none.
                        marDrives = oUSBDrives
                    End If
                Else
                    marDrives = oUSBDrives
                End If
            Else
                ' The first call sets the baseline and never returns a path.
                mbWasHere = True
                marDrives = oUSBDrives
            End If

        Catch ex As Exception
            '' Kein Wechselmedium derzeit angeschlossen
            Throw ex

        End Try

        '' Rückgabe USB Laufwerk
        Return GetUSBPath

    End Function

End Class
