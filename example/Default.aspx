<%@ Page Inherits="Example.ExamplePage" %>
<html>
<head>
    <title>CollapsibleDataGrid example</title>
    <script src="CollapsibleDataGrid.js"></script>
</head>
<body>
    <form runat="server">
        <asp:DataGrid ID="Fruits" runat="server" AutoGenerateColumns="false">
            <Columns>
                <asp:TemplateColumn>
                    <ItemTemplate><asp:Label ID="Toggle" runat="server" /></ItemTemplate>
                </asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="Name">
                    <ItemTemplate><asp:Label ID="Name" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "Name") %>' /></ItemTemplate>
                </asp:TemplateColumn>
                <asp:BoundColumn DataField="Colour" HeaderText="Colour" />
                <asp:HyperLinkColumn Text="Details" DataNavigateUrlField="Name" DataNavigateUrlFormatString="?fruit={0}" />
            </Columns>
        </asp:DataGrid>
    </form>
</body>
</html>
