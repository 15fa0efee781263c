' Builds a stock card report page. On first load it fills the product level, month and year lists
' and puts today's date in both date boxes. On submit it turns the chosen month or date range into
' a start and end date, fetches stock figures through ClsSql, and shows them in GridView1.
' BtnSubmit_Click builds a header table of eight figure columns in four groups and renames the
' query columns to match. Prepare_Add_Data marks total rows and binds the grid, while RowCreated
' and RowDataBound read the header table back from view state to draw a grouped header and style
' rows.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class Frm_StockCard
    Inherits System.Web.UI.Page

    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager
    Protected WithEvents Text_SectionParam As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents LbTitle As Global.System.Web.UI.WebControls.Label
    Protected WithEvents DdlproductLevel As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents RdoMonth As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents UpdatePanel2 As Global.System.Web.UI.UpdatePanel
    Protected WithEvents DdlMonth As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents DdlYear As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents BtnSubmit As Global.System.Web.UI.WebControls.Button
    Protected WithEvents RdoBetweenDate As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents UpdatePanel3 As Global.System.Web.UI.UpdatePanel
    Protected WithEvents TxtStartDate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents BtnStartDate As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents StartDateExtend As Global.AjaxControlToolkit.CalendarExtender
    Protected WithEvents UdPnlStartDate As Global.System.Web.UI.UpdatePanel
    Protected WithEvents TxtEndDate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents BtnEndDate As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents EndDateExtend As Global.AjaxControlToolkit.CalendarExtender
    Protected WithEvents UdPnlEndDate As Global.System.Web.UI.UpdatePanel
    Protected WithEvents UpdateProgress1 As Global.System.Web.UI.UpdateProgress
    Protected WithEvents GridView1 As Global.System.Web.UI.WebControls.GridView
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Dbutil opens the connection in Page_Load, where Defaultconn is replaced on each request
    ''' before any query runs.
    ''' </summary>
    Dim Dbutil As New POSMySQL.POSControl.CDBUtil
    Dim Defaultconn As New OdbcConnection
    Dim DefaultIpAddress As String
    Dim DefaultDbName As String
    Dim StaffID As Integer
    Dim GetIp_DropDown As Integer

    Dim ClsSql As New ClsSql
    Dim ClsFunc As New ClsFunction
    ''' <summary>
    ''' Twelve month labels in calendar order, paired by index with arrMonthValue.
    ''' </summary>
    Dim ArrMonth() As String = {"มกราคม", "กุมภาพันธ์", "มีนาคม", "เมษายน", "พฤษภาคม", "มิถุนายน", _
                                "กรกฏาคม", "สิงหาคม", "กันยายน", "ตุลาคม", "พฤศจิกายน", "ธันวาคม"}

    Dim arrMonthValue() As Integer = {1, 2, 3, 4, 5, 6, 7, 8, 9, _
                                      10, 11, 12}

    ''' <summary>
    ''' Item i shows ArrMonth(i) and carries value i + 1, so BtnSubmit_Click reads the month number
    ''' from SelectedValue while Page_Load selects by index.
    ''' </summary>
    Public Sub Add_Month()
        Dim i As Integer
        For i = 0 To 11
            DdlMonth.Items.Add(ArrMonth(i))
            DdlMonth.Items(i).Value = arrMonthValue(i)
        Next
    End Sub

    ''' <summary>
    ''' Adds four years starting one before the current one: with current year Y the list is Y-1, Y,
    ''' Y+1, Y+2, text and value alike, so Page_Load can select Y by value.
    ''' </summary>
    Public Sub Add_Year()
        Dim i As Integer
        For i = 0 To 3
            DdlYear.Items.Add(Now.Year + i - 1)
            DdlYear.Items(i).Value = Now.Year + i - 1
        Next
    End Sub

    ''' <summary>
    ''' Init runs before Load, so the server and database names read here are ready when Page_Load
    ''' connects.
    ''' </summary>
    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init

        Dim config As System.Configuration.Configuration = System.Web.Configuration.WebConfigurationManager.OpenWebConfiguration(Request.ApplicationPath)
        DefaultIpAddress = config.AppSettings.Settings("DBServer").Value
        DefaultDbName = config.AppSettings.Settings("DBName").Value
        GetIp_DropDown = config.AppSettings.Settings("GetIp_From_DropDown").Value

    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Connects on every request, postbacks included, because BtnSubmit_Click queries through
        ' this connection; Page_Unload closes it at the end of each request.
        Defaultconn = Dbutil.EstablishConnection(DefaultIpAddress, DefaultDbName)

        Dim dfi As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
        If Not IsPostBack Then

            ' Blurring on focus keeps keyboard input out of the date boxes, so their text is set
            ' by the page or by script rather than typed.
            TxtStartDate.Attributes.Add("onfocus", "this.blur()")
            TxtEndDate.Attributes.Add("onfocus", "this.blur()")

            Dim dtSection As DataTable
            ' With no StaffID in the session, the product level list is loaded for staff 2.
            If Session("StaffID") Is Nothing Then
                StaffID = 2
            Else
                StaffID = Session("StaffID")
            End If

            dtSection = ClsSql.SearchProLevelID(Defaultconn, StaffID, -1)
            ClsFunc.AddDataTableIntoCbo(dtSection, DdlproductLevel, "ProductLevelName", "ProductLevelId", "0", False, ClsFunction._TypeList.Normal)
            Add_Month()
            ' Month values 1 to 12 sit at indexes 0 to 11, hence the minus one.
            DdlMonth.SelectedIndex = Now.Month - 1
            Add_Year()
            DdlYear.SelectedValue = Now.Year
            ' Writes today as d/M/yyyy with unpadded day and month, the pattern BtnSubmit_Click
            ' parses. The year uses the invariant culture so it stays Gregorian even if the server
            ' culture uses another calendar; Day and Month are already Gregorian.
            TxtStartDate.Text = System.DateTime.Now.Day & "/" & System.DateTime.Now.Month & "/" & System.DateTime.Now.ToString("yyyy", dfi)
            TxtEndDate.Text = System.DateTime.Now.Day & "/" & System.DateTime.Now.Month & "/" & System.DateTime.Now.ToString("yyyy", dfi)
        End If
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        Defaultconn.Close()
    End Sub

    ''' <summary>
    ''' Builds the grid table from three fixed columns plus one per header row, in header order, and
    ''' copies each data row by column name. Dt_Data must therefore hold MaterialCode, MaterialName,
    ''' UnitName and every ColumnName in Dt_Header.
    ''' </summary>
    Public Sub Prepare_Add_Data(ByVal Dt_Header As DataTable, ByVal Dt_Data As DataTable)
        Dim dt_total As New DataTable
        dt_total.Columns.Add("MaterialCode")
        dt_total.Columns.Add("MaterialName")
        dt_total.Columns.Add("UnitName")


        For i As Integer = 0 To Dt_Header.Rows.Count - 1
            dt_total.Columns.Add(Dt_Header.Rows(i)("ColumnName"))
        Next


        For i As Integer = 0 To Dt_Data.Rows.Count - 1
            Dim dr_total As DataRow = dt_total.NewRow()

            For j As Integer = 0 To dt_total.Columns.Count - 1
                Dim colName As String = dt_total.Columns(j).ColumnName
                dr_total(colName) = Dt_Data.Rows(i)(colName)

            Next

            ' A MaterialId of -1 marks a total row. When dept and group are also -1 it is the
            ' grand total and gets code -2. When only dept is -1 it is a group total, otherwise a
            ' dept total, both with code -1. Cells 0 and 1 are MaterialCode and MaterialName, and
            ' RowDataBound styles rows by these codes.
            If Dt_Data.Rows(i)("MaterialId") = -1 Then
                If Dt_Data.Rows(i)("MaterialDeptID") = -1 Then
                    If Dt_Data.Rows(i)("MaterialGroupID") = -1 Then
                        dr_total(0) = -2
                        dr_total(1) = "รวม ทั้งหมด"
                    Else
                        dr_total(0) = -1
                        dr_total(1) = "รวมกลุ่ม " & Dt_Data.Rows(i)("MaterialGroupName")
                    End If
                Else
                    dr_total(0) = -1
                    dr_total(1) = "รวมหมวด " & Dt_Data.Rows(i)("MaterialDeptName")
                End If

            End If

            dt_total.Rows.Add(dr_total)
        Next

        ' This must be stored before DataBind, because RowCreated and RowDataBound read the header
        ' table from the view state during binding. RowCreated also runs when the grid is rebuilt on
        ' a postback, so it is kept in the view state, which lasts as long as the grid's own.
        ViewState("dt_header") = Dt_Header

        GridView1.DataSource = dt_total
        GridView1.DataBind()
    End Sub

    ''' <summary>
    ''' Returns the cost prefix for 1 and the quantity prefix for any other value; joined to a group
    ''' name, it gives each figure column a distinct name.
    ''' </summary>
    Public Function Change_Str(ByVal StrColumn As Integer) As String
        If StrColumn = 1 Then
            Return "Cost .(Ex)   "
        Else
            Return "Qty .  "
        End If
    End Function

    ''' <summary>
    ''' For the header row, adds an extra row with three cells for the fixed columns, then one cell
    ''' per run of equal consecutive ColumnGroupName values, spanning the run's length. With eight
    ''' header rows in four pairs, each group change closes the previous run with span 2 and the
    ''' last run is added after the loop, giving seven cells over eleven columns.
    ''' </summary>
    Protected Sub GridView1_RowCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GridView1.RowCreated
        Dim dt_head As DataTable
        dt_head = ViewState("dt_header")

        Dim bForm As Boolean
        Select Case e.Row.RowType
            Case DataControlRowType.Header
                Dim gv As GridView = DirectCast(sender, GridView)
                Dim gvr As New GridViewRow(0, 0, DataControlRowType.Header, DataControlRowState.Insert)
                Dim gvrHeader As GridViewRow = gv.HeaderRow
                Dim tc As TableCell
                tc = New TableCell
                tc.Text = "MaterialCode"
                gvr.Cells.Add(tc)
                tc = New TableCell
                tc.Text = "MaterialName"
                gvr.Cells.Add(tc)
                tc = New TableCell
                tc.Text = "UnitName"
                gvr.Cells.Add(tc)
                ' x is the current run's group name and s its length; a group merges into one cell
                ' only if its rows are adjacent in Dt_Header.
                Dim x As String = dt_head.Rows(0)("ColumnGroupName")
                Dim s As Integer = 0

                For i As Integer = 0 To dt_head.Rows.Count - 1
                    If x = dt_head.Rows(i)("ColumnGroupName") Then
                        s = s + 1
                        bForm = False
                    Else
                        tc = New TableCell
                        tc.Text = x
                        tc.ColumnSpan = s
                        gvr.Cells.Add(tc)
                        x = dt_head.Rows(i)("ColumnGroupName")
                        s = 1
                        bForm = True
                    End If
                Next

                ' The loop closes a run only when the next group starts, so the last run is added
                ' here; with at least one header row, s is at least 1.
                If bForm = False Or s > 0 Then

                    tc = New TableCell
                    tc.Text = x
                    tc.ColumnSpan = s
                    gvr.Cells.Add(tc)
                End If
                gvr.HorizontalAlign = HorizontalAlign.Center

                ' Controls(0) is the GridView's inner table, and inserting at index 0 places the
                ' grouped row above the normal header row.
                gv.Controls(0).Controls.AddAt(0, gvr)

            Case DataControlRowType.Footer
            Case DataControlRowType.DataRow
        End Select
    End Sub


    Protected Sub GridView1_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles GridView1.RowDataBound

        If e.Row.RowType = DataControlRowType.DataRow Then

            Dim dt_head As DataTable
            dt_head = ViewState("dt_header")
            ' Covers the three fixed cells plus one per header row, 3 + 8 = 11 for
            ' BtnSubmit_Click's header, matching the columns built in Prepare_Add_Data.
            For i As Integer = 0 To 3 + dt_head.Rows.Count - 1

                ' Cells 0 and 1 are code and name and stay left-aligned; the unit and the figure
                ' cells after them, one a header row, are right-aligned.
                If i = 0 Or i = 1 Then
                    e.Row.Cells(i).HorizontalAlign = HorizontalAlign.Left
                Else
                    e.Row.Cells(i).HorizontalAlign = HorizontalAlign.Right
                End If

            Next

            Dim op As String = DataBinder.Eval(e.Row.DataItem, "MaterialCode")

            ' The code arrives as a string and may hold letters, so it is compared with the markers set in
            ' Prepare_Add_Data as a string. The code cell is blanked so the marker value does not show.
            Select Case op
                ' Group and dept totals show bold 14pt blue; the grand total shows bold 16pt red.
                Case "-1"
                    e.Row.Font.Bold = True
                    e.Row.Font.Size = FontUnit.Point(14)
                    e.Row.ForeColor = Color.Blue
                    e.Row.Cells(0).Text = ""
                Case "-2"
                    e.Row.Cells(0).Text = ""
                    e.Row.Font.Bold = True
                    e.Row.Font.Size = FontUnit.Point(16)
                    e.Row.ForeColor = Color.Red
            End Select

        End If
    End Sub

    ''' <summary>
    ''' In month mode the range runs from the first day of the chosen month to the day before the
    ''' next month starts. Month 4 ends on day 30, and month 2 ends on 28 or 29 depending on the
    ''' year. In range mode both boxes must match d/M/yyyy exactly, or ParseExact throws.
    ''' </summary>
    Protected Sub BtnSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnSubmit.Click
        Dim dfi As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
        Dim StartDate, EndDate As Date
        If RdoMonth.Checked Then
            StartDate = New Date(DdlYear.SelectedValue, DdlMonth.SelectedValue, 1)
            EndDate = StartDate.AddMonths(1).AddDays(-1)
        Else
            StartDate = Date.ParseExact(TxtStartDate.Text, "d/M/yyyy", dfi)
            EndDate = Date.ParseExact(TxtEndDate.Text, "d/M/yyyy", dfi)
        End If

        Dim Dt_Header As New DataTable
        Dt_Header.Columns.Add("ColumnName")
        Dt_Header.Columns.Add("ColumnGroupName")
        ' Each group adds a quantity row then a cost row, giving eight rows in four adjacent
        ' pairs. Header row i names query column c i, so c0 is the first group's quantity and c1
        ' its cost.
        For Each GroupName As String In {"ยกมา", "รับเข้า", "จ่ายออก", "คงเหลือ"}
            Dt_Header.Rows.Add(Change_Str(0) & GroupName, GroupName)
            Dt_Header.Rows.Add(Change_Str(1) & GroupName, GroupName)
        Next

        ' The query names its figures c0 to c7, in the order of the header rows.
        Dim Dt_Data As DataTable = ClsSql.SearchStockCard(Defaultconn, DdlproductLevel.SelectedValue, StartDate, EndDate)
        For i As Integer = 0 To Dt_Header.Rows.Count - 1
            ' Renaming lets Prepare_Add_Data copy figures by header name, and the header text then
            ' shows as the grid's column headings.
            Dt_Data.Columns("c" & i).ColumnName = Dt_Header.Rows(i)("ColumnName")
        Next
        Prepare_Add_Data(Dt_Header, Dt_Data)
    End Sub

    ''' <summary>
    ''' This handler and the next keep the two radio buttons opposite on the server whenever either
    ''' one changes.
    ''' </summary>
    Protected Sub RdoMonth_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RdoMonth.CheckedChanged
        RdoBetweenDate.Checked = Not RdoMonth.Checked
    End Sub

    Protected Sub RdoBetweenDate_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RdoBetweenDate.CheckedChanged
        RdoMonth.Checked = Not RdoBetweenDate.Checked
    End Sub
End Class
