<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="FrmRptCash06.aspx.vb" Inherits="UI.ActReports.Web.FrmRptCash06" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>付款明細</title></head>
<body><form id="form1" runat="server"></form></body>
</html>
