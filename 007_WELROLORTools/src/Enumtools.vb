''' <summary>
''' Kleinere Tools für Enumeratoren
''' </summary>
<System.ComponentModel.Description("Kleinere Tools für Enumeratoren")> _
Public Class Enumtools

    ''' <summary>
    ''' Ermittelt anhand des names der Enumeration den Wert, der diesen beinhaltet.
    ''' </summary>
    ''' <param name="Enumeration">Enumeration</param>
    ''' <param name="NameOfEnumeration">Name des Wertes</param>
    ''' <returns>der Ergebniswert</returns>
    <System.ComponentModel.Description("Ermittelt anhand des names der Enumeration den Wert, der diesen beinhaltet.")> _
    Public Shared Function GetEnumValue(ByRef Enumeration As Object, ByVal NameOfEnumeration As String) As Object
        ' Enumeration is a value of the enum, not its type; its runtime type selects the enum.
        ' Nothing gives Nothing.
        Try
            If Not IsNothing(Enumeration) Then
                ' Names match case-sensitively. An unknown name or a value that is not an enum
                ' raises ArgumentException.
                Return [Enum].Parse(Enumeration.GetType(), NameOfEnumeration)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Ermittelt alle Werte einer Enumeration.
    ''' </summary>
    ''' <param name="Enumeration">die Enumeration</param>
    ''' <returns>Die Werte</returns>
    <System.ComponentModel.Description("Ermittelt alle Werte einer Enumeration.")> _
    Public Shared Function GetEnumnames(ByRef Enumeration As Object) As String()
        Dim list As ArrayList = Nothing
        Try
            ' If Enumeration is Nothing, this raises NullReferenceException, which is thrown
            ' again.
            For Each item As String In [Enum].GetNames(Enumeration.GetType())
                If list Is Nothing Then list = New ArrayList
                list.Add(item)
            Next
        Catch ex As Exception
            Throw ex
        Finally
            ' An enum without members leaves list unset; this makes the result an empty array,
            ' never Nothing.
            If list Is Nothing Then list = New ArrayList
        End Try
        Return CType(list.ToArray(GetType(String)), String())
    End Function
End Class
