<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.ProductAdmin.pd_Articles" %>
<script type="text/javascript">
    // HelperWysiwyg.Wysiwyg10Editor lists each editor here; on submit its text goes into the hidden field of its name.
    var wysiwyg10Array = new Array();
    window.addEventListener('load', function () {
        document.forms[0].addEventListener('submit', function () {
            for (var i = 0; i < wysiwyg10Array.length; i++) {
                var f = document.getElementById('Editor' + wysiwyg10Array[i]);
                var t = f && f.contentWindow.document.getElementById('FreeTextBox1');
                if (t) document.getElementsByName(wysiwyg10Array[i])[0].value = t.value;
            }
        });
    });
</script>
<asp:Label ID="lblMessage" runat="server" />
<asp:Button ID="btnNewEntry" runat="server" CausesValidation="false" OnClick="btnNewEntry_Click" />
<asp:HiddenField ID="hfArticleID" runat="server" />
<ul id="ulInput" runat="server">
    <li><asp:Literal ID="ltArticleNr" runat="server" /> <asp:TextBox ID="txtArticleNr" runat="server" />
        <asp:RequiredFieldValidator ID="rfvArticleNr" runat="server" ControlToValidate="txtArticleNr" Display="Dynamic" /></li>
    <li><asp:Literal ID="ltArticleName" runat="server" /> <asp:TextBox ID="txtArticleName" runat="server" /></li>
    <li><asp:Literal ID="ltActive" runat="server" /> <asp:CheckBox ID="cbActive" runat="server" /></li>
    <li><asp:Literal ID="ltDescription" runat="server" /> <asp:Literal ID="ltDescriptionEditor" runat="server" /></li>
    <li><asp:Literal ID="ltPosition" runat="server" /> <asp:TextBox ID="txtPosition" runat="server" /></li>
    <li><asp:Button ID="btnDelete" runat="server" CausesValidation="false" OnClick="btnDelete_Click" /></li>
</ul>
<asp:GridView ID="gvArticles" runat="server" AutoGenerateColumns="false" OnRowDataBound="gvArticles_RowDataBound" OnSelectedIndexChanging="gvArticles_SelectedIndexChanging">
    <Columns>
        <asp:TemplateField><ItemTemplate><asp:HiddenField ID="hfID" runat="server" Value='<%# Eval("PROD_base_Article_id") %>' /><%# Eval("position") %></ItemTemplate></asp:TemplateField>
        <asp:BoundField DataField="article_nr" />
        <asp:BoundField DataField="article_name" />
    </Columns>
</asp:GridView>
