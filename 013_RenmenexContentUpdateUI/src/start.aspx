<%@ Page Language="C#" AutoEventWireup="false" %>
<html>
<head><title></title></head>
<body></body>
</html>
