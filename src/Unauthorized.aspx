<%@ Page Title="Unauthorized" Language="C#" MasterPageFile="~/Site.Master" %>
<asp:Content ContentPlaceHolderID="MainContent" runat="server">
    <div class="alert alert-danger">You are not authorized to view that page.</div>
    <a href="/Dashboard">Back to the dashboard</a>
</asp:Content>
