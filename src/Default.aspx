<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="Default.aspx.vb" Inherits="postgresql._Default" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>Items</title>
</head>
<body>
    <form id="form1" runat="server">
        <asp:DropDownList ID="DropDownList1" runat="server">
            <asp:ListItem Value="title">Title</asp:ListItem>
            <asp:ListItem Value="provider">Provider</asp:ListItem>
        </asp:DropDownList>
        <asp:TextBox ID="TextBox1" runat="server" />
        <asp:RadioButton ID="RadioButton1" runat="server" GroupName="year" Text="before" Checked="true" />
        <asp:RadioButton ID="RadioButton2" runat="server" GroupName="year" Text="after" />
        <asp:TextBox ID="TextBox2" runat="server" />
        <asp:RadioButton ID="RadioButton3" runat="server" GroupName="order" Text="oldest first" Checked="true" />
        <asp:RadioButton ID="RadioButton4" runat="server" GroupName="order" Text="newest first" />
        <asp:CheckBox ID="CheckBox1" runat="server" />
        <asp:Button ID="Button1" runat="server" Text="Search" />
        <asp:ListView ID="ListView1" runat="server" DataSourceID="SqlDataSource1">
            <LayoutTemplate>
                <ul><li runat="server" id="itemPlaceholder" /></ul>
                <asp:DataPager ID="DataPager1" runat="server" PageSize="10">
                    <Fields><asp:NumericPagerField /></Fields>
                </asp:DataPager>
                <asp:Label ID="Label1" runat="server" />
            </LayoutTemplate>
            <ItemTemplate>
                <li>
                    <a href='<%# Eval("CONTEXT") %>' title='<%# tooLongString2(Eval("TITLE").ToString()) %>'><%# tooLongString1(Eval("TITLE").ToString()) %></a>
                    <img src='<%# Eval("THUMBNAIL") %>' alt="" />
                    <%# Eval("PROVIDER") %>
                </li>
            </ItemTemplate>
        </asp:ListView>
        <asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:postgresql %>" ProviderName="<%$ ConnectionStrings:postgresql.ProviderName %>" />
    </form>
</body>
</html>
