<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="FrmRptGen03.aspx.vb" Inherits="UI.ActReports.Web.FrmRptGen03" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>支出科目分攤表</title></head>
<body><form id="form1" runat="server"></form></body>
</html>
