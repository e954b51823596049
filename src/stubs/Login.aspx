<%@ Page Language="VB" %>
<%@ Import Namespace="Cylaza.Mediware.CAS.Core" %>
<%-- Stand-in for the hospital's sign-in: signs in a user of the users' table (no password) and returns to the page asked for. --%>
<script runat="server">
    Protected Sub SignIn(sender As Object, e As EventArgs)
        Dim dt As DataTable = DataAccess.GetDataTable("SELECT us_code, us_name, ho_code, outlet_code FROM users WHERE upper(us_code) = upper(@p0)", txtUser.Text.Trim())
        If dt.Rows.Count = 0 Then
            lblMessage.Text = "Unknown user"
            Return
        End If
        Session("UserCode") = dt.Rows(0)("us_code")
        Session("UserName") = dt.Rows(0)("us_name")
        Session("HoCode") = dt.Rows(0)("ho_code")
        Session("OutletCode") = dt.Rows(0)("outlet_code")
        Dim returnUrl As String = Request("ReturnUrl")
        Response.Redirect(If(returnUrl Is Nothing OrElse Not returnUrl.StartsWith("/"), "~/Radiology/RadiologyResultStatus.aspx?DoCode=1", returnUrl))
    End Sub
</script>
<html>
<head><title>Sign in</title></head>
<body>
    <form runat="server">
        User <asp:TextBox ID="txtUser" runat="server" />
        <asp:Button ID="btnSignIn" runat="server" Text="Sign in" OnClick="SignIn" />
        <asp:Label ID="lblMessage" runat="server" />
    </form>
</body>
</html>
