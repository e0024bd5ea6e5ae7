<%@ Page Inherits="CydeTec_User_MailFaxReceipt" %>
<html>
<head runat="server"><title></title></head>
<body>
  <form runat="server">
    <h1>Mail/Fax Submission Receipt</h1>
    <p>Fax: <asp:Label ID="lblFaxNumber" runat="server" /></p>
    <p><asp:HyperLink ID="lnkPrintPage" runat="server" NavigateUrl="#">Print this page</asp:HyperLink></p>
    <p>E-mail: <asp:Label ID="lblEmailAddress" runat="server" /></p>
    <p>P.O. Box: <asp:Label ID="lblPoBox" runat="server" /></p>
    <p><asp:Label ID="lblUserInfo" runat="server" /></p>
    <p><asp:Label ID="lblVehicleTireInfo" runat="server" /></p>
    <p>Submission type: <asp:Label ID="lblSubmissionType" runat="server" /></p>
    <p>Promotion number: <asp:Label ID="lblObsaliaPromoNumber" runat="server" /></p>
    <p><asp:Image ID="imgBarCode" runat="server" AlternateText="Bar code" /> <asp:Label ID="lblBarCode" runat="server" /></p>
    <asp:ImageButton ID="ibtnBanner" runat="server" AlternateText="Tire reviews" OnClick="btnTrackAd_Click" />
    <asp:ImageButton ID="btnFriends" runat="server" AlternateText="Tell a friend" />
    <asp:ImageButton ID="btnRegister" runat="server" AlternateText="Register" />
    <asp:ImageButton ID="btnTeamCydeTec" runat="server" AlternateText="Team CydeTec" />
    <asp:ImageButton ID="btnReturnHome" runat="server" AlternateText="Return home" />
  </form>
</body>
</html>
