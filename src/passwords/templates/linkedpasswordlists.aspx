<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="linkedpasswordlists.aspx.vb" Inherits="passwords_templates_linkedpasswordlists" ViewStateEncryptionMode="Always" %>

<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head id="Head1" runat="server">
<style type="text/css">
.loadingImage
{
    float: left;
    padding-top: 5px;
    padding-left: 5px;
}
.style1
    {
        height: 25px;
        width: 25px;
    }
.RadListBox span.rlbText em
{
    background-color: #E5E5E5;
    font-weight: bold;
    font-style: normal;
}
         
.rbClear
{
    background-image: url(/images/black-delete-16.png);
    background-position: center;
    background-repeat: no-repeat;
}
</style>
<link href="~/App_Themes/stylesheet-8000.css" rel="stylesheet" type="text/css" />
<script type="text/javascript" src="/App_JScript/jquery-1.9.1.min.js"></script>
<script type="text/javascript" src="/App_JScript/cs_library-8136.min.js"></script>
<title></title>
<asp:Literal ID="litHead" runat="server"></asp:Literal>
<telerik:RadCodeBlock runat="server" id="RadCodeBlock2">
   <script type="text/javascript">
       // Clears the text from the filter.
       function clearFilterText() {
           var textbox = $find('<%= tbAvailableFilter.ClientID %>');
           textbox.clear();
       }

       // Clears the text from the filter.
       function clearFilterText2() {
           var textbox = $find('<%= tbAvailableFilter2.ClientID %>');
           textbox.clear();
       }
   </script>
   </telerik:RadCodeBlock>
</head>
<body>
    <form id="form1" runat="server">
    <telerik:RadScriptManager ID="RadScriptManager1" runat="server" AsyncPostBackTimeout="3600"></telerik:RadScriptManager>
        <telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" AsyncPostBackTimeout="3600">
            <AjaxSettings>
                <telerik:AjaxSetting AjaxControlID="CountdownTimerRadioList">
                    <UpdatedControls>
                        <telerik:AjaxUpdatedControl ControlID="MainPanel" UpdatePanelRenderMode="Inline" />
                    </UpdatedControls>
                </telerik:AjaxSetting>
                
                <%-- Updating Link and Unlink Buttons --%>
                <telerik:AjaxSetting AjaxControlID="LinkButton">
                    <UpdatedControls>
                        <telerik:AjaxUpdatedControl ControlID="MainPanel" UpdatePanelRenderMode="Inline" />
                    </UpdatedControls>
                </telerik:AjaxSetting>
                <telerik:AjaxSetting AjaxControlID="UnlinkButton">
                    <UpdatedControls>
                        <telerik:AjaxUpdatedControl ControlID="MainPanel" UpdatePanelRenderMode="Inline" />
                    </UpdatedControls>
                </telerik:AjaxSetting>

                <telerik:AjaxSetting AjaxControlID="SortTreePathButton">
                    <UpdatedControls>
                        <telerik:AjaxUpdatedControl ControlID="MainPanel" />
                    </UpdatedControls>
                </telerik:AjaxSetting>

                <%-- Available PasswordLists filtering --%>
                <telerik:AjaxSetting AjaxControlID="AvailablePasswordLists">
                    <UpdatedControls>
                        <telerik:AjaxUpdatedControl ControlID="AvailablePasswordLists" UpdatePanelRenderMode="Inline" />
                    </UpdatedControls>
                </telerik:AjaxSetting>
                <telerik:AjaxSetting AjaxControlID="tbAvailableFilter">
                    <UpdatedControls>
                        <telerik:AjaxUpdatedControl ControlID="MainPanel" UpdatePanelRenderMode="Inline" />
                    </UpdatedControls>
                </telerik:AjaxSetting>
                <telerik:AjaxSetting AjaxControlID="rbtnClear">
                    <UpdatedControls>
                        <telerik:AjaxUpdatedControl ControlID="MainPanel" UpdatePanelRenderMode="Inline" />
                    </UpdatedControls>
                </telerik:AjaxSetting>

                <telerik:AjaxSetting AjaxControlID="tbAvailableFilter2">
                    <UpdatedControls>
                        <telerik:AjaxUpdatedControl ControlID="MainPanel" UpdatePanelRenderMode="Inline" />
                    </UpdatedControls>
                </telerik:AjaxSetting>
                <telerik:AjaxSetting AjaxControlID="rbtnClear2">
                    <UpdatedControls>
                        <telerik:AjaxUpdatedControl ControlID="MainPanel" UpdatePanelRenderMode="Inline" />
                    </UpdatedControls>
                </telerik:AjaxSetting>

            </AjaxSettings>
        </telerik:RadAjaxManager>
    <div id="outerPageContainer" class="outerPageContainer">
        <telerik:RadAjaxPanel ID="MainPanel" runat="server" Width="100%" Height="100%" CssClass="mainPanel">
        <div id="innerPageContainer" class="innerPageContainer" style="overflow: visible;">
<div id="paddingContainer" class="paddingContainer">
    <div class="title"><asp:Image ID="Image2" runat="server" ImageUrl="~/images/black-password-lists-16.png" ImageAlign="Baseline" />&nbsp;Linked Password Lists</div> 
    <div class="line" style="width: 260px; margin-top: 2px;"></div>  

    <telerik:RadCodeBlock runat="server" id="RadCodeBlock1">
    Below are a list of Password Lists which can be, or are already linked, to the Template <strong>'<%=HttpUtility.HtmlEncode(Session("PasswordList")) %>'</strong>.<br /><br />
    </telerik:RadCodeBlock>
    
    <strong>Note 1: </strong> A Password List can only be linked to one Template at a time. If already linked to another Template, it will be disabled in the 'Available Password List(s)' dialog<br />
    <strong>Note 2: </strong> If you link a Password List to this Template, and the Template has different Generic Field field types compared to the Password List, then this will cause the values for the columns to be cleared in the database for the Password List (when you click on the 'Save' button).
    <br /><br />

    <table width="685px" border="0">
        <tr>
                <td>
                <telerik:RadTabStrip id="RadTabStrip1" runat="server" Orientation="HorizontalTop" MultiPageID="RadMultiPage1" SelectedIndex="0" Skin="Metro" Width="792px" CausesValidation="False">
                    <Tabs>
                        <telerik:RadTab Text="Link Password Lists" />
                    </Tabs>
                </telerik:RadTabStrip>
		    
		    <telerik:RadMultiPage id="RadMultiPage1" runat="server" SelectedIndex="0" Height="495px" Width="790px" CssClass="multiPage">

            <!-- Start of AccessPermissionsPage -->
                <telerik:RadPageView id="AccessPermissionsPage" runat="server">

                    <div style="padding: 10px; padding-top: 15px;">
                        <table cellpadding="0" cellspacing="0" style="position: relative;">
                            <tr>
                                <td>
                                     <telerik:RadCodeBlock runat="server" id="RadCodeBlock3">
                                        Link to Template <strong>'<%=HttpUtility.HtmlEncode(Session("PasswordList")) %>'</strong>.
                                        </telerik:RadCodeBlock>
                                    <br /><br />
                                    <table style="width: 720px;">
                                        <tr>
                                            <td style="width: 350px; vertical-align: top;"><b>Available Password List(s)</b><asp:Image ID="VertSpacingImage1" runat="server" ImageUrl="~/images/spacer.gif" ImageAlign="TextTop" Width="0px" Height="16px" />
                                                <telerik:RadAjaxPanel ID="RadAjaxPanel1" runat="server" Style="padding-top: 3px;" Width="350px">
                                                    <table style="position:relative;left:-3px;margin-bottom:2px;">
                                                        <tr>
                                                            <td>
                                                                <telerik:RadTextBox ID="tbAvailableFilter" runat="server" Width="320px" Height="22px" EmptyMessage="Filter ..." autocomplete="off" AutoPostBack="true"></telerik:RadTextBox>
                                                            </td>
                                                            <td>
                                                                <telerik:RadButton ID="rbtnClear" runat="server" Width="24" AutoPostBack="true">
                                                                    <Icon PrimaryIconCssClass="rbClear"></Icon>
                                                                </telerik:RadButton>
                                                            </td>
                                                        </tr>
                                                    </table>
                                                    <telerik:RadListBox ID="AvailablePasswordLists" runat="server" Height="350px" Width="350px" Skin="Metro" SelectionMode="Multiple" Sort="Ascending" AutoPostBack="false" style="margin-bottom: 5px;">
                                                    </telerik:RadListBox>

                                                    <asp:Label ID="AvailablePasswordListsCount" runat="server" Text="Count: 0" />
                                                </telerik:RadAjaxPanel>
                                                
                                            </td>
                                            <td style="width: 20px;">
                                                <telerik:RadButton ID="LinkButton" runat="server" width="24" Height="24" Skin="Metro" Text=">>" style="margin-bottom: 5px; padding-left: 2px;">
                                                </telerik:RadButton>
                                                <telerik:RadButton ID="UnlinkButton" runat="server" width="24" Height="24" Skin="Metro" Text="<<" style="margin-bottom: 5px; padding-left: 2px;">
                                                </telerik:RadButton>
                                            </td>
                                            <td style="width: 350px; vertical-align: top;">
                                                <b>Linked Password List(s)</b><asp:Image ID="Image5" runat="server" ImageUrl="~/images/spacer.gif" ImageAlign="TextTop" Width="0px" Height="16px" /><br />
                                                <telerik:RadAjaxPanel ID="RadAjaxPanel6" runat="server" Style="padding-top: 3px;" Width="350px">
                                                    <table style="position:relative;left:-3px;margin-bottom:2px;">
                                                        <tr>
                                                            <td>
                                                                <telerik:RadTextBox ID="tbAvailableFilter2" runat="server" Width="320px" Height="22px" EmptyMessage="Filter ..." autocomplete="off" AutoPostBack="true"></telerik:RadTextBox>
                                                            </td>
                                                            <td>
                                                                <telerik:RadButton ID="rbtnClear2" runat="server" Width="24" AutoPostBack="true">
                                                                    <Icon PrimaryIconCssClass="rbClear"></Icon>
                                                                </telerik:RadButton>
                                                            </td>
                                                        </tr>
                                                    </table>
                                                    <telerik:RadListBox ID="LinkedPasswordLists" runat="server" Height="350px" Width="350px" Skin="Metro" SelectionMode="Multiple" Sort="Ascending" style="margin-bottom: 5px;">
                                                    </telerik:RadListBox>
                                                    
                                                    <asp:Label ID="LinkedPasswordListCount" runat="server" Text="Count: 0" />
                                                </telerik:RadAjaxPanel>                                                
                                            </td>
                                        </tr>

                                    </table>
                                </td>
                            </tr>
                        </table>
                    </div>
                </telerik:RadPageView>
		    <!-- End of AccessPermissionsPage -->

             </telerik:RadMultiPage>
	        </td>
        </tr>
        <tr><td>
                <table style="width: 795px; margin-top: 8px;">
                   <tr>
                       <td><asp:Label id="StatusLabel" runat="server" Text="Status:&nbsp;" style="float: left;"></asp:Label><asp:Image ID="loadingImage1" runat="server" ImageUrl="~/images/loading.gif" style="display: none; padding-left: 10px;" CssClass="" /></td>
                       <td><div style="text-align: right">
                            <asp:LinkButton ID="SaveButton" runat="server" CssClass="stLink2" CausesValidation="False" OnClientClick="return confirmLinkedStatus();">Save</asp:LinkButton>
                           <asp:LinkButton ID="CancelButton" runat="server" CssClass="stLink2" CausesValidation="False">Cancel</asp:LinkButton>
                            </div>
                       </td>
                   </tr>
                </table>
                </td>
        </tr>
</table>
       </div>
            </div>
      </telerik:RadAjaxPanel>

         <!-- Beginning of Hidden Listboxes -->

         <telerik:RadListBox ID="Hidden_LinkedPasswordLists" runat="server" Height="95px" Width="220px" Skin="Metro" SelectionMode="Multiple" AutoPostBack="true" Sort="Ascending" CausesValidation="false" Visible="false"></telerik:RadListBox>
        <asp:CheckBox ID="GenericField1Encrypted" runat="server" Text="" Visible="False"/>
        <asp:CheckBox ID="GenericField2Encrypted" runat="server" Text="" Visible="False"/>
        <asp:CheckBox ID="GenericField3Encrypted" runat="server" Text="" Visible="False"/>
        <asp:CheckBox ID="GenericField4Encrypted" runat="server" Text="" Visible="False"/>
        <asp:CheckBox ID="GenericField5Encrypted" runat="server" Text="" Visible="False"/>
        <asp:CheckBox ID="GenericField6Encrypted" runat="server" Text="" Visible="False"/>
        <asp:CheckBox ID="GenericField7Encrypted" runat="server" Text="" Visible="False"/>
        <asp:CheckBox ID="GenericField8Encrypted" runat="server" Text="" Visible="False"/>
        <asp:CheckBox ID="GenericField9Encrypted" runat="server" Text="" Visible="False"/>
        <asp:CheckBox ID="GenericField10Encrypted" runat="server" Text="" Visible="False"/>
         <!-- End of Hidden Listboxes -->
            
    </div>
    </form>
</body>
</html>
