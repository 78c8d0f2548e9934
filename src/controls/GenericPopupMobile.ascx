<%@ Control Inherits="GenericPopupMobile" AutoEventWireup="false" %>
<asp:Panel ID="pnlPopup" runat="server" Visible="false" CssClass="popup">
    <h3><asp:Label ID="lblTitle" runat="server" /></h3>
    <p><asp:Label ID="lblMessage" runat="server" /></p>
    <asp:Button ID="btnOK" runat="server" Text="OK" CausesValidation="false" />
</asp:Panel>
