Imports System.ComponentModel
Imports WELROLOR.Registry

''' <summary>
''' Die installierten X5 Kassen (POS) und ihre Access Datenbanken. Jede Kasse ist unter
''' HKLM\SOFTWARE\WELROLOR Data GmbH\Kasse\&lt;Nummer&gt; mit den Werten Name und DBPath eingetragen.
''' </summary>
Public Class X5PosInfo

    ''' <summary>
    ''' The path is relative to HKEY_LOCAL_MACHINE, and each numbered subkey is one till.
    ''' </summary>
    Private Const KASSENSCHLUESSEL As String = "SOFTWARE\WELROLOR Data GmbH\Kasse"

    Public Event Progress(ByVal value As Integer, ByVal maximum As Integer)

    ''' <summary>
    ''' Messages pile up over every call on this instance and are never cleared.
    ''' </summary>
    Private marMessages As New ArrayList
    Private mstrPosName As String = ""
    Private mstrDBPath As String = ""

    Public ReadOnly Property Messages() As String()
        Get
            ' ToArray with a type returns an Array whose elements are strings, and it is converted
            ' to String().
            Return marMessages.ToArray(GetType(String))
        End Get
    End Property

    Public ReadOnly Property PosName() As String
        Get
            Return mstrPosName
        End Get
    End Property

    Public ReadOnly Property DBPath() As String
        Get
            Return mstrDBPath
        End Get
    End Property

    ''' <summary>
    ''' Spalte 0 der Name der Kasse, Spalte 1 ihre Nummer, Spalte 2 der Pfad ihrer .mdb.
    ''' </summary>
    <Description("Erhalten aller auf dem Computer installierten X5 Kassen")>
    Public Function GetInstalledPos() As DataTable

        ' The column order matches the values in each added row: name, number, path.
        Dim dt As New DataTable("Kassen")
        dt.Columns.Add("PosName", GetType(String))
        dt.Columns.Add("ID", GetType(Integer))
        dt.Columns.Add("DBPath", GetType(String))

        Dim oReg As New clsRegistry
        ' If the key cannot be opened, the table is returned empty and a message is added.
        If oReg.LoadKey(clsRegistry.Registry.HKey_Local_Maschine, KASSENSCHLUESSEL) Then
            Dim arKassen As String() = oReg.Subkeys
            For i As Integer = 0 To arKassen.Length - 1
                ' The count starts at 1 and includes skipped keys: three subkeys give (1,3),
                ' (2,3), (3,3).
                RaiseEvent Progress(i + 1, arKassen.Length)
                ' Only numeric subkey names count as till numbers. Any other name gets a message
                ' and no row.
                If IsNumeric(arKassen(i)) Then
                    ' If the till's key cannot be opened, LoadPosMandant throws, and the exception
                    ' leaves GetInstalledPos.
                    Dim oKasse As X5PosInfo = LoadPosMandant(CInt(arKassen(i)))
                    dt.Rows.Add(oKasse.PosName, CInt(arKassen(i)), oKasse.DBPath)
                Else
                    marMessages.Add("Kassenschlüssel " & arKassen(i) & " wird übersprungen (keine Kassennummer)")
                End If
            Next
        Else
            marMessages.Add("Keine X5 Kasse installiert (HKEY_LOCAL_MACHINE\" & KASSENSCHLUESSEL & ")")
        End If

        Return dt

    End Function

    <Description("Laden einer installierten X5 Kasse")>
    Public Function LoadPosMandant(ByVal PosID As Integer) As X5PosInfo

        Dim oReg As New clsRegistry
        ' The loaded data goes into a new instance, but the messages are added to this instance's
        ' list.
        Dim oKasse As New X5PosInfo

        If Not oReg.LoadKey(clsRegistry.Registry.HKey_Local_Maschine, KASSENSCHLUESSEL & "\" & PosID) Then
            marMessages.Add("Kasse " & PosID & " ist nicht installiert")
            ' The message is stored before the throw, so it stays in Messages even when the caller
            ' catches the exception.
            Throw New Exception("Kasse " & PosID & " ist nicht installiert")
        End If

        oKasse.mstrPosName = CStr(oReg.Value("Name"))
        oKasse.mstrDBPath = CStr(oReg.Value("DBPath"))
        ' Each loaded till adds a line with its number, name and database path.
        marMessages.Add("Kasse " & PosID & ": " & oKasse.PosName & " (" & oKasse.DBPath & ")")

        Return oKasse

    End Function

End Class
