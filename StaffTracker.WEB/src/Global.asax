<%@ Application Inherits="StaffTracker.WEB.Global" %>
