<%@ Page Title="View Results" Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="false" Inherits="NursingSchoolSystem.ViewResults" %>
<asp:Content ContentPlaceHolderID="MainContent" runat="server">
    <h2>View Results</h2>
    <div class="form-row">
        <div class="form-group col-md-3"><label>Student name or index number</label>
            <asp:TextBox ID="txtSearch" runat="server" CssClass="form-control" list="studentSuggestions" autocomplete="off" />
            <datalist id="studentSuggestions"></datalist>
        </div>
        <div class="form-group col-md-3"><label>Session</label><asp:DropDownList ID="ddlSession" runat="server" CssClass="form-control" /></div>
        <div class="form-group col-md-3"><label>Level</label><asp:DropDownList ID="ddlLevel" runat="server" CssClass="form-control" /></div>
        <div class="form-group col-md-3"><label>Semester</label><asp:DropDownList ID="ddlSemester" runat="server" CssClass="form-control" /></div>
    </div>
    <asp:Button ID="btnSearch" runat="server" Text="Search" CssClass="btn btn-primary" OnClick="btnSearch_Click" />
    <asp:Button ID="btnPrint" runat="server" Text="Print" CssClass="btn btn-secondary" OnClientClick="window.print(); return false;" />
    <asp:GridView ID="gvResults" runat="server" AutoGenerateColumns="false" CssClass="table table-striped mt-3">
        <Columns>
            <asp:BoundField DataField="student_name" HeaderText="Student" />
            <asp:BoundField DataField="index_number" HeaderText="Index Number" />
            <asp:BoundField DataField="course_name" HeaderText="Course" />
            <asp:BoundField DataField="grade" HeaderText="Grade" />
            <asp:BoundField DataField="score" HeaderText="Score" />
            <asp:BoundField DataField="level_name" HeaderText="Level" />
            <asp:BoundField DataField="semester_name" HeaderText="Semester" />
            <asp:BoundField DataField="session_name" HeaderText="Session" />
        </Columns>
    </asp:GridView>
    <script>
        // Offers the names that the page method GetStudentSuggestions returns for what is typed.
        $('[id$=txtSearch]').on('input', function () {
            $.ajax({
                type: 'POST', url: 'ViewResults.aspx/GetStudentSuggestions', contentType: 'application/json; charset=utf-8',
                dataType: 'json', data: JSON.stringify({ prefix: this.value })
            }).done(function (r) {
                $('#studentSuggestions').empty().append($.map(r.d, function (name) { return $('<option>').attr('value', name); }));
            });
        });
    </script>
</asp:Content>
