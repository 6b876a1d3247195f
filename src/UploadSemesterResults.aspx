<%@ Page Title="Upload Semester Results" Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="false" Inherits="NursingSchoolSystem.UploadSemesterResults" %>
<asp:Content ContentPlaceHolderID="MainContent" runat="server">
    <h2>Upload Semester Results</h2>
    <div class="form-row">
        <div class="form-group col-md-4"><label>Session</label><asp:DropDownList ID="ddlSession" runat="server" CssClass="form-control" /></div>
        <div class="form-group col-md-4"><label>Level</label><asp:DropDownList ID="ddlLevel" runat="server" CssClass="form-control" /></div>
        <div class="form-group col-md-4"><label>Semester</label><asp:DropDownList ID="ddlSemester" runat="server" CssClass="form-control" /></div>
    </div>
    <div class="form-group"><label>Excel sheet (.xls, .xlsx)</label><asp:FileUpload ID="fuExcel" runat="server" CssClass="form-control-file" /></div>
    <asp:Button ID="btnPreview" runat="server" Text="Preview" CssClass="btn btn-secondary" OnClick="btnPreview_Click" />
    <asp:Button ID="btnUpload" runat="server" Text="Upload" CssClass="btn btn-primary" OnClick="btnUpload_Click" />
    <div class="my-3"><asp:Literal ID="litSummary" runat="server" /></div>
    <div class="table-responsive">
        <asp:GridView ID="gvPreview" runat="server" AutoGenerateColumns="true" CssClass="table table-sm table-bordered" />
    </div>
</asp:Content>
