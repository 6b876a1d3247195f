<%@ Page Title="Course Offerings" Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="false" Inherits="NursingSchoolSystem.CourseOffering" %>
<asp:Content ContentPlaceHolderID="MainContent" runat="server">
    <h2>Course Offerings</h2>
    <asp:Literal ID="litMessage" runat="server" />
    <div class="form-row">
        <div class="form-group col-md-4"><label>Course</label><asp:DropDownList ID="ddlCourse" runat="server" CssClass="form-control" /></div>
        <div class="form-group col-md-4"><label>Level</label><asp:DropDownList ID="ddlLevel" runat="server" CssClass="form-control" /></div>
        <div class="form-group col-md-4"><label>Semester</label><asp:DropDownList ID="ddlSemester" runat="server" CssClass="form-control" /></div>
    </div>
    <asp:HiddenField ID="hfOfferingId" runat="server" Value="0" />
    <asp:Button ID="btnSave" runat="server" Text="Assign Course" CssClass="btn btn-primary mb-3" OnClick="btnSave_Click" />
    <asp:GridView ID="gvOfferings" runat="server" AutoGenerateColumns="false" CssClass="table table-striped"
        DataKeyNames="offering_id,course_id,level_id,semester_id"
        OnRowEditing="gvOfferings_RowEditing" OnRowCancelingEdit="gvOfferings_RowCancelingEdit"
        OnRowUpdating="gvOfferings_RowUpdating" OnRowDeleting="gvOfferings_RowDeleting">
        <Columns>
            <asp:TemplateField HeaderText="Code">
                <ItemTemplate><%# Eval("course_code") %></ItemTemplate>
                <EditItemTemplate><asp:DropDownList ID="ddlCourseEdit" runat="server" CssClass="form-control" /></EditItemTemplate>
            </asp:TemplateField>
            <asp:BoundField DataField="course_title" HeaderText="Title" ReadOnly="true" />
            <asp:CheckBoxField DataField="is_clinical" HeaderText="Clinical" ReadOnly="true" />
            <asp:TemplateField HeaderText="Level">
                <ItemTemplate><%# Eval("level_name") %></ItemTemplate>
                <EditItemTemplate><asp:DropDownList ID="ddlLevelEdit" runat="server" CssClass="form-control" /></EditItemTemplate>
            </asp:TemplateField>
            <asp:TemplateField HeaderText="Semester">
                <ItemTemplate><%# Eval("semester_name") %></ItemTemplate>
                <EditItemTemplate><asp:DropDownList ID="ddlSemesterEdit" runat="server" CssClass="form-control" /></EditItemTemplate>
            </asp:TemplateField>
            <asp:CommandField ShowEditButton="true" ShowDeleteButton="true" />
        </Columns>
    </asp:GridView>
</asp:Content>
