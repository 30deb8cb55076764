Imports System.IO
Public Class frmDebug

    ''' <summary>
    ''' Reads back whatever table was bound to the grid. A non-DataTable source makes CType throw.
    ''' </summary>
    Public Property Table() As DataTable
        Get
            Return CType(DataGridView1.DataSource, DataTable)
        End Get
        Set(ByVal value As DataTable)
            DataGridView1.DataSource = value
        End Set
    End Property
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim oTxt As TextWriter

        Try
            ' The True argument appends, so each save adds every current ListBox line after the
            ' lines of earlier saves in the same desktop file.
            oTxt = New StreamWriter(WELROLOR.Tools.clsPath.Desktop & "\WELROLOR Installationsprotokoll.txt", True)
            For Each eintrag As String In ListBox1.Items
                oTxt.WriteLine(eintrag)
            Next
            oTxt.Close()
            MsgBox("Das Log ist unter " & WELROLOR.Tools.clsPath.Desktop & "\WELROLOR Installationsprotokoll.txt gesichert.")
        Catch ex As Exception
            MsgBox("Konnte Debug Log nicht sichern:" & Environment.NewLine & ex.Message)
        End Try

    End Sub

    Public Sub AddLog(ByVal txt As String)
        ListBox1.Items.Add(txt)
        ' Selecting the last item scrolls the list to the newest entry. Refresh repaints
        ' immediately so entries appear while the UI thread is still busy.
        ListBox1.SelectedIndex = ListBox1.Items.Count - 1
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' AddDebug and AddLifeProt both forward here, so all messages land in the same list and the
    ''' same saved file.
    ''' </summary>
    Public Sub AddDebug(ByVal txt As String)
        AddLog(txt)
    End Sub

    Public Sub AddLifeProt(ByVal txt As String)
        AddLog(txt)
    End Sub

    Private Sub frmDebug_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
