<%@ Page AutoEventWireup="false" Inherits="BloodBank_BBPrintPreview" %>
<!DOCTYPE html>
<html>
<head>
    <title>Print Preview</title>
</head>
<body>
    <form id="frmPrintPreview" runat="server">
        <div id="DivTitle" runat="server"><span id="spTitle" runat="server">Print Preview</span></div>
        <div id="DivRightCloseButton" runat="server">
            <img id="imgbtnclose" runat="server" src="images/close.gif" alt="Close" onclick="window.close();" />
        </div>
        <div id="PrintAreaDiv" runat="server"></div>
    </form>
</body>
</html>
