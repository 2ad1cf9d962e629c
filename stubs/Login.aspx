<%-- Sign-in stand-in: the hospital system's own sign-in is not part of this program. This page
     only asks for a user code, keeps it in Session("UserCode") and goes on to the marking page.
     It checks no password. The run script copies it into src/ before the host starts. --%>
<%@ Page Language="vb" %>
<script runat="server">
    Protected Sub btnLogin_Click(ByVal sender As Object,ByVal e As EventArgs)
        If Trim(txtUserCode.Text) = "" Then
            lblMessage.Text = "Please enter a user code."
            Exit Sub
        End If
        Session("UserCode") = Trim(txtUserCode.Text)
        Response.Redirect("CSSD_MarkRecallKits.aspx")
    End Sub
</script>
<!DOCTYPE html>
<html>
<head><title>Sign in</title></head>
<body>
    <form id="form1" runat="server">
        <p>User code: <asp:TextBox ID="txtUserCode" runat="server" />
            <asp:Button ID="btnLogin" runat="server" Text="Sign in" OnClick="btnLogin_Click" /></p>
        <p><asp:Label ID="lblMessage" runat="server" /></p>
    </form>
</body>
</html>
