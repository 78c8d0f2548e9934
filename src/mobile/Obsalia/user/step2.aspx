<%@ Page Inherits="mobile_Obsalia_user_step2" AutoEventWireup="false" %>
<%@ Register Assembly="Stubs" Namespace="AjaxControlToolkit" TagPrefix="ajaxToolkit" %>
<%@ Register Src="~/controls/GenericPopupMobile.ascx" TagName="GenericPopupMobile" TagPrefix="uc" %>
<!DOCTYPE html>
<html>
<head runat="server">
  <title></title>
  <meta name="viewport" content="width=device-width, initial-scale=1" />
</head>
<body>
  <form id="frmStep2" runat="server">
    <asp:ScriptManager ID="smStep2" runat="server" />
    <h2>Vehicle and Tire Info</h2>
    <asp:UpdatePanel ID="upStep2" runat="server">
      <ContentTemplate>
        <table>
          <tr>
            <td>
              <asp:DropDownList ID="ddlPromotion" runat="server" AutoPostBack="true" CssClass="baseControl requiredCSS" />
              <asp:RequiredFieldValidator ID="rfvPromotion" runat="server" ControlToValidate="ddlPromotion" ErrorMessage="Please choose your promotion." Display="None" />
              <ajaxToolkit:ValidatorCalloutExtender ID="vcePromotion" runat="server" TargetControlID="rfvPromotion" />
            </td>
          </tr>
          <tr>
            <td>
              <asp:TextBox ID="txtPurchaseDate" runat="server" CssClass="baseControl" />
              <asp:ImageButton ID="btnCalander" runat="server" ImageUrl="~/images/calendar.gif" AlternateText="Calendar" CausesValidation="false" OnClientClick="return false;" />
              <asp:RequiredFieldValidator ID="rfvPurchaseDate" runat="server" ControlToValidate="txtPurchaseDate" ErrorMessage="'Date of purchase' is a required entry." Display="None" />
              <ajaxToolkit:ValidatorCalloutExtender ID="vcePurchaseDate" runat="server" TargetControlID="rfvPurchaseDate" />
              <ajaxToolkit:TextBoxWatermarkExtender ID="tbwPurchaseDate" runat="server" TargetControlID="txtPurchaseDate" WatermarkText="*Date of Purchase (MM/DD/YYYY)" />
              <ajaxToolkit:CalendarExtender ID="cePurchaseDate" runat="server" TargetControlID="txtPurchaseDate" PopupButtonID="btnCalander" Format="M/d/yyyy" />
            </td>
          </tr>
          <tr>
            <td>
              <asp:DropDownList ID="ddlDealerState" runat="server" AutoPostBack="true" CssClass="baseControl requiredCSS" />
              <asp:RequiredFieldValidator ID="rfvDealerState" runat="server" ControlToValidate="ddlDealerState" ErrorMessage="Please choose the dealer's state." Display="None" />
              <ajaxToolkit:ValidatorCalloutExtender ID="vceDealerState" runat="server" TargetControlID="rfvDealerState" />
            </td>
          </tr>
          <tr>
            <td>
              <asp:DropDownList ID="ddlCity" runat="server" AutoPostBack="true" CssClass="baseControl requiredCSS" />
              <asp:RequiredFieldValidator ID="rfvCity" runat="server" ControlToValidate="ddlCity" ErrorMessage="Please choose the dealer's city." Display="None" />
              <ajaxToolkit:ValidatorCalloutExtender ID="vceCity" runat="server" TargetControlID="rfvCity" />
            </td>
          </tr>
          <tr>
            <td>
              <asp:DropDownList ID="ddlDealerName" runat="server" AutoPostBack="true" CssClass="baseControl requiredCSS" />
              <asp:RequiredFieldValidator ID="rfvDealerName" runat="server" ControlToValidate="ddlDealerName" ErrorMessage="Please choose the dealer." Display="None" />
              <ajaxToolkit:ValidatorCalloutExtender ID="vceDealerName" runat="server" TargetControlID="rfvDealerName" />
            </td>
          </tr>
          <tr id="trDealerLocation" runat="server" style="display:none">
            <td>
              <asp:RadioButtonList ID="rblDealerLocation" runat="server" />
            </td>
          </tr>
          <tr>
            <td>
              <asp:TextBox ID="txtInvoiceNum" runat="server" CssClass="baseControl" />
              <asp:RequiredFieldValidator ID="rfvInvoiceNumber" runat="server" ControlToValidate="txtInvoiceNum" ErrorMessage="'Invoice number' is a required entry." Display="None" />
              <ajaxToolkit:ValidatorCalloutExtender ID="vceInvoiceNumber" runat="server" TargetControlID="rfvInvoiceNumber" />
              <ajaxToolkit:TextBoxWatermarkExtender ID="tbwInvoiceNumber" runat="server" TargetControlID="txtInvoiceNum" WatermarkText="*Invoice Number" />
            </td>
          </tr>
        </table>
        <table id="tblSoccer" runat="server">
          <tr id="trSoccerLeague" runat="server">
            <td>
              <asp:DropDownList ID="ddlSoccerLeague" runat="server" CssClass="baseControl requiredCSS" />
            </td>
          </tr>
          <tr id="trRebateCode" runat="server">
            <td>
              <asp:TextBox ID="txtRebateCode" runat="server" CssClass="baseControl" />
              <ajaxToolkit:TextBoxWatermarkExtender ID="tbwRebateCode" runat="server" TargetControlID="txtRebateCode" WatermarkText="Rebate Code" />
            </td>
          </tr>
          <tr id="trRebateHelp" runat="server">
            <td>The rebate code is printed on your soccer league's rebate form.</td>
          </tr>
          <tr id="trTireBrand" runat="server">
            <td>
              <asp:DropDownList ID="ddlTireBrand" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlTireBrand_SelectedIndexChanged" CssClass="baseControl requiredCSS" />
              <asp:RequiredFieldValidator ID="rfvTireBrand" runat="server" ControlToValidate="ddlTireBrand" InitialValue="-1" ErrorMessage="Please choose the tire brand." Display="None" />
              <ajaxToolkit:ValidatorCalloutExtender ID="vceTireBrand" runat="server" TargetControlID="rfvTireBrand" />
            </td>
          </tr>
        </table>
        <table>
          <tr id="trTireModel" runat="server">
            <td>
              <asp:DropDownList ID="ddlTireModel" runat="server" AutoPostBack="true" CssClass="baseControl requiredCSS" />
              <asp:RequiredFieldValidator ID="rfvTireModel" runat="server" ControlToValidate="ddlTireModel" ErrorMessage="Please choose the tire model." Display="None" />
              <ajaxToolkit:ValidatorCalloutExtender ID="vceTireModel" runat="server" TargetControlID="rfvTireModel" />
            </td>
          </tr>
          <tr>
            <td>
              <asp:DropDownList ID="ddlTireSize" runat="server" CssClass="baseControl requiredCSS" />
              <asp:RequiredFieldValidator ID="rfvTireSize" runat="server" ControlToValidate="ddlTireSize" ErrorMessage="Please choose the tire size." Display="None" />
              <ajaxToolkit:ValidatorCalloutExtender ID="vceTireSize" runat="server" TargetControlID="rfvTireSize" />
            </td>
          </tr>
          <tr>
            <td>
              <asp:DropDownList ID="ddlYear" runat="server" AutoPostBack="true" CssClass="baseControl requiredCSS" />
              <asp:RequiredFieldValidator ID="rfvYear" runat="server" ControlToValidate="ddlYear" ErrorMessage="Please choose the year of your car." Display="None" />
              <ajaxToolkit:ValidatorCalloutExtender ID="vceYear" runat="server" TargetControlID="rfvYear" />
            </td>
          </tr>
          <tr>
            <td>
              <asp:DropDownList ID="ddlCarMake" runat="server" AutoPostBack="true" CssClass="baseControl requiredCSS" />
              <asp:RequiredFieldValidator ID="rfvCarMake" runat="server" ControlToValidate="ddlCarMake" ErrorMessage="Please choose the make of your car." Display="None" />
              <ajaxToolkit:ValidatorCalloutExtender ID="vceCarMake" runat="server" TargetControlID="rfvCarMake" />
            </td>
          </tr>
          <tr>
            <td>
              <asp:DropDownList ID="ddlCarModel" runat="server" CssClass="baseControl requiredCSS" />
              <asp:RequiredFieldValidator ID="rfvCarModel" runat="server" ControlToValidate="ddlCarModel" ErrorMessage="Please choose the model of your car." Display="None" />
              <ajaxToolkit:ValidatorCalloutExtender ID="vceCarModel" runat="server" TargetControlID="rfvCarModel" />
            </td>
          </tr>
        </table>
        <asp:Button ID="btnBack" runat="server" Text="Back" CausesValidation="false" OnClick="btnBack_Click" />
        <asp:Button ID="btnNext" runat="server" Text="Next" OnClick="btnNext_Click" />
        <uc:GenericPopupMobile ID="ModalPopup" runat="server" />
      </ContentTemplate>
    </asp:UpdatePanel>
    <asp:UpdateProgress ID="uprStep2" runat="server" AssociatedUpdatePanelID="upStep2">
      <ProgressTemplate>Loading...</ProgressTemplate>
    </asp:UpdateProgress>
  </form>
</body>
</html>
