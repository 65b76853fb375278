<%@ Page AutoEventWireup="false" %>
<html>
<head><title>Staff Tracker.WEB</title></head>
<body>
<script language="javascript">
xwidth=600;xheight=260;xleft=(screen.availWidth - xwidth)/2 - 5;xtop=(screen.availHeight - xheight)/2 - 10;
if (window.open('login.aspx', '_blank', 'directories=no, menubar=no, resizable=no, scrollbars=no, toolbar=no, height=' + xheight + ', width=' + xwidth + ', top=' + xtop + ', left=' + xleft, false)) {window.opener = self;window.close();}
else location.replace('login.aspx');
</script>
</body>
</html>
