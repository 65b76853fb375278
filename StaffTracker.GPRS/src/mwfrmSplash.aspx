<%@ Page AutoEventWireup="false" Inherits="StaffTracker.GPRS.mwfrmSplash" %>
<%@ Register TagPrefix="mobile" Namespace="System.Web.UI.MobileControls" Assembly="MobileControls" %>
<html>
<head><title>Staff Tracker GPRS</title><meta name="viewport" content="width=device-width"></head>
<body>
<mobile:Form id="frmWelcome" runat="server">
	<mobile:Label runat="server" Text="Staff Tracker GPRS" />
	<mobile:Label id="lblWelcome1" runat="server" />
	<mobile:List id="lstMenu" runat="server" OnItemCommand="Menu_OnItemCommand">
		<Item Text="Change my status" Value="1" />
		<Item Text="Who is in" Value="2" />
	</mobile:List>
</mobile:Form>
<mobile:Form id="frmLogin" runat="server">
	<mobile:Label id="lblLogin" runat="server" Text="Please log in:" />
	<mobile:SelectionList id="cboUser" runat="server" />
	<mobile:Label runat="server" Text="Password:" />
	<mobile:TextBox id="txtPassword" runat="server" Password="True" />
	<mobile:Command id="btnLogin" runat="server" Text="Log in" />
	<mobile:Command id="btnCancelLogin" runat="server" Text="Cancel" />
</mobile:Form>
<mobile:Form id="frmChangeStatus" runat="server">
	<mobile:Label id="lblCurrentStatus" runat="server" />
	<mobile:Label id="lblBlank1" runat="server" />
	<mobile:Label runat="server" Text="Comment:" />
	<mobile:TextBox id="txtComments" runat="server" />
	<mobile:List id="lstNewStatus" runat="server" OnItemCommand="lstNewStatus_OnItemCommand">
		<Item Text="Change to In" />
		<Item Text="Change to Out" />
		<Item Text="Change to Meeting" />
		<Item Text="Change to Do Not Disturb" />
		<Item Text="Change to Gone for Day" />
	</mobile:List>
	<mobile:Command id="btnCancelChange" runat="server" Text="Back" />
</mobile:Form>
<mobile:Form id="frmConfirmDueBack" runat="server">
	<mobile:Label id="lblCurrentStatus2" runat="server" />
	<mobile:Label id="lblNewStatus" runat="server" />
	<mobile:Label id="lblBlank2" runat="server" />
	<mobile:Label runat="server" Text="Due back:" />
	<mobile:SelectionList id="cboDueBack" runat="server" />
	<mobile:Command id="btnUpdateArrival" runat="server" Text="Update" />
</mobile:Form>
<mobile:Form id="frmCheckStatus" runat="server">
	<mobile:Label id="lblTitle2" runat="server" Text="Who is in:" />
	<mobile:List id="lstPeopleStatus" runat="server" />
	<mobile:Command id="cmdCancelCheckStatus" runat="server" Text="Back" />
</mobile:Form>
<mobile:Form id="frmUnableToStart" runat="server">
	<mobile:Label id="Label1" runat="server" Text="Staff Tracker GPRS" />
	<mobile:Label id="Label2" runat="server" Text="is unable to continue:" />
	<mobile:Label id="lblStartUpError" runat="server" />
</mobile:Form>
</body>
</html>
