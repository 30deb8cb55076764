Imports System.IO
Imports System.Reflection
Imports System.Security.Cryptography
Module Main
    ''' <summary>
    ''' Not read by StartupPath's result, because its branch assigns Application.StartupPath right
    ''' after this constant.
    ''' </summary>
    Private Const DEBUGPATH As String = "R:\WELROLOR\InstCD24"

    ''' <summary>
    ''' Default language, replaced by GetParameter with the text after "=" in an "lng=..."
    ''' command-line argument.
    ''' </summary>
    Private mstrLanguage As String = "german"
    Private dtDVDInfo As DataTable
    <STAThread()> _
    Sub Main()
        Run()
    End Sub
    <STAThread()> _
    Sub Run()
        Dim frmWizard As New frmMain

        Dim showInstall As Boolean = True

        ' And binds tighter than Or, so this reads (exists And /install) Or Not exists. The wizard
        ' shows when install.exe is missing or "/install" was passed, and install.exe is launched
        ' only when it exists and the switch is absent.
        If InstallerExists() _
            And CheckParameter("/install") _
            Or Not InstallerExists() Then
            showInstall = False
        End If
        Dim infofile As String = StartupPath() & "\DVDinfo.xml"
        If Not File.Exists(infofile) = True Then

        End If

        If Not showInstall = True Then
            ' Modal, so Run returns only after the wizard closes. The install.exe branch returns
            ' at once without waiting for the process.
            frmWizard.ShowDialog()
        Else
            Try
                Process.Start(StartupPath() & "\install.exe")
            Catch ex As Exception

            End Try


        End If

    End Sub


    ''' <summary>
    ''' Looks for install.exe in the folder given by StartupPath. Any exception from the check
    ''' counts as not found.
    ''' </summary>
    Private Function InstallerExists() As Boolean
        Dim returnvalue As Boolean = False
        Try
            If File.Exists(StartupPath() & "\install.exe") Then
                returnvalue = True
            End If
        Catch ex As Exception

        End Try

        Return returnvalue
    End Function
    ''' <summary>
    ''' Case-insensitive substring test on the "/"-separated pieces of the command line. For
    ''' "/install" with the command line "/lng=de /INSTALL", the pieces are "", "lng=de " and
    ''' "INSTALL", so it matches. "/uninstall" would also match. An empty name gives Length 0, which
    ''' converts to False.
    ''' </summary>
    Private Function CheckParameter(ByVal Paraname As String) As Boolean
        Dim returnvalue As Boolean = False

        If Paraname.Length Then
            Paraname = Paraname.Replace("/", "")
            For Each item As String In Command().Split(CChar("/"))
                If item.ToLower.Contains(Paraname.ToLower) Then
                    returnvalue = True
                End If
            Next

        End If

        Return returnvalue
    End Function
    ''' <summary>
    ''' The paraname argument is not used; only "lng" is looked for. "/lng=english /x" yields
    ''' "english " with its trailing space kept. A piece with no "=" or with two "=" is ignored.
    ''' </summary>
    Private Sub GetParameter(ByVal paraname As String)

        For Each item As String In Command().Split(CChar("/"))
            If item.ToLower.Contains("lng") Then
                If item.Split(CChar("=")).Length = 2 Then
                    mstrLanguage = item.Split(CChar("="))(1)
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' Every branch ends by assigning Application.StartupPath, so the result is the application
    ''' folder with a backslash appended when missing.
    ''' </summary>
    Public Function StartupPath() As String
        Dim mystartupPath As String = System.Windows.Forms.Application.StartupPath
        If Application.StartupPath.ToLower.Contains("progr\devuser") Then
            mystartupPath = DEBUGPATH
            mystartupPath = System.Windows.Forms.Application.StartupPath
        Else
            mystartupPath = System.Windows.Forms.Application.StartupPath
        End If
        If Not Application.StartupPath.EndsWith("\") Then
            mystartupPath &= "\"
        End If

        Return mystartupPath

    End Function

    Function Crypt(ByVal strtext As String, ByVal strPwd As String, ByVal blMode As Boolean) As String
        'encrypts/decrypts a string by xoring its chars with the chars of a password
        'blnMode = True: encrypt         False: Decrypt
        'usually Crypt(Crypt(text, pwd, true), pwd, false) = text

        Dim intStrCharCode As Integer, intPwdCharCode As Integer, intPwdCharPos As Integer
        Dim i As Integer, strTmp As String, strOut As String

        strOut = ""
        ' The password position cycles, so a 3-char password is used at positions 1,2,3,1,2,3...
        ' An empty password makes Asc("") throw.
        For i = 1 To Len(strtext)
            intPwdCharPos = intPwdCharPos + 1
            If intPwdCharPos > Len(strPwd) Then intPwdCharPos = 1

            intPwdCharCode = Asc(Mid(strPwd, intPwdCharPos, 1))

            If blMode Then
                'encrypt
                intStrCharCode = Asc(Mid(strtext, i, 1))

                strTmp = Hex(intStrCharCode Xor intPwdCharCode)
                ' Padding gives every char exactly two hex digits, which decryption depends on.
                ' For example, "A" (65) with password "B" (66) gives 65 Xor 66 = 3, stored as
                ' "03".
                If Len(strTmp) < 2 Then strTmp = "0" & strTmp
                strOut = strOut & strTmp

            Else
                'decrypt
                If i > Len(strtext) \ 2 Then Exit For
                intStrCharCode = CByte("&H" & Mid(strtext, i * 2 - 1, 2)) Xor intPwdCharCode
                strOut = strOut & Chr(intStrCharCode)
            End If

        Next
        Return strOut
    End Function

End Module
