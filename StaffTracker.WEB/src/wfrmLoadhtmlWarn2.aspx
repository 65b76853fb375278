<%@ Page AutoEventWireup="false" %>
<html>
<head><title>Staff Tracker.WEB</title>
<script language="javascript">
function fullscreen(url) {
window.open('http://' + url, '_blank', 'fullscreen=yes, scrollbars=yes');
}
</script>
</head>
<body style="font-family: Arial; font-size: 10pt">
<%= Session["txtWarn"] %>
<p align="center"><a href="wfrmLoadMainMenu.aspx">Back to the main menu</a></p>
</body>
</html>
