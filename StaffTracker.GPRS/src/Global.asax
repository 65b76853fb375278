<%@ Application Inherits="StaffTracker.GPRS.Global" %>
