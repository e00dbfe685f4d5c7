<%@ Page AutoEventWireup="false" Inherits="WMSPDA.Item_Query" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>Item Query</title>
</head>
<body>
    <form id="Form1" runat="server">
        <ajaxToolkit:ToolkitScriptManager ID="ScriptManager1" runat="server" />
        <div>
            Client <asp:DropDownList ID="txtClient" AutoPostBack="true" runat="server" />
            <input id="lblClient" type="text" readonly="readonly" runat="server" />
        </div>
        <div>Item <asp:DropDownList ID="txtItem" AutoPostBack="true" runat="server" /></div>
        <div>Description <asp:DropDownList ID="txtItemDes" AutoPostBack="true" runat="server" /></div>
        <ajaxToolkit:TabContainer ID="Tabs" runat="server">
            <ajaxToolkit:TabPanel ID="Panel1" HeaderText="Stock Status" runat="server">
                <asp:DataGrid ID="grdData" runat="server" />
            </ajaxToolkit:TabPanel>
            <ajaxToolkit:TabPanel ID="Panel5" HeaderText="Sales Orders" runat="server">
                <div>
                    Start <asp:Label ID="lblStartDateFormat" runat="server" />
                    <input id="txtStart4" type="text" runat="server" />
                    <input id="btnStart4" type="button" value="..." runat="server" />
                </div>
                <div>
                    End <asp:Label ID="lblEndDateFormat" runat="server" />
                    <input id="txtEnd4" type="text" runat="server" />
                    <input id="btnEnd4" type="button" value="..." runat="server" />
                </div>
                <asp:DataGrid ID="grdData4" runat="server" />
            </ajaxToolkit:TabPanel>
        </ajaxToolkit:TabContainer>
        <div>
            <input id="btnFind" type="button" value="Find" runat="server" />
            <input id="btnclear" type="button" value="Clear" runat="server" />
            <input id="btnReturn" type="button" value="Return" runat="server" />
        </div>
        <div id="bxHelp" style="position: absolute; background: white;" runat="server">
            <asp:Calendar ID="calDate" runat="server" />
            <input id="btnhlpSelect" type="button" value="Select" runat="server" />
            <input id="btnhlpCancel" type="button" value="Cancel" runat="server" />
        </div>
    </form>
</body>
</html>
