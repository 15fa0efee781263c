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

    ''' <summary>
    ''' The stock card of a product level from StartDate to EndDate, both days included: per
    ''' material c0/c1 quantity and cost brought forward, c2/c3 received, c4/c5 issued and c6/c7
    ''' the balance. WITH ROLLUP adds the department, group and grand totals, with -1 ids; their code
    ''' is tested with IFNULL, since MariaDB folds IS NULL on a NOT NULL column before ROLLUP.
    ''' </summary>
    Public Function SearchStockCard(ByVal Conn As OdbcConnection, ByVal ProductLevelID As Integer, ByVal StartDate As Date, ByVal EndDate As Date) As DataTable
        Return Fill(Conn, "SELECT IFNULL(g.MaterialGroupID, -1) AS MaterialGroupID, MAX(g.MaterialGroupName) AS MaterialGroupName," & _
            " IFNULL(d.MaterialDeptID, -1) AS MaterialDeptID, MAX(d.MaterialDeptName) AS MaterialDeptName," & _
            " IF(IFNULL(m.MaterialCode, '-1') = '-1', -1, MAX(m.MaterialID)) AS MaterialId, m.MaterialCode, MAX(m.MaterialName) AS MaterialName," & _
            " IF(IFNULL(m.MaterialCode, '-1') = '-1', '', MAX(m.UnitName)) AS UnitName, SUM(IF(s.InPeriod, 0, s.Qty)) AS c0, SUM(IF(s.InPeriod, 0, s.CostEx)) AS c1," & _
            " SUM(IF(s.InPeriod AND s.Qty > 0, s.Qty, 0)) AS c2, SUM(IF(s.InPeriod AND s.Qty > 0, s.CostEx, 0)) AS c3," & _
            " -SUM(IF(s.InPeriod AND s.Qty < 0, s.Qty, 0)) AS c4, -SUM(IF(s.InPeriod AND s.Qty < 0, s.CostEx, 0)) AS c5," & _
            " SUM(s.Qty) AS c6, SUM(s.CostEx) AS c7" & _
            " FROM (SELECT *, MoveDate >= ? AS InPeriod FROM StockMove WHERE ProductLevelID = ? AND MoveDate < ?) s" & _
            " INNER JOIN Material m ON m.MaterialID = s.MaterialID" & _
            " INNER JOIN MaterialDept d ON d.MaterialDeptID = m.MaterialDeptID" & _
            " INNER JOIN MaterialGroup g ON g.MaterialGroupID = d.MaterialGroupID" & _
            " GROUP BY g.MaterialGroupID, d.MaterialDeptID, m.MaterialCode WITH ROLLUP", _
            StartDate.Date, ProductLevelID, EndDate.Date.AddDays(1))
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
