<%@ Page Language="C#" AutoEventWireup="false" Inherits="NursingSchoolSystem.Login" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta charset="utf-8" />
    <title>Sign in - Nursing School System</title>
    <link href="/bundles/styles" rel="stylesheet" />
    <script src="/bundles/scripts"></script>
    <script>
        function showLoginError(message) {
            Swal.fire({ icon: 'error', title: 'Sign-in failed', text: message });
        }
    </script>
</head>
<body class="bg-light">
    <form id="form1" runat="server">
        <asp:ScriptManager runat="server" />
        <div class="container" style="max-width: 400px; margin-top: 80px;">
            <h2 class="mb-4">Nursing School System</h2>
            <div class="form-group">
                <label for="txtUsername">Username</label>
                <asp:TextBox ID="txtUsername" runat="server" CssClass="form-control" />
            </div>
            <div class="form-group">
                <label for="txtPassword">Password</label>
                <asp:TextBox ID="txtPassword" runat="server" TextMode="Password" CssClass="form-control" />
            </div>
            <asp:Button ID="btnLogin" runat="server" Text="Sign in" CssClass="btn btn-primary btn-block" OnClick="btnLogin_Click" />
        </div>
    </form>
</body>
</html>
