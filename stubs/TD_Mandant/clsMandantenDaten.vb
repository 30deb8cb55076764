' Stand-in for the X5 program's COM class TD_Mandant.clsMandantenDaten: the data of one client.
<System.Runtime.InteropServices.ProgId("TD_Mandant.clsMandantenDaten")>
Public Class clsMandantenDaten
    Public Property MandantenName As String = ""
    Public Property MandantenID As Integer
    Public Property DBName As String = ""
    Public Property DBServerName As String = ""
    Public Property DBUser As String = ""
    Public Property DBPassword As String = ""
    Public Property DBPath As String = ""
End Class

' Stand-in for the X5 program's COM class TD_Mandant.clsHMandantenDaten; its callers only create it.
<System.Runtime.InteropServices.ProgId("TD_Mandant.clsHMandantenDaten")>
Public Class clsHMandantenDaten
End Class
