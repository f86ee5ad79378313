<%-- Stand-in for the program's sign-in service: signs in any staff ID typed here. --%>
<%@ Page Language="vb" AutoEventWireup="false" EnableEventValidation="false" Inherits="Stubs_Login" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>Sign in (stand-in)</title>
</head>
<body>
    <form id="form1" runat="server">
        Staff ID: <asp:TextBox ID="txtStaffID" runat="server" />
        <asp:Button ID="btnSignIn" runat="server" Text="Sign in" />
    </form>
</body>
</html>
