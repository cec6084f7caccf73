<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="ResultPrintPreview.aspx.vb" Inherits="LR_ResultPrintPreview" %>

<!DOCTYPE html>
<html>
<head>
    <title>Result Print Preview</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
</head>
<body>
    <form id="form1" runat="server">
        <asp:Repeater ID="rptResults" runat="server">
            <ItemTemplate>
                <div class="PrintResult">
                    <div>Bill # <b><%#Container.DataItem("BmNo")%></b></div>
                    <h3><%#Container.DataItem("ReportName")%></h3>
                    <div><%#Container.DataItem("Content")%></div>
                    <b>Impression</b>
                    <div><%#Container.DataItem("Impression")%></div>
                    <div><%#Container.DataItem("FooterNote")%></div>
                </div>
                <hr />
            </ItemTemplate>
        </asp:Repeater>
    </form>
</body>
</html>
