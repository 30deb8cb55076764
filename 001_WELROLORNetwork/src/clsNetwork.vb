Imports System.ComponentModel

''' <summary>
''' Netzwerkfunktionen: Rechnername und Adressen, Regeln der Windows Firewall, Freigaben und Netzlaufwerke.
''' Firewall, Freigaben und Laufwerke werden wie unter Windows über die Befehle netsh, net und wmic gesetzt.
''' </summary>
Public Class clsNetwork

    <Description("Name dieses Rechners"), Category("Netzwerk")>
    Public Shared Function GetHostName() As String
        ' The name comes from the local machine's configuration; the share tests pass it to
        ' GetShared as the host of this machine.
        Return System.Net.Dns.GetHostName
    End Function

    <Description("IP Adressen dieses Rechners"), Category("Netzwerk")>
    Public Shared Function GetHostsAdresses() As System.Net.IPAddress()
        ' Resolves this machine's own name through DNS, so the result holds whatever addresses the
        ' resolver returns for it, IPv4 and IPv6 alike.
        Return System.Net.Dns.GetHostAddresses(GetHostName)
    End Function

    <Description("Eingehende Verbindungen eines Programmes in der Windows Firewall freigeben"), Category("Firewall")>
    Public Shared Sub AddFirewallRuleProgramm(ByVal sProgramm As String, ByVal sRegelname As String, ByVal bAktiv As Boolean)
        ' Rule name and program path go in double quotes so spaces inside them stay one netsh
        ' argument; bAktiv becomes enable=yes or enable=no, and a non-zero exit of netsh surfaces
        ' as the exception from Ausfuehren.
        Ausfuehren("netsh", "advfirewall firewall add rule name=""" & sRegelname & """ dir=in action=allow program=""" & sProgramm & """ enable=" & If(bAktiv, "yes", "no"))
    End Sub

    <Description("Eingehende Verbindungen eines TCP Ports in der Windows Firewall freigeben"), Category("Firewall")>
    Public Shared Sub AddFirewallRulePort(ByVal sPort As String, ByVal sRegelname As String, ByVal bAktiv As Boolean)
        ' Builds the same inbound allow rule as for a program, but limited to TCP and the given
        ' local port, which is inserted unquoted: "11433" gives localport=11433.
        Ausfuehren("netsh", "advfirewall firewall add rule name=""" & sRegelname & """ dir=in action=allow protocol=TCP localport=" & sPort & " enable=" & If(bAktiv, "yes", "no"))
    End Sub

    <Description("Einen Ordner im Netzwerk freigeben"), Category("Freigaben")>
    Public Shared Sub ShareFolder(ByVal sPfad As String, ByVal sFreigabename As String, ByVal sBeschreibung As String)
        ' Produces net share Name="Path" /REMARK:"text"; an empty description gives /REMARK:"".
        Ausfuehren("net", "share " & sFreigabename & "=""" & sPfad & """ /REMARK:""" & sBeschreibung & """")
    End Sub

    <Description("Eine Freigabe entfernen"), Category("Freigaben")>
    Public Shared Sub DeleteShare(ByVal sFreigabename As String)
        ' /Y answers any confirmation net would ask for, since no one can type into a hidden
        ' process with redirected output.
        Ausfuehren("net", "share " & sFreigabename & " /DELETE /Y")
    End Sub

    <Description("Freigaben eines Rechners mit Name und Pfad"), Category("Freigaben")>
    Public Shared Function GetShared(ByVal sHost As String) As DataTable
        Dim dt As New DataTable("Freigaben")
        dt.Columns.Add("Name", GetType(String))
        dt.Columns.Add("Path", GetType(String))
        ' Ausgabe: Node,Name,Path je Zeile, die erste Zeile ist die Überschrift
        For Each sZeile As String In Ausfuehren("wmic", "/node:""" & sHost & """ share get Name,Path /format:csv").Split(New Char() {ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            ' Lines are split on CR and LF with empty entries dropped, so CRLF line ends give no
            ' blank rows; splitting into at most three parts keeps commas inside a path, e.g.
            ' "PC1,Daten,C:\a,b" gives Name "Daten" and Path "C:\a,b", while the header and
            ' shorter lines add no row.
            Dim arTeile() As String = sZeile.Split(New Char() {","c}, 3)
            If arTeile.Length = 3 AndAlso arTeile(0) <> "Node" Then dt.Rows.Add(arTeile(1), arTeile(2))
        Next
        Return dt
    End Function

    <Description("Eine Freigabe als Netzlaufwerk verbinden"), Category("Freigaben")>
    Public Shared Sub MapNetworkDevice(ByVal sLaufwerk As String, ByVal sUNCPfad As String)
        ' Ein Laufwerk, das schon für diesen Pfad steht, gilt als verbunden: "net use X:" nennt seinen Remotenamen (sonst Fehler 2250)
        Try
            ' The letter is normalised first, so "X" and "X:" both become "X:"; a line counts as a
            ' match when it ends in a space plus the UNC path, compared without case, so
            ' \\SERVER1\X5Database matches \\server1\X5Database. The empty Catch lets the failure
            ' of net use on an unused letter fall through to the mapping.
            If Ausfuehren("net", "use " & sLaufwerk.TrimEnd(":"c) & ":").Split(New Char() {ControlChars.Cr, ControlChars.Lf}).Any(Function(s) s.TrimEnd.EndsWith(" " & sUNCPfad, StringComparison.OrdinalIgnoreCase)) Then Return
        Catch ex As Exception
        End Try
        ' A letter already bound to another path makes net fail, and Ausfuehren then throws with
        ' net's error text; /PERSISTENT:YES keeps the mapping for later logons.
        Ausfuehren("net", "use " & sLaufwerk.TrimEnd(":"c) & ": """ & sUNCPfad & """ /PERSISTENT:YES")
    End Sub

    <Description("Startet einen Befehl, wartet auf sein Ende und gibt seine Ausgabe zurück"), Category("Netzwerk")>
    Private Shared Function Ausfuehren(ByVal sBefehl As String, ByVal sParameter As String) As String
        ' Mono teilt die Parameter wie eine Shell, ein "\" maskiert dort das folgende Zeichen
        If Environment.OSVersion.Platform = PlatformID.Unix Then sParameter = sParameter.Replace("\", "\\")
        ' With the doubling above, a UNC path "\\s\x" is passed as "\\\\s\\x" and arrives as
        ' "\\s\x" after the split.
        Dim psi As New ProcessStartInfo(sBefehl, sParameter)
        ' UseShellExecute must be False for the redirected streams below; CreateNoWindow keeps
        ' console tools from opening a window.
        psi.UseShellExecute = False
        psi.CreateNoWindow = True
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        Using p As Process = Process.Start(psi)
            ' Standard output is read to its end, then standard error, and only then is the exit
            ' awaited; both texts are kept for the error message.
            Dim sAusgabe As String = p.StandardOutput.ReadToEnd
            Dim sFehler As String = p.StandardError.ReadToEnd
            p.WaitForExit()
            ' On a non-zero exit the message is command, arguments, error output and then standard
            ' output; on success only standard output is returned and the error text is dropped.
            If p.ExitCode <> 0 Then Throw New Exception(sBefehl & " " & sParameter & ": " & sFehler & sAusgabe)
            Return sAusgabe
        End Using
    End Function
End Class
