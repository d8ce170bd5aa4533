<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="FrmRptGen02.aspx.vb" Inherits="UI.ActReports.Web.FrmRptGen02" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>分批(期)付款表</title></head>
<body><form id="form1" runat="server"></form></body>
</html>
