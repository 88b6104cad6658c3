<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="Default.aspx.vb" Inherits="SilverlightApplication10.Web._default" %>
<!DOCTYPE html>
<html>
<head><title>SilverlightApplication10</title></head>
<body>
    <form id="form1" runat="server">
        <asp:Button ID="Button1" runat="server" Text="Button" />
    </form>
</body>
</html>
