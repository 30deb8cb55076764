Imports WELROLOR.Language


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WindowsVersion returns only Old, Win2000, WinXP, Win2003, WinVista or Win7, never Win2008 or
    ''' Newer.
    ''' </summary>
    Private Enum eWindowsVersion
        Old
        WinXP
        WinVista
        Win2000
        Win2003
        Win2008
        Win7
        Newer
    End Enum

    Private Enum eLizenztyp
        Keine
        Demo
        Kundenlizenz
    End Enum
End Class
