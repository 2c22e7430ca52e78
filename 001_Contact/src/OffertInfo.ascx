<%@ Control Language="C#" AutoEventWireup="true" Inherits="infocontrols_OffertInfo" %>
<div id="SearchPopUp" runat="server" visible="false">
<span id="SearchTitleLabel" runat="server"></span>
<asp:ImageButton ID="SearchCloseImageButton" runat="server" OnClick="SearchCloseImageButton_Click" CausesValidation="false" />
<asp:Label ID="CompanyEmployeesLabel" runat="server" />
<asp:DropDownList ID="CompanyEmployeesDropDownList" runat="server" AutoPostBack="true" OnSelectedIndexChanged="CompanyEmployeesDropDownList_SelectedIndexChanged" />
<asp:Label ID="SearchNameLabel" runat="server" />
<asp:TextBox ID="SearchNameTextBox" runat="server" />
<asp:Label ID="SearchFirstNameLabel" runat="server" />
<asp:TextBox ID="SearchFirstNameTextBox" runat="server" />
<asp:Label ID="SearchEmailLabel" runat="server" />
<asp:TextBox ID="SearchEmailTextBox" runat="server" />
<asp:Button ID="SearchButton" runat="server" OnClick="SearchButton_Click" CausesValidation="false" />
<asp:GridView ID="SearchGrid" runat="server" AutoGenerateColumns="false" Visible="false" OnSelectedIndexChanged="SearchGrid_SelectedIndexChanged">
    <Columns><asp:BoundField DataField="Firstname" /><asp:BoundField DataField="Surname" /><asp:CommandField ShowSelectButton="true" /></Columns>
</asp:GridView>
</div>
<div id="DeletePanel" runat="server" visible="false">
<span id="DeleteTitleLabel" runat="server"></span>
<asp:ImageButton ID="DeleteCloseImageButton" runat="server" CausesValidation="false" />
<span id="DeleteTextLabel" runat="server"></span>
<asp:TextBox ID="DeleteOffertIDTextBox" runat="server" />
<asp:Button ID="DeleteDeleteButton" runat="server" OnClick="DeleteDeleteButton_Click" CausesValidation="false" />
<asp:Button ID="DeleteCancelButton" runat="server" OnClick="DeleteCancelButton_Click" CausesValidation="false" />
</div>
<div id="PartContainer" runat="server">
<a id="TitleLink" runat="server"></a>
<div id="NewOrder" runat="server">
<asp:ImageButton ID="NewImageButton" runat="server" OnClick="NewImageButton_Click" CausesValidation="false" AlternateText="Neu" />
</div>
<div id="NewOfferDiv" runat="server" visible="false">
<asp:ValidationSummary ID="OfferValidationSummary" runat="server" />
<input type="hidden" id="OfferIDTextBox" runat="server" />
<span id="OffertNrLabel" runat="server"></span>
<span id="OffertNrValueLabel" runat="server"></span>
<asp:Label ID="PriorityLabel" runat="server" />
<asp:CheckBox ID="PriorityCheckBox" runat="server" />
<asp:Label ID="ResponsibleLabel" runat="server" />
<asp:DropDownList ID="ResponsibleDropDownList" runat="server" />
<asp:Label ID="DatumLabel" runat="server" />
<asp:TextBox ID="DatumTextBox" runat="server" />
<asp:CustomValidator ID="cusvDate" runat="server" />
<asp:Label ID="StatusLabel" runat="server" />
<asp:DropDownList ID="StatusDropDownList" runat="server" />
<asp:Label ID="ProjectTypeLabel" runat="server" />
<asp:DropDownList ID="ProjectTypeDropDownList" runat="server" />
<div id="OffertTypeListEntry" runat="server">
<asp:Label ID="OffertTypeLabel" runat="server" />
<asp:DropDownList ID="OffertTypeDropDownList" runat="server" />
</div>
<asp:Label ID="OriginLabel" runat="server" />
<asp:DropDownList ID="OriginDropDownList" runat="server" AppendDataBoundItems="true"><asp:ListItem Value="0" Text="" /></asp:DropDownList>
<asp:Label ID="ContactLabel" runat="server" />
<asp:TextBox ID="ContactTextBox" runat="server" />
<asp:TextBox ID="ContactIDTextBox" runat="server" />
<asp:ImageButton ID="SearchContactButton" runat="server" OnClick="SearchContactButton_Click" CausesValidation="false" />
<asp:Label ID="StartDateLabel" runat="server" />
<asp:TextBox ID="StartDateTextBox" runat="server" />
<asp:CustomValidator ID="cusvDateFrom" runat="server" />
<asp:Label ID="EndDateLabel" runat="server" />
<asp:TextBox ID="EndDateTextBox" runat="server" />
<asp:CustomValidator ID="cusvDateTo" runat="server" />
<asp:Label ID="QuoteLabel" runat="server" />
<asp:TextBox ID="QuoteTextBox" runat="server" />
<asp:RangeValidator ID="QuoteRangeValidator" runat="server" ControlToValidate="QuoteTextBox" Type="Double" MinimumValue="0" MaximumValue="999999999" EnableClientScript="false" />
<asp:Label ID="Expenses1Label" runat="server" />
<asp:TextBox ID="Expenses1TextBox" runat="server" />
<asp:RangeValidator ID="Expenses1RangeValidator" runat="server" ControlToValidate="Expenses1TextBox" Type="Double" MinimumValue="0" MaximumValue="999999999" EnableClientScript="false" />
<asp:Label ID="Expenses2Label" runat="server" />
<asp:TextBox ID="Expenses2TextBox" runat="server" />
<asp:RangeValidator ID="Expenses2RangeValidator" runat="server" ControlToValidate="Expenses2TextBox" Type="Double" MinimumValue="0" MaximumValue="999999999" EnableClientScript="false" />
<asp:Label ID="Expenses3Label" runat="server" />
<asp:TextBox ID="Expenses3TextBox" runat="server" />
<asp:RangeValidator ID="Expenses3RangeValidator" runat="server" ControlToValidate="Expenses3TextBox" Type="Double" MinimumValue="0" MaximumValue="999999999" EnableClientScript="false" />
<asp:Label ID="NoticeLabel" runat="server" />
<asp:TextBox ID="NoticeTextBox" runat="server" />
<asp:Button ID="SaveButton" runat="server" OnClick="SaveButton_Click" Text="Speichern" />
<asp:Button ID="CancelButton" runat="server" OnClick="CancelButton_Click" CausesValidation="false" Text="Abbrechen" />
</div>
<asp:GridView ID="OffertGrid" runat="server" AutoGenerateColumns="false" PageSize="10" OnRowDataBound="OffertGrid_RowDataBound"
    OnRowEditing="OffertGrid_RowEditing" OnRowDeleting="OffertGrid_RowDeleting" OnPageIndexChanging="OffertGrid_PageIndexChanging">
    <Columns>
        <asp:BoundField DataField="OfferDateString" /><asp:BoundField DataField="OfferNr" /><asp:BoundField DataField="ContactName" />
        <asp:BoundField DataField="ProjectType" /><asp:BoundField DataField="ActivityStatus" /><asp:BoundField DataField="UserName" />
        <asp:BoundField DataField="Notice" />
        <asp:TemplateField><ItemTemplate><asp:LinkButton ID="EditButton" runat="server" CommandName="Edit" Text="Bearbeiten" CausesValidation="false" />
            <asp:LinkButton ID="DeleteButton" runat="server" CommandName="Delete" Text="Löschen" CausesValidation="false" /></ItemTemplate></asp:TemplateField>
    </Columns>
</asp:GridView>
</div>
