''' <summary>
''' Drives the stock card page on the site that start.sh serves, with its sample data, as a browser
''' does: a GET, then post backs with the view state and the session cookie.
''' </summary>
Public Class StockCardTests
    Private Const Url As String = "http://127.0.0.1:8080/frm_stockcard.aspx"
    Private Shared ReadOnly First As Date = New Date(Now.Year, Now.Month, 1)
    Private ReadOnly Client As New HttpClient
    Private Html As String

    Private Shared Function DMY(ByVal Day As Date) As String
        Return Day.Day & "/" & Day.Month & "/" & Day.Year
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

    Private Function Options(ByVal Name As String) As String
        Dim List As String = Regex.Match(Html, "name=""" & Name & """.*?</select>", RegexOptions.Singleline).Value
        Return String.Join(",", From m As Match In Regex.Matches(List, "(selected=""selected"" )?value=""(\w+)"">([^<]*)<") Select If(m.Groups(1).Success, "*", "") & m.Groups(3).Value)
    End Function

    <Fact>
    Public Sub OpeningFillsTheForm()
        Open()
        Assert.Equal("คลังกลาง,ครัว", Options("DdlproductLevel"))
        Assert.Equal(12, Options("DdlMonth").Split(","c).Length)
        Assert.Contains("*" & {"มกราคม", "กุมภาพันธ์", "มีนาคม", "เมษายน", "พฤษภาคม", "มิถุนายน", "กรกฏาคม", "สิงหาคม", "กันยายน", "ตุลาคม", "พฤศจิกายน", "ธันวาคม"}(Now.Month - 1), Options("DdlMonth"))
        Assert.Equal(String.Format("{0},*{1},{2},{3}", Now.Year - 1, Now.Year, Now.Year + 1, Now.Year + 2), Options("DdlYear"))
        For Each Box As String In {"TxtStartDate", "TxtEndDate"}
            Assert.Contains("value=""" & DMY(Now) & """ name=""" & Box & """ id=""" & Box & """ onfocus=""this.blur()""", Html)
        Next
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
End Class
