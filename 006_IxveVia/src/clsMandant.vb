''' <summary>
''' Ein X5 Mandant aus der X5 Datenkonfiguration (WELROLORDataConfig.ini oder Registry).
''' </summary>
Public Class clsMandant
    Public Property MandantID As Long
    Public Property MandantName As String = ""
    Public Property DBUser As String = ""
    Public Property DBType As String = ""
    Public Property DBServername As String = ""
    Public Property DBName As String = ""
    Public Property LastBackup As String = ""
    Public Property Printserverpfad As String = ""
    Public Property DBPAssword As String = ""

    ''' <summary>
    ''' Das Passwort, wie es die Konfiguration hält (Crypt mit dem Computernamen); gibt DBPAssword im Klartext.
    ''' </summary>
    Public WriteOnly Property DBDecryptedPassword As String
        Set(ByVal value As String)
            DBPAssword = Main.Crypt(value, Environment.MachineName, False)
        End Set
    End Property
End Class
