<%@ Page Language="C#" AutoEventWireup="false" Inherits="NS_InfusionTransfusionSummaryPrint" %>
<!DOCTYPE html>
<html>
<head>
    <title>Infusion / Transfusion Summary</title>
</head>
<body>
    <form id="frmPrintPreview" runat="server">
        <span id="spTitle" runat="server">Infusion / Transfusion Summary</span>
        <img id="imgPrint" runat="server" src="img/Print.png" alt="Print" onclick="window.print();" />
        <img id="btnClose" runat="server" src="img/Close.png" alt="Close" onclick="window.close();" />
        <div id="PrintAreaDiv" runat="server">
            <div id="div_patientInfo" runat="server"></div>
            <div id="IPPatientInfo" runat="server">
                <div id="divIPPatientInfo" runat="server"></div>
            </div>
            <div id="Div_Entry" runat="server"></div>
        </div>
    </form>
</body>
</html>
