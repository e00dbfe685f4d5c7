<%@ Application Inherits="WMSPDA.Global_asax" %>
