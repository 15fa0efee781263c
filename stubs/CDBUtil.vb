' Stand-in for the maker's database library (POSMySQL), which can't be had here. It opens a real
' ODBC connection through Debian's MariaDB ODBC driver, as the site's user that start.sh creates.
Namespace POSMySQL.POSControl
    Public Class CDBUtil
        Public Function EstablishConnection(ByVal Server As String, ByVal DbName As String) As OdbcConnection
            Dim Conn As New OdbcConnection("Driver={MariaDB Unicode};Server=" & Server & ";Database=" & DbName & _
                                           ";Uid=stockcard;Pwd=stockcard;Charset=utf8mb4")
            Conn.Open()
            Return Conn
        End Function
    End Class
End Namespace
