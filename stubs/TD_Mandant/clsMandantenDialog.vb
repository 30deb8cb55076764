' Stand-in for the X5 program's COM class TD_Mandant.clsMandantenDialog: selects and registers clients
' of the client list and opens the selected client's database (see modX5Server for the file behind both).
Imports System.IO

<System.Runtime.InteropServices.ProgId("TD_Mandant.clsMandantenDialog")>
Public Class clsMandantenDialog
    Private moDaten As clsMandantenDaten
    Private moConnection As clsConnection

    Public Property LastErrorMsg As String = ""
    Public Property LastErrorNumber As Integer

    Public Function GetMandantenCount() As Integer
        Return Mandanten(Laden, "PP32").Length
    End Function

    ''' <summary>Selects the client at Index (from 1) of the group; the two flags are not used here.</summary>
    Public Function SetMandantByIndex(ByVal Gruppe As String, ByVal Index As Object, Optional ByVal Flag1 As Object = Nothing, Optional ByVal Flag2 As Object = Nothing) As Boolean
        Dim arMandanten As DataRow() = Mandanten(Laden, Gruppe)
        Dim i As Integer = CInt(Index)
        moConnection = Nothing
        If i < 1 OrElse i > arMandanten.Length Then
            moDaten = Nothing
            Return Fehler(1, "Mandant " & i & " der Gruppe " & Gruppe & " ist nicht vorhanden.")
        End If
        Dim r As DataRow = arMandanten(i - 1)
        moDaten = New clsMandantenDaten With {.MandantenID = i, .MandantenName = r("MandantenName").ToString,
            .DBName = r("DBName").ToString, .DBServerName = r("DBServerName").ToString, .DBUser = r("DBUser").ToString,
            .DBPassword = r("DBPassword").ToString, .DBPath = r("DBPath").ToString}
        Return True
    End Function

    Public Function GetMandantenDaten() As clsMandantenDaten
        Return moDaten
    End Function

    ''' <summary>The connection to the selected client's database; the same object until another selection.</summary>
    Public Function GetConnection() As clsConnection
        If moConnection Is Nothing Then moConnection = New clsConnection(If(moDaten Is Nothing, "", moDaten.DBName))
        Return moConnection
    End Function

    ''' <summary>The server's backup folder: "backup" beside the file.</summary>
    Public Function GetBackupPath() As String
        Dim s As String = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(Datei)), "backup")
        Directory.CreateDirectory(s)
        Return s
    End Function

    ''' <summary>Restores a file written by BACKUP DATABASE as database DBName.</summary>
    Public Function RestoreDatabaseFromFile(ByVal Bakfile As String, ByVal Daten As Object, ByVal DBName As String) As Boolean
        Try
            Dim dsDB As New DataSet
            dsDB.ReadXml(Bakfile)
            Dim ds As DataSet = Laden()
            DatenbankErsetzen(ds, DBName, dsDB)
            Speichern(ds)
            Return True
        Catch ex As Exception
            Return Fehler(2, ex.Message)
        End Try
    End Function

    ''' <summary>Registers a client in the group.</summary>
    Public Function CreateMandant(ByVal Daten As Object, ByVal Gruppe As String) As Boolean
        Try
            Dim ds As DataSet = Laden()
            ds.Tables("Mandant").Rows.Add(Gruppe, Daten.MandantenName, Daten.DBName, Daten.DBServerName, Daten.DBUser, Daten.DBPassword, "")
            Speichern(ds)
            Return True
        Catch ex As Exception
            Return Fehler(3, ex.Message)
        End Try
    End Function

    Private Function Fehler(ByVal Nummer As Integer, ByVal Text As String) As Boolean
        LastErrorNumber = Nummer
        LastErrorMsg = Text
        Return False
    End Function
End Class
