' Stand-in for the X5 program's COM class TD_DBObjects.clsRecordset: reads the rows of a SELECT on the
' database of a TD_Mandant connection (see modX5Server).
Imports TD_Mandant

Namespace Global.TD_DBObjects
    <System.Runtime.InteropServices.ProgId("TD_DBObjects.clsRecordset")>
    Public Class clsRecordset
        Private marRows As DataRow() = New DataRow() {}
        Private miPos As Integer

        Public Property LastErrorMsg As String = ""
        Public Property LastSQL As String = ""
        ''' <summary>1 while open, 0 when closed.</summary>
        Public Property State As Integer

        Public Function OpenRecordset(ByVal SQL As String, Optional ByVal p2 As Object = Nothing, Optional ByVal p3 As Object = Nothing,
                                      Optional ByVal p4 As Object = Nothing, Optional ByVal Connection As Object = Nothing) As Boolean
            LastSQL = SQL
            Try
                marRows = Abfrage(CType(Connection, clsConnection).DBName, SQL)
                miPos = 0
                State = 1
                Return True
            Catch ex As Exception
                LastErrorMsg = ex.Message
                Return False
            End Try
        End Function

        Public ReadOnly Property RecordCount As Integer
            Get
                Return marRows.Length
            End Get
        End Property

        Public Sub MoveFirst()
            miPos = 0
        End Sub

        Public Sub MoveNext()
            miPos += 1
        End Sub

        Public Function Fields(ByVal Name As String) As clsField
            Return New clsField With {.Value = marRows(miPos)(Name)}
        End Function

        Public Sub CloseRecordset()
            State = 0
        End Sub
    End Class

    ' A field of the current row of clsRecordset.
    Public Class clsField
        Public Property Value As Object
    End Class
End Namespace
