<%-- Stand-in for the larger program's sign-in, which is not rebuilt here: it stores the
     hospital code it is given in Session("HoCode") and goes back to ReturnUrl. --%>
<%@ Page Language="VB" %>
<script runat="server">
    Protected Sub btnSignIn_Click(ByVal sender As Object, ByVal e As EventArgs)
        Session("HoCode") = txtHoCode.Text.Trim
        Response.Redirect(If(Request.QueryString("ReturnUrl"), "~/LabResult/LabResultAlerts.aspx"))
    End Sub
</script>
<!DOCTYPE html>
<html>
<body>
    <form id="form1" runat="server">
        <label for="txtHoCode">Hospital code:</label>
        <asp:TextBox ID="txtHoCode" runat="server" />
        <asp:Button ID="btnSignIn" runat="server" Text="Sign in" OnClick="btnSignIn_Click" />
    </form>
</body>
</html>
