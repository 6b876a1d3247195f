<%@ Page Title="Roles" Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="false" Inherits="NursingSchoolSystem.RoleManagement" %>
<asp:Content ContentPlaceHolderID="MainContent" runat="server">
    <h2>Roles</h2>
    <asp:Literal ID="litMessage" runat="server" />
    <div class="row">
        <div class="col-md-6">
            <h4>Add Role</h4>
            <div class="form-group"><label>Role name</label><asp:TextBox ID="txtRoleName" runat="server" CssClass="form-control" /></div>
            <div class="form-group"><label>Description</label><asp:TextBox ID="txtRoleDesc" runat="server" CssClass="form-control" /></div>
            <asp:Button ID="btnAddRole" runat="server" Text="Add Role" CssClass="btn btn-primary" OnClick="btnAddRole_Click" />
        </div>
        <div class="col-md-6">
            <h4>Assign Role</h4>
            <div class="form-group"><label>User</label><asp:DropDownList ID="ddlUsers" runat="server" CssClass="form-control" /></div>
            <div class="form-group"><label>Role</label><asp:DropDownList ID="ddlRoles" runat="server" CssClass="form-control" /></div>
            <asp:Button ID="btnAssignRole" runat="server" Text="Assign Role" CssClass="btn btn-primary" OnClick="btnAssignRole_Click" />
        </div>
    </div>
    <h4 class="mt-4">Activity Log</h4>
    <asp:GridView ID="gvLogs" runat="server" AutoGenerateColumns="false" CssClass="table table-sm table-striped">
        <Columns>
            <asp:BoundField DataField="log_time" HeaderText="Time" />
            <asp:BoundField DataField="full_name" HeaderText="User" />
            <asp:BoundField DataField="role_name" HeaderText="Role" />
            <asp:BoundField DataField="action" HeaderText="Action" />
            <asp:BoundField DataField="ip_address" HeaderText="IP Address" />
        </Columns>
    </asp:GridView>
</asp:Content>
