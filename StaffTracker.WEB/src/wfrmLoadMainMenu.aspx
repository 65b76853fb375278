<%@ Page AutoEventWireup="false" %>
<html>
<head><title>Staff Tracker.WEB</title></head>
<body>
<script language="javascript">
// The main menu works out the user's time zone from the local time it is given as t=HH:mm.
d=new Date();url='wfrmMainMenu.aspx?t=' + (d.getHours() < 10 ? '0' : '') + d.getHours() + ':' + (d.getMinutes() < 10 ? '0' : '') + d.getMinutes();
xwidth=screen.availWidth;xheight=screen.availHeight;xleft=0;xtop=0;
if (window.open(url, '_blank', 'directories=no, <%= Session["menubar"] %>, resizable=yes, scrollbars=yes, toolbar=no, height=' + xheight + ', width=' + xwidth + ', top=' + xtop + ', left=' + xleft, false)) {window.opener = self;window.close();}
else location.replace(url);
</script>
</body>
</html>
