' Stand-in for the X5 program's client list and its SQL Server databases, which the COM components
' TD_Mandant.* and TD_DBObjects.* reach. Both live in one DataSet XML file that the environment variable
' X5_MANDANTEN_DATEI names (default: X5Mandanten.xml beside td_mandant.dll):
'   table "Mandant" (Gruppe, MandantenName, DBName, DBServerName, DBUser, DBPassword, DBPath): the clients,
'     one row each; a client's index (MandantenID) is its position within its group.
'   tables "<DBName>.<Tabelle>" (e.g. "X5_Muster.Mandanten", "X5_Muster.Parameter"): the databases' tables.
Imports System.IO
Imports System.Text.RegularExpressions

Friend Module modX5Server

    Friend ReadOnly Property Datei As String
        Get
            Dim s As String = Environment.GetEnvironmentVariable("X5_MANDANTEN_DATEI")
            If String.IsNullOrEmpty(s) Then
                s = Path.Combine(Path.GetDirectoryName(GetType(modX5Server).Assembly.Location), "X5Mandanten.xml")
            End If
            Return s
        End Get
    End Property

    Friend Function Laden() As DataSet
        Dim ds As New DataSet("X5")
        If File.Exists(Datei) Then ds.ReadXml(Datei)
        ds.DataSetName = "X5"
        If Not ds.Tables.Contains("Mandant") Then ds.Tables.Add("Mandant")
        For Each sSpalte As String In New String() {"Gruppe", "MandantenName", "DBName", "DBServerName", "DBUser", "DBPassword", "DBPath"}
            If Not ds.Tables("Mandant").Columns.Contains(sSpalte) Then ds.Tables("Mandant").Columns.Add(sSpalte)
        Next
        Return ds
    End Function

    Friend Sub Speichern(ByVal ds As DataSet)
        ds.WriteXml(Datei)
    End Sub

    ''' <summary>The clients of a group, in the order of the file (group names ignore case).</summary>
    Friend Function Mandanten(ByVal ds As DataSet, ByVal Gruppe As String) As DataRow()
        Return (From r As DataRow In ds.Tables("Mandant").Rows
                Where String.Equals(r("Gruppe").ToString, Gruppe, StringComparison.OrdinalIgnoreCase)).ToArray
    End Function

    ''' <summary>The tables of one database, named without the database prefix.</summary>
    Friend Function Datenbank(ByVal ds As DataSet, ByVal DBName As String) As DataSet
        Dim dsDB As New DataSet(DBName)
        For Each t As DataTable In ds.Tables
            If t.TableName.StartsWith(DBName & ".", StringComparison.OrdinalIgnoreCase) Then
                Dim tKopie As DataTable = t.Copy
                tKopie.TableName = t.TableName.Substring(DBName.Length + 1)
                dsDB.Tables.Add(tKopie)
            End If
        Next
        Return dsDB
    End Function

    ''' <summary>Replaces the tables of a database by those of dsDB.</summary>
    Friend Sub DatenbankErsetzen(ByVal ds As DataSet, ByVal DBName As String, ByVal dsDB As DataSet)
        For Each t As DataTable In ds.Tables.Cast(Of DataTable).ToArray
            If t.TableName.StartsWith(DBName & ".", StringComparison.OrdinalIgnoreCase) Then ds.Tables.Remove(t)
        Next
        For Each t As DataTable In dsDB.Tables
            Dim tKopie As DataTable = t.Copy
            tKopie.TableName = DBName & "." & t.TableName
            ds.Tables.Add(tKopie)
        Next
    End Sub

    ''' <summary>The rows of "SELECT * FROM t [WHERE c = 'v']" on a database.</summary>
    Friend Function Abfrage(ByVal DBName As String, ByVal SQL As String) As DataRow()
        Dim m As Match = Regex.Match(SQL, "^\s*SELECT\s+\*\s+FROM\s+(\w+)\s*(?:WHERE\s+(\w+)\s*=\s*'((?:[^']|'')*)')?\s*$", RegexOptions.IgnoreCase)
        If Not m.Success Then Throw New Exception("SQL wird nicht unterstützt: " & SQL)
        Dim t As DataTable = Tabelle(Laden(), DBName, m.Groups(1).Value)
        If Not m.Groups(2).Success Then Return t.Select()
        Dim sWert As String = m.Groups(3).Value.Replace("''", "'")
        Return (From r As DataRow In t.Rows
                Where String.Equals(r(m.Groups(2).Value).ToString, sWert, StringComparison.OrdinalIgnoreCase)).ToArray
    End Function

    Friend Function Tabelle(ByVal ds As DataSet, ByVal DBName As String, ByVal Name As String) As DataTable
        If Not ds.Tables.Contains(DBName & "." & Name) Then Throw New Exception("Ungültiger Objektname '" & Name & "' in der Datenbank '" & DBName & "'.")
        Return ds.Tables(DBName & "." & Name)
    End Function
End Module
