''' <summary>
''' Shows two labelled progress bars that callers update through SetStat1 and SetStat2, while
''' clicking the tray icon toggles the form's visibility. Each update caps the value at the maximum,
''' then repaints and pumps pending messages so the form stays responsive during long work on the
''' calling thread.
''' </summary>
Public Class frmVerbose
    Private Sub NotifyIcon1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseClick
        If Me.Visible = False Then
            Me.Visible = True
        Else
            Me.Visible = False
        End If
    End Sub
    Public Sub SetStat1(ByVal value As Integer, ByVal max As Integer, ByVal txt As String)
        ' Any failing assignment is skipped and the remaining steps still run.
        On Error Resume Next
        lblStat1.Text = txt
        prgstat1.Maximum = max
        ' A value above max is capped, e.g. value 12 with max 10 shows 10.
        If value <= max Then
            prgstat1.Value = value
        Else
            prgstat1.Value = max
        End If
        Me.Refresh()
        Application.DoEvents()
    End Sub
    Public Sub SetStat2(ByVal value As Integer, ByVal max As Integer, ByVal txt As String)
        On Error Resume Next
        lblstat2.Text = txt
        prgstat2.Maximum = max
        If value <= max Then
            prgstat2.Value = value
        Else
            prgstat2.Value = max
        End If
        Me.Refresh()
        Application.DoEvents()
    End Sub
End Class
