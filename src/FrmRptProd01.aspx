<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="FrmGetExcelProd01.aspx.vb" Inherits="UI.ActReports.Web.FrmRptProd01" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>請購單</title></head>
<body><form id="form1" runat="server"></form></body>
</html>
