<%@ Page Inherits="ErrorForm" %>
<!DOCTYPE html>
<html>
<head>
    <title>Care Desk</title>
</head>
<body>
    <asp:Label ID="lblMessage" runat="server" />
</body>
</html>
