<%@ Page AutoEventWireup="false" %>
<html>
<head><title>Staff Tracker.WEB</title></head>
<body>
<script language="javascript">
xwidth=<%= Session["otherxwidth"] %>;xheight=<%= Session["otherxheight"] %>;xleft=(screen.availWidth - xwidth)/2 - 5;xtop=(screen.availHeight - xheight)/2 - 10;
if (window.open('<%= Session["otherFormName"] %>', '_blank', 'directories=no, <%= Session["menubar"] %>, resizable=no, scrollbars=no, toolbar=no, height=' + xheight + ', width=' + xwidth + ', top=' + xtop + ', left=' + xleft, false)) {window.opener = self;window.close();}
else location.replace('<%= Session["otherFormName"] %>');
</script>
</body>
</html>
