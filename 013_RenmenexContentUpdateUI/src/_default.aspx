<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI._default" %>
<!DOCTYPE html PUBLIC "-//W3C//DTD HTML 4.01 Frameset//EN" "http://www.w3.org/TR/html4/frameset.dtd">
<html>
<head runat="server"><title></title></head>
<frameset rows="40,*,20">
    <frame name="header" src="bar.aspx" scrolling="no" />
    <frameset cols="<%= width %>,*">
        <frame id="NaviFrame" runat="server" name="directory" src="index.aspx" />
        <frame name="cu_main" src="<%= strURL %>" />
    </frameset>
    <frame name="footer" src="footer.aspx" scrolling="no" />
</frameset>
</html>
