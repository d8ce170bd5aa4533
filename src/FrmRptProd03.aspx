<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="FrmGetExcelProd03.aspx.vb" Inherits="UI.ActReports.Web.FrmRptProd03" %>
<!DOCTYPE html>
<html>
<head><meta charset="utf-8" /><title>餐點申請單</title></head>
<body><form id="form1" runat="server"></form></body>
</html>
