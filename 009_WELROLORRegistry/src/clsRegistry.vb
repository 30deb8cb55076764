''' <summary>
''' Klasse zur Registry manipulation.
''' </summary>
Public Class clsRegistry
    ''' <summary>
    ''' Registry Key Areas
    ''' </summary>
    Public Enum Registry
        ''' <summary>
        ''' The numbers only serve as Select Case labels in the LoadKey overload that takes an area;
        ''' the member names, including HKey_Local_Maschine, are used as they stand.
        ''' </summary>
        HKey_Local_Maschine = 0
        HKey_Current_User = 1
        HKey_Current_Config = 2
        HKey_Users = 3
        HKey_Classes_Root = 4
    End Enum
    ''' <summary>
    ''' The key that every property reads from; it stays Nothing until LoadKey finds a key, and each
    ''' LoadKey call clears it before opening a new one.
    ''' </summary>
    Private moRegistryKey As Microsoft.Win32.RegistryKey
    ''' <summary>
    ''' Created on first use; it holds one timestamped text line per AddLog call, and these are
    ''' written only when LoadKey catches an exception.
    ''' </summary>
    Private marLog As ArrayList

    ''' <summary>
    ''' Erhalten aller Fehlermeldungen
    ''' </summary>
    <Global.System.ComponentModel.Description("Erhalten aller Fehlermeldungen")> _
    <Global.System.ComponentModel.Category("TDRegistry")> _
    Public ReadOnly Property Errors() As String()
        Get
            ' Creating the list here lets Errors return an empty array before any error has been
            ' logged; the typed Array from ToArray is converted to String() on return.
            If marLog Is Nothing Then marLog = New ArrayList
            Return marLog.ToArray(GetType(String))
        End Get
    End Property

    ''' <summary>
    ''' Erhalten des Namens, des aktuellen Schlüssels
    ''' </summary>
    <Global.System.ComponentModel.Description("Erhalten des Namens, des aktuellen Schlüssels")> _
    <Global.System.ComponentModel.Category("TDRegistry")> _
    Public ReadOnly Property Name() As String
        Get
            ' A key must be loaded first, because with moRegistryKey still Nothing this
            ' dereference fails.
            Return moRegistryKey.Name
        End Get
    End Property

    ''' <summary>
    ''' Erhalten des Pfades der Schlüssels
    ''' </summary>
    <Global.System.ComponentModel.Description("Erhalten des Pfades der Schlüssels")> _
    <Global.System.ComponentModel.Category("tdRegistry")> _
    Public ReadOnly Property getpath() As String
        Get
            ' RegistryKey.ToString gives the same full name as Name, for example
            ' "HKEY_CURRENT_USER\Software", and it has the same need for a loaded key.
            Return moRegistryKey.ToString
        End Get
    End Property

    ''' <summary>
    ''' Unterschlüssel des aktuellen Schlüssels
    ''' </summary>
    <Global.System.ComponentModel.Description("Unterschlüssel des aktuellen Schlüssels")> _
    <Global.System.ComponentModel.Category("TDRegistry")> _
    Public ReadOnly Property Subkeys() As String()
        Get
            Dim arHelp As String()
            ' With no key loaded, an empty String() is returned instead of Nothing, so callers can
            ' loop over the result without a null check.
            If Not moRegistryKey Is Nothing Then
                If Not moRegistryKey.GetSubKeyNames Is Nothing Then
                    arHelp = moRegistryKey.GetSubKeyNames
                Else
                    arHelp = New ArrayList().ToArray(GetType(String))
                End If
            Else
                arHelp = New ArrayList().ToArray(GetType(String))
            End If
            Return arHelp
        End Get
    End Property

    ''' <summary>
    ''' The subkey's full name is passed to the string overload of LoadKey, which splits the hive
    ''' off again: under "HKEY_CURRENT_USER\Software", the subkey "Microsoft" gives
    ''' "HKEY_CURRENT_USER\Software\Microsoft", which is loaded as LoadKey(HKey_Current_User,
    ''' "Software\Microsoft"). The subkey must exist, since OpenSubKey returns Nothing otherwise.
    ''' </summary>
    Default Public ReadOnly Property Subkey(ByVal subkeyname As String) As clsRegistry
        Get
            Dim retobj As New clsRegistry
            retobj.LoadKey(moRegistryKey.OpenSubKey(subkeyname).ToString)
            Return retobj
        End Get

    End Property

    ''' <summary>
    ''' Werte des aktuellen Schlüssels
    ''' </summary>
    Public ReadOnly Property Values() As String()
        Get
            Dim arHelp As String()
            ' This follows the same pattern as Subkeys: an empty array is returned when no key is
            ' loaded.
            If Not moRegistryKey Is Nothing Then
                If Not moRegistryKey.GetValueNames Is Nothing Then
                    arHelp = moRegistryKey.GetValueNames
                Else
                    arHelp = New ArrayList().ToArray(GetType(String))
                End If
            Else
                arHelp = New ArrayList().ToArray(GetType(String))
            End If
            Return arHelp
        End Get
    End Property

    <Global.System.ComponentModel.Description("Erhalten des Wertes des aktuellen Schlüssels")> _
    <Global.System.ComponentModel.Category("tdRegistry")> _
    <Global.System.ComponentModel.DefaultValue(CType(Nothing, String))> _
    Public Property Value(ByVal valueName As String) As Object
        Get
            ' GetValue returns Nothing for a value name that does not exist, so a missing value
            ' cannot be told apart from an unset one here.
            Return moRegistryKey.GetValue(valueName)

        End Get
        Set(ByVal value As Object)
            ' LoadKey opens keys read-only, so the loaded key is opened again by its name for
            ' writing only while the value is set.
            Microsoft.Win32.Registry.SetValue(moRegistryKey.Name, valueName, value)
        End Set
    End Property

    ''' <summary>
    ''' Laden eines Schlüssels
    ''' </summary>
    ''' <remarks>Wird der Key nicht gefunden, wird false zurückgegeben.</remarks>
    <Global.System.ComponentModel.Description("Laden eines Schlüssels")> _
    <Global.System.ComponentModel.Category("tdRegistry")> _
    Public Function LoadKey(ByVal GesamterRegKeyPfad As String) As Boolean
        ' The hive prefix picks the area, and the "prefix\" part is removed, so
        ' "HKEY_LOCAL_MACHINE\SOFTWARE" becomes LoadKey(HKey_Local_Maschine, "SOFTWARE"). If no
        ' prefix matches, no branch returns and the function yields its default, False.
        Try

            If GesamterRegKeyPfad.StartsWith("HKEY_CLASSES_ROOT") Then
                Return LoadKey(Registry.HKey_Classes_Root, GesamterRegKeyPfad.Replace("HKEY_CLASSES_ROOT\", ""))
            End If
            If GesamterRegKeyPfad.StartsWith("HKEY_CURRENT_USER") Then
                Return LoadKey(Registry.HKey_Current_User, GesamterRegKeyPfad.Replace("HKEY_CURRENT_USER\", ""))
            End If
            If GesamterRegKeyPfad.StartsWith("HKEY_LOCAL_MACHINE") Then
                Return LoadKey(Registry.HKey_Local_Maschine, GesamterRegKeyPfad.Replace("HKEY_LOCAL_MACHINE\", ""))
            End If
            If GesamterRegKeyPfad.StartsWith("HKEY_USERS") Then
                Return LoadKey(Registry.HKey_Users, GesamterRegKeyPfad.Replace("HKEY_USERS\", ""))
            End If
            If GesamterRegKeyPfad.StartsWith("HKEY_CURRENT_CONFIG") Then
                Return LoadKey(Registry.HKey_Current_Config, GesamterRegKeyPfad.Replace("HKEY_CURRENT_CONFIG\", ""))
            End If
        Catch ex As Exception
            ' The message and stack trace are logged before the exception is rethrown, so Errors
            ' keeps a record of the failure even if the caller catches it.
            AddLog("ERR : " & ex.Message)
            AddLog(" " & ex.StackTrace)
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Laden von definEXP? aus der Win-Registry.
    ''' Rückgabe als Boolean bedeutet knapp nicht für alles ist es schlagend.
    ''' </summary>
    ''' <param name="area">Registry.HKey_Local_Maschine ||Registry.HKey_Current_User || Registry.HKey_Current_Config </param>
    ''' <returns>false, wenn der Schlüssel nicht gefunden wurde</returns>
    Public Function LoadKey(ByVal area As Registry, Optional ByVal RegKey As String = "\") As Boolean
        Dim blnReturn As Boolean = False
        Try
            ' Clearing the key first means that a failed load does not leave the previous key
            ' active, so the Finally check reflects only this call.
            moRegistryKey = Nothing
            Select Case area
                Case Registry.HKey_Classes_Root
                    ' The default "\" stands for the hive itself and is mapped to an empty subkey
                    ' name, because "\" is not passed to OpenSubKey.
                    If RegKey = "\" Then
                        moRegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("")
                    Else
                        ' OpenSubKey returns Nothing for a path that does not exist, and this is
                        ' what makes the function return False rather than throw.
                        moRegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(RegKey)
                    End If
                Case Registry.HKey_Current_Config
                    If RegKey = "\" Then
                        moRegistryKey = Microsoft.Win32.Registry.CurrentConfig.OpenSubKey("")
                    Else
                        moRegistryKey = Microsoft.Win32.Registry.CurrentConfig.OpenSubKey(RegKey)
                    End If
                Case Registry.HKey_Current_User
                    If RegKey = "\" Then
                        moRegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("")
                    Else
                        moRegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(RegKey)
                    End If
                Case Registry.HKey_Local_Maschine
                    If RegKey = "\" Then
                        moRegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("")
                    Else
                        moRegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(RegKey)
                    End If
                Case Registry.HKey_Users
                    If RegKey = "\" Then
                        moRegistryKey = Microsoft.Win32.Registry.Users.OpenSubKey("")
                    Else
                        moRegistryKey = Microsoft.Win32.Registry.Users.OpenSubKey(RegKey)
                    End If
            End Select
        Catch ex As Exception
            AddLog("ERR : " & ex.Message)
            AddLog(" " & ex.StackTrace)
            Throw ex
        Finally
            ' This runs even when an exception occurred, but in that case the rethrow leaves the
            ' method, so the value is returned only after a normal open.
            If Not moRegistryKey Is Nothing Then
                blnReturn = True
            End If
        End Try
        Return blnReturn

    End Function

    ''' <summary>
    ''' Aufbau eines Logs
    ''' </summary>
    Private Sub AddLog(ByVal txt As String)
        ' Errors inside logging are swallowed, so that AddLog, which is called from catch blocks,
        ' cannot replace the exception that is about to be rethrown.
        Try
            If marLog Is Nothing Then marLog = New ArrayList
            ' Each entry is the current time in the culture's default text form, followed by a
            ' space and the text, for example "<time> ERR : <message>".
            marLog.Add(Date.Now & " " & txt)
        Catch ex As Exception

        End Try
    End Sub

End Class
