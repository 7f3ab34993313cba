<%@ Page language="vb" AutoEventWireup="false" Inherits="sessionstatus" enableViewState="true" CodeBehind="sessionstatus.aspx.vb" ViewStateEncryptionMode="Always" %>

<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head id="Head1" runat="server">
<script src="/App_JScript/jquery-1.12.4.min.js" type="text/javascript"></script>
<script type="text/javascript" src="/App_JScript/cs_library-8537.min.js"></script>
	<link runat="server" rel="stylesheet" type="text/css" href="~/App_Themes/stylesheet-8000.css"/>
	<title></title>
	<asp:Literal ID="litHead" runat="server"></asp:Literal>

	<telerik:RadCodeBlock ID="RadCodeBlock1" runat="server">
<script type="text/javascript">
        
    function SessionEnded(InactivityTimeout) {
        top.document.location.href = '/loggedout.aspx';
        return false;
    }	

    //This method is called from /default.aspx so that we can pin the navigation menu without any page refresh issues
    function PinMenu() {
            document.getElementById('PinButton').click();
    }

    //This method is called from /default.aspx so that we can unpin the navigation menu without any page refresh issues
    function UnpinMenu() {
        document.getElementById('UnpinButton').click();
    }
        
    //This function will click on a button which will update the SelectedNavTab field for the user in the database
    function processSelectedNavTab(selectedNavTab) {
                
        switch (selectedNavTab) {
        case "0":
             eval($("#PasswordsNavTabButton").attr('href'));
            break;
        case "1":
            eval($("#HostsNavTabButton").attr('href'));
            break;
        case "2":
             eval($("#AdminNavTabButton").attr('href'));
            break;
        }       
    }
</script>
</telerik:RadCodeBlock>
</head>
<body>
    <form id="form1" runat="server">
    <telerik:RadScriptManager ID="RadScriptManager1" runat="server" AsyncPostBackTimeout="3600" >
	</telerik:RadScriptManager>
    <asp:Timer ID="Timer1" runat="server" interval="15000"></asp:Timer>
    <asp:Timer ID="Timer2" runat="server" interval="30000"></asp:Timer>
    <asp:Timer ID="Timer3" runat="server" interval="60000" enabled="false"></asp:Timer>
    <telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" AsyncPostBackTimeout="3600" >
        <AjaxSettings>
            <telerik:AjaxSetting AjaxControlID="Timer1">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="DummyLinkControl" />
                </UpdatedControls>
            </telerik:AjaxSetting>
			
            <telerik:AjaxSetting AjaxControlID="Timer2">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="DummyLinkControl" />
                </UpdatedControls>
            </telerik:AjaxSetting>
            
            <telerik:AjaxSetting AjaxControlID="Timer3">
                <UpdatedControls>
                    <telerik:AjaxUpdatedControl ControlID="DummyLinkControl" />
                </UpdatedControls>
            </telerik:AjaxSetting>
        </AjaxSettings>
    </telerik:RadAjaxManager>

    <!-- We're using the DummyLinkControl below so we can send the Ajax refresh (timer tick) to the control so that the page refresh animation doesn't show at the bottom of the browser -->
    <a runat="server" id="DummyLinkControl" href="#"></a>
    <asp:LinkButton ID="PinButton" runat="server" CausesValidation="false" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="UnpinButton" runat="server" CausesValidation="false" style="display: none;"></asp:LinkButton>
    <asp:LinkButton ID="PasswordsNavTabButton" runat="server" CausesValidation="false"></asp:LinkButton>
    <asp:LinkButton ID="HostsNavTabButton" runat="server" CausesValidation="false"></asp:LinkButton>
    <asp:LinkButton ID="AdminNavTabButton" runat="server" CausesValidation="false"></asp:LinkButton>
    </form>
</body>
</html>
