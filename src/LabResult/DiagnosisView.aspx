<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="DiagnosisView.aspx.vb" Inherits="LR_DiagnosisView" %>

<!DOCTYPE html>
<html>
<head>
    <title>Diagnosis</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
</head>
<body>
    <form id="form1" runat="server">
        <asp:GridView ID="gvDiagnosis" runat="server" AutoGenerateColumns="false" EmptyDataText="No diagnosis found">
            <Columns>
                <asp:BoundField DataField="dg_code" HeaderText="Code" />
                <asp:BoundField DataField="dgc_desc" HeaderText="Description" />
                <asp:BoundField DataField="dgd_date" HeaderText="Date" DataFormatString="{0:dd/MM/yyyy}" />
            </Columns>
        </asp:GridView>
    </form>
</body>
</html>
