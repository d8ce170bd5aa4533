<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="FrmRptGen10.aspx.vb" Inherits="UI.ActReports.Web.FrmRptGen10" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>憑證黏存單暨健檢費(直接核銷)申請單</title></head>
<body><form id="form1" runat="server"></form></body>
</html>
