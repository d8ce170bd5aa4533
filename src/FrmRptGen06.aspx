<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="FrmRptGen06.aspx.vb" Inherits="UI.ActReports.Web.FrmRptGen06" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>暫付款申請單</title></head>
<body><form id="form1" runat="server"></form></body>
</html>
