<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.ProductAdmin.pd_ProductDetails" %>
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
<h3><asp:Literal ID="ltDescription" runat="server" /></h3>
<asp:Literal ID="ltDescriptionEditor" runat="server" />
<h3><asp:Literal ID="ltTechnicalDescription" runat="server" /></h3>
<asp:Literal ID="ltTechnicalDescriptionEditor" runat="server" />
<h3><asp:Literal ID="ltUsage" runat="server" /></h3>
<asp:Literal ID="ltUsageEditor" runat="server" />
<h3><asp:Literal ID="ltAdvantages" runat="server" /></h3>
<asp:Literal ID="ltAdvantagesEditor" runat="server" />
