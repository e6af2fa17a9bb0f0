' placeholder until the table stand-in lands
Namespace DSCODBCCOMLib
    Public Class OdbcTable
        Public Sub SetCurrent(ByVal TableName As String)
            Throw New NotImplementedException()
        End Sub
        Public Sub SetCurrentKey(ByVal Key As Object)
            Throw New NotImplementedException()
        End Sub
        Public Function GetCurrentKey() As Object
            Throw New NotImplementedException()
        End Function
        Public Sub AddSearchCriteria(ByVal Column As Integer, ByVal Value As Object)
            Throw New NotImplementedException()
        End Sub
        Public Function Search() As Object
            Throw New NotImplementedException()
        End Function
        Public Function Rows() As IList(Of Object())
            Throw New NotImplementedException()
        End Function
        Public Function GetAt(ByVal Column As Integer) As Object
            Throw New NotImplementedException()
        End Function
    End Class
    Public Class OdbcTableClass
        Inherits OdbcTable
    End Class
End Namespace
