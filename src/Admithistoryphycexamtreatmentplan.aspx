<%@ Page Language="C#" AutoEventWireup="false" Inherits="NS_AdmitHistoryPhycExamTreatmentPlan" %>
<%-- Language is C# because Debian's Mono has no VB page compiler; this markup holds no code, and the VB code-behind in bin/App.dll runs. --%>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>Admission History, Physical Examination and Treatment Plan</title>
</head>
<body>
    <form id="frmPrintPreview" runat="server">
        <span id="spTitle" runat="server">Admission History, Physical Examination and Treatment Plan</span>
        <div id="PrintAreaDiv" runat="server">
            <iframe id="PatientRecordDiv" runat="server" width="100%" height="800"></iframe>
        </div>
    </form>
</body>
</html>
