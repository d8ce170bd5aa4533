<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="FrmRptMenu.aspx.vb" Inherits="UI.ActReports.Web.FrmRptMenu" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>報表列印</title></head>
<body>
<form id="form1" runat="server">
  <div>文號：<asp:Label ID="LBAacmWordNum" runat="server" />
    <asp:CheckBox ID="CBPrintThisDataOnly" runat="server" Text="只印本筆資料" Visible="false" /></div>
  <asp:RadioButtonList ID="RBRptList" runat="server" />
  <asp:Label ID="LBMsg" runat="server" Visible="false" Text="本階段無可列印的報表。" />
  <asp:Label ID="LBMsg1" runat="server" Visible="false" Text="本案已有分案(M1)資料，請由分案列印。" />
  <asp:Panel ID="pnlInfo" runat="server">
    經費動支申請用途別層級：
    <asp:RadioButtonList ID="rblOulLevel" runat="server" RepeatDirection="Horizontal">
      <asp:ListItem Value="1">第1層</asp:ListItem>
      <asp:ListItem Value="2">第2層</asp:ListItem>
      <asp:ListItem Value="3">第3層</asp:ListItem>
    </asp:RadioButtonList>
    <asp:CheckBox ID="chkIsSumOul" runat="server" Text="依用途別加總" />
  </asp:Panel>
  <div>
    <asp:Button ID="BtnList" runat="server" Text="預覽" />
    <asp:Button ID="BtnPrint" runat="server" Text="列印" />
    <asp:CheckBox ID="CBExcel" runat="server" Text="Excel" />
    <asp:Button ID="btnSetmark" runat="server" Text="用印" />
    <asp:TextBox ID="txtbtnSetmarkpara" runat="server" style="display:none" />
  </div>
  <iframe id="ifrRpt" name="ifrRpt" src="<%= strFrameSrc %>" width="100%" height="400"></iframe>
</form>
</body>
</html>
