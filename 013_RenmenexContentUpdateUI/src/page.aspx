<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.PageEditor" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI.EditorControls" Assembly="RenmenexContentUpdateUIEditorCon" %>
<html>
<head id="Head1" runat="server"><title></title>
<script type="text/javascript" src="js/cu.js"></script>
<%-- jQuery and jQuery UI (Debian's, served at /javascript/): the scripts that 005's fields (the date fields' calendars, the
blog entry's theme tree and tags, its leave warning), the workflow task forms and 039's editor write into the page --%>
<link rel="stylesheet" href="/javascript/jquery-ui/themes/base/all.css" />
<script type="text/javascript" src="/javascript/jquery/jquery.min.js"></script>
<script type="text/javascript" src="/javascript/jquery-ui/jquery-ui.min.js"></script>
<script type="text/javascript">
// the editor's dialogs: a placeholder's parts, an entry's individual content, a newsletter's categories with its criteria,
// its statistics report, a survey's statistics and pages
function showAddPart(lang, pageId, container, webId) { window.open('AddPart.aspx?lang=' + lang + '&page_id=' + pageId + '&container=' + container + '&WebID=' + webId, 'AddPart', 'scrollbars=yes,resizable=yes,width=800,height=600'); }
function showIndividualContent(entryId) { window.open('SelectionIndividualContent.aspx?obj_id=' + entryId, 'IndividualContent', 'scrollbars=yes,resizable=yes,width=900,height=700'); }
function CategoryLargeWindow(objId, lang) { window.open('Address/ObjCategories.aspx?obj_id=' + objId + '&Lang=' + lang, 'Categories', 'scrollbars=yes,resizable=yes,width=900,height=700'); }
function RSstatistic(objId) { window.open('Reports/showreport.aspx?report=nl_delivery_overview&obj_id=' + objId, 'Statistic', 'scrollbars=yes,resizable=yes,width=900,height=700'); }
function surveyStat(url) { window.open(url, 'Statistic', 'scrollbars=yes,resizable=yes,width=900,height=700'); }
function surveyOptions(objId) { window.open('SurveyAdmins.aspx?page_id=' + objId + '&Lang=' + LangID, 'SurveyOptions', 'scrollbars=yes,resizable=yes,width=800,height=600'); }
// a part's RSS feed (039 ContainerEditor's RSSFeed button) and its product categories (a product category element's button)
function RSSFeedWindow(rssObjId, lang, webId) { window.open('RSSAdmin.aspx?rss_id=' + rssObjId + '&lang=' + lang + '&WebID=' + webId, 'RSSAdmin', 'scrollbars=yes,resizable=yes,width=800,height=700'); }
function ProductCategoryWindow(containerId, lang, buttonNr, startingCategoryId) { window.open('product_categories.aspx?obj_id=' + containerId + '&lang=' + lang + '&button=' + buttonNr + '&category=' + startingCategoryId, 'ProductCategories', 'scrollbars=yes,resizable=yes,width=600,height=700'); }
// a newsletter with individual content: its preview (html) or text version shows no such content (option 0), all (1)
// or that of the ticked criteria (2, params: their values)
function showPreviewNewsletters(html) {
    document.getElementById('pnlPreviewNewsletter').style.display = '';
    document.getElementById(backendValue.btnPreviewNewsletter.substring(1)).style.display = html ? '' : 'none';
    document.getElementById(backendValue.btnTextPreviewNewsletter.substring(1)).style.display = html ? 'none' : '';
}
function previewOption() {
    var o = document.getElementsByName('PreviewOption'), p = document.getElementsByName('OptionParam'), option = '0', params = [], i;
    for (i = 0; i < o.length; i++) if (o[i].checked) option = o[i].value;
    for (i = 0; i < p.length; i++) if (p[i].checked) params.push(p[i].value);
    return '&option=' + option + (option == '2' ? '&params=' + encodeURIComponent(params.join(',')) : '');
}
function previewNewsletters(url) { TemplatePreview(url + previewOption()); }
function previewTextNewsletters(pageId, lang, webId) { window.open('PlainText.aspx?page_id=' + pageId + '&Lang=' + lang + '&WebID=' + webId + previewOption(), 'PlainText', 'scrollbars=yes,resizable=yes,width=700,height=600'); }
function enableCriteriaOption() { document.getElementById('PreviewOption2').checked = true; }
// the remark that a language is not published yet, shown on a click on that language
function _getLanguageRemarkMessage(mode) {
    var s = document.getElementsByTagName('span');
    for (var i = 0; i < s.length; i++) if (s[i].id.indexOf('lblLanguagesInfo') == 0) s[i].style.display = mode == 1 ? '' : 'none';
}
document.addEventListener('DOMContentLoaded', function () { _getLanguageRemarkMessage(2); });
// a newsletter part's Copy and Delete (039 ContainerEditor): their panels; Cancel and No post, and the panels are hidden again
function showCopyNewsletters() { document.getElementById(backendValue.pnlCopyNewsletter).style.display = ''; }
function showNewsletterDeleteConfirm() { document.getElementById(backendValue.pnlDeleteNewsletter).style.display = ''; }
</script>
</head>
<body>
<form id="form1" runat="server">
    <input type="hidden" name="Event" value="" />
    <input type="hidden" id="ObjectsetColumn" runat="server" />
    <input type="hidden" id="ObjectSetID" runat="server" />
    <input type="hidden" id="ColumnChanged" runat="server" />
    <input type="hidden" id="ColumnDeleted" runat="server" />
    <input type="hidden" id="ColumnAdded" runat="server" />
    <input type="hidden" id="IsList" runat="server" />
    <span id="TitleLabel" runat="server"></span>
    <input type="button" id="btnPublish" runat="server" />
    <input type="button" id="btnNotification" runat="server" />
    <input type="button" id="btnPreview" runat="server" />
    <input type="button" id="btnPlainText" runat="server" />
    <input type="button" id="btnCategories" runat="server" />
    <input type="button" id="btnStatistic" runat="server" />
    <input type="button" id="btnSurveyOptions" runat="server" />
    <input type="button" id="btnSurveyStatistic" runat="server" />
    <asp:Button ID="btnPageProperties" runat="server" OnClick="btnPageProperties_Click" />
    <asp:Button ID="btnNewsletterProperties" runat="server" OnClick="btnNewsletterProperties_Click" />
    <asp:Button ID="btnAddSubPage" runat="server" OnClick="btnAddSubPage_Click" />
    <asp:Button ID="btnAddPartControl" runat="server" />
    <asp:Button ID="btnPartProperty" runat="server" OnClick="btnPartProperty_Click" />
    <input type="button" id="btnSearchDirectory" runat="server" Visible="false" />
    <input type="button" id="btnIndividualContent" runat="server" />
    <asp:Button ID="btnShowHistory" runat="server" OnClick="btnShowHistory_Click" />
    <asp:Literal ID="lblStatus" runat="server" />
    <asp:Label ID="lblPageStatus" runat="server" />
    <asp:Literal ID="lblLanguage" runat="server" />
    <asp:Literal ID="lblActiveLang" runat="server" />
    <asp:Literal ID="lblUser" runat="server" />
    <asp:Literal ID="lblActiveUser" runat="server" />
    <asp:Button ID="btnBackToList" runat="server" Visible="false" />
    <asp:Panel ID="MailSubject" runat="server" Visible="false">
        <asp:Label ID="lblSubject" runat="server" />
        <asp:TextBox ID="Subject" runat="server" />
    </asp:Panel>
    <%= ContentProperty %>
    <cu:ContainerEditor ID="MaskContainer1" runat="server" />
    <iframe id="InFrame" runat="server" Visible="false"></iframe>
    <asp:Panel ID="PagePropertiesPanel" runat="server" Visible="false">
        <span id="propertiesTitle" runat="server"></span>
        <span id="PageCaptionlabel" runat="server"></span>
        <asp:TextBox ID="PageCaptionBox" runat="server" />
        <span id="Filenamelabel" runat="server"></span>
        <asp:TextBox ID="FilenameBox" runat="server" />
        <li id="liDirectoryName" runat="server">
            <span id="DirectoryNamelabel" runat="server"></span>
            <asp:TextBox ID="DirectoryNameBox" runat="server" />
            <asp:Literal ID="RenameErrorMessage" runat="server" />
        </li>
        <li id="liUrlRewrite" runat="server">
            <span id="UrlRewriteLabel" runat="server"></span>
            <asp:TextBox ID="UrlRewriteBox" runat="server" />
        </li>
        <span id="PagePositionlabel" runat="server"></span>
        <asp:TextBox ID="PagePositionBox" runat="server" />
        <span id="PageStatuslabel" runat="server"></span>
        <asp:DropDownList ID="PageStatusDropDown" runat="server"><asp:ListItem Value="0" /><asp:ListItem Value="1" /><asp:ListItem Value="2" /><asp:ListItem Value="3" /></asp:DropDownList>
        <li id="liPageStatus1" runat="server" Visible="false">
            <span id="PageStatuslabel1" runat="server"></span>
            <asp:DropDownList ID="PageStatusDropDown1" runat="server"><asp:ListItem Value="0" /><asp:ListItem Value="1" /></asp:DropDownList>
        </li>
        <span id="Navigablelabel" runat="server"></span>
        <asp:CheckBox ID="NavigableCheckBox" runat="server" />
        <asp:PlaceHolder ID="phWysiwygParsable" runat="server" Visible="false">
            <li id="liWysiwygParsable" runat="server">
                <span id="WysiwygParsedlabel" runat="server"></span>
                <asp:CheckBox ID="WysiwygParsedCheckBox" runat="server" />
            </li>
        </asp:PlaceHolder>
        <div id="divPagePropertiesPanelRight" runat="server">
            <span id="lblLanguagesTitle" runat="server"></span>
            <ol id="olLanguages" runat="server"></ol>
            <asp:Label ID="lblLanguagesInfo" runat="server" />
        </div>
        <div id="PagePropertiesPanel2" runat="server" Visible="false">
            <span id="propertiesTitle2" runat="server"></span>
            <span id="PageCaptionlabel2" runat="server"></span>
            <asp:TextBox ID="PageCaptionBox2" runat="server" />
            <span id="Filenamelabel2" runat="server"></span>
            <asp:TextBox ID="FilenameBox2" runat="server" />
            <li id="liDirectoryName2" runat="server">
                <span id="DirectoryNamelabel2" runat="server"></span>
                <asp:TextBox ID="DirectoryNameBox2" runat="server" />
                <asp:Literal ID="RenameErrorMessage2" runat="server" />
            </li>
            <li id="liUrlRewrite2" runat="server">
                <span id="UrlRewriteLabel2" runat="server"></span>
                <asp:TextBox ID="UrlRewriteBox2" runat="server" />
            </li>
            <span id="PagePositionlabel2" runat="server"></span>
            <asp:TextBox ID="PagePositionBox2" runat="server" />
            <span id="PageStatuslabel2" runat="server"></span>
            <asp:DropDownList ID="PageStatusDropDown2" runat="server"><asp:ListItem Value="0" /><asp:ListItem Value="1" /><asp:ListItem Value="2" /><asp:ListItem Value="3" /></asp:DropDownList>
            <li id="liPageStatus12" runat="server" Visible="false">
                <span id="PageStatuslabel12" runat="server"></span>
                <asp:DropDownList ID="PageStatusDropDown12" runat="server"><asp:ListItem Value="0" /><asp:ListItem Value="1" /></asp:DropDownList>
            </li>
            <span id="Navigablelabel2" runat="server"></span>
            <asp:CheckBox ID="NavigableCheckBox2" runat="server" />
            <asp:PlaceHolder ID="phWysiwygParsable2" runat="server" Visible="false">
                <li id="liWysiwygParsable2" runat="server">
                    <span id="WysiwygParsedlabel2" runat="server"></span>
                    <asp:CheckBox ID="WysiwygParsedCheckBox2" runat="server" />
                </li>
            </asp:PlaceHolder>
            <div id="divPagePropertiesPanelRight2" runat="server">
                <span id="lblLanguagesTitle2" runat="server"></span>
                <ol id="olLanguages2" runat="server"></ol>
                <asp:Label ID="lblLanguagesInfo2" runat="server" />
            </div>
        </div>
        <div id="PagePropertiesPanel3" runat="server" Visible="false">
            <span id="propertiesTitle3" runat="server"></span>
            <span id="PageCaptionlabel3" runat="server"></span>
            <asp:TextBox ID="PageCaptionBox3" runat="server" />
            <span id="Filenamelabel3" runat="server"></span>
            <asp:TextBox ID="FilenameBox3" runat="server" />
            <li id="liDirectoryName3" runat="server">
                <span id="DirectoryNamelabel3" runat="server"></span>
                <asp:TextBox ID="DirectoryNameBox3" runat="server" />
                <asp:Literal ID="RenameErrorMessage3" runat="server" />
            </li>
            <li id="liUrlRewrite3" runat="server">
                <span id="UrlRewriteLabel3" runat="server"></span>
                <asp:TextBox ID="UrlRewriteBox3" runat="server" />
            </li>
            <span id="PagePositionlabel3" runat="server"></span>
            <asp:TextBox ID="PagePositionBox3" runat="server" />
            <span id="PageStatuslabel3" runat="server"></span>
            <asp:DropDownList ID="PageStatusDropDown3" runat="server"><asp:ListItem Value="0" /><asp:ListItem Value="1" /><asp:ListItem Value="2" /><asp:ListItem Value="3" /></asp:DropDownList>
            <li id="liPageStatus13" runat="server" Visible="false">
                <span id="PageStatuslabel13" runat="server"></span>
                <asp:DropDownList ID="PageStatusDropDown13" runat="server"><asp:ListItem Value="0" /><asp:ListItem Value="1" /></asp:DropDownList>
            </li>
            <span id="Navigablelabel3" runat="server"></span>
            <asp:CheckBox ID="NavigableCheckBox3" runat="server" />
            <asp:PlaceHolder ID="phWysiwygParsable3" runat="server" Visible="false">
                <li id="liWysiwygParsable3" runat="server">
                    <span id="WysiwygParsedlabel3" runat="server"></span>
                    <asp:CheckBox ID="WysiwygParsedCheckBox3" runat="server" />
                </li>
            </asp:PlaceHolder>
            <div id="divPagePropertiesPanelRight3" runat="server">
                <span id="lblLanguagesTitle3" runat="server"></span>
                <ol id="olLanguages3" runat="server"></ol>
                <asp:Label ID="lblLanguagesInfo3" runat="server" />
            </div>
        </div>
        <div id="PagePropertiesPanel4" runat="server" Visible="false">
            <span id="propertiesTitle4" runat="server"></span>
            <span id="PageCaptionlabel4" runat="server"></span>
            <asp:TextBox ID="PageCaptionBox4" runat="server" />
            <span id="Filenamelabel4" runat="server"></span>
            <asp:TextBox ID="FilenameBox4" runat="server" />
            <li id="liDirectoryName4" runat="server">
                <span id="DirectoryNamelabel4" runat="server"></span>
                <asp:TextBox ID="DirectoryNameBox4" runat="server" />
                <asp:Literal ID="RenameErrorMessage4" runat="server" />
            </li>
            <li id="liUrlRewrite4" runat="server">
                <span id="UrlRewriteLabel4" runat="server"></span>
                <asp:TextBox ID="UrlRewriteBox4" runat="server" />
            </li>
            <span id="PagePositionlabel4" runat="server"></span>
            <asp:TextBox ID="PagePositionBox4" runat="server" />
            <span id="PageStatuslabel4" runat="server"></span>
            <asp:DropDownList ID="PageStatusDropDown4" runat="server"><asp:ListItem Value="0" /><asp:ListItem Value="1" /><asp:ListItem Value="2" /><asp:ListItem Value="3" /></asp:DropDownList>
            <li id="liPageStatus14" runat="server" Visible="false">
                <span id="PageStatuslabel14" runat="server"></span>
                <asp:DropDownList ID="PageStatusDropDown14" runat="server"><asp:ListItem Value="0" /><asp:ListItem Value="1" /></asp:DropDownList>
            </li>
            <span id="Navigablelabel4" runat="server"></span>
            <asp:CheckBox ID="NavigableCheckBox4" runat="server" />
            <asp:PlaceHolder ID="phWysiwygParsable4" runat="server" Visible="false">
                <li id="liWysiwygParsable4" runat="server">
                    <span id="WysiwygParsedlabel4" runat="server"></span>
                    <asp:CheckBox ID="WysiwygParsedCheckBox4" runat="server" />
                </li>
            </asp:PlaceHolder>
            <div id="divPagePropertiesPanelRight4" runat="server">
                <span id="lblLanguagesTitle4" runat="server"></span>
                <ol id="olLanguages4" runat="server"></ol>
                <asp:Label ID="lblLanguagesInfo4" runat="server" />
            </div>
        </div>
        <div id="PagePropertiesPanel5" runat="server" Visible="false">
            <span id="propertiesTitle5" runat="server"></span>
            <span id="PageCaptionlabel5" runat="server"></span>
            <asp:TextBox ID="PageCaptionBox5" runat="server" />
            <span id="Filenamelabel5" runat="server"></span>
            <asp:TextBox ID="FilenameBox5" runat="server" />
            <li id="liDirectoryName5" runat="server">
                <span id="DirectoryNamelabel5" runat="server"></span>
                <asp:TextBox ID="DirectoryNameBox5" runat="server" />
                <asp:Literal ID="RenameErrorMessage5" runat="server" />
            </li>
            <li id="liUrlRewrite5" runat="server">
                <span id="UrlRewriteLabel5" runat="server"></span>
                <asp:TextBox ID="UrlRewriteBox5" runat="server" />
            </li>
            <span id="PagePositionlabel5" runat="server"></span>
            <asp:TextBox ID="PagePositionBox5" runat="server" />
            <span id="PageStatuslabel5" runat="server"></span>
            <asp:DropDownList ID="PageStatusDropDown5" runat="server"><asp:ListItem Value="0" /><asp:ListItem Value="1" /><asp:ListItem Value="2" /><asp:ListItem Value="3" /></asp:DropDownList>
            <li id="liPageStatus15" runat="server" Visible="false">
                <span id="PageStatuslabel15" runat="server"></span>
                <asp:DropDownList ID="PageStatusDropDown15" runat="server"><asp:ListItem Value="0" /><asp:ListItem Value="1" /></asp:DropDownList>
            </li>
            <span id="Navigablelabel5" runat="server"></span>
            <asp:CheckBox ID="NavigableCheckBox5" runat="server" />
            <asp:PlaceHolder ID="phWysiwygParsable5" runat="server" Visible="false">
                <li id="liWysiwygParsable5" runat="server">
                    <span id="WysiwygParsedlabel5" runat="server"></span>
                    <asp:CheckBox ID="WysiwygParsedCheckBox5" runat="server" />
                </li>
            </asp:PlaceHolder>
            <div id="divPagePropertiesPanelRight5" runat="server">
                <span id="lblLanguagesTitle5" runat="server"></span>
                <ol id="olLanguages5" runat="server"></ol>
                <asp:Label ID="lblLanguagesInfo5" runat="server" />
            </div>
        </div>
        <div id="PagePropertiesPanel6" runat="server" Visible="false">
            <span id="propertiesTitle6" runat="server"></span>
            <span id="PageCaptionlabel6" runat="server"></span>
            <asp:TextBox ID="PageCaptionBox6" runat="server" />
            <span id="Filenamelabel6" runat="server"></span>
            <asp:TextBox ID="FilenameBox6" runat="server" />
            <li id="liDirectoryName6" runat="server">
                <span id="DirectoryNamelabel6" runat="server"></span>
                <asp:TextBox ID="DirectoryNameBox6" runat="server" />
                <asp:Literal ID="RenameErrorMessage6" runat="server" />
            </li>
            <li id="liUrlRewrite6" runat="server">
                <span id="UrlRewriteLabel6" runat="server"></span>
                <asp:TextBox ID="UrlRewriteBox6" runat="server" />
            </li>
            <span id="PagePositionlabel6" runat="server"></span>
            <asp:TextBox ID="PagePositionBox6" runat="server" />
            <span id="PageStatuslabel6" runat="server"></span>
            <asp:DropDownList ID="PageStatusDropDown6" runat="server"><asp:ListItem Value="0" /><asp:ListItem Value="1" /><asp:ListItem Value="2" /><asp:ListItem Value="3" /></asp:DropDownList>
            <li id="liPageStatus16" runat="server" Visible="false">
                <span id="PageStatuslabel16" runat="server"></span>
                <asp:DropDownList ID="PageStatusDropDown16" runat="server"><asp:ListItem Value="0" /><asp:ListItem Value="1" /></asp:DropDownList>
            </li>
            <span id="Navigablelabel6" runat="server"></span>
            <asp:CheckBox ID="NavigableCheckBox6" runat="server" />
            <asp:PlaceHolder ID="phWysiwygParsable6" runat="server" Visible="false">
                <li id="liWysiwygParsable6" runat="server">
                    <span id="WysiwygParsedlabel6" runat="server"></span>
                    <asp:CheckBox ID="WysiwygParsedCheckBox6" runat="server" />
                </li>
            </asp:PlaceHolder>
            <div id="divPagePropertiesPanelRight6" runat="server">
                <span id="lblLanguagesTitle6" runat="server"></span>
                <ol id="olLanguages6" runat="server"></ol>
                <asp:Label ID="lblLanguagesInfo6" runat="server" />
            </div>
        </div>
        <div id="PagePropertiesPanel7" runat="server" Visible="false">
            <span id="propertiesTitle7" runat="server"></span>
            <span id="PageCaptionlabel7" runat="server"></span>
            <asp:TextBox ID="PageCaptionBox7" runat="server" />
            <span id="Filenamelabel7" runat="server"></span>
            <asp:TextBox ID="FilenameBox7" runat="server" />
            <li id="liDirectoryName7" runat="server">
                <span id="DirectoryNamelabel7" runat="server"></span>
                <asp:TextBox ID="DirectoryNameBox7" runat="server" />
                <asp:Literal ID="RenameErrorMessage7" runat="server" />
            </li>
            <li id="liUrlRewrite7" runat="server">
                <span id="UrlRewriteLabel7" runat="server"></span>
                <asp:TextBox ID="UrlRewriteBox7" runat="server" />
            </li>
            <span id="PagePositionlabel7" runat="server"></span>
            <asp:TextBox ID="PagePositionBox7" runat="server" />
            <span id="PageStatuslabel7" runat="server"></span>
            <asp:DropDownList ID="PageStatusDropDown7" runat="server"><asp:ListItem Value="0" /><asp:ListItem Value="1" /><asp:ListItem Value="2" /><asp:ListItem Value="3" /></asp:DropDownList>
            <li id="liPageStatus17" runat="server" Visible="false">
                <span id="PageStatuslabel17" runat="server"></span>
                <asp:DropDownList ID="PageStatusDropDown17" runat="server"><asp:ListItem Value="0" /><asp:ListItem Value="1" /></asp:DropDownList>
            </li>
            <span id="Navigablelabel7" runat="server"></span>
            <asp:CheckBox ID="NavigableCheckBox7" runat="server" />
            <asp:PlaceHolder ID="phWysiwygParsable7" runat="server" Visible="false">
                <li id="liWysiwygParsable7" runat="server">
                    <span id="WysiwygParsedlabel7" runat="server"></span>
                    <asp:CheckBox ID="WysiwygParsedCheckBox7" runat="server" />
                </li>
            </asp:PlaceHolder>
            <div id="divPagePropertiesPanelRight7" runat="server">
                <span id="lblLanguagesTitle7" runat="server"></span>
                <ol id="olLanguages7" runat="server"></ol>
                <asp:Label ID="lblLanguagesInfo7" runat="server" />
            </div>
        </div>
        <div id="PagePropertiesPanel8" runat="server" Visible="false">
            <span id="propertiesTitle8" runat="server"></span>
            <span id="PageCaptionlabel8" runat="server"></span>
            <asp:TextBox ID="PageCaptionBox8" runat="server" />
            <span id="Filenamelabel8" runat="server"></span>
            <asp:TextBox ID="FilenameBox8" runat="server" />
            <li id="liDirectoryName8" runat="server">
                <span id="DirectoryNamelabel8" runat="server"></span>
                <asp:TextBox ID="DirectoryNameBox8" runat="server" />
                <asp:Literal ID="RenameErrorMessage8" runat="server" />
            </li>
            <li id="liUrlRewrite8" runat="server">
                <span id="UrlRewriteLabel8" runat="server"></span>
                <asp:TextBox ID="UrlRewriteBox8" runat="server" />
            </li>
            <span id="PagePositionlabel8" runat="server"></span>
            <asp:TextBox ID="PagePositionBox8" runat="server" />
            <span id="PageStatuslabel8" runat="server"></span>
            <asp:DropDownList ID="PageStatusDropDown8" runat="server"><asp:ListItem Value="0" /><asp:ListItem Value="1" /><asp:ListItem Value="2" /><asp:ListItem Value="3" /></asp:DropDownList>
            <li id="liPageStatus18" runat="server" Visible="false">
                <span id="PageStatuslabel18" runat="server"></span>
                <asp:DropDownList ID="PageStatusDropDown18" runat="server"><asp:ListItem Value="0" /><asp:ListItem Value="1" /></asp:DropDownList>
            </li>
            <span id="Navigablelabel8" runat="server"></span>
            <asp:CheckBox ID="NavigableCheckBox8" runat="server" />
            <asp:PlaceHolder ID="phWysiwygParsable8" runat="server" Visible="false">
                <li id="liWysiwygParsable8" runat="server">
                    <span id="WysiwygParsedlabel8" runat="server"></span>
                    <asp:CheckBox ID="WysiwygParsedCheckBox8" runat="server" />
                </li>
            </asp:PlaceHolder>
            <div id="divPagePropertiesPanelRight8" runat="server">
                <span id="lblLanguagesTitle8" runat="server"></span>
                <ol id="olLanguages8" runat="server"></ol>
                <asp:Label ID="lblLanguagesInfo8" runat="server" />
            </div>
        </div>
        <div id="PagePropertiesPanel9" runat="server" Visible="false">
            <span id="propertiesTitle9" runat="server"></span>
            <span id="PageCaptionlabel9" runat="server"></span>
            <asp:TextBox ID="PageCaptionBox9" runat="server" />
            <span id="Filenamelabel9" runat="server"></span>
            <asp:TextBox ID="FilenameBox9" runat="server" />
            <li id="liDirectoryName9" runat="server">
                <span id="DirectoryNamelabel9" runat="server"></span>
                <asp:TextBox ID="DirectoryNameBox9" runat="server" />
                <asp:Literal ID="RenameErrorMessage9" runat="server" />
            </li>
            <li id="liUrlRewrite9" runat="server">
                <span id="UrlRewriteLabel9" runat="server"></span>
                <asp:TextBox ID="UrlRewriteBox9" runat="server" />
            </li>
            <span id="PagePositionlabel9" runat="server"></span>
            <asp:TextBox ID="PagePositionBox9" runat="server" />
            <span id="PageStatuslabel9" runat="server"></span>
            <asp:DropDownList ID="PageStatusDropDown9" runat="server"><asp:ListItem Value="0" /><asp:ListItem Value="1" /><asp:ListItem Value="2" /><asp:ListItem Value="3" /></asp:DropDownList>
            <li id="liPageStatus19" runat="server" Visible="false">
                <span id="PageStatuslabel19" runat="server"></span>
                <asp:DropDownList ID="PageStatusDropDown19" runat="server"><asp:ListItem Value="0" /><asp:ListItem Value="1" /></asp:DropDownList>
            </li>
            <span id="Navigablelabel9" runat="server"></span>
            <asp:CheckBox ID="NavigableCheckBox9" runat="server" />
            <asp:PlaceHolder ID="phWysiwygParsable9" runat="server" Visible="false">
                <li id="liWysiwygParsable9" runat="server">
                    <span id="WysiwygParsedlabel9" runat="server"></span>
                    <asp:CheckBox ID="WysiwygParsedCheckBox9" runat="server" />
                </li>
            </asp:PlaceHolder>
            <div id="divPagePropertiesPanelRight9" runat="server">
                <span id="lblLanguagesTitle9" runat="server"></span>
                <ol id="olLanguages9" runat="server"></ol>
                <asp:Label ID="lblLanguagesInfo9" runat="server" />
            </div>
        </div>
        <div id="PagePropertiesPanel10" runat="server" Visible="false">
            <span id="propertiesTitle10" runat="server"></span>
            <span id="PageCaptionlabel10" runat="server"></span>
            <asp:TextBox ID="PageCaptionBox10" runat="server" />
            <span id="Filenamelabel10" runat="server"></span>
            <asp:TextBox ID="FilenameBox10" runat="server" />
            <li id="liDirectoryName10" runat="server">
                <span id="DirectoryNamelabel10" runat="server"></span>
                <asp:TextBox ID="DirectoryNameBox10" runat="server" />
                <asp:Literal ID="RenameErrorMessage10" runat="server" />
            </li>
            <li id="liUrlRewrite10" runat="server">
                <span id="UrlRewriteLabel10" runat="server"></span>
                <asp:TextBox ID="UrlRewriteBox10" runat="server" />
            </li>
            <span id="PagePositionlabel10" runat="server"></span>
            <asp:TextBox ID="PagePositionBox10" runat="server" />
            <span id="PageStatuslabel10" runat="server"></span>
            <asp:DropDownList ID="PageStatusDropDown10" runat="server"><asp:ListItem Value="0" /><asp:ListItem Value="1" /><asp:ListItem Value="2" /><asp:ListItem Value="3" /></asp:DropDownList>
            <li id="liPageStatus110" runat="server" Visible="false">
                <span id="PageStatuslabel110" runat="server"></span>
                <asp:DropDownList ID="PageStatusDropDown110" runat="server"><asp:ListItem Value="0" /><asp:ListItem Value="1" /></asp:DropDownList>
            </li>
            <span id="Navigablelabel10" runat="server"></span>
            <asp:CheckBox ID="NavigableCheckBox10" runat="server" />
            <asp:PlaceHolder ID="phWysiwygParsable10" runat="server" Visible="false">
                <li id="liWysiwygParsable10" runat="server">
                    <span id="WysiwygParsedlabel10" runat="server"></span>
                    <asp:CheckBox ID="WysiwygParsedCheckBox10" runat="server" />
                </li>
            </asp:PlaceHolder>
            <div id="divPagePropertiesPanelRight10" runat="server">
                <span id="lblLanguagesTitle10" runat="server"></span>
                <ol id="olLanguages10" runat="server"></ol>
                <asp:Label ID="lblLanguagesInfo10" runat="server" />
            </div>
        </div>
        <div id="PagePropertiesPanel11" runat="server" Visible="false">
            <span id="propertiesTitle11" runat="server"></span>
            <span id="PageCaptionlabel11" runat="server"></span>
            <asp:TextBox ID="PageCaptionBox11" runat="server" />
            <span id="Filenamelabel11" runat="server"></span>
            <asp:TextBox ID="FilenameBox11" runat="server" />
            <li id="liDirectoryName11" runat="server">
                <span id="DirectoryNamelabel11" runat="server"></span>
                <asp:TextBox ID="DirectoryNameBox11" runat="server" />
                <asp:Literal ID="RenameErrorMessage11" runat="server" />
            </li>
            <li id="liUrlRewrite11" runat="server">
                <span id="UrlRewriteLabel11" runat="server"></span>
                <asp:TextBox ID="UrlRewriteBox11" runat="server" />
            </li>
            <span id="PagePositionlabel11" runat="server"></span>
            <asp:TextBox ID="PagePositionBox11" runat="server" />
            <span id="PageStatuslabel11" runat="server"></span>
            <asp:DropDownList ID="PageStatusDropDown11" runat="server"><asp:ListItem Value="0" /><asp:ListItem Value="1" /><asp:ListItem Value="2" /><asp:ListItem Value="3" /></asp:DropDownList>
            <li id="liPageStatus111" runat="server" Visible="false">
                <span id="PageStatuslabel111" runat="server"></span>
                <asp:DropDownList ID="PageStatusDropDown111" runat="server"><asp:ListItem Value="0" /><asp:ListItem Value="1" /></asp:DropDownList>
            </li>
            <span id="Navigablelabel11" runat="server"></span>
            <asp:CheckBox ID="NavigableCheckBox11" runat="server" />
            <asp:PlaceHolder ID="phWysiwygParsable11" runat="server" Visible="false">
                <li id="liWysiwygParsable11" runat="server">
                    <span id="WysiwygParsedlabel11" runat="server"></span>
                    <asp:CheckBox ID="WysiwygParsedCheckBox11" runat="server" />
                </li>
            </asp:PlaceHolder>
            <div id="divPagePropertiesPanelRight11" runat="server">
                <span id="lblLanguagesTitle11" runat="server"></span>
                <ol id="olLanguages11" runat="server"></ol>
                <asp:Label ID="lblLanguagesInfo11" runat="server" />
            </div>
        </div>
        <div id="PagePropertiesPanel12" runat="server" Visible="false">
            <span id="propertiesTitle12" runat="server"></span>
            <span id="PageCaptionlabel12" runat="server"></span>
            <asp:TextBox ID="PageCaptionBox12" runat="server" />
            <span id="Filenamelabel12" runat="server"></span>
            <asp:TextBox ID="FilenameBox12" runat="server" />
            <li id="liDirectoryName12" runat="server">
                <span id="DirectoryNamelabel12" runat="server"></span>
                <asp:TextBox ID="DirectoryNameBox12" runat="server" />
                <asp:Literal ID="RenameErrorMessage12" runat="server" />
            </li>
            <li id="liUrlRewrite12" runat="server">
                <span id="UrlRewriteLabel12" runat="server"></span>
                <asp:TextBox ID="UrlRewriteBox12" runat="server" />
            </li>
            <span id="PagePositionlabel12" runat="server"></span>
            <asp:TextBox ID="PagePositionBox12" runat="server" />
            <span id="Label1" runat="server"></span>
            <asp:DropDownList ID="DropDownList1" runat="server" />
            <li id="liPageStatus112" runat="server" Visible="false">
                <span id="PageStatuslabel112" runat="server"></span>
                <asp:DropDownList ID="PageStatusDropDown112" runat="server"><asp:ListItem Value="0" /><asp:ListItem Value="1" /></asp:DropDownList>
            </li>
            <span id="Navigablelabel12" runat="server"></span>
            <asp:CheckBox ID="NavigableCheckBox12" runat="server" />
            <asp:PlaceHolder ID="phWysiwygParsable12" runat="server" Visible="false">
                <li id="liWysiwygParsable12" runat="server">
                    <span id="WysiwygParsedlabel12" runat="server"></span>
                    <asp:CheckBox ID="WysiwygParsedCheckBox12" runat="server" />
                </li>
            </asp:PlaceHolder>
            <div id="divPagePropertiesPanelRight12" runat="server">
                <span id="lblLanguagesTitle12" runat="server"></span>
                <ol id="olLanguages12" runat="server"></ol>
                <asp:Label ID="lblLanguagesInfo12" runat="server" />
            </div>
        </div>
        <asp:Button ID="btnSavePageProperies" runat="server" OnClick="btnSavePageProperies_Click" />
        <asp:Button ID="btnDeletePage" runat="server" OnClick="btnDeletePage_Click" />
        <asp:Button ID="btnCanelPageProperties" runat="server" OnClick="btnCancelPageProperties_Click" />
    </asp:Panel>
    <asp:Panel ID="PartHistoryPanel" runat="server" Visible="false">
        <span id="ShowHistoryTitle" runat="server"></span>
        <span id="TimestampLabel" runat="server"></span>
        <asp:DropDownList ID="HistoryTimestampsDropDown" runat="server" />
        <asp:Button ID="btnShow" runat="server" OnClick="btnShow_Click" />
        <asp:Button ID="btnCloseShowHistoryPanel" runat="server" OnClick="btnClosePartHistory_Click" />
    </asp:Panel>
    <asp:Panel ID="PartPropertiesPanel" runat="server" Visible="false">
        <div id="div1" runat="server">
            <span id="lblLanguagesTitlePart" runat="server"></span>
            <ol id="olLanguagesPart" runat="server"></ol>
            <asp:Label ID="lblLanguagesInfoPart" runat="server" />
        </div>
        <asp:Button ID="btnSavePartProperies" runat="server" OnClick="btnSavePartProperies_Click" />
        <asp:Button ID="btnCancelPageProperties" runat="server" OnClick="btnCancelPageProperties_Click" />
    </asp:Panel>
    <asp:Panel ID="NewsletterPropertiesPanel" runat="server" Visible="false">
        <span id="NewsletterPropertiesTitle" runat="server"></span>
        <span id="NewsletterCaptionLabel" runat="server"></span>
        <asp:TextBox ID="NewsletterCaptionBox" runat="server" />
        <asp:Button ID="btnSaveNewsletterProperies" runat="server" OnClick="btnSaveNewsletterProperies_Click" />
        <asp:Button ID="btnCanelNewsletterProperties" runat="server" OnClick="btnCancelNewsletterProperties_Click" />
    </asp:Panel>
    <asp:Panel ID="PageDeletePanel" runat="server" Visible="false">
        <span id="PageDeletePopUpTitle" runat="server"></span>
        <asp:Literal ID="DeleteLiteral" runat="server" />
        <asp:Button ID="btnReallyDeletePage" runat="server" OnClick="btnReallyDeletePage_Click" />
        <asp:Button ID="btnCanelPageDelete" runat="server" OnClick="btnCloseDeleteDialog_Click" />
    </asp:Panel>
    <asp:Panel ID="ObjectSetColumnEditor" runat="server" Visible="false">
        <span id="PopupTitle" runat="server"></span>
        <span id="ColumnCaptionlabel" runat="server"></span>
        <asp:TextBox ID="ColumnCaptionBox" runat="server" />
        <span id="ColumnPositionlabel" runat="server"></span>
        <asp:TextBox ID="PositionBox" runat="server" />
        <span id="GroupNamelabel" runat="server"></span>
        <asp:TextBox ID="GroupnameBox" runat="server" />
        <input type="hidden" id="ObjIDBox" runat="server" />
        <input type="hidden" id="masterIDBox" runat="server" />
        <input type="button" id="btnSaveColumn" runat="server" onclick="cuField(this.form, 'ColumnChanged', 'true'); cuSubmit(this.form);" />
        <asp:Button ID="btnCancelColumn" runat="server" OnClick="btnCancelColumn_Click" />
        <input type="button" id="btnDeleteColumn" runat="server" onclick="cuField(this.form, 'ColumnDeleted', 'true'); cuSubmit(this.form);" />
    </asp:Panel>
    <asp:Panel ID="ObjectSetAddColumn" runat="server" Visible="false">
        <span id="AddColumnPopupTitle" runat="server"></span>
        <span id="FieldCaptionlabel" runat="server"></span>
        <asp:TextBox ID="FieldCaptionBox" runat="server" />
        <span id="FieldTypelabel" runat="server"></span>
        <asp:DropDownList ID="FieldTypeDropdown" runat="server"><asp:ListItem Value="0" /><asp:ListItem Value="1" Text="Textarea" /><asp:ListItem Value="2" Text="Wysiwyg" /></asp:DropDownList>
        <input type="button" id="btnSaveAddedColumn" runat="server" onclick="cuField(this.form, 'ColumnAdded', 'true'); cuSubmit(this.form);" />
        <asp:Button ID="btnCancelAddColumn" runat="server" OnClick="btnCancelAddColumn_Click" />
    </asp:Panel>
    <asp:Panel ID="pnlCopyNewsletter" runat="server" style="display:none">
        <span id="hedCopyNewsletter" runat="server"></span>
        <span id="lblCopyNewsletterName" runat="server"></span>
        <asp:TextBox ID="txtCopyNewsletterName" runat="server" />
        <asp:Button ID="btnMakeCopyNewsletter" runat="server" OnClick="btnMakeCopyNewsletter_Click" />
        <asp:Button ID="btnCacelCopyNewsletter" runat="server" />
    </asp:Panel>
    <asp:Panel ID="pnlDeleteNewsletter" runat="server" style="display:none">
        <span id="lblDeleteNewsletterConfirm" runat="server"></span>
        <asp:Button ID="btnConfirmDeleteNewsletter" runat="server" OnClick="btnDeleteNewsletter_Click" />
        <asp:Button ID="btnCancelDeleteNewsletter" runat="server" />
    </asp:Panel>
    <asp:Panel ID="pnlNewsletterDeleteResult" runat="server" Visible="false">
        <span id="lblNewsletterActionMessage" runat="server"></span>
        <asp:Button ID="btnCloseNewsletterMessage" runat="server" OnClick="btnCloseDeleteDialog_Click" />
    </asp:Panel>
    <asp:Panel ID="pnlExistedUrlRewrite" runat="server" Visible="false">
        <span id="lblExistedUrlRewriteMessage" runat="server"></span>
        <asp:Button ID="btnCloseUrlRewriteMessage" runat="server" OnClick="btnCloseUrlRewriteMessage_Click" />
    </asp:Panel>
    <div id="pnlPreviewNewsletter" style="display:none">
    <span id="hedPreviewNewsletter" runat="server"></span>
    <input type="radio" name="PreviewOption" value="0" checked="checked" /><asp:Label ID="lblShowNoContent" runat="server" />
    <input type="radio" name="PreviewOption" value="1" /><asp:Label ID="lblShowAllContent" runat="server" />
    <input type="radio" name="PreviewOption" value="2" id="PreviewOption2" /><asp:Label ID="lblShowWithCriteria" runat="server" />
    <asp:Repeater ID="RepeaterListOptions" runat="server"><ItemTemplate><asp:Literal ID="OptionField" runat="server" /></ItemTemplate></asp:Repeater>
    <asp:Button ID="btnPreviewNewsletter" runat="server" />
    <asp:Button ID="btnTextPreviewNewsletter" runat="server" />
    <asp:Button ID="btnCacelPreviewNewsletter" runat="server" />
    </div>
    <asp:Panel ID="VotesDeletePanel" runat="server">
        <span id="lblDeleteVotesText" runat="server"></span>
        <asp:Button ID="btnDeleteAgendaItemVotes" runat="server" OnClick="btnDeleteAgendaItemVotes_Click" />
        <asp:Button ID="btnDeleteVotingPageVotes" runat="server" OnClick="btnDeleteVotingPageVotes_Click" />
        <asp:Button ID="btnCancelDeleteVoting" runat="server" />
    </asp:Panel>
    <script type="text/javascript"><asp:Literal ID="ClientScriptLiteral" runat="server" />
    <asp:Literal ID="litJavascript" runat="server" /></script>
    <script type="text/javascript"><asp:Literal ID="BlogClientScript" runat="server" /></script>
</form>
</body>
</html>
