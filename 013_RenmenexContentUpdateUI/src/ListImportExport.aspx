<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.ListImportExport" %>
<html>
<head id="Head1" runat="server"><title></title>
<script type="text/javascript" src="js/cu.js"></script>
<script type="text/javascript">
// a backup's restore asks first (WarningDialog; its OK imports the file named in sourcefield); after an import or
// export the window closes and the list's page shows the list again
function openImportWarningDialog(fileName) { document.getElementById('sourcefield').value = fileName; displayElementByID('WarningDialog', 'true'); }
function closeImportExportWindow() { if (window.opener) window.opener.location.href = window.opener.location.href; window.close(); }
</script>
</head>
<body>
<form id="Form1" runat="server">
    <asp:Literal ID="ActiveTabLiteral" runat="server" />
    <fieldset id="ExportFieldset" runat="server">
        <legend id="ExportLegend" runat="server"></legend>
        <asp:RadioButton ID="ExcelRadio" runat="server" GroupName="FileType" />
        <asp:RadioButton ID="CSVRadio" runat="server" GroupName="FileType" Checked="true" />
        <asp:Button ID="ExportButton" runat="server" />
        <input type="button" id="ClearButton" runat="server" />
    </fieldset>
    <fieldset id="ImportFieldset" runat="server">
        <legend id="ImportLegend" runat="server"></legend>
        <input type="file" id="FileField" runat="server" />
        <asp:RadioButton ID="AppendRadiobutton" runat="server" GroupName="ImportMode" Checked="true" />
        <asp:RadioButton ID="OverwriteRadiobutton" runat="server" GroupName="ImportMode" />
        <asp:RadioButton ID="UpdateRadiobutton" runat="server" GroupName="ImportMode" />
        <input type="button" id="ImportButton" runat="server" />
        <input type="button" id="UpdateButton" runat="server" />
        <asp:Button ID="ImportPostBackButton" runat="server" />
    </fieldset>
    <fieldset id="BackupFileNameFieldset" runat="server">
        <legend id="BackupFileNameLegend" runat="server"></legend>
        <asp:TextBox ID="txtBackupFileName" runat="server" />
        <asp:Label ID="lblFileType" runat="server" />
    </fieldset>
    <fieldset id="HistoryFieldset" runat="server">
        <legend id="HistoryLegend" runat="server"></legend>
        <asp:Table ID="FileTable" runat="server" />
    </fieldset>
    <asp:Literal ID="ScriptLiteral" runat="server" />
    <asp:Literal ID="ScriptLiteralUnload" runat="server" />
    <input type="hidden" id="sourcefield" runat="server" />
    <div id="WarningDialog" runat="server" style="display:none">
    <asp:Panel ID="PopUpClose" runat="server"></asp:Panel>
    <asp:Literal ID="CloseLiteral" runat="server" />
    <label id="WarningLabel" runat="server"></label>
    <label id="WarningTextLabel" runat="server"></label>
    <asp:Button ID="YesButton" runat="server" />
    <input type="button" id="CancelButton" runat="server" />
    </div>
    <label id="OverwriteLabel" runat="server"></label>
    <input type="button" id="NoButton" runat="server" />
    <asp:RadioButton ID="Checke" runat="server" />
</form>
</body>
</html>
