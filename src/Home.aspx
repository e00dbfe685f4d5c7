<%@ Page AutoEventWireup="false" Inherits="WMSPDA.Home" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>WMSPDA</title>
</head>
<body>
    <form id="Form1" runat="server">
        <h3 id="lblCompany" runat="server"></h3>
        <div>User ID <input id="txtUser" type="text" runat="server" /></div>
        <div>Password <input id="txtPassword" type="password" runat="server" /></div>
        <div>
            <input id="btnSignOn" type="button" value="Sign On" runat="server" />
            <input id="btnSignOut" type="button" value="Sign Out" runat="server" />
        </div>
        <a id="lnkItemQuery" href="Item_Query.aspx" visible="false" runat="server">Item Query</a>
    </form>
</body>
</html>
