<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="FrmRptGen11.aspx.vb" Inherits="UI.ActReports.Web.FrmRptGen11" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>用途別科目附表</title></head>
<body><form id="form1" runat="server"></form></body>
</html>
