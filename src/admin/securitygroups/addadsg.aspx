<%@ Page Language="VB" AutoEventWireup="false" Debug="true" ViewStateEncryptionMode="Always" Inherits="admin_securitygroups_addadsg" CodeBehind="addadsg.aspx.vb" %>
<%@ Register TagPrefix="telerik" Namespace="Telerik.Web.UI" Assembly="Telerik.Web.UI" %>

<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head id="Head1" runat="server">
  <link href="~/App_Themes/stylesheet-8000.css" rel="stylesheet" type="text/css" />
<script type="text/javascript" src="/App_JScript/jquery-1.9.1.min.js"></script>
<script type="text/javascript" src="/App_JScript/cs_library-8000.min.js"></script>
    <title></title>
    <asp:Literal runat="server" ID="litHead" />

   <telerik:RadCodeBlock runat="server" ID="RadCodeBlock1">
   <script type="text/javascript">

       function pageLoad() {
           setTimeout(function () {
               document.getElementById('<%=SecurityGroupName.ClientID%>').focus();
           }, 0, 'JScript');

           var listBox1 = $find("<%=SecurityGroupListBox.ClientID%>");
           var listBox1Selected = 'True';
           var selectedItem1 = listBox1.get_selectedItem();

           ADDomainListBox = $find("<%=ADDomainComboBox.ClientID%>");
           ADDomainListBoxSelectionChanged(ADDomainListBox);

           resetMainPanelHeight(120);
       }

       var ADDomainListBox;
   </script>
     </telerik:RadCodeBlock>

</head>
<body>
    <form id="form1" runat="server">
    <telerik:RadScriptManager ID="RadScriptManager1" AsyncPostBackTimeout="3600" runat="server" />
    <telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" AsyncPostBackTimeout="3600">
        <AjaxSettings>
            <telerik:AjaxSetting AjaxControlID="SearchButton">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="MainPanel" LoadingPanelID="RadAjaxLoadingPanel1" />
                </UpdatedControls>
            </telerik:AjaxSetting>

            <telerik:AjaxSetting AjaxControlID="ViewDetailsButton">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="ViewDetailsButton" UpdatePanelRenderMode="Inline" />
                </UpdatedControls>
            </telerik:AjaxSetting>

            <telerik:AjaxSetting AjaxControlID="SaveButton">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="SaveButton" LoadingPanelID="RadAjaxLoadingPanel2" UpdatePanelRenderMode="Inline" />
                </UpdatedControls>
            </telerik:AjaxSetting>

        </AjaxSettings>
    </telerik:RadAjaxManager>
    <div id="outerPageContainer" class="outerPageContainer">
        <telerik:RadAjaxPanel runat="server" ID="MainPanel" CssClass="mainPanel" Width="100%" Height="100%">
        <div id="innerPageContainer" class="innerPageContainer" style="overflow: visible;">
        <div id="paddingContainer" class="paddingContainer">
        <div class="title"><asp:image runat="server" id="Image2" ImageUrl="~/images/black-security-groups-16.png" ImageAlign="Baseline" />&nbsp;Add Active Directory Security Group</div> 
        <div class="line" style="width: 320px;"></div>  

        To add a new Active Directory Security Group to Passwordstate, please use the search feature below.
        <br /><br />
         <telerik:RadTabStrip runat="server" ID="RadTabStrip1" Orientation="HorizontalTop" Width="697px" SelectedIndex="0" MultiPageID="RadMultiPage1" Skin="Metro" CausesValidation="false">
                <Tabs>
                    <telerik:RadTab Text="Security Group Details"></telerik:RadTab>
                </Tabs>
            </telerik:RadTabStrip>
    <!-- no spaces between the tabstrip and multipage, in order to remove unnecessary whitespace -->
    <telerik:RadMultiPage runat="server" ID="RadMultiPage1" SelectedIndex="0" Width="695px" CssClass="multiPage">

        <!-- Beginning of Security Group Tab -->
        <telerik:RadPageView runat="server" ID="SecurityGroupDetailsPage">
        <div style="padding: 15px;">
            
            Please use the search feature below to search for an Active Directory Security Group.
            <br /><br />
                 <table cellpadding="0" cellspacing="0" style="position: relative;">
                <tr><td>
                <table cellpadding="0" cellspacing="0" style="position: relative;">
                        <tr>
                            <td style="height: 30px; width: 150px;"><asp:Label runat="server" ID="SecurityGroupLabel" Text="Security Group Name" /><span class="requiredField">*</span></td>
                            <td>
                            <asp:TextBox runat="server" ID="SecurityGroupName" Width="480px" MaxLength="255" onkeydown="if (event.keyCode == 13) { document.getElementById('SearchButton').click(); return false; }" />
                            <asp:ImageButton runat="server" ID="SearchButton" ImageUrl="/images/search.gif" ImageAlign="AbsMiddle" OnClientClick="return searchButtonClicked();" style="margin-top: -4px;" CausesValidation="false" />
                            </td>
                        </tr>
                        <tr>
                            <td style="height: 30px; width: 150px;">AD Domain <span class="requiredField">*</span></td>
                            <td><telerik:RadComboBox runat="server" ID="ADDomainComboBox" Skin="Metro" Width="506px" AutoPostBack="true" CausesValidation="false" /></td>
                        </tr>
                         <tr>
                            <td style="vertical-align: top; height: 30px; width: 150px;">LDAP Filter :</td>
                            <td>
                                <asp:TextBox runat="server" ID="ADDomainLDAP" Width="503px" MaxLength="100" /><br />
                                You can query a specify OU by modifying the LDAP QueryString above if needed
                            </td>
                        </tr>
                        <tr>
                            <td style="height: 30px; width: 150px;"><asp:Label runat="server" ID="Label1" Text="Description" /></td>
                            <td style="height: 30px;"><asp:TextBox runat="server" ID="Description" Width="503px" MaxLength="255" /></td>
                        </tr>
                        <tr>
                            <td>&nbsp;</td>
                            <td>&nbsp;</td>
                        </tr>
                    </table>
                </td>
                </tr>
                <tr><td style="width: 610px;">
                <div style="float: left; padding-bottom: 5px;">Security Groups Search Results</div>
                <div style="float: left; width: 16px; margin-left: 8px;"><telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" IsSticky="true"><asp:image runat="server" id="loadingImage1" ImageUrl="~/images/loading.gif" /></telerik:RadAjaxLoadingPanel></div>
                <div style="float: right; width: 20px; padding-right: 3px;"><asp:ImageButton runat="server" ID="ViewDetailsButton" ImageUrl="~/images/black-view-members-16.png" Width="16px" Height="16px" ImageAlign="TextTop" AlternateText="Click to view membership of the selected Security Group" OnClientClick="return viewSecurityGroupMembership();" CausesValidation="false" /></div>
                </td></tr>
                <tr><td>
                    <telerik:RadAjaxPanel runat="server" ID="RadAjaxPanel1">
                        <telerik:RadListBox runat="server" ID="SecurityGroupListBox" height="300px" Width="655px" Skin="Metro" SelectionMode="Multiple" Sort="Ascending" AutoPostBack="true" /> 
                    </telerik:RadAjaxPanel>
                </td></tr>
            </table>         
        </div>
        </telerik:RadPageView>
        <!-- End of Security Group Tab -->

      </telerik:RadMultiPage>

          <table style="width: 700px; margin-top: 8px;">
                <tr>
                    <td>
                        <div style="text-align: left">
                            <asp:Label runat="server" ID="StatusLabel" Text="Status: " />
                        </div>
                    </td>
                    <td>
                        <div style="text-align: right">
                            <asp:LinkButton runat="server" ID="SaveButton" CssClass="stLink2" OnClientClick="startProcessing();">Save</asp:LinkButton>
                            <asp:LinkButton runat="server" ID="SaveAddButton" CssClass="stLink2" OnClientClick="startProcessing();">Save & Add Another</asp:LinkButton>
                            <asp:LinkButton runat="server" ID="CancelButton" CssClass="stLink2" CausesValidation="false">Cancel</asp:LinkButton>
                        </div>
                    </td>
                </tr>
            </table>
        </div>

        <telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel2" runat="server"><asp:image runat="server" id="loadingImage2" ImageUrl="~/images/loading.gif" CssClass="loadingImage" style="margin-top: 2px;" /></telerik:RadAjaxLoadingPanel>
        </div>
        </telerik:RadAjaxPanel>
        <asp:RequiredFieldValidator runat="server" ID="RequiredFieldValidator1" ControlToValidate="SecurityGroupName" Display="None" ErrorMessage="Security Group Name is a required field" />
        <asp:ValidationSummary runat="server" ID="ValidationSummary1" Height="67px" ShowMessageBox="true" ShowSummary="false" />
    </div>  
    </form>
</body>
</html>
