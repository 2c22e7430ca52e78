<%@ Page Language="C#" AutoEventWireup="true" Inherits="MapSearch._Default" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>MapSearch</title></head>
<body>
<form id="form1" runat="server">
<h1><asp:Label ID="MapSearchTitleLabel" runat="server" /></h1>
<asp:ValidationSummary ID="ValidationSummary" runat="server" />
<asp:RegularExpressionValidator ID="PlzRegExValidator" runat="server" ControlToValidate="PlzTextBox" ValidationExpression="\d*" ErrorMessage="PLZ: nur Ziffern" Display="None" />
<asp:RegularExpressionValidator ID="LaengenGradRegExValidator" runat="server" ControlToValidate="LaengenGradTextBox" ValidationExpression="-?\d+([.,]\d+)?" ErrorMessage="Längengrad: eine Zahl" Display="None" />
<asp:RegularExpressionValidator ID="BreitenGradRegExValidator" runat="server" ControlToValidate="BreitenGradTextBox" ValidationExpression="-?\d+([.,]\d+)?" ErrorMessage="Breitengrad: eine Zahl" Display="None" />
<p><asp:Label ID="StatusLabel" runat="server" /></p>
<h2><asp:Label ID="MapSearchFilialenTypLabel" runat="server" /></h2>
<asp:CheckBox ID="CheckBoxKat0" runat="server" Checked="true" /> <asp:CheckBox ID="CheckBoxKat1" runat="server" /> <asp:CheckBox ID="CheckBoxKat2" runat="server" />
<asp:CheckBox ID="CheckBoxKat3" runat="server" /> <asp:CheckBox ID="CheckBoxKat4" runat="server" /> <asp:CheckBox ID="CheckBoxKat5" runat="server" />
<h2><asp:Label ID="MapSearchAdressdatenLabel" runat="server" /></h2>
<table>
<tr><td><asp:Label ID="MapSearchIDLabel" runat="server" /></td><td><asp:TextBox ID="IDTextBox" runat="server" /></td><td><asp:ImageButton ID="IDSuchenImageButton" runat="server" AlternateText="Suchen" CausesValidation="false" OnClick="IDSuchenImageButton_Click" /></td></tr>
<tr><td><asp:Label ID="MapSearchNameLabel" runat="server" /></td><td><asp:TextBox ID="NameTextBox" runat="server" /></td><td><asp:ImageButton ID="NameSuchenImageButton" runat="server" AlternateText="Suchen" CausesValidation="false" OnClick="NameSuchenImageButton_Click" /></td></tr>
<tr><td><asp:Label ID="MapSearchZusatzLabel" runat="server" /></td><td><asp:TextBox ID="ZusatzTextBox" runat="server" /></td><td><asp:ImageButton ID="ZusatzSuchenImageButton" runat="server" AlternateText="Suchen" CausesValidation="false" OnClick="ZusatzSuchenImageButton_Click" /></td></tr>
<tr><td><asp:Label ID="MapSearchStrasseLabel" runat="server" /></td><td><asp:TextBox ID="StrasseTextBox" runat="server" /></td><td><asp:ImageButton ID="StrasseSuchenImageButton" runat="server" AlternateText="Suchen" CausesValidation="false" OnClick="StrasseSuchenImageButton_Click" /></td></tr>
<tr><td><asp:Label ID="MapSearchPlzLabel" runat="server" /></td><td><asp:TextBox ID="PlzTextBox" runat="server" /></td><td><asp:ImageButton ID="PlzSuchenImageButton" runat="server" AlternateText="Suchen" CausesValidation="false" OnClick="PlzSuchenImageButton_Click" /></td></tr>
<tr><td><asp:Label ID="MapSearchOrtLabel" runat="server" /></td><td><asp:TextBox ID="OrtTextBox" runat="server" /></td><td><asp:ImageButton ID="OrtSuchenImageButton" runat="server" AlternateText="Suchen" CausesValidation="false" OnClick="OrtSuchenImageButton_Click" /></td></tr>
<tr><td><asp:Label ID="MapSearchTelefonLabel" runat="server" /></td><td><asp:TextBox ID="TelefonTextBox" runat="server" /></td><td></td></tr>
<tr><td><asp:Label ID="MapSearchEmailLabel" runat="server" Text="E-Mail" /></td><td><asp:TextBox ID="EmailTextBox" runat="server" /></td><td><asp:ImageButton ID="EmailSuchenImageButton" runat="server" AlternateText="Suchen" CausesValidation="false" OnClick="EmailSuchenImageButton_Click" /></td></tr>
<tr><td><asp:Label ID="MapSearchWebLabel" runat="server" /></td><td><asp:TextBox ID="WebTextBox" runat="server" /></td><td></td></tr>
<tr><td><asp:Label ID="MapSearchFaxLabel" runat="server" Text="Fax" /></td><td><asp:TextBox ID="FaxTextBox" runat="server" /></td><td></td></tr>
<tr><td><asp:Label ID="MapSearchOeffungsZeitenLabel" runat="server" /></td><td><asp:TextBox ID="OeffnungsZeitenTextBox" runat="server" TextMode="MultiLine" /></td><td></td></tr>
<tr><td><asp:Label ID="MapSearchLaengenGradLabel" runat="server" Text="Längengrad" /></td><td><asp:TextBox ID="LaengenGradTextBox" runat="server" /></td><td><asp:ImageButton ID="LaengeSuchenImageButton" runat="server" AlternateText="Suchen" CausesValidation="false" OnClick="LaengeSuchenImageButton_Click" /></td></tr>
<tr><td><asp:Label ID="MapSearchBreitenGradLabel" runat="server" Text="Breitengrad" /></td><td><asp:TextBox ID="BreitenGradTextBox" runat="server" /></td><td><asp:ImageButton ID="BreiteSuchenImageButton" runat="server" AlternateText="Suchen" CausesValidation="false" OnClick="BreiteSuchenImageButton_Click" /></td></tr>
<tr><td><asp:Label ID="MapSearchExternalIDLabel" runat="server" /></td><td><asp:TextBox ID="ExternalIDTextBox" runat="server" /></td><td><asp:ImageButton ID="ExternalIDSuchenImageButton" runat="server" AlternateText="Suchen" CausesValidation="false" OnClick="ExternalIDSuchenImageButton_Click" /></td></tr>
</table>
<asp:Button ID="MapSearchSpeichernButton" runat="server" OnClick="SpeichernButton_Click" />
<asp:Button ID="MapSearchAbbrechenButton" runat="server" CausesValidation="false" OnClick="MapSearchAbbrechenButton_Click" />
<asp:Button ID="MapSearchUpdateButton" runat="server" Visible="false" OnClick="UpdateButton_Click" />
<asp:Button ID="MapSearchDeletEntryButton" runat="server" Visible="false" CausesValidation="false" OnClick="MapSearchDeletEntryButton_Click" />
<h2><asp:Label ID="MapSearchFilialenTableLabel" runat="server" /></h2>
<asp:GridView ID="AddressGridView" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="20" AllowSorting="true"
    OnPageIndexChanging="AddressGridView_PageIndexChanging" OnSorting="AddressGridView_Sorting"
    OnRowCommand="AddressGridView_RowCommand" OnRowDataBound="AddressGridView_RowDataBound">
  <Columns>
    <asp:TemplateField><ItemTemplate><asp:LinkButton ID="SelectLinkButton" runat="server" CommandName="Select" CommandArgument='<%# Eval("ID_Adresse") %>' CausesValidation="false" Text="&gt;" /></ItemTemplate></asp:TemplateField>
    <asp:BoundField DataField="ID_Adresse" SortExpression="ID_Adresse" />
    <asp:TemplateField><ItemTemplate><asp:Literal ID="TypeLiteral" runat="server" /></ItemTemplate></asp:TemplateField>
    <asp:BoundField DataField="Name" SortExpression="Name" />
    <asp:BoundField DataField="Zusatz" SortExpression="Zusatz" />
    <asp:BoundField DataField="Plz" SortExpression="Plz" />
    <asp:BoundField DataField="Ort" SortExpression="Ort" />
  </Columns>
</asp:GridView>
<p>
<asp:Button ID="MapSearchBuildXMLButton" runat="server" CausesValidation="false" OnClick="BuildXMLButton_Click" />
<asp:Button ID="MapSearchExportExcelButton" runat="server" CausesValidation="false" OnClick="ExportExcelButton_Click" />
<asp:HyperLink ID="MapSearchDownloadXLSHyperLink" runat="server" NavigateUrl="~/MapSearch/Filialen.xls" />
</p>
<p>
<asp:FileUpload ID="XLSFileUpload" runat="server" />
<asp:Button ID="MapSearchImportExcelButton" runat="server" CausesValidation="false" OnClick="ImportExcelButton_Click" />
<asp:Button ID="MapSearchDeletAllButton" runat="server" CausesValidation="false" OnClick="MapSearchDeletAllButton_Click" />
</p>
</form>
</body>
</html>
