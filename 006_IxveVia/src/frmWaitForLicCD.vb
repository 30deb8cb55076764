Option Explicit On
Imports WELROLOR.Language
Imports System.IO
Public Class frmWaitForLicCD
    Private WithEvents moLanguage As clsLanguage
    ''' <summary>
    ''' Value returned by ShowDialog. It becomes True only after instlic.exe was found and run.
    ''' </summary>
    Private mblnLicCDwasInserted As Boolean = False

    Private mblnOK As Boolean = False
    Sub New(ByRef oLanguage As clsLanguage)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        moLanguage = oLanguage
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub
    ''' <summary>
    ''' Translates the window, starts a one-second polling timer and blocks until the form closes.
    ''' Cancelling through Button2 returns False.
    ''' </summary>
    Public Function ShowDialog(ByVal Parent As Form) As Boolean
        moLanguage.translateWindow(Me, False, False)

        ' 2. Timer starten 
        ' 3. uhr in extra Funktion stoppen
        tmrWait.Interval = 1000
        tmrWait.Enabled = True
        MyBase.ShowDialog(Parent)
        Return mblnLicCDwasInserted
    End Function

    Private Sub tmrWait_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrWait.Tick
        Dim strDrive As String = ""
        Try
            ' Checks the root of each CD, removable or unknown drive for instlic.exe. Any
            ' exception ends this tick's scan, and the next tick tries again while the timer is
            ' still enabled.
            Dim Drives As DriveInfo() = DriveInfo.GetDrives()
            For Each DRIVE As DriveInfo In Drives
                If DRIVE.DriveType = DriveType.CDRom _
                Or DRIVE.DriveType = DriveType.Removable _
                Or DRIVE.DriveType = DriveType.Unknown Then
                    strDrive = DRIVE.RootDirectory.FullName
                    If Not strDrive.EndsWith("\") Then
                        strDrive &= "\"
                    End If
                    'Finde instlic.exe
                    If File.Exists(strDrive & "instlic.exe") Then
                        ' Stopping the timer first ends polling for good, so no scan runs again
                        ' once the license program has been found.
                        tmrWait.Enabled = False


                        Process.Start(strDrive & "instlic.exe").WaitForExit()
                        ' Runs at least once and keeps prompting until programs.conf exists in the
                        ' startup folder.
                        Do
                            MsgBox(moLanguage.Translatetext("instertInstallCD"), , moLanguage.Translatetext("instertInstallCDCap"))

                        Loop Until File.Exists(Main.StartupPath & "programs.conf")

                        mblnOK = True
                        Me.Close()
                        ' The modal dialog ends only after this handler returns, so ShowDialog
                        ' still sees this flag even though it is set after Close.
                        mblnLicCDwasInserted = True
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        tmrWait.Enabled = False
        Me.Close()
    End Sub
End Class
