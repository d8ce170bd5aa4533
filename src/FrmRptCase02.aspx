<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="FrmGetExcelCase02.aspx.vb" Inherits="UI.ActReports.Web.FrmRptCase02" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>請修單</title></head>
<body><form id="form1" runat="server"></form></body>
</html>
