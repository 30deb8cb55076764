Imports System.IO
''' <summary>
''' Zeigt die AGB oder die Lizenzvereinbarung (EULA) aus der Textdatei des Mediums (AGB.txt, EULA.txt).
''' </summary>
Public Class dlgVertrag

    Public Enum eContract
        AGB
        EULA
    End Enum

    Public Overloads Function ShowDialog(ByVal owner As IWin32Window, ByVal Contract As eContract) As DialogResult
        Me.Text = Contract.ToString
        txtVertrag.Text = File.ReadAllText(Main.StartupPath() & Contract.ToString & ".txt")
        Return MyBase.ShowDialog(owner)
    End Function

End Class
