<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.Course" %>
<html>
<head id="Head1" runat="server"><title></title>
<script type="text/javascript" src="js/cu.js"></script>
</head>
<body>
<form id="Form1" runat="server">
    <span id="TitleLabel" runat="server"></span>
    <input type="button" id="ActivateButton" runat="server" />
    <asp:Button ID="NewLessonletterButton" runat="server" />
    <asp:Label ID="TabLabel" runat="server" />
    <label id="FormURLBezLabel" runat="server"></label>
    <label id="FormURLLabel" runat="server"></label>
    <label id="CaptionLabel" runat="server"></label>
    <asp:TextBox ID="CaptionTextBox" runat="server" />
    <label id="IntervalLabel" runat="server"></label>
    <asp:DropDownList ID="IntervalDropDown" runat="server" />
    <asp:CheckBox ID="IntervalCheckBox" runat="server" />
    <label id="HoursLabel" runat="server"></label>
    <asp:DropDownList ID="HoursDropDown" runat="server" />
    <asp:CheckBox ID="HoursCheckBox" runat="server" />
    <label id="PublicURLLabel" runat="server"></label>
    <asp:TextBox ID="PublicURLTextBox" runat="server" />
    <asp:Button ID="SaveButton" runat="server" />
    <asp:Literal ID="CourseTitleHeaderLiteral" runat="server" />
    <asp:Literal ID="CourseStatisticHeaderLiteral" runat="server" />
    <asp:Literal ID="CourseTotalHeaderLiteral" runat="server" />
    <asp:Literal ID="CourseActivHeaderLiteral" runat="server" />
    <asp:Literal ID="CourseAbortedHeaderLiteral" runat="server" />
    <asp:Literal ID="CourseTitleLiteral" runat="server" />
    <asp:Literal ID="CourseStatisticLiteral" runat="server" />
    <asp:Literal ID="CourseTotalLiteral" runat="server" />
    <asp:Literal ID="CourseActivLiteral" runat="server" />
    <asp:Literal ID="CourseAbortedLiteral" runat="server" />
    <asp:GridView ID="LessonGrid" runat="server" AutoGenerateColumns="false">
        <Columns>
            <asp:BoundField DataField="Caption" />
            <asp:BoundField /><asp:BoundField /><asp:BoundField /><asp:BoundField />
            <asp:BoundField /><asp:BoundField /><asp:BoundField /><asp:BoundField />
        </Columns>
    </asp:GridView>
    <div id="ContainerInfoPanel" runat="server"></div>
    <asp:CheckBox ID="CheckBox1" runat="server" />
    <asp:CheckBox ID="CheckBox2" runat="server" />
</form>
</body>
</html>
