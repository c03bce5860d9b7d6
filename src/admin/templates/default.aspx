<%@ Page Language="VB" AutoEventWireup="false" Inherits="passwords_templates_default" %>

<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
<title>Password List Templates</title>
</head>
<body>
    <form id="form1" runat="server">
    <div class="title">Password List Templates</div>
    Choose a Template to link Password Lists to it.
    <asp:BulletedList ID="TemplateList" runat="server" DisplayMode="HyperLink" />
    </form>
</body>
</html>
