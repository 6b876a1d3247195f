<%@ Page Title="Users" Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="false" Inherits="NursingSchoolSystem.UsersManagement" %>
<asp:Content ContentPlaceHolderID="MainContent" runat="server">
    <h2>Users</h2>
    <asp:Literal ID="litMessage" runat="server" />
    <div class="form-row">
        <div class="form-group col-md-4"><label>Full name</label><asp:TextBox ID="txtFullName" runat="server" CssClass="form-control" /></div>
        <div class="form-group col-md-4"><label>Username</label><asp:TextBox ID="txtUsername" runat="server" CssClass="form-control" /></div>
        <div class="form-group col-md-4"><label>Role</label><asp:DropDownList ID="ddlRole" runat="server" CssClass="form-control" /></div>
        <div class="form-group col-md-4"><label>Password</label><asp:TextBox ID="txtPassword" runat="server" TextMode="Password" CssClass="form-control" /></div>
        <div class="form-group col-md-4"><label>Confirm password</label><asp:TextBox ID="txtConfirmPassword" runat="server" TextMode="Password" CssClass="form-control" /></div>
    </div>
    <asp:Button ID="btnAddUser" runat="server" Text="Add User" CssClass="btn btn-primary mb-3" OnClick="btnAddUser_Click" />
    <asp:GridView ID="gvUsers" runat="server" AutoGenerateColumns="false" CssClass="table table-striped"
        DataKeyNames="user_id,role_id"
        OnRowEditing="gvUsers_RowEditing" OnRowCancelingEdit="gvUsers_RowCancelingEdit"
        OnRowUpdating="gvUsers_RowUpdating" OnRowDeleting="gvUsers_RowDeleting">
        <Columns>
            <asp:BoundField DataField="full_name" HeaderText="Name" ReadOnly="true" />
            <asp:BoundField DataField="username" HeaderText="Username" ReadOnly="true" />
            <asp:TemplateField HeaderText="Role">
                <ItemTemplate><%# Eval("role_name") %></ItemTemplate>
                <EditItemTemplate><asp:DropDownList ID="ddlRoleEdit" runat="server" CssClass="form-control" /></EditItemTemplate>
            </asp:TemplateField>
            <asp:TemplateField HeaderText="Active">
                <ItemTemplate><%# Eval("is_active") %></ItemTemplate>
                <EditItemTemplate><asp:CheckBox ID="chkActiveEdit" runat="server" Checked='<%# Eval("is_active") %>' /></EditItemTemplate>
            </asp:TemplateField>
            <asp:TemplateField>
                <ItemTemplate><asp:LinkButton runat="server" Text="Change Password" CommandArgument='<%# Eval("user_id") %>' OnClick="btnChangePassword_Click" /></ItemTemplate>
            </asp:TemplateField>
            <asp:CommandField ShowEditButton="true" ShowDeleteButton="true" />
        </Columns>
    </asp:GridView>

    <div class="modal fade" id="passwordModal" tabindex="-1" role="dialog">
        <div class="modal-dialog" role="document">
            <div class="modal-content">
                <div class="modal-header"><h5 class="modal-title">Change Password</h5></div>
                <div class="modal-body">
                    <asp:HiddenField ID="hfPasswordUserId" runat="server" />
                    <div class="form-group"><label>New password</label><asp:TextBox ID="txtNewPassword" runat="server" TextMode="Password" CssClass="form-control" /></div>
                    <div class="form-group"><label>Confirm new password</label><asp:TextBox ID="txtConfirmNewPassword" runat="server" TextMode="Password" CssClass="form-control" /></div>
                </div>
                <div class="modal-footer">
                    <button type="button" class="btn btn-secondary" data-dismiss="modal">Close</button>
                    <asp:Button ID="btnSavePassword" runat="server" Text="Save Password" CssClass="btn btn-primary" OnClick="btnSavePassword_Click" />
                </div>
            </div>
        </div>
    </div>
</asp:Content>
