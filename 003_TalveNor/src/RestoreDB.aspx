<%@ Page Language="C#" AutoEventWireup="true" CodeBehind="RestoreDB.aspx.cs" Inherits="TalveNor.RestoreDB" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>ICDAS 3.0</title>
    <style type="text/css">.hidden { display: none; }</style>
    <script type="text/javascript">
        // The pages' messages (GeneralFunction.BootBoxAlert) as plain alerts.
        var bootbox = window.bootbox || { alert: function (strMessage) { alert(strMessage); } };
        // The database is back: the user signs in.
        function RediretToHomePage() {
            alert('DATABASE RESTORED. PLEASE LOGIN');
            window.location = 'Login';
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <asp:UpdatePanel ID="upnlwzRestoreDB" runat="server">
            <ContentTemplate>
                <h3><asp:Label ID="lblFormTitle" runat="server" Text="Restore Database" /></h3>
                <asp:Button ID="btnRDBLogin" runat="server" Text="Back to Login" Visible="false" OnClick="btnRDBLogin_Click" />
                <asp:Wizard ID="wzMain" runat="server" DisplaySideBar="false" OnActiveStepChanged="wzMain_ActiveStepChanged"
                    StartNextButtonStyle-CssClass="hidden" StepNextButtonStyle-CssClass="hidden" StepPreviousButtonStyle-CssClass="hidden"
                    FinishPreviousButtonStyle-CssClass="hidden" FinishCompleteButtonStyle-CssClass="hidden">
                    <WizardSteps>
                        <asp:WizardStep ID="Step0" runat="server" StepType="Start">
                            <p><asp:Label ID="lblAlertMessage" runat="server" Text="THE DATABASE CAN NOT BE REACHED. RESTORE IT FROM THE LAST BACKUP, OR TRY TO LOGIN AGAIN." /></p>
                            <asp:Button ID="btnLogin" runat="server" Text="Login" OnClick="btnLogin_Click" />
                            <asp:Button ID="btnCreateDatabase" runat="server" Text="Restore Database" CommandName="MoveNext" OnClick="btnCreateDatabase_Click" />
                        </asp:WizardStep>
                        <asp:WizardStep ID="Step1" runat="server" StepType="Finish">
                            <p><asp:Label ID="lblResponseMessage" runat="server" /></p>
                            <asp:Timer ID="Timer1" runat="server" Interval="3000" Enabled="false" OnTick="Timer1_Tick" />
                            <img id="imgloading" runat="server" src="~/Images/loading.gif" alt="Restoring..." />
                            <img id="imgDBRestore" runat="server" src="~/Images/db-restore-failed.gif" alt="Not restored" visible="false" />
                            <asp:Button ID="btnTryAgain" runat="server" Text="Try Again" Visible="false" OnClick="btnTryAgain_Click" />
                        </asp:WizardStep>
                    </WizardSteps>
                </asp:Wizard>
            </ContentTemplate>
        </asp:UpdatePanel>
    </form>
</body>
</html>
