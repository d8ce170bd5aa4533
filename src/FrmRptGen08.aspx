<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="FrmRptGen08.aspx.vb" Inherits="UI.ActReports.Web.FrmRptGen08" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>憑證黏存單暨職員進修學分補助申請單</title></head>
<body><form id="form1" runat="server"></form></body>
</html>
