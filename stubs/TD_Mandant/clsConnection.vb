' Stand-in for the connection object of the X5 program's COM class TD_Mandant.clsMandantenDialog
' (GetConnection): runs the SQL its callers send on the selected client's database in the stand-in's file.
Imports System.Text.RegularExpressions

Public Class clsConnection
    Public Property LastErrorMsg As String = ""

    Friend Sub New(ByVal DBName As String)
        Me.DBName = DBName
    End Sub

    Friend ReadOnly Property DBName As String

    ''' <summary>Runs "BACKUP DATABASE "db" TO DISK = 'file' ..." or "UPDATE t SET c = 'v'".</summary>
    Public Function ExecuteSQL(ByVal SQL As String) As Boolean
        Try
            Dim ds As DataSet = Laden()
            Dim m As Match = Regex.Match(SQL, "^\s*BACKUP\s+DATABASE\s+""?([^""\s]+)""?\s+TO\s+DISK\s*=\s*'([^']*)'", RegexOptions.IgnoreCase)
            If m.Success Then
                Dim dsDB As DataSet = Datenbank(ds, m.Groups(1).Value)
                If dsDB.Tables.Count = 0 Then Throw New Exception("Die Datenbank '" & m.Groups(1).Value & "' ist nicht vorhanden.")
                dsDB.WriteXml(m.Groups(2).Value, XmlWriteMode.WriteSchema)
                Return True
            End If
            m = Regex.Match(SQL, "^\s*UPDATE\s+(\w+)\s+SET\s+(\w+)\s*=\s*'((?:[^']|'')*)'\s*$", RegexOptions.IgnoreCase)
            If Not m.Success Then Throw New Exception("SQL wird nicht unterstützt: " & SQL)
            For Each r As DataRow In Tabelle(ds, DBName, m.Groups(1).Value).Rows
                r(m.Groups(2).Value) = m.Groups(3).Value.Replace("''", "'")
            Next
            Speichern(ds)
            Return True
        Catch ex As Exception
            LastErrorMsg = ex.Message
            Return False
        End Try
    End Function
End Class
