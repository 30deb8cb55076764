' Holds restore settings: a list of files to restore, plus a database server, user and password.
' Each setting has a default that holds until its setter runs, and the class only stores these
' values.
Option Strict Off
Option Explicit On

Public Class clsRestoreConfig
    Private marFilesToRestore As Collections.ArrayList
    Private mstrServer As String = "localhost\terrax5"
    Private mstrUser As String = "sa"
    Private mstrPasswort As String = "<DB_PASSWORD>"

    <System.ComponentModel.Description("Dateien die wiederhergestellt werden sollen")> Public ReadOnly Property FilesToRestore() As Collections.ArrayList
        Get
            ' The list is created on first read, so callers never get Nothing. The property has no
            ' setter, so callers fill the returned list in place.
            If marFilesToRestore Is Nothing Then
                marFilesToRestore = New Collections.ArrayList
            End If
            Return marFilesToRestore
        End Get
    End Property

    Public Property DBServer() As String
        Get
            Return mstrServer
        End Get
        Set(ByVal setServer As String)
            mstrServer = setServer
        End Set
    End Property
    Public Property DBUser() As String
        Get
            Return mstrUser
        End Get
        Set(ByVal setUser As String)
            mstrUser = setUser
        End Set
    End Property
    Public Property DBPasswort() As String
        Get
            Return mstrPasswort
        End Get
        Set(ByVal setPasswort As String)
            mstrPasswort = setPasswort
        End Set
    End Property

End Class
