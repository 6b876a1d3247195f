<%@ Page Title="Result View" Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="false" Inherits="NursingSchoolSystem.ResultView" %>
<asp:Content ContentPlaceHolderID="MainContent" runat="server">
    <h2>Result View</h2>
    <div class="form-row">
        <div class="form-group col-md-3"><label>Index number</label><asp:TextBox ID="txtMatric" runat="server" CssClass="form-control" /></div>
        <div class="form-group col-md-3"><label>Session</label><asp:DropDownList ID="ddlSession" runat="server" CssClass="form-control" /></div>
        <div class="form-group col-md-3"><label>Level</label><asp:DropDownList ID="ddlLevel" runat="server" CssClass="form-control" /></div>
        <div class="form-group col-md-3"><label>Semester</label><asp:DropDownList ID="ddlSemester" runat="server" CssClass="form-control" /></div>
    </div>
    <div class="form-check mb-2"><asp:CheckBox ID="chkFullTranscript" runat="server" Text=" Full transcript (every semester)" /></div>
    <asp:Button ID="btnSearch" runat="server" Text="Show" CssClass="btn btn-primary mb-3" OnClick="btnSearch_Click" />
    <table class="table table-sm w-auto">
        <tr><th>Name</th><td><asp:Label ID="lblName" runat="server" /></td></tr>
        <tr><th>Index number</th><td><asp:Label ID="lblMatric" runat="server" /></td></tr>
        <tr><th>Batch</th><td><asp:Label ID="lblBatch" runat="server" /></td></tr>
    </table>
    <asp:Literal ID="litReport" runat="server" />
    <style>
        .semester-block { margin-bottom: 1rem; }
        .semester-title { font-weight: bold; padding: .5rem .75rem; background: #e9ecef; }
        .summary-card span { display: inline-block; margin: .5rem .75rem; }
    </style>
</asp:Content>
