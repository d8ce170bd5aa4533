<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="FrmRptGen09.aspx.vb" Inherits="UI.ActReports.Web.FrmRptGen09" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>憑證黏存單暨計程車費申請單</title></head>
<body><form id="form1" runat="server"></form></body>
</html>
