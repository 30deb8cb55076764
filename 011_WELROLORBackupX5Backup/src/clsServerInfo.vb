Imports System.Data.SqlClient

''' <summary>
''' Anmeldung am SQL Server des X5 mit System.Data.SqlClient.
''' </summary>
Public Class clsServerInfo

    ''' <summary>
    ''' Meldet sich am SQL Server an. Schlägt die Anmeldung fehl, wird die Ausnahme weitergereicht.
    ''' Der Aufrufer schließt die Verbindung.
    ''' </summary>
    Public Shared Function GetConnection(ByVal sSQLServer As String, ByVal sSQLUser As String, ByVal sSQLPW As String) As SqlConnection
        Dim builder As New SqlConnectionStringBuilder
        builder.DataSource = sSQLServer
        builder.UserID = sSQLUser
        builder.Password = sSQLPW
        Dim conn As New SqlConnection(builder.ConnectionString)
        conn.Open()
        Return conn
    End Function

    ''' <summary>
    ''' Prüft, ob die Anmeldung am SQL Server gelingt.
    ''' </summary>
    Public Shared Function CheckServer(ByVal sSQLServer As String, ByVal sSQLUser As String, ByVal sSQLPW As String) As Boolean
        Try
            GetConnection(sSQLServer, sSQLUser, sSQLPW).Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
