<%@ Page Title="Courses" Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="false" Inherits="NursingSchoolSystem.Courses" %>
<asp:Content ContentPlaceHolderID="MainContent" runat="server">
    <h2>Courses</h2>
    <asp:Literal ID="litMessage" runat="server" />
    <div class="form-row">
        <div class="form-group col-md-2"><label>Code</label><asp:TextBox ID="txtCourseCode" runat="server" CssClass="form-control" /></div>
        <div class="form-group col-md-4"><label>Title</label><asp:TextBox ID="txtCourseTitle" runat="server" CssClass="form-control" /></div>
        <div class="form-group col-md-2"><label>Credit hours</label><asp:TextBox ID="txtCreditHour" runat="server" CssClass="form-control" /></div>
        <div class="form-group col-md-2"><label>Weeks</label><asp:TextBox ID="txtWeeks" runat="server" Text="16" CssClass="form-control" /></div>
        <div class="form-group col-md-2"><label>Clinical</label>
            <asp:DropDownList ID="ddlClinical" runat="server" CssClass="form-control">
                <asp:ListItem Value="False" Text="No" />
                <asp:ListItem Value="True" Text="Yes" />
            </asp:DropDownList>
        </div>
    </div>
    <asp:Button ID="btnAddCourse" runat="server" Text="Add Course" CssClass="btn btn-primary mb-3" OnClick="btnAddCourse_Click" />
    <asp:GridView ID="gvCourses" runat="server" AutoGenerateColumns="false" CssClass="table table-striped">
        <Columns>
            <asp:BoundField DataField="course_code" HeaderText="Code" />
            <asp:BoundField DataField="course_title" HeaderText="Title" />
            <asp:BoundField DataField="default_credit_hour" HeaderText="Credit Hours" />
            <asp:BoundField DataField="default_weeks" HeaderText="Weeks" />
            <asp:BoundField DataField="is_clinical" HeaderText="Clinical" />
        </Columns>
    </asp:GridView>
</asp:Content>
