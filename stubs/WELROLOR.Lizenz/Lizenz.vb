' Stand-in for the WELROLOR licence component (WELROLOR.Lizenz.Lizenz), which reads the licence file
' tdcnvdrv.sys. Its format is not known here, so this stand-in reads nothing and always refuses:
' no entry, no maintenance, every licence value is "".
' Members are those the callers use: 008 clsBackup.CheckBackupAssistLizenz, 006 frmMain (CheckLizenz,
' LicIsForCD, SearchInstalledProgramms, FillProgrammView).
Public Class Lizenz

    ''' <summary>Keys of the licence entries the callers read.</summary>
    Public Enum enmLiz
        transfercompany
        transfereinschrankungCompany
        transferinformationalcompany1
        transferinformationalcompany2
        transferinformationalcompany3
        Maxworkgroup
        serial
        mue_WELROLOR_StandardEdition
        mueLiz_MobileEtikaEditor
        mueLiz_licenceNumber = 55
    End Enum

    Private mstrLizenzFile As String = ""
    Private mstrProgramm As String = ""

    Public Sub New()
    End Sub

    Public Sub New(ByVal sProgrammname As String)
        mstrProgramm = sProgrammname
    End Sub

    Public Sub New(ByVal sLizenzFile As String, ByVal sProgrammname As String)
        mstrLizenzFile = sLizenzFile
        mstrProgramm = sProgrammname
    End Sub

    ''' <summary>Name of the licence file; the stand-in keeps the name and reads nothing.</summary>
    Public Property LizenzFile() As String
        Get
            Return mstrLizenzFile
        End Get
        Set(ByVal value As String)
            mstrLizenzFile = value
        End Set
    End Property

    ''' <summary>Entries of the licence: always empty.</summary>
    Public ReadOnly Property Inhalt() As Hashtable = New Hashtable

    Public Function GetLizenzStringByKey(ByVal Key As Long) As String
        Return ""
    End Function

    Public Function GetLizenzStringByIndex(ByVal Index As Integer) As String
        Return ""
    End Function

    Public Function HasWartung(ByVal Key As Long) As Boolean
        Return False
    End Function

    Public Function WartungBis(ByVal Key As Long) As Date
        Return Date.MinValue
    End Function

End Class
