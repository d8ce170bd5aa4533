<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="FrmRptGen01Menu.aspx.vb" Inherits="UI.ActReports.Web.FrmRptGen01Menu" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>批次列印</title></head>
<body>
<form id="form1" runat="server">
  <div>
    <asp:Label ID="Label1" runat="server" Text="審核狀態：" />
    <asp:DropDownList ID="DDLAcpPassFlag" runat="server">
      <asp:ListItem Value="-1">全部</asp:ListItem>
      <asp:ListItem Value="0">未審核</asp:ListItem>
      <asp:ListItem Value="1">已審核</asp:ListItem>
    </asp:DropDownList>
    摘要：<asp:TextBox ID="TBAcmMemo" runat="server" />
    <input type="hidden" id="TBOrderTxt" runat="server" />
    <asp:Button ID="BtnList" runat="server" Text="查詢" />
    <asp:Button ID="BtnPrint" runat="server" Text="列印" />
    <asp:CheckBox ID="CBFormat" runat="server" Text="橫式" />
  </div>
  <asp:GridView ID="GridView1" runat="server" AutoGenerateColumns="false" AllowSorting="true">
    <Columns>
      <asp:TemplateField><ItemTemplate><asp:CheckBox ID="CBdgSelect" runat="server" /></ItemTemplate></asp:TemplateField>
      <asp:BoundField DataField="acmWordNum" HeaderText="文號" SortExpression="acmWordNum" />
      <asp:BoundField DataField="BgtDepName" HeaderText="預算單位" SortExpression="BgtDepName" />
      <asp:BoundField DataField="acpPayNo" HeaderText="付款號" SortExpression="acpPayNo" />
      <asp:BoundField DataField="acpMoney" HeaderText="金額" SortExpression="acpMoney" />
      <asp:BoundField DataField="acpMemo" HeaderText="摘要" SortExpression="acpMemo" />
    </Columns>
  </asp:GridView>
</form>
</body>
</html>
