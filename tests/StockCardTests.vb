''' <summary>
''' Drives the stock card page on the site that start.sh serves, with its sample data, as a browser
''' does: a GET, then post backs with the view state and the session cookie.
''' </summary>
Public Class StockCardTests
    Private Const Url As String = "http://127.0.0.1:8080/frm_stockcard.aspx"
    Private Shared ReadOnly First As Date = New Date(Now.Year, Now.Month, 1)
    Private Client As New HttpClient
    Private Html As String

    Private Shared Function DMY(ByVal Day As Date) As String
        Return Day.Day & "/" & Day.Month & "/" & Day.Year
    End Function

    ' The site's database connections that are open, this one included: its user sees only its own.
    Private Shared Function OpenConnections() As Integer
        Using Conn As New OdbcConnection("Driver={MariaDB Unicode};Server=127.0.0.1;Database=stockcard;Uid=stockcard;Pwd=stockcard")
            Conn.Open()
            Return New OdbcCommand("SELECT COUNT(*) FROM information_schema.PROCESSLIST", Conn).ExecuteScalar()
        End Using
    End Function

    Private Sub Open()
        Html = Client.GetStringAsync(Url).Result
    End Sub

    ' Fields are name, value pairs; the radio buttons that the browser shows checked must be among them.
    Private Sub Post(ByVal ParamArray Fields() As String)
        Dim Form As New Dictionary(Of String, String)
        For Each Name As String In {"__VIEWSTATE", "__EVENTVALIDATION"}
            Form(Name) = Regex.Match(Html, "id=""" & Name & """ value=""([^""]*)""").Groups(1).Value
        Next
        For i As Integer = 0 To Fields.Length - 1 Step 2
            Form(Fields(i)) = Fields(i + 1)
        Next
        Html = Client.PostAsync(Url, New FormUrlEncodedContent(Form)).Result.Content.ReadAsStringAsync().Result
    End Sub

    Private Function Checked(ByVal Id As String) As Boolean
        Return Regex.IsMatch(Html, "id=""" & Id & """[^>]*checked")
    End Function

    ' The values of a list, the selected one marked with *.
    Private Function Options(ByVal Name As String) As String
        Dim List As String = Regex.Match(Html, "name=""" & Name & """.*?</select>", RegexOptions.Singleline).Value
        Return String.Join(",", From m As Match In Regex.Matches(List, "(selected=""selected"" )?value=""(\d+)""") Select If(m.Groups(1).Success, "*", "") & m.Groups(2).Value)
    End Function

    ' The grid's rows below its two header rows: the row's colour, then its cells, without "".
    Private Function GridRows() As String()
        Dim Grid As String = Html.Substring(Html.IndexOf("id=""GridView1"""))
        Assert.Contains("<td colspan=""2"">ยกมา</td><td colspan=""2"">รับเข้า</td><td colspan=""2"">จ่ายออก</td><td colspan=""2"">คงเหลือ</td>", Grid)
        Assert.DoesNotMatch("<td>[\d.]+</td>", Grid)
        Return (From Row As Match In Regex.Matches(Grid, "<tr(.*?)</tr>", RegexOptions.Singleline) Skip 2 Select
                Regex.Match(Row.Value, "color:(\w+)").Groups(1).Value & ":" & String.Join("|", From Cell As Match In Regex.Matches(Row.Value, "<td[^>]*>(.*?)</td>") Select Cell.Groups(1).Value).Replace(".00", "").Replace("&nbsp;", "")).ToArray()
    End Function

    <Fact>
    Public Sub OpeningFillsTheForm()
        Open()
        Assert.Equal("1,2", Options("DdlproductLevel"))
        Assert.Equal(String.Join(",", From m In Enumerable.Range(1, 12) Select If(m = Now.Month, "*", "") & m), Options("DdlMonth"))
        Assert.Equal(String.Format("{0},*{1},{2},{3}", Now.Year - 1, Now.Year, Now.Year + 1, Now.Year + 2), Options("DdlYear"))
        For Each Box As String In {"TxtStartDate", "TxtEndDate"}
            Assert.Contains("value=""" & DMY(Now) & """ name=""" & Box & """ id=""" & Box & """ onfocus=""this.blur()""", Html)
        Next
        For i As Integer = 1 To 20
            Open()
        Next
        Assert.Equal(1, OpenConnections())
    End Sub

    <Fact>
    Public Sub RadioButtonsSwitchBothWays()
        Open()
        Post("__EVENTTARGET", "RdoBetweenDate", "RdoMonth", "RdoMonth", "RdoBetweenDate", "RdoBetweenDate")
        Assert.True(Checked("RdoBetweenDate") And Not Checked("RdoMonth"))
        Post("__EVENTTARGET", "RdoMonth", "RdoMonth", "RdoMonth", "RdoBetweenDate", "RdoBetweenDate")
        Assert.True(Checked("RdoMonth") And Not Checked("RdoBetweenDate"))
    End Sub

    <Fact>
    Public Sub CalendarButtonPutsThePickedDayInItsBox()
        Open()
        Post("RdoMonth", "RdoMonth", "BtnEndDate.x", "1", "BtnEndDate.y", "1")
        Assert.Contains("id=""EndDateExtend""", Html)
        Post("RdoMonth", "RdoMonth", "__EVENTTARGET", "EndDateExtend", "__EVENTARGUMENT", (First - New Date(2000, 1, 1)).Days.ToString())
        Assert.Contains("value=""" & DMY(First) & """ name=""TxtEndDate""", Html)
        Assert.DoesNotContain("id=""EndDateExtend""", Html)
    End Sub

    ' The sample's level 1 in this month: moves from 10 and 1 days before the first to the 1st of
    ' next month, which falls outside.
    <Fact>
    Public Sub SubmitForTheMonthShowsItsStockCard()
        Open()
        Post("RdoMonth", "RdoMonth", "DdlproductLevel", "1", "BtnSubmit", "Submit")
        Assert.Equal({":101|หมู|กก.|10|1000|5|500|3|300|12|1200",
                      ":102|ไก่|กก.|0|0|4|400|0|0|4|400",
                      "Blue:|รวมหมวด เนื้อสัตว์||10|1000|9|900|3|300|16|1600",
                      ":A201|กะหล่ำ|หัว|0|0|6|120|0|0|6|120",
                      "Blue:|รวมหมวด ผัก||0|0|6|120|0|0|6|120",
                      "Blue:|รวมกลุ่ม อาหารสด||10|1000|15|1020|3|300|22|1720",
                      ":301|น้ำดื่ม|ขวด|24|240|0|0|12|120|12|120",
                      "Blue:|รวมหมวด น้ำ||24|240|0|0|12|120|12|120",
                      "Blue:|รวมกลุ่ม เครื่องดื่ม||24|240|0|0|12|120|12|120",
                      "Red:|รวม ทั้งหมด||34|1240|15|1020|15|420|34|1840"}, GridRows())
        Post("__EVENTTARGET", "RdoBetweenDate", "RdoMonth", "RdoMonth", "RdoBetweenDate", "RdoBetweenDate")
        Assert.Equal(10, GridRows().Length)
        ' A new session, as when the old one has expired: the grid is rebuilt from the view state alone.
        Client = New HttpClient
        Post("__EVENTTARGET", "RdoMonth", "RdoMonth", "RdoMonth", "RdoBetweenDate", "RdoBetweenDate")
        Assert.Equal(10, GridRows().Length)
    End Sub

    ' From the 2nd to the 3rd: the move on the 1st is brought forward, and A201 moves first on the 4th.
    <Fact>
    Public Sub SubmitBetweenTwoDatesShowsTheirStockCard()
        Open()
        Post("RdoBetweenDate", "RdoBetweenDate", "TxtStartDate", DMY(First.AddDays(1)), "TxtEndDate", DMY(First.AddDays(2)), "BtnSubmit", "Submit")
        Dim Rows As String() = GridRows()
        Assert.Equal(8, Rows.Length)
        Assert.Equal(":101|หมู|กก.|15|1500|0|0|3|300|12|1200", Rows(0))
        Assert.Equal("Red:|รวม ทั้งหมด||39|1740|4|400|15|420|28|1720", Rows(7))
    End Sub
End Class
