''' <summary>
''' The queries of the stock card page.
''' </summary>
Public Class ClsSql

    ''' <summary>
    ''' The product levels that the staff may see; ProductLevelID -1 gives every such level.
    ''' </summary>
    Public Function SearchProLevelID(ByVal Conn As OdbcConnection, ByVal StaffID As Integer, ByVal ProductLevelID As Integer) As DataTable
        Return Fill(Conn, "SELECT p.ProductLevelId, p.ProductLevelName FROM ProductLevel p" & _
            " INNER JOIN StaffProductLevel s ON s.ProductLevelID = p.ProductLevelID" & _
            " WHERE s.StaffID = ? AND (? = -1 OR p.ProductLevelID = ?) ORDER BY p.ProductLevelID", _
            StaffID, ProductLevelID, ProductLevelID)
    End Function

    Private Function Fill(ByVal Conn As OdbcConnection, ByVal Sql As String, ByVal ParamArray Values() As Object) As DataTable
        Dim Cmd As New OdbcCommand(Sql, Conn)
        For Each Value As Object In Values
            Cmd.Parameters.AddWithValue("?", Value)
        Next
        Dim Dt As New DataTable
        Dim Adapter As New OdbcDataAdapter(Cmd)
        Adapter.Fill(Dt)
        Return Dt
    End Function
End Class
