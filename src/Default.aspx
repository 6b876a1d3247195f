<%@ Page Title="Home" Language="C#" MasterPageFile="~/Site.Master" AutoEventWireup="false" Inherits="NursingSchoolSystem._Default" %>
<asp:Content ContentPlaceHolderID="MainContent" runat="server">
    <div class="jumbotron">
        <h1>Nursing School System</h1>
        <p class="lead">Courses, course offerings, users and roles, semester results and transcripts.</p>
        <a class="btn btn-primary btn-lg" href="/Login">Sign in</a>
    </div>
</asp:Content>
