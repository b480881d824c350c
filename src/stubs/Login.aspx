<%@ Page Language="VB" %>
<%-- Stand-in for the hospital system's sign-in, which is not rebuilt: it takes any user code and hospital code into
     Session("UserCode") and Session("HoCode") and returns to the page that sent the user (ReturnUrl). --%>
<script runat="server">
    Protected Sub btnSignIn_Click(ByVal sender As Object, ByVal e As EventArgs)
        Session("UserCode") = txtUserCode.Text.Trim()
        Session("HoCode") = txtHoCode.Text.Trim()
        If Request("ReturnUrl") IsNot Nothing Then Response.Redirect(Request("ReturnUrl"))
    End Sub
</script>
<html>
<head><title>Sign in</title></head>
<body>
    <form id="form1" runat="server">
        User code <asp:TextBox ID="txtUserCode" runat="server" />
        Hospital code <asp:TextBox ID="txtHoCode" runat="server" />
        <asp:Button ID="btnSignIn" Text="Sign in" OnClick="btnSignIn_Click" runat="server" />
    </form>
</body>
</html>
