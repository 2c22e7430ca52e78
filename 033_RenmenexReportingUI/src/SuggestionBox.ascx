<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="SuggestionBox.ascx.cs" Inherits="Renmenex.Reporting.UI.SuggestionBox" %>
<%@ Register Assembly="AjaxControlToolkit" Namespace="AjaxControlToolkit" TagPrefix="ajaxToolkit" %>
<asp:Label ID="AutocompleteLabel" runat="server" AssociatedControlID="AutocompleteTextBox" />
<asp:TextBox ID="AutocompleteTextBox" runat="server" autocomplete="off" />
<asp:HiddenField ID="HiddenIdentity" runat="server" OnValueChanged="HiddenIdentity_ValueChanged" />
<ajaxToolkit:AutoCompleteExtender ID="AutocompleteTextBoxExtender" runat="server" TargetControlID="AutocompleteTextBox" />
