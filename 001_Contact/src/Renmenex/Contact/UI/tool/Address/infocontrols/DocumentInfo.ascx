<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.tool.Address.infocontrols.DocumentInfo" %>
<script type="text/javascript">
// the document form's check before it posts (the form's onsubmit): its mandatory fields (textboxValidationArray) are
// filled, and its dates (dateboxValidationArray) are empty or dates (d.m.yyyy or yyyy-mm-dd); a field that fails shows
// its mark (its name and _val) and the form its message. The lists and the onsubmit stay with the page after the form
// has closed: then nothing is checked.
var textboxValidationArray = new Array(), dateboxValidationArray = new Array();
<asp:Literal ID="ScriptValidationLiteral" runat="server" />
function ValidateFormFields() {
    var valid = true, datesValid = true, i, value, d;
    if (!document.getElementById('RequiredMessage')) return true;
    for (i = 0; i < textboxValidationArray.length; i++) {
        value = document.getElementsByName(textboxValidationArray[i])[0].value.trim();
        document.getElementById(textboxValidationArray[i] + '_val').style.display = value == '' ? '' : 'none';
        if (value == '') valid = false;
    }
    for (i = 0; i < dateboxValidationArray.length; i++) {
        value = document.getElementsByName(dateboxValidationArray[i])[0].value.trim();
        d = value.match(/^(\d{1,2})\.(\d{1,2})\.(\d{4})$/);
        if (d) d = [d[3], d[2], d[1]]; else if (d = value.match(/^(\d{4})-(\d{1,2})-(\d{1,2})$/)) d = [d[1], d[2], d[3]];
        var date = d ? new Date(d[0], d[1] - 1, d[2]) : null;
        var ok = value == '' || (date != null && date.getFullYear() == d[0] && date.getMonth() == d[1] - 1 && date.getDate() == d[2]);
        document.getElementById(dateboxValidationArray[i] + '_val').style.display = ok ? 'none' : '';
        if (!ok) datesValid = false;
    }
    document.getElementById('RequiredMessage').style.display = valid ? 'none' : '';
    document.getElementById('DateMessage').style.display = datesValid ? 'none' : '';
    return valid && datesValid;
}
// the document's file in the file dialog (its file object, the language), which writes the file's name into the span "file"
function contactfileWindow(fileId, lang) { window.open('../fileupload.aspx?image_id=' + fileId + '&Lang=' + lang + '&filecomponent=file', 'contactfile', 'width=600,height=500,scrollbars=yes'); }
</script>
<div id="DeletePanel" runat="server" visible="false">
    <h3 id="DeleteTitleLabel" runat="server"></h3>
    <asp:ImageButton ID="DeleteCloseImageButton" runat="server" OnClick="DeleteCancelButton_Click" />
    <div id="DeleteTextLabel" runat="server"></div>
    <asp:TextBox ID="DeleteDocumentTextBox" runat="server" />
    <asp:Button ID="DeleteDeleteButton" runat="server" OnClick="DeleteDeleteButton_Click" />
    <asp:Button ID="DeleteCancelButton" runat="server" OnClick="DeleteCancelButton_Click" />
</div>
<div id="PartContainer" runat="server">
    <a id="TitleLink" runat="server"></a>
    <asp:MultiView ID="DocumentMultiView" runat="server" ActiveViewIndex="0">
        <asp:View ID="NewDocumentView" runat="server">
            <div id="NewOrder" runat="server"><asp:ImageButton ID="NewImageButton" runat="server" OnClick="NewImageButton_Click" /></div>
        </asp:View>
        <asp:View ID="SelectDocumentTypeView" runat="server">
            <asp:Label ID="DocumentTypeLabel" runat="server" /> <asp:DropDownList ID="DocumentTypeDropDownList" runat="server" />
            <asp:Button ID="SelectTypeButton" runat="server" OnClick="SelectTypeButton_Click" />
        </asp:View>
        <asp:View ID="NewDocumentInputView" runat="server">
            <span id="RequiredMessage" style="display:none"><asp:Literal ID="ValidationSummaryLiteral" runat="server" /></span><span id="DateMessage" style="display:none"><asp:Literal ID="ValidationDateSummaryLiteral" runat="server" /></span>
            <div id="FieldList" runat="server"></div>
            <asp:Button ID="SaveButton" runat="server" OnClick="SaveButton_Click" />
            <asp:Button ID="CancelButton" runat="server" OnClick="CancelButton_Click" />
        </asp:View>
    </asp:MultiView>
    <div id="ContentGrid" runat="server"></div>
</div>
