''' <summary>
''' Rechenhilfen
''' </summary>
<System.ComponentModel.Description("Rechenhilfen")> _
Public Class clsMath

    ''' <summary>
    ''' Umwandlungspräfix der Größenangabe
    ''' </summary>
    Public Enum eUmwandlungspraefix
        Automatisch = 0
    End Enum

    ''' <summary>
    ''' Gibt eine Größe lesbar aus, z.B. 1536 mit Basis 1024 als "1,5 KB".
    ''' </summary>
    ''' <param name="Size">Größe in Byte</param>
    ''' <param name="Base">Basis eines Präfixschritts (1024 oder 1000)</param>
    ''' <param name="Mode">Präfix; Automatisch wählt das größte, unter dem die Zahl kleiner als die Basis ist</param>
    Public Shared Function GetReadableSize(ByVal Size As Long, ByVal Base As Integer, ByVal Mode As eUmwandlungspraefix) As String
        Dim arPraefix() As String = {"Byte", "KB", "MB", "GB", "TB", "PB", "EB"}
        Dim tmpsize As Double = Size
        Dim scaler As Integer = 0
        While Math.Abs(tmpsize) >= Base AndAlso scaler < arPraefix.Length - 1
            tmpsize = tmpsize / Base
            scaler += 1
        End While
        Return Math.Round(CDec(tmpsize), 2).ToString & " " & arPraefix(scaler)
    End Function
End Class
