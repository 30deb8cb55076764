' Stand-in for the X5 program's installed exe (WELROLORProPlusX5.exe): its file version (3.0.0.510) is what
' the client checks read; started, it lists the clients of the X5 stand-in (stubs/TD_Mandant).
Module modMain
    Sub Main()
        Dim oDialog As New TD_Mandant.clsMandantenDialog
        For i As Integer = 1 To oDialog.GetMandantenCount
            oDialog.SetMandantByIndex("PP32", i)
            Console.WriteLine(i & vbTab & oDialog.GetMandantenDaten.MandantenName & vbTab & oDialog.GetMandantenDaten.DBName)
        Next
    End Sub
End Module
