Option Explicit On
Option Strict Off
''' <summary>
''' class that contains common Visual Basic 6 functions.
''' </summary>
Public Class clsVB6
    ''' <summary>
    ''' determines whether the Argument is an numeric or not.
    ''' </summary>
    ''' <param name="str">the string</param>
    ''' <returns>True if numeric.</returns>
    Public Shared Function IsNumeric(ByVal str As String) As Boolean

        Dim numbers As Boolean = False
        Dim delimeter As Boolean = False
        Dim input As Boolean = False

        ' A Nothing argument throws inside the loop and ends as False. An empty string also
        ' gives False.
        Try
            'bermerkung- der Text beginnt bei 0!
            For Each ch As Char In str
                ' Codes 48 to 57 are the digits 0 to 9.
                If Convert.ToInt16(ch) >= 48 And Convert.ToInt16(ch) <= 57 Then
                    input = True
                    numbers = True
                ElseIf ch = "," Or ch = "-" Then
                    ' A comma or minus anywhere counts unless the string ends with that same
                    ' character. "-5" and "1,2" pass; "5-" fails.
                    If Not str.Substring(str.Length - 1) = ch Then
                        delimeter = True
                    Else
                        input = False
                        Exit For
                    End If
                Else
                    input = False
                    Exit For
                End If
            Next

            ' Delimiters without any digit never count as numeric.
            If delimeter = True And numbers = False Then
                input = False
            End If
        Catch ex As Exception
            'Das ist kein String, sondern was anderes
        End Try
        Return input
    End Function
End Class
