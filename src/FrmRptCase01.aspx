<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="FrmRptCase01.aspx.vb" Inherits="UI.ActReports.Web.FrmRptCase01" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>經費動支申請</title></head>
<body><form id="form1" runat="server"></form></body>
</html>
