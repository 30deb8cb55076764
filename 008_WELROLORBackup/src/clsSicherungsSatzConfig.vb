' Keeps a one-row DataTable named MandantConfiguration with the client ID, client name, backup
' name, print server and backup type, and moves it to and from an XML file. The constructor builds
' the table with one default row, and every property getter and setter except OldArchive works on
' row 0 of it. Load swaps in the first table read from a .conf file, accepts .job files without
' reading them, and rejects any other name. OldArchive is a separate flag that is never written to
' the file.
Option Strict Off
Option Explicit On
Imports System.IO

<System.ComponentModel.Description("Erstellen einer Konfigurationsdatei die im Sicherungssatz eingebettet wird, um auch einzelne Mandanten zurückzusichern")> _
Public Class clsSicherungsSatzConfig

    Dim mDT As DataTable
    Dim mblnOldFile As Boolean = False

    Public Sub New()
        CreateDatatable()
    End Sub

    Public Property MandantID() As Long
        Get
            ' Getters rebuild a default table if mDT is Nothing, but setters do not, so setters
            ' rely on mDT already being set.
            If mDT Is Nothing Then CreateDatatable()

            Return CLng(mDT.Rows(0)("MandantID"))
        End Get
        Set(ByVal setMandID As Long)
            mDT.Rows(0)("MandantID") = setMandID
        End Set
    End Property
    Public Property Mandantenname() As String
        Get
            If mDT Is Nothing Then CreateDatatable()

            Return CStr(mDT.Rows(0)("MandantenName"))
        End Get
        Set(ByVal setMandenname As String)
            mDT.Rows(0)("MandantenName") = setMandenname
        End Set
    End Property
    Public Property Backupname() As String
        Get
            If mDT Is Nothing Then CreateDatatable()

            Return CStr(mDT.Rows(0)("backup"))
        End Get
        Set(ByVal setBackupname As String)
            mDT.Rows(0)("backup") = setBackupname
        End Set
    End Property

    Public Property Printserver() As String
        Get
            If mDT Is Nothing Then CreateDatatable()

            Return CStr(mDT.Rows(0)("Printserver"))
        End Get
        Set(ByVal setPrintserver As String)
            mDT.Rows(0)("Printserver") = setPrintserver
        End Set
    End Property

    Public Enum eType
        X5 = 0
        Kasse = 1
    End Enum
    Public Property Backuptype() As eType
        Get
            If mDT Is Nothing Then CreateDatatable()
            ' Only the stored text "Kasse" gives Kasse. A Nothing value, any other text or any
            ' exception during the check all give X5.
            Try
                If mDT.Rows(0)("Type") Is Nothing Then
                    Return eType.X5
                ElseIf (mDT.Rows(0)("Type") = "Kasse") Then
                    Return eType.Kasse
                Else
                    Return eType.X5
                End If
            Catch ex As Exception
                Return eType.X5
            End Try
        End Get
        Set(ByVal value As eType)
            mDT.Rows(0)("Type") = value
        End Set
    End Property

    Public Property OldArchive() As Boolean
        Get
            Return mblnOldFile
        End Get
        Set(ByVal value As Boolean)
            mblnOldFile = value
        End Set
    End Property

    Public Function save(ByVal filename As String) As Boolean
        Try
            ' save returns True only after WriteXml succeeds. If mDT is Nothing, it returns the
            ' default False.
            If mDT IsNot Nothing Then
                Dim ds As DataSet
                ' A DataTable can belong to only one DataSet, so a table loaded by Load keeps its
                ' own set instead of being added to a new one.
                If mDT.DataSet Is Nothing Then
                    ds = New DataSet
                    ds.Tables.Add(mDT)
                Else
                    ds = mDT.DataSet
                End If
                If Not ds Is Nothing Then
                    ds.WriteXml(filename)
                    save = True
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function Load(ByVal filename As String) As Boolean
        Dim ds As New DataSet("MandantConfiguration")

        Try
            ' The extension check is case-sensitive. A .conf file that does not exist keeps the
            ' current table and still returns True.
            If filename.EndsWith(".conf") Then

                If File.Exists(filename) Then
                    ds.ReadXml(filename)
                    ' The columns come from the file, so they may differ from those built by
                    ' CreateDatatable.
                    mDT = ds.Tables(0)
                End If
            ElseIf filename.EndsWith(".job") Then
            Else
                ' The inner exception's message carries the numeric code
                ' TDBACKUP_ERR_SSC_FALSEFILE as text.
                Throw New Exception("Das Backuparchiv ist kein Backup der WELROLOR Data GmbH", New Exception(CStr(modtdBackup.TDBACKUP_ERR_SSC_FALSEFILE)))
            End If
            Load = True

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub CreateDatatable()

        Try
            mDT = New DataTable("MandantConfiguration")
            mDT.Columns.Add("MandantID", GetType(Long))
            mDT.Columns.Add("Mandantenname", GetType(String))
            mDT.Columns.Add("Backup", GetType(String))
            mDT.Columns.Add("Printserver", GetType(String))
            mDT.Columns.Add("Type", GetType(String))

            ' The first four columns get 0 or empty strings, and Type is left unset.
            Dim objRow As DataRow = mDT.NewRow()
            objRow(0) = 0
            objRow(1) = ""
            objRow(2) = ""
            objRow(3) = ""
            mDT.Rows.Add(objRow)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

End Class
