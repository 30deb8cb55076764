<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEingabe
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.txtlang = New System.Windows.Forms.TextBox
		Me.txtstandart = New System.Windows.Forms.TextBox
		Me.Label3 = New System.Windows.Forms.Label
		Me.Label2 = New System.Windows.Forms.Label
		Me.Button1 = New System.Windows.Forms.Button
		Me.CheckBox1 = New System.Windows.Forms.CheckBox
		Me.Button2 = New System.Windows.Forms.Button
		Me.SuspendLayout()
		'
		'txtlang
		'
		Me.txtlang.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtlang.Location = New System.Drawing.Point(11, 125)
		Me.txtlang.Multiline = True
		Me.txtlang.Name = "txtlang"
		Me.txtlang.Size = New System.Drawing.Size(394, 69)
		Me.txtlang.TabIndex = 7
		'
		'txtstandart
		'
		Me.txtstandart.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtstandart.Location = New System.Drawing.Point(12, 27)
		Me.txtstandart.Multiline = True
		Me.txtstandart.Name = "txtstandart"
		Me.txtstandart.Size = New System.Drawing.Size(393, 76)
		Me.txtstandart.TabIndex = 6
		'
		'Label3
		'
		Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.Label3.AutoSize = True
		Me.Label3.Location = New System.Drawing.Point(11, 108)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(52, 13)
		Me.Label3.TabIndex = 5
		Me.Label3.Text = "Übersetzt"
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.Location = New System.Drawing.Point(8, 15)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(64, 13)
		Me.Label2.TabIndex = 4
		Me.Label2.Text = "Standarttext"
		'
		'Button1
		'
		Me.Button1.Location = New System.Drawing.Point(14, 214)
		Me.Button1.Name = "Button1"
		Me.Button1.Size = New System.Drawing.Size(75, 23)
		Me.Button1.TabIndex = 8
		Me.Button1.Text = "Speichern"
		Me.Button1.UseVisualStyleBackColor = True
		'
		'CheckBox1
		'
		Me.CheckBox1.AutoSize = True
		Me.CheckBox1.Checked = True
		Me.CheckBox1.CheckState = System.Windows.Forms.CheckState.Checked
		Me.CheckBox1.Location = New System.Drawing.Point(14, 243)
		Me.CheckBox1.Name = "CheckBox1"
		Me.CheckBox1.Size = New System.Drawing.Size(150, 17)
		Me.CheckBox1.TabIndex = 9
		Me.CheckBox1.Text = "Mehr als eine Neueingabe"
		Me.CheckBox1.UseVisualStyleBackColor = True
		'
		'Button2
		'
		Me.Button2.Location = New System.Drawing.Point(330, 214)
		Me.Button2.Name = "Button2"
		Me.Button2.Size = New System.Drawing.Size(75, 23)
		Me.Button2.TabIndex = 10
		Me.Button2.Text = "Abbrechen"
		Me.Button2.UseVisualStyleBackColor = True
		'
		'frmEingabe
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(417, 263)
		Me.Controls.Add(Me.Button2)
		Me.Controls.Add(Me.CheckBox1)
		Me.Controls.Add(Me.Button1)
		Me.Controls.Add(Me.txtlang)
		Me.Controls.Add(Me.txtstandart)
		Me.Controls.Add(Me.Label3)
		Me.Controls.Add(Me.Label2)
		Me.Name = "frmEingabe"
		Me.Text = "Eingabe von neuen Meldungen"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
    Friend WithEvents txtlang As System.Windows.Forms.TextBox
	Friend WithEvents txtstandart As System.Windows.Forms.TextBox
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents Button1 As System.Windows.Forms.Button
	Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
	Friend WithEvents Button2 As System.Windows.Forms.Button
End Class
