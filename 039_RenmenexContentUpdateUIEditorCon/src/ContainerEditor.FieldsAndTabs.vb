' Writes posted editor form values back onto the current container's fields and date fields, and
' builds the editor's tab bar for the container and its siblings. It also renders an HTML profile
' popup for the last editing user, redirects after a container-set entry is edited or deleted, and
' provides small helpers: an RSS object lookup, client-side scripts and a search-index refresh.
' Posted values are read from form keys made of "CT", the container id, "XId" and the field id.
' The save methods set the shared hasChanged flag only when a stored value actually differs. The
' tab and redirect code share mContainer, mContainers, mPathArray and mLevel, and the tabs go into
' mTabBarTable.
Option Strict Off
Imports Microsoft.VisualBasic
Imports System.Configuration.ConfigurationSettings
Imports System.Web.UI
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports System.IO
Imports System.Text
Imports System.Web.HttpUtility
Imports System.DBNull
Imports Renmenex.ContentUpdate
Imports Renmenex.ContentUpdate.Rss
Imports Renmenex.ContentUpdate.UI
Imports Renmenex.Contact


Partial Public Class ContainerEditor
    Inherits WebControl

    ''' <summary>
    ''' Each field of mContainer takes one of two branches: one when its form key was posted and one
    ''' when it was absent. The field-class follow-up runs after either branch unless Continue For
    ''' skipped it. Publish validation and the parent page name update run once, after the loop.
    ''' </summary>
    Public Sub SaveFields()
        Dim tField As Field
        Dim tValue As String
        Dim parentPage As Pages = Nothing
        Dim tContainer As Obj = Nothing
        Dim hasContainerUnda As Boolean = False

        For Each tField In mContainer.Fields
            If Not System.Web.HttpContext.Current.Request.Form("CT" & mContainer.Id & "XId" & tField.Id) Is Nothing Then

                tValue = System.Web.HttpContext.Current.Request.Form("CT" & mContainer.Id & "XId" & tField.Id)
                ' The parent container is looked up only for the first posted field. That same
                ' object is then assigned to every later posted field.
                If tContainer Is Nothing Then
                    tContainer = GetParentContainer(tField)
                End If
                tField.ParentContainer = tContainer

                'Damit bei der leichtgläubigen MS-HTML-Routine keine Prozentzeichen übrig bleiben ...
                tValue = CleanUp(tValue)

                ' The comparison uses the cleaned value, so reposting identical text leaves
                ' hasChanged untouched.
                If Not tValue.Equals(tField.Value) Then
                    tField.Value = tValue
                    hasChanged = True
                End If

                ' For wysiwyg "2" fields the posted value has already been stored above. When the
                ' shadow-object edit is allowed, it is replaced by the "options" property. When it
                ' is not allowed, Continue For skips the document-list and field-class steps for
                ' this field.
                If tField.Properties("wysiwyg").Value = "2" Then
                    'change on shadow object
                    If Not Utility.AllowEditFieldOnShadowObject(tField) Then
                        Continue For
                    End If

                    tValue = tField.Properties("options").Value
                    If Not tValue.Equals(tField.Value) Then
                        tField.Value = tValue
                        hasChanged = True
                    End If
                End If

                ' if this field is  used for "Document List", then need to update the description (description is legend, but not really on database for object-properties table)
                If tField.ObjName.Equals(ContentPropertiesUtility.GetDocumentListDescName, StringComparison.OrdinalIgnoreCase) Then
                    Dim ParentDocList As Obj = Utility.GetNearestParent(tField.Id, ClassID.DocumentList)
                    If Not ParentDocList Is Nothing AndAlso ParentDocList.Id > 0 Then
                        ' Only the first file child with ContentPropertyId > 0 is updated.
                        ' FirstOrDefault yields Nothing when there is none, and then no legend is
                        ' written.
                        Dim docFirst As Obj = ParentDocList.GetChildObjects(CUClass.File).Cast(Of Obj).FirstOrDefault(Function(f As Obj) f.ContentPropertyId > 0)

                        If Not docFirst Is Nothing Then
                            docFirst.Properties("Legend").Value = Utility.EditorReplaceUmlaut(UtilCommon.ConvertSpecialCharacterToHtmlEntites(tValue, False), False)
                        End If

                    End If
                End If

            Else
                ' Kann eine Box ohne Submit bedeuten?
                If tField.Properties("wysiwyg").Value = "2" Then
                    'change on shadow object
                    If Not Utility.AllowEditFieldOnShadowObject(tField) Then
                        Continue For
                    End If

                    ' When a wysiwyg "2" field is missing from the form, its value is forced to
                    ' "-1". hasChanged is set only if it was not already "-1".
                    If Not "-1".Equals(tField.Value) Then
                        tField.Value = "-1"
                        hasChanged = True
                    End If
                End If

            End If

            ' This runs for every Field-class item, posted or not. parentPage is resolved from the
            ' first such item and reused for the rest. When FileLinkSet is "1", link files are
            ' added from the request before the wysiwyg content is refreshed.
            If tField.ClassId = CUClass.Field Then
                hasContainerUnda = True
                If parentPage Is Nothing Then parentPage = UtilCommon.GetParentDetailPageOfObj(tField)
                If tField.Properties("FileLinkSet").Value = "1" Then
                    UtilWysiwyg.addLinkFile(tField, System.Web.HttpContext.Current.Request)
                    UtilWysiwyg.UpdateWysiwygContent(tField)
                End If
                ContentPropertiesUtility.SaveUndaContentTitle(0, tField)
            End If
        Next
        ' Publish validation happens after every field has been updated. The page name update runs
        ' only if at least one Field-class item was seen, which is also when parentPage was
        ' assigned.
        UtilPublishCheck.ValidatePublishByContainer(mContainer, True)

        If hasContainerUnda Then
            UtilCommon.UpdateParentPagename(parentPage, mContainer.Fields)
        End If
    End Sub

    ''' <summary>
    ''' Posted date values are written back using the same form key scheme as SaveFields and
    ''' normalised according to the DateFieldType property. Absent keys leave the stored value
    ''' unchanged.
    ''' </summary>
    Public Sub SaveDates()

        Dim tDateField As DateField
        Dim tValue As String

        'Werte bei Submit zurückschreiben (auf Webserver)
        For Each tDateField In mContainer.DateFields


            If Not System.Web.HttpContext.Current.Request.Form("CT" & mContainer.Id & "XId" & tDateField.Id) Is Nothing Then
                tValue = System.Web.HttpContext.Current.Request.Form("CT" & mContainer.Id & "XId" & tDateField.Id)

                'Damit  keine Prozentzeichen übrig bleiben ...
                tValue = CleanUp(tValue)

                ' For type "3", the value is split on commas before any change. A blank first part
                ' gets "0001-01-01" prefixed, and the last part is then swapped for
                ' Utility.ToHourMinute's result. For example, ",9:5" becomes "0001-01-01,9:5", and
                ' then the trailing "9:5" is replaced. Split always returns at least one element,
                ' so arr.Length > 0 holds.
                If tDateField.Properties("DateFieldType").Value.Equals("3") Then
                    Dim arr As String() = tValue.Split(",".ToCharArray)

                    If arr.GetValue(0).ToString.Trim.Length = 0 Then

                        tValue = "0001-01-01" & tValue

                    End If

                    If arr.Length > 0 Then
                        Dim sDateTime As String = Utility.ToHourMinute(arr(arr.Length - 1))
                        tValue = tValue.Substring(0, tValue.Length - arr(arr.Length - 1).Length) + sDateTime
                    End If

                ElseIf tDateField.Properties("DateFieldType").Value.Equals("1") Then
                    Dim arr As String() = tValue.Split(",".ToCharArray)

                    If arr.GetValue(0).ToString.Trim.Length = 0 Then
                        tValue = "0001-01-01"
                    End If
                End If


                If Not tDateField.Value.Equals(tValue) Then
                    tDateField.Value = tValue
                    hasChanged = True
                End If

            End If
        Next

    End Sub

    ''' <summary>
    ''' Each Replace works on the previous result. For example, "a&lt;%b%&gt;" becomes
    ''' "a&lt;code&gt;b&lt;/code&gt;", and character code 150 becomes the "&amp;ndash;" entity.
    ''' </summary>
    Private Function CleanUp(ByVal value As String) As String
        value = value.Replace("<%", "<code>")
        value = value.Replace("%>", "</code>")
        value = value.Replace(Chr(150), "&ndash;")
        Return value
    End Function

    ''' <summary>
    ''' The replacements are case-sensitive, so only the lowercase accented letters are
    ''' transliterated. For example, "Käse Nr. 1" becomes "KaeseNr1", while "Äpfel" keeps its "Ä".
    ''' </summary>
    Private Function CleanUpObjName(ByVal value As String) As String
        value = value.Replace("ä", "ae")
        value = value.Replace("ö", "oe")
        value = value.Replace("ü", "ue")
        value = value.Replace("é", "e")
        value = value.Replace("à", "a")
        value = value.Replace("è", "e")
        value = value.Replace("'", "")
        value = value.Replace(".", "")
        value = value.Replace(" ", "")
        value = value.Replace("/", "")
        value = value.Replace("*", "")
        Return value
    End Function

    ''' <summary>
    ''' Returns only the HTML-encoded username when the contact cannot be loaded or has no person,
    ''' address or contact data. Otherwise it returns a username link followed by a hidden panel
    ''' with up to three labelled sections: person, address and contact.
    ''' </summary>
    Private Function GenerateLastUserInfo(ByVal username As String, ByVal contactId As Integer) As String
        Dim myStringBuilder As New StringBuilder

        Dim tContact As New Contact.Contact(contactId.ToString)
        Dim sb As New StringBuilder()

        If String.IsNullOrEmpty(tContact.ContactID) Then
            Return HttpUtility.HtmlEncode(username)
        Else

            ' TryParse leaves 0 on a non-numeric value, and the checks below treat ids <= 0 as
            ' absent.
            Dim salutationId As Integer = 0
            Integer.TryParse(tContact.SalutationID, salutationId)
            Dim countryId As Integer = 0
            Integer.TryParse(tContact.CountryCode, countryId)
            Dim regionId As Integer = 0
            Integer.TryParse(tContact.RegionID, regionId)

            Dim tSalutation As New Contact.Salutation
            tSalutation.LanguageID = MaskLanguage
            tSalutation.ID = salutationId
            Dim personExisted As Boolean = True

            ' The person section counts as empty only when company, surname, first name and job
            ' are all empty and the salutation either has no positive id or resolves to no text.
            If (String.IsNullOrEmpty(tContact.Company) And String.IsNullOrEmpty(tContact.SurName) And String.IsNullOrEmpty(tContact.FirstName) And String.IsNullOrEmpty(tContact.Job) And (salutationId <= 0 Or String.IsNullOrEmpty(tSalutation.SalutationText))) Then
                personExisted = False
            End If

            Dim tCountry As New Contact.Country
            tCountry.ID = countryId
            tCountry.LanguageID = MaskLanguage
            ' Country and region are loaded even when their id is 0. Their resolved names, not the
            ' ids alone, decide whether anything is shown.
            tCountry.Load()

            Dim tRegion As New Contact.Region
            tRegion.ID = regionId
            tRegion.LanguageID = MaskLanguage
            tRegion.Load()
            Dim AddressExisted = True
            ' The address section counts as empty only when every address text is empty and
            ' neither country nor region resolves to a name.
            If (String.IsNullOrEmpty(tContact.Address1) And String.IsNullOrEmpty(tContact.Address2) And String.IsNullOrEmpty(tContact.PostBox) And String.IsNullOrEmpty(tContact.City) And String.IsNullOrEmpty(tContact.PostalCode) And String.IsNullOrEmpty(tContact.District) And (countryId <= 0 Or String.IsNullOrEmpty(tCountry.CountryName)) And (regionId <= 0 Or String.IsNullOrEmpty(tRegion.RegionName))) Then
                AddressExisted = False
            End If

            Dim ContactExisted = True
            If (String.IsNullOrEmpty(tContact.Phone) And String.IsNullOrEmpty(tContact.Email)) Then
                ContactExisted = False
            End If

            ' With all three sections empty, the output matches the missing-contact case: the
            ' plain encoded username with no popup.
            If (AddressExisted = False And ContactExisted = False And personExisted = False) Then
                Return HttpUtility.HtmlEncode(username)
            End If

            Dim MaskLabelling As New Contact.Labelling(MaskLanguage, True)

            ' The username is HTML-encoded inside the link. The panel is emitted with
            ' display:none, so it starts hidden. Section headings come from Labelling, keyed by
            ' the panel names.
            sb.AppendFormat("<a id=""ContactUsername"" href=""#"">{0}</a>", HttpUtility.HtmlEncode(username))
            sb.AppendLine("<div class=""CUContainerBody"" id=""ProfilePanel"" style=""display:none"">")

            If (personExisted = True) Then
                sb.AppendLine("            <div ID=""pnlPerson"" class=""PartS"">")
                sb.AppendFormat("              <h2 id=""PersonTitleLabel"" >{0}</h2>", MaskLabelling.GetString("pnlPerson"))
                sb.AppendLine("                <table class=""InfoTable"" cellpadding=""0"" cellspacing=""0"" border=""0"">")
                ' A row is written only for a non-empty value. WriteContactProperty encodes the
                ' value but inserts the label unchanged.
                If (Not String.IsNullOrEmpty(tContact.Company)) Then
                    sb.AppendLine(WriteContactProperty(MaskLabelling.GetString("Company"), tContact.Company))
                End If
                If (Not String.IsNullOrEmpty(tSalutation.SalutationText)) Then
                    sb.AppendLine(WriteContactProperty(MaskLabelling.GetString("SalutationID"), tSalutation.SalutationText))
                End If
                If (Not String.IsNullOrEmpty(tContact.SurName)) Then
                    sb.AppendLine(WriteContactProperty(MaskLabelling.GetString("SurName"), tContact.SurName))
                End If
                If Not String.IsNullOrEmpty(tContact.FirstName) Then
                    sb.AppendLine(WriteContactProperty(MaskLabelling.GetString("FirstName"), tContact.FirstName))
                End If
                If Not String.IsNullOrEmpty(tContact.Job) Then
                    sb.AppendLine(WriteContactProperty(MaskLabelling.GetString("adrJob"), tContact.Job))
                End If
                sb.AppendLine("                </table>")
                sb.AppendLine("            </div>")
            End If

            If (AddressExisted) Then
                sb.AppendLine("            <div ID=""pnlAddress"" class=""PartS"">")
                sb.AppendFormat("                <h2 id=""AddressTitleLabel"">{0}</h2>", MaskLabelling.GetString("pnlAddress"))
                sb.AppendLine("                <table class=""InfoTable"" cellpadding=""0"" cellspacing=""0"" border=""0"">")
                If (Not String.IsNullOrEmpty(tContact.Address1)) Then
                    sb.AppendLine(WriteContactProperty(MaskLabelling.GetString("Address1"), tContact.Address1))
                End If
                If (Not String.IsNullOrEmpty(tContact.Address2)) Then
                    sb.AppendLine(WriteContactProperty(MaskLabelling.GetString("Address2"), tContact.Address2))
                End If
                If (Not String.IsNullOrEmpty(tContact.PostBox)) Then
                    sb.AppendLine(WriteContactProperty(MaskLabelling.GetString("PostBox"), tContact.PostBox))
                End If
                If (Not String.IsNullOrEmpty(tCountry.CountryName)) Then
                    sb.AppendLine(WriteContactProperty(MaskLabelling.GetString("CountryCode"), tCountry.CountryName))
                End If
                If (Not String.IsNullOrEmpty(tContact.PostalCode)) Then
                    sb.AppendLine(WriteContactProperty(MaskLabelling.GetString("PostalCode"), tContact.PostalCode))
                End If
                If (Not String.IsNullOrEmpty(tContact.City)) Then
                    sb.AppendLine(WriteContactProperty(MaskLabelling.GetString("City"), tContact.City))
                End If
                If (Not String.IsNullOrEmpty(tRegion.RegionName)) Then
                    sb.AppendLine(WriteContactProperty(MaskLabelling.GetString("Region"), tRegion.RegionName))
                End If
                If Not String.IsNullOrEmpty(tContact.District) Then
                    sb.AppendLine(WriteContactProperty(MaskLabelling.GetString("adrDistrict"), tContact.District))
                End If
                sb.AppendLine("                </table>")
                sb.AppendLine("            </div>")
            End If


            If (ContactExisted) Then
                sb.AppendLine("            <div ID=""pnlContact"" class=""PartS"">")
                sb.AppendFormat("              <h2 id=""ContactTitleLabel"">{0}</h2>", MaskLabelling.GetString("pnlContact"))
                sb.AppendLine("                <table class=""InfoTable"" cellpadding=""0"" cellspacing=""0"" border=""0"">")
                If (Not String.IsNullOrEmpty(tContact.Phone)) Then
                    sb.AppendLine(WriteContactProperty(MaskLabelling.GetString("Phone"), tContact.Phone))
                End If
                If (Not String.IsNullOrEmpty(tContact.Email)) Then
                    ' The email row is built inline so the address can form a mailto link. It is
                    ' attribute-encoded inside href and HTML-encoded as the visible text.
                    sb.AppendLine(String.Format("<tr><td width=""110"">{0}</td><td><a href=""mailto:{1}"">{2}</a></td></tr>", MaskLabelling.GetString("Email"), HttpUtility.HtmlAttributeEncode(tContact.Email), HttpUtility.HtmlEncode(tContact.Email)))
                End If
                sb.AppendLine("                </table>")
                sb.AppendLine("            </div>")
            End If
            sb.AppendLine("</div>")

            Return sb.ToString()
        End If
    End Function

    ''' <summary>
    ''' Produces one table row with a 110-pixel label cell.
    ''' </summary>
    Private Function WriteContactProperty(ByVal label As String, ByVal value As String) As String
        Return String.Format("<tr><td width=""110"">{0}</td><td>{1}</td></tr>", label, HttpUtility.HtmlEncode(value))
    End Function

    ''' <summary>
    ''' Fills mTabBarTable with a single row: a leading spacer, the tabs, and usually a trailing
    ''' spacer. There are three layouts. A blog content holder parent gives one passive caption tab.
    ''' An ObjectSet parent gives one active tab for the current container. Otherwise there is one
    ''' tab per visible container in mContainers.
    ''' </summary>
    Private Sub LoadContainerTabs()
        Dim uri As String
        Dim selectedId As Integer = 0
        Dim childCount As Integer = 0

        Dim filter As String = "5,14,12,9,6"

        mTabBarTable.Width = Unit.Percentage(100)
        mTabBarTable.CellPadding = 0
        mTabBarTable.CellSpacing = 0
        ' " EntryTab" is added when the great-grandparent is a blog content holder and the parent
        ' is an ObjectSet. The same condition fixes the leading spacer below at 5 pixels.
        mTabBarTable.CssClass = "TabBar" & IIf(mContainer.Parent.Parent.Parent.IsBlogContentHolder AndAlso _
                                                mContainer.Parent.ClassId = CUClass.ObjectSet, " EntryTab", "")
        If mContainer.Parent.IsBlogContentHolder Then
            mTabBarTable.CssClass &= " conTabBarCU4"
        End If

        mTabBarTable.Rows.Add(New TableRow)

        If mContainer.Parent.Parent.Parent.IsBlogContentHolder AndAlso mContainer.Parent.ClassId = CUClass.ObjectSet Then

            mTabBarTable.Rows(0).Cells.Add(New TableCell With {.Text = "&nbsp;", .CssClass = "emptytab", .Width = 5})
        Else
            ' Otherwise the spacer widens with nesting as 10 + mLevel * 5 pixels. For example,
            ' mLevel 3 gives 25 pixels.
            mTabBarTable.Rows(0).Cells.Add(New TableCell With {.Text = "&nbsp;", .CssClass = "emptytab", .Width = Unit.Pixel(10 + mLevel * 5)})
        End If

        If Me.Container.Parent.IsBlogContentHolder Then

            mTabBarTable.Rows(0).Cells.Add(New TableCell With {.CssClass = "passivetab", .Text = Me.Container.Properties("Caption").Value})
            mTabBarTable.Rows(0).Cells.Add(New TableCell With {.CssClass = "emptytab", .Text = "&nbsp;"})

            ' The anchor goes into the first (spacer) cell, so "#anchor-{id}" scrolls to this tab
            ' bar.
            mTabBarTable.Rows(0).Cells(0).Controls.Add(New Literal With {.Text = String.Format("<a name='anchor-{0}'></a>", Me.Container.Id)})
        Else

            If mContainers IsNot Nothing Then

                selectedId = mContainer.Id
                If mContainer.Parent.ClassId = CUClass.ObjectSet Then
                    Dim cell As New TableCell

                    ' OpenPath receives the first mLevel entries of mPathArray joined by "-",
                    ' followed by the container id. For example, path {"10","20","30"} with mLevel
                    ' 2 and id 45 gives OpenPath('10-20-45').
                    uri = String.Format("JavaScript:OpenPath('{0}-{1}')", String.Join("-", mPathArray, 0, mLevel), mContainer.Id)

                    cell.Controls.Add(New HyperLink With {.NavigateUrl = uri, .Text = mContainer.Properties("caption").Value})
                    cell.CssClass = "activetab"

                    mTabBarTable.Rows(0).Cells.Add(cell)
                Else

                    For Each tContainer As Container In mContainers

                        ' A sibling gets a tab only if it is not read-only, passes LanguageCheck
                        ' and does not have visible set to "hidden".
                        If Not tContainer.IsReadOnly And tContainer.LanguageCheck And Not tContainer.Properties("visible").Value = "hidden" Then
                            uri = String.Format("JavaScript:OpenPath('{0}-{1}')", String.Join("-", mPathArray, 0, mLevel), tContainer.Id)

                            Dim tCell As New TableCell
                            Dim tHyperLink As New HyperLink
                            ' And binds tighter than Or, so this reads as (selected And parent is
                            ' ObjectSet) Or parent is not ObjectSet. A sibling under an ObjectSet
                            ' is therefore shown only when it is the selected container.
                            If tContainer.Id = selectedId And tContainer.Parent.ClassId = CUClass.ObjectSet Or Not tContainer.Parent.ClassId = CUClass.ObjectSet Then
                                tHyperLink.NavigateUrl = uri
                                tHyperLink.Text = tContainer.Properties("caption").Value
                                tCell.Controls.Add(tHyperLink)
                                tCell.Controls.Add(New Literal With {.Text = String.Format("<a name='anchor-{0}'></a>", tContainer.Id)})

                                Dim tLangList As New Languages
                                tLangList.Load(tContainer.Id)
                                ' The "langdisabled" class is added only when the query-string
                                ' language is unpublished for this container and part-language
                                ' display is enabled for it.
                                Dim blnLangDisabled As Boolean = IsExistLangDisabled(tLangList)

                                If selectedId = tContainer.Id Then
                                    'active tab
                                    tCell.CssClass = IIf(blnLangDisabled = True And IsShowPartLanguage(tContainer), "activetab langdisabled", "activetab")
                                    ' On the active tab, a position input named "CT{id}RelId" is
                                    ' built into divPosition under three conditions: the container
                                    ' has child containers, the filtered relation count is 0, and
                                    ' Level > 1. It is prefilled with the relation position
                                    ' towards the path entry at index mLevel - 1.
                                    childCount = tContainer.LoadChildRelationCount(RelationType.StructuredData, RelationType.UnStructuredData, filter)

                                    If tContainer.Containers.Count > 0 AndAlso childCount = 0 AndAlso Level > 1 Then

                                        Dim selectedRelation As Relation = tContainer.GetRelationTo(CInt(mPathArray(mLevel - 1)))

                                        divPosition = New HtmlGenericControl("div")
                                        divPosition.InnerHtml = String.Format("<table><tr><td class='FieldCaption'>{0}</td><td><input name='CT{1}RelId' type='text' size='3' value='{2}'/></td></tr></table>", CULabelling.getString("PositionLabel"), tContainer.Id, selectedRelation.Position.ToString)
                                    End If

                                Else
                                    'passive tab
                                    tCell.CssClass = IIf(blnLangDisabled = True And IsShowPartLanguage(tContainer), "passivetab langdisabled", "passivetab")

                                    ' An empty placeholder container of ContainerType "1" with no
                                    ' child containers gets its own class, replacing any
                                    ' langdisabled variant.
                                    If tContainer.Properties("ContainerType").Value = "1" AndAlso tContainer.Containers.Count = 0 Then
                                        tCell.CssClass = "emptyPlaceholdertab"
                                    End If
                                End If

                                mTabBarTable.Rows(0).Cells.Add(tCell)

                            End If

                        End If

                    Next

                End If

                ' Blog buttons are added before the trailing spacer. When mContainers is Nothing
                ' outside a blog holder, the row keeps only the leading spacer.
                LoadBlogButtons()
                mTabBarTable.Rows(0).Cells.Add(New TableCell With {.CssClass = "emptytab", .Text = "&nbsp;"})

            End If
        End If
    End Sub

    ''' <summary>
    ''' Both the global "EnablePartProperty" setting and the container's own property must hold. The
    ''' property counts as true when it is "1" or "true" in any letter case.
    ''' </summary>
    Private Function IsShowPartLanguage(ByVal container As Container)
        Dim value As String = container.Properties("EnablePartProperty").Value
        Return UtilCommon.IsSettingTrue("EnablePartProperty") And (value.Equals("1") Or value.Equals("true", StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' A missing or non-numeric "lang" query value becomes 0. The result is True as soon as a
    ''' language with that id is unpublished, and False when none matches.
    ''' </summary>
    Private Function IsExistLangDisabled(ByVal tLang As Languages) As Boolean
        Dim LangId As Integer = 0
        If System.Web.HttpContext.Current.Request.QueryString("lang") IsNot Nothing Then
            Integer.TryParse(System.Web.HttpContext.Current.Request.QueryString("lang"), LangId)
        End If

        For Each lang As Language In tLang
            If lang.Publish = False And lang.Id = LangId Then
                Return True
            End If
        Next

        Return False
    End Function

    Private Sub GoBackAfterEditEntryOfContainerSet(ByVal levelChange As Integer)
        ' Non-delete case: the new path always keeps mLevel + levelChange entries.
        GoBackAfterEditEntryOfContainerSet(levelChange, False)
    End Sub
    ''' <param name="isDelete">
    ''' this flag is only for Delete, because it is diffient with new/modified record for path verstion
    ''' </param>
    Private Sub GoBackAfterEditEntryOfContainerSet(ByVal levelChange As Integer, ByVal isDelete As Boolean)
        Dim url As String = ""
        ' The current URL must carry a query string, since Substring(1) strips its leading "?".
        ' Every parameter except Path is kept as posted.
        Dim arrQueryString As Collections.Specialized.NameValueCollection = ParseQueryString(System.Web.HttpContext.Current.Request.Url.Query.Substring(1))

        ' Example with path "10-20-30", mLevel 2 and levelChange 1: for a delete, 2 + 1 equals the
        ' path length of 3, so Path becomes "10". Otherwise Path becomes "10-20-30".
        If (isDelete = True) Then
            'if this entry is deleted ,will not add this entry to path

            If mLevel + levelChange = mPathArray.Length Then
                'when add a new entry to container-set, after delete it ,will return to last record
                arrQueryString.Item("Path") = String.Join("-", mPathArray, 0, mLevel - levelChange)

            Else

                arrQueryString.Item("Path") = String.Join("-", mPathArray, 0, mLevel + levelChange)

            End If
        Else
            'new 
            arrQueryString.Item("Path") = String.Join("-", mPathArray, 0, mLevel + levelChange)
        End If

        url = System.Web.HttpContext.Current.Request.Url.AbsolutePath & "?" & arrQueryString.ToString()
        ' Passing True ends the current response right after the redirect is issued.
        System.Web.HttpContext.Current.Response.Redirect(url, True)
    End Sub

    Public Function GetRSSObjID(ByVal root_obj_id As Integer) As Integer

        Dim ret As Integer
        Dim oConn As SqlConnection = Nothing

        Try
            oConn = New SqlConnection(Utility.ConnString)
            oConn.Open()
            Dim params(1) As SqlParameter
            params(0) = New SqlParameter
            params(0).ParameterName = "@ObjID"
            params(0).Direction = ParameterDirection.Input
            params(0).SqlDbType = SqlDbType.Int
            params(0).Value = root_obj_id

            params(1) = New SqlParameter
            params(1).ParameterName = "@rssObjID"
            params(1).Direction = ParameterDirection.Output
            params(1).SqlDbType = SqlDbType.Int
            params(1).Value = -1

            Dim cmd As New SqlCommand
            cmd.CommandText = "udsp_CU_GetRSSObjectID"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Connection = oConn
            cmd.Parameters.AddRange(params)
            cmd.ExecuteNonQuery()

            Dim tmp As Integer = 0
            Int32.TryParse(cmd.Parameters(1).Value.ToString(), tmp)
            ret = tmp


        Catch ex As Exception
        Finally
            ' The connection is closed in Finally whenever it reached the Open state, on success
            ' or failure.
            If oConn IsNot Nothing AndAlso oConn.State = ConnectionState.Open Then
                oConn.Close()
            End If
            oConn = Nothing
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Returns a script defining hide_TxtAnswerInput. It uses jQuery to hide every .TxtAnswerInput
    ''' element while the given input is checked and shows them inline otherwise.
    ''' </summary>
    Private Function Script_HideValueInput() As String
        Dim sb As String

        sb = "<script>" _
            & "function hide_TxtAnswerInput(targetInput) { if($(targetInput).attr('checked') == true) { $('.TxtAnswerInput').css({display: 'none'}); } else { $('.TxtAnswerInput').css({display: 'inline'}); } }" _
            & "</script>"


        Return sb
    End Function

    ''' <summary>
    ''' The generated check_TxtInputValue fills an empty input with the default value, or with
    ''' "value_" plus a random 0–999 when no default exists. A non-empty value is compared with the
    ''' other elements sharing its class name. On the first duplicate it alerts, renames the value
    ''' to the other value plus "_" plus its index (for example "red_2"), and refocuses the input.
    ''' </summary>
    Private Function Script_CheckCaptionValueInput() As String
        Dim sb As New StringBuilder()
        sb.AppendLine("<script>")
        sb.AppendLine("function check_TxtInputValue(targetInput, defaultValue) { ")
        sb.AppendLine("     if (targetInput.value ==''){")
        sb.AppendLine("           if (defaultValue ==''){")
        sb.AppendLine("           var num = Math.floor(Math.random()*1000);")
        sb.AppendLine("           targetInput.value = 'value_' + num;")
        sb.AppendLine("           }")
        sb.AppendLine("           else {targetInput.value = defaultValue;}")
        sb.AppendLine("           return false;")
        sb.AppendLine("      }")
        sb.AppendLine("      else {")
        sb.AppendLine("           $('.' + targetInput.className).each(function(idx, elm){")
        sb.AppendLine(vbTab & "            if(targetInput != elm && targetInput.value == elm.value){")
        sb.AppendLine(vbTab & vbTab & "            alert('" & CULabelling.getString("DuplicateInputAlert") & ": ' + targetInput.value);")
        sb.AppendLine(vbTab & vbTab & "            targetInput.value = elm.value + '_' + idx;")
        sb.AppendLine(vbTab & vbTab & "            $(targetInput).focus();")
        sb.AppendLine(vbTab & vbTab & "            return false;")
        sb.AppendLine(vbTab & "            }")
        sb.AppendLine("          });")
        sb.AppendLine("     }")

        sb.AppendLine("}")
        sb.AppendLine("</script>")

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Looks only at the entry returned by Files(1), and only when Files has at least one entry.
    ''' True means that file is checked out.
    ''' </summary>
    Private Function HasContainerCheckedOutFile() As Boolean
        If Me.Container.Files.Count > 0 Then
            If Me.Container.Files(1).GetCubFile.IsCheckedOut Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the text after the last comma when a comma occurs after position 0. For example,
    ''' "1-2,3-4" gives "3-4", but ",5,6" is returned whole because its first comma is at index 0.
    ''' </summary>
    Private Function GetCleanPath() As String
        If mOpenPath.IndexOf(",") > 0 Then
            Return mOpenPath.Substring(mOpenPath.LastIndexOf(",") + 1)
        Else
            Return mOpenPath
        End If
    End Function

    ''' <summary>
    ''' Collects the ids of the container's parent Page objects into a comma-terminated list, such
    ''' as "12,34,". It passes that list with the current contact id and skips the call when there
    ''' are no parent pages.
    ''' </summary>
    Private Sub UpdateSearchIndex()
        Dim objectId As Integer = mContainer.Id
        Dim objs As Objects = mContainer.GetParentObjects(CUClass.Page)
        Dim tobj As Obj
        Dim strPages As String = ""
        For Each tobj In objs
            strPages &= String.Format("{0},", tobj.Id.ToString)
        Next

        If Not String.IsNullOrEmpty(strPages) Then
            Utility.UpdateSearchIndexPage(strPages, Identity.ContactId)
        End If
    End Sub


End Class
