<%@ Page Title="Dashboard" Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="false" Inherits="NursingSchoolSystem.Dashboard" %>
<asp:Content ContentPlaceHolderID="MainContent" runat="server">
    <h2>Welcome, <asp:Label ID="lblFullName" runat="server" /></h2>
    <p>Role: <asp:Label ID="lblRole" runat="server" /></p>
    <div class="row mb-4">
        <div class="col-md-4"><div class="card card-body">Total Students <h3><asp:Label ID="lblTotalStudents" runat="server" /></h3></div></div>
        <div class="col-md-4"><div class="card card-body">Results Uploaded <h3><asp:Label ID="lblResultsUploaded" runat="server" /></h3></div></div>
        <div class="col-md-4"><div class="card card-body">Transcripts Generated <h3><asp:Label ID="lblTranscriptsGenerated" runat="server" /></h3></div></div>
    </div>
    <asp:Button ID="btnViewResults" runat="server" Text="View Results" CssClass="btn btn-primary" OnClientClick="location.href='ViewResults.aspx'; return false;" />
    <asp:Button ID="btnUploadResults" runat="server" Text="Upload Results" CssClass="btn btn-primary" OnClientClick="location.href='UploadSemesterResults.aspx'; return false;" />
    <asp:Button ID="btnGenerateTranscript" runat="server" Text="Generate Transcript" CssClass="btn btn-primary" OnClientClick="location.href='ResultView.aspx'; return false;" />
    <asp:Button ID="btnLogout" runat="server" Text="Logout" CssClass="btn btn-outline-danger" OnClick="btnLogout_Click" />
</asp:Content>
