<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="FrmRptGen01.aspx.vb" Inherits="UI.ActReports.Web.FrmRptGen01" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>憑證黏存單</title></head>
<body><form id="form1" runat="server"></form></body>
</html>
