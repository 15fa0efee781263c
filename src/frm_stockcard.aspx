<%@ Page AutoEventWireup="false" Inherits="Frm_StockCard" %>
<%@ Register Namespace="AjaxControlToolkit" Assembly="App" TagPrefix="ajaxToolkit" %>
<!DOCTYPE html>
<html>
<head runat="server"><meta charset="utf-8" /><title>Stock Card</title></head>
<body>
<form id="form1" runat="server">
  <asp:ScriptManager ID="ScriptManager1" runat="server" />
  <h2 id="Text_SectionParam" runat="server"><asp:Label ID="LbTitle" runat="server" Text="Stock Card" /></h2>
  <asp:DropDownList ID="DdlproductLevel" runat="server" />
  <asp:UpdatePanel ID="UpdatePanel2" runat="server"><ContentTemplate>
    <asp:RadioButton ID="RdoMonth" runat="server" Text="Month" AutoPostBack="true" Checked="true" />
    <asp:DropDownList ID="DdlMonth" runat="server" /> <asp:DropDownList ID="DdlYear" runat="server" />
  </ContentTemplate></asp:UpdatePanel>
  <asp:UpdatePanel ID="UpdatePanel3" runat="server"><ContentTemplate>
    <asp:RadioButton ID="RdoBetweenDate" runat="server" Text="Between" AutoPostBack="true" />
    <asp:UpdatePanel ID="UdPnlStartDate" runat="server"><ContentTemplate>
      <asp:TextBox ID="TxtStartDate" runat="server" />
      <asp:ImageButton ID="BtnStartDate" runat="server" ImageUrl="blank.gif" Width="16" Height="16" BorderWidth="1" />
      <ajaxToolkit:CalendarExtender ID="StartDateExtend" runat="server" TargetControlID="TxtStartDate" PopupButtonID="BtnStartDate" Format="d/M/yyyy" />
    </ContentTemplate></asp:UpdatePanel>
    <asp:UpdatePanel ID="UdPnlEndDate" runat="server"><ContentTemplate>
      <asp:TextBox ID="TxtEndDate" runat="server" />
      <asp:ImageButton ID="BtnEndDate" runat="server" ImageUrl="blank.gif" Width="16" Height="16" BorderWidth="1" />
      <ajaxToolkit:CalendarExtender ID="EndDateExtend" runat="server" TargetControlID="TxtEndDate" PopupButtonID="BtnEndDate" Format="d/M/yyyy" />
    </ContentTemplate></asp:UpdatePanel>
  </ContentTemplate></asp:UpdatePanel>
  <asp:Button ID="BtnSubmit" runat="server" Text="Submit" />
  <asp:UpdatePanel ID="UpdatePanel1" runat="server"><ContentTemplate>
    <asp:UpdateProgress ID="UpdateProgress1" runat="server"><ProgressTemplate>Loading...</ProgressTemplate></asp:UpdateProgress>
    <asp:GridView ID="GridView1" runat="server" />
  </ContentTemplate></asp:UpdatePanel>
</form>
</body>
</html>
