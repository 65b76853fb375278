<%@ Page AutoEventWireup="false" %>
<html>
<head><title>Staff Tracker.WEB</title></head>
<body style="font-family: Arial; font-size: 10pt">
<%= Session["txtWarn"] %>
</body>
</html>
