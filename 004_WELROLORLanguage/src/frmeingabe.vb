''' <summary>
''' Dialog that collects one or more new key/text pairs into its own table, which the caller reads
''' through Eingaben after ShowDialog returns. Load rebuilds that table, so each showing starts
''' empty; Button1 adds a row and then either closes or clears the boxes for another entry depending
''' on CheckBox1, while Button2 closes without adding anything.
''' </summary>
Friend Class frmEingabe
	Private odt As Data.DataTable

    Public ReadOnly Property Eingaben() As DataTable
        Get
            If odt Is Nothing Then
                odt = New Data.DataTable
            End If
            Return odt
        End Get
    End Property
	Private Sub frmEingabe_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        odt = New Data.DataTable("Neueingabe")
		odt.Columns.Add("txt")
		odt.Columns.Add("lang")
	End Sub

	Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
		SaveEingabe()
		If CheckBox1.Checked = False Then
			Me.Close()
        Else
            txtlang.Text = ""
            txtstandart.Text = ""
            txtstandart.Focus()
        End If

	End Sub
    Private Sub SaveEingabe()
        Dim dtr As DataRow
        dtr = odt.NewRow
        dtr(0) = txtstandart.Text
        ' An empty translation falls back to the standard text, so both columns then hold the same
        ' value.
        If txtlang.Text.Length <> 0 Then
            dtr(1) = txtlang.Text
        Else
            dtr(1) = txtstandart.Text
        End If

		odt.Rows.Add(dtr)
	End Sub

	Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
		Me.Close()
	End Sub
End Class
