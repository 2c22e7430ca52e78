Imports Rss

Public Class RSS
    Inherits Obj

    Private feed As RssFeed
    Private culture As System.Globalization.CultureInfo

    Public Sub New()
    End Sub


    ''' <summary>
    ''' Builds a fresh feed on every call, so property changes made between calls are picked up.
    ''' When pageFileName is not empty, it is added to each item link as a referrer query parameter.
    ''' </summary>
    Public Shadows Sub Write(ByVal stream As IO.Stream, Optional ByVal pageFileName As String = "")
        CreateFeed(pageFileName)
        Me.feed.Write(stream)
    End Sub

    ''' <summary>
    ''' Works like the stream overload, but the feed library writes to the named file.
    ''' </summary>
    Public Shadows Sub Write(ByVal filename As String, Optional ByVal pageFileName As String = "")
        CreateFeed(pageFileName)
        Me.feed.Write(filename)
    End Sub

    Private Sub CreateFeed(Optional ByVal pageFileName As String = "")
        Dim channel As New RssChannel

        ' The feed uses UTF-8 encoding and replaces any feed left from an earlier write.
        Me.feed = New RssFeed(System.Text.Encoding.UTF8)
        Me.feed.Channels.Add(channel)
        channel.Title = Me.Caption

        ' Without a Description property the caption is used. Both values go through
        ' EditorReplaceUmlaut with True, as every text written to the feed does.
        If (Me.Properties("Description").Value <> "") Then
            channel.Description = Utility.EditorReplaceUmlaut(Me.Properties("Description").Value, True)
        Else
            channel.Description = Utility.EditorReplaceUmlaut(Me.Caption, True)
        End If

        ' Link must be an absolute URI, because the Uri constructor throws on a relative value.
        ' Without a Link property, the web's LiveServer is used.
        If (Me.Properties("Link").Value <> "") Then
            channel.Link = New Uri(Me.Properties("Link").Value)
        Else
            channel.Link = New Uri(Me.Web.LiveServer)
        End If

        If (Me.Properties("ImageURL").Value <> "") Then
            channel.Image = New RssImage

            channel.Image.Title = Utility.EditorReplaceUmlaut(channel.Title, True)
            channel.Image.Link = channel.Link
            ' The image is only written when ImageURL is set. It always gets a fixed 88 by 31 size
            ' plus the channel's title and link.
            channel.Image.Height = 31
            channel.Image.Width = 88
            ' A value starting with http is taken as absolute. Any other value is appended to
            ' LiveServer and LivePath, so images/logo.gif becomes LiveServer & LivePath &
            ' images/logo.gif.
            If Me.Properties("ImageURL").Value.StartsWith("http") Then
                channel.Image.Url = New Uri(Me.Properties("ImageURL").Value)
            Else
                channel.Image.Url = New Uri(Me.Web.LiveServer & Me.Web.LivePath & Me.Properties("ImageURL").Value)
            End If
        End If

        channel.Copyright = Utility.EditorReplaceUmlaut(Me.Properties("Copyright").Value, True)
        channel.ManagingEditor = Utility.EditorReplaceUmlaut(Me.Properties("Author").Value, True)
        channel.Generator = "renmenex ContentUpdate V3.9.3 (www.renmenex.com)"

        ' LanguageCode 1, 2 and 3 map to fr-ch, it-ch and en-us. Any other code, 0 included, gives
        ' de-ch.
        Select Case Me.LanguageCode
            Case 1
                channel.Language = "fr-ch"
            Case 2
                channel.Language = "it-ch"
            Case 3
                channel.Language = "en-us"
            Case Else
                channel.Language = "de-ch"
        End Select

        channel.LastBuildDate = Now

        CreateItems(channel, pageFileName)

        ' An empty channel gets one placeholder item with a single-space title and description, so
        ' the written feed always has at least one item.
        If channel.Items.Count = 0 Then
            Dim item As New RssItem
            item.Title = " "
            item.Description = " "
            channel.Items.Add(item)
        End If
    End Sub

    ''' <summary>
    ''' Items come from the children of the first entry in Objects. pageFileName is only used for
    ''' the referrer parameter at the end of each item.
    ''' </summary>
    Private Sub CreateItems(ByVal channel As RssChannel, Optional ByVal pageFileName As String = "")

        Dim objChildObjects As Objects = Me.Objects(1).GetChildObjects(0)
        Dim objBuildObj As Obj
        Dim objItem As RssItem
        Dim objField As Field
        Dim i As Integer
        Dim arrItemDescription As String()
        Dim arrItemOutputCat As String()
        Dim strItemSeparator As String = ";"
        Dim chsep As Char() = strItemSeparator.ToCharArray
        Dim iCount As Integer = 0

        Try
            ' Item dates are parsed with a culture built from the first two letters of the active
            ' language name. If that fails, for example on a shorter name or an unknown code, the
            ' current culture is used instead.
            Me.culture = System.Globalization.CultureInfo.CreateSpecificCulture(Me.Languages.ActiveLanguage.Name.Substring(0, 2))
        Catch ex As Exception
            Me.culture = System.Globalization.CultureInfo.CurrentCulture
        End Try

        ''''''''''''''''''''
        'Sortierweichenteil
        ''''''''''''''''''''
        ' Sort-Timestamp als key, diente dazu die ganze collection in eine Dictionary abzufüllen um sie darin sortiert zu haben, ohne die rss-channel manipulieren zu müssen (was nicht geht)
        Dim dSorter As New System.Collections.Generic.SortedDictionary(Of Long, RssItem)
        Dim bWriteItem As Boolean = False
        Dim bSortByCategory As Boolean = False
        Dim sCategoryName As String = "", sCategoryValue As String = ""
        ' A non-empty itemCategory turns on filtering: only children whose field named
        ' sCategoryName equals sCategoryValue become items.
        If Me.Properties("itemCategory").Value <> "" Then
            bSortByCategory = True
            ' The value is split on #. With fewer than two parts the filter stays on, but the name
            ' and the value both stay empty.
            Dim arrCategory() As String = Me.Properties("itemCategory").Value.Split("#"c)
            If arrCategory.Length >= 2 Then
                Dim iCategoryName As Integer, iCategoryValue As Integer
                Dim oCategory As New Obj
                Dim bCategoryIsMC As Boolean = False
                'categoryName will always be in id#fieldname syntax provided by editor
                If Integer.TryParse(arrCategory(0), iCategoryName) Then
                    ' The first part is an object id, and that object's ObjName is the name of the
                    ' field to compare.
                    oCategory.Load(iCategoryName)
                    sCategoryName = oCategory.ObjName
                    'check if the category object is a field52 MC
                    ' (get options of the category object (in a MC the options property contains the id of the sourceObj))
                    Dim iCatCode As Integer = 0
                    If Integer.TryParse(oCategory.Properties("Options").Value, iCatCode) Then
                        Dim oCatOptions As New Obj
                        oCatOptions.Load(iCatCode)
                        If oCatOptions.ClassId = 7 Then ' check if the options object is a MC_Sources object
                            ' yes! it is a MultiChoice
                            bCategoryIsMC = True
                        End If
                    End If
                End If
                'get the fieldvalue, if the category is such a MC, objectlink is stored in property value
                If Integer.TryParse(arrCategory(1), iCategoryValue) And bCategoryIsMC Then
                    ' For a multi-choice category, the second part is an object id and the value
                    ' compared is that object's Value property. Otherwise the second part is
                    ' compared as plain text.
                    Dim oCatObject As New Obj
                    oCatObject.Load(iCategoryValue)
                    sCategoryValue = oCatObject.Properties("Value").Value
                Else
                    ' if field is not a MC, its value is stored as field-value
                    sCategoryValue = arrCategory(1)
                End If
            End If
        End If
        ''''''''''''''''''''
        ' Ende Sortierweiche
        ''''''''''''''''''''

        For Each objBuildObj In objChildObjects
            ' Children with ContainerType 1 are skipped entirely.
            If objBuildObj.Properties("ContainerType").Value = "1" Then
                'do nothing
            Else
                ' Only the first parent relation is checked. It must not be a Master relation and
                ' must be Published.
                If (objBuildObj.ParentRelations(1).RelationType <> RelationType.Master) And objBuildObj.ParentRelations(1).Status = RelationStatus.Published Then
                    bWriteItem = False

                    ' bWriteItem is reset for each child. Without a category filter, every child
                    ' that reaches this point is written.
                    If bSortByCategory = False Then 'Immediately write obj to rss
                        bWriteItem = True
                    ElseIf bSortByCategory = True And (objBuildObj.Fields(sCategoryName).Value = sCategoryValue) Then
                        bWriteItem = True
                    End If

                    If bWriteItem Then
                        objItem = New RssItem
                        ' When itemTitle is not set, objField is replaced below by the field
                        ' chosen as the title. The description loop later skips the field with
                        ' that Id.
                        objField = New Field

                        ' A configured itemTitle names the item field to use, and that field is
                        ' used even when its value is empty.
                        If (Me.Properties("itemTitle").Value <> "") Then
                            objItem.Title &= Utility.EditorReplaceUmlaut(objBuildObj.Fields(Me.Properties("itemTitle").Value).Value, True)
                        Else
                            ' Without itemTitle the title field is Titel, then Title, then the
                            ' first field. If the chosen field is empty, the child's caption is
                            ' used.
                            If objBuildObj.Fields("Titel").Value <> "" Then
                                objField = objBuildObj.Fields("Titel")
                            ElseIf objBuildObj.Fields("Title").Value <> "" Then
                                objField = objBuildObj.Fields("Title")
                            Else
                                If objBuildObj.Fields.Count > 0 Then
                                    objField = objBuildObj.Fields(1)
                                End If
                            End If
                            If objField.Value <> "" Then
                                objItem.Title = Utility.EditorReplaceUmlaut(objField.Value, True)
                            Else
                                objItem.Title = Utility.EditorReplaceUmlaut(objBuildObj.Caption, True)
                            End If
                        End If

                        ' With itemLink set, the link is the child's link of that name, then the
                        ' feed's Link property, then the first Page's absolute link, then the
                        ' first parent page's link. Without itemLink the first step is skipped. If
                        ' no step applies, Link stays unset.
                        If (Me.Properties("itemLink").Value <> "") Then
                            If (objBuildObj.Links(Me.Properties("itemLink").Value).Url <> "") Then
                                objItem.Link = buildUri(objBuildObj.Links(Me.Properties("itemLink").Value).Url)
                            ElseIf (Me.Properties("Link").Value <> "") Then
                                objItem.Link = buildUri(Me.Properties("Link").Value)
                            Else
                                ' Pages is checked before ParentPages. In both branches the page's
                                ' Web is set to this feed's Web before AbsoluteLink is read.
                                If objBuildObj.Pages.Count <> 0 Then
                                    'Page object
                                    objBuildObj.Pages(1).Web = Me.Web
                                    objItem.Link = New Uri(objBuildObj.Pages(1).AbsoluteLink)
                                Else
                                    If objBuildObj.ParentPages.Count <> 0 Then
                                        'Obj object
                                        objBuildObj.ParentPages(1).Web = Me.Web
                                        objItem.Link = New Uri(objBuildObj.ParentPages(1).AbsoluteLink)
                                    End If
                                End If
                            End If
                        Else
                            If (Me.Properties("Link").Value <> "") Then
                                objItem.Link = buildUri(Me.Properties("Link").Value)
                            Else
                                If objBuildObj.Pages.Count <> 0 Then
                                    'Page object
                                    objBuildObj.Pages(1).Web = Me.Web
                                    objItem.Link = New Uri(objBuildObj.Pages(1).AbsoluteLink)
                                Else
                                    If objBuildObj.ParentPages.Count <> 0 Then
                                        'Obj object
                                        objBuildObj.ParentPages(1).Web = Me.Web
                                        objItem.Link = New Uri(objBuildObj.ParentPages(1).AbsoluteLink)
                                    End If
                                End If
                            End If
                        End If

                        ' The description is built as a run of HTML paragraphs, each one prefixed
                        ' by a space.
                        objItem.Description = ""
                        'komma-trennung für mehrere itemDescription-Felder
                        If (Me.Properties("itemDescription").Value <> "") Then
                            ' itemDescription lists member names separated by ;. Each name is
                            ' resolved with FindObj and rendered by class: an image as its tag, a
                            ' file as an anchor to Src labelled with FileName, a link as its tag,
                            ' and anything else as the escaped value of a text field. Empty
                            ' images, files and links are left out, but an empty text field still
                            ' adds an empty paragraph.
                            arrItemDescription = Me.Properties("itemDescription").Value.Split(chsep)
                            For i = 0 To arrItemDescription.Length - 1
                                Select Case (objBuildObj.FindObj(arrItemDescription(i)).ClassId)
                                    Case CUClass.Image
                                        If (objBuildObj.Images(arrItemDescription(i)).Tag <> "") Then
                                            'Image
                                            Dim bild As Image = objBuildObj.Images(arrItemDescription(i))
                                            bild.Preview = Me.Preview
                                            objItem.Description &= " <p>" & bild.Tag & "</p>"
                                        End If
                                    Case CUClass.File
                                        If (objBuildObj.Files(arrItemDescription(i)).FileName <> "") Then
                                            'PDF
                                            objItem.Description &= " <p><a href=""" & objBuildObj.Files(arrItemDescription(i)).Src & """>" & objBuildObj.Files(arrItemDescription(i)).FileName & "</a></p>"
                                        End If
                                    Case CUClass.Link
                                        'mailadress
                                        If (objBuildObj.Links(arrItemDescription(i)).Properties("Value").Value <> "") Then
                                            objItem.Description &= " <p>" & objBuildObj.Links(arrItemDescription(i)).Tag & "</p>"
                                        End If
                                    Case Else
                                        'Textfield
                                        objItem.Description &= " <p>" & Utility.EditorReplaceUmlaut(objBuildObj.Fields(arrItemDescription(i)).Value, True) & "</p>"
                                End Select
                            Next
                        Else
                            ' Without itemDescription, every field except the one chosen as the
                            ' title is added, in field order.
                            For Each objDescField As Field In objBuildObj.Fields
                                If objDescField.Id <> objField.Id Then
                                    objItem.Description &= " <p>" & Utility.EditorReplaceUmlaut(objDescField.Value, True) & "</p>"
                                End If
                            Next
                        End If

                        ' The author is the named item field when itemAuthor is set and that field
                        ' is non-empty. Otherwise it is the feed's author property.
                        If (Me.Properties("itemAuthor").Value <> "") Then
                            If (objBuildObj.Fields(Me.Properties("itemAuthor").Value).Value <> "") Then
                                objItem.Author = Utility.EditorReplaceUmlaut(objBuildObj.Fields(Me.Properties("itemAuthor").Value).Value, True)
                            Else
                                objItem.Author = Utility.EditorReplaceUmlaut(Me.Properties("author").Value, True)
                            End If
                        Else
                            objItem.Author = Utility.EditorReplaceUmlaut(Me.Properties("author").Value, True)
                        End If

                        ' Each ;-separated name in ItemOutputCategory adds one category named by
                        ' that field's value, even when the value is empty.
                        If (Me.Properties("ItemOutputCategory").Value <> "") Then
                            'komma-trennung für mehrere itemDescription-Felder
                            arrItemOutputCat = Me.Properties("ItemOutputCategory").Value.Split(chsep)
                            For i = 0 To arrItemOutputCat.Length - 1
                                Dim rssCat As New RssCategory()
                                rssCat.Name = Utility.EditorReplaceUmlaut(objBuildObj.Fields(arrItemOutputCat(i)).Value, True)
                                objItem.Categories.Add(rssCat)
                            Next
                        End If

                        ' With itemDate set, the date comes from the named date field, or failing
                        ' that from a text field of the same name, parsed with the culture chosen
                        ' above. If neither holds a parsable date, the child is reloaded and its
                        ' ModifiedDate is used. These items go into dSorter instead of straight
                        ' into the channel.
                        If (Me.Properties("itemDate").Value <> "") Then
                            Dim datTmp As Date = Nothing
                            'Try to parse Field-Value as date, if parsing not possible read from db
                            If (objBuildObj.DateFields(Me.Properties("itemDate").Value).Value <> "") Then
                                If Date.TryParse(objBuildObj.DateFields(Me.Properties("itemDate").Value).Value, culture, System.Globalization.DateTimeStyles.None, datTmp) Then
                                    objItem.PubDate = datTmp
                                Else
                                    objBuildObj.Load(objBuildObj.Id)
                                    objItem.PubDate = objBuildObj.ModifiedDate
                                End If
                            ElseIf (objBuildObj.Fields(Me.Properties("itemDate").Value).Value <> "") Then
                                If Date.TryParse(objBuildObj.Fields(Me.Properties("itemDate").Value).Value, culture, System.Globalization.DateTimeStyles.None, datTmp) Then
                                    objItem.PubDate = datTmp
                                Else
                                    objBuildObj.Load(objBuildObj.Id)
                                    objItem.PubDate = objBuildObj.ModifiedDate
                                End If
                            Else
                                objBuildObj.Load(objBuildObj.Id)
                                objItem.PubDate = objBuildObj.ModifiedDate

                            End If

                            ' Items with equal dates would collide on the key, so the key moves up
                            ' one tick until it is free. Three items at the same instant T get
                            ' keys T, T+1 and T+2 and keep the order in which the children were
                            ' read.
                            Dim iSortKey As Long = objItem.PubDate.Ticks
                            While True
                                If Not dSorter.ContainsKey(iSortKey) Then
                                    dSorter.Add(iSortKey, objItem)
                                    Exit While
                                Else
                                    iSortKey += 1
                                End If
                            End While

                        Else
                            ' Without itemDate, the item date is always the reloaded ModifiedDate
                            ' and items are added in child order.
                            objBuildObj.Load(objBuildObj.Id)
                            objItem.PubDate = objBuildObj.ModifiedDate

                            channel.Items.Add(objItem)
                        End If

                        ' add pagefilename to link as referrer
                        If (Not String.IsNullOrEmpty(objItem.Link.AbsoluteUri) AndAlso Not String.IsNullOrEmpty(pageFileName)) Then
                            ' The referrer is appended with ? when the link has no query and with
                            ' & when it already has one. pageFileName is URI-escaped first.
                            objItem.Link = New Uri(String.Format("{0}{1}referrer={2}", objItem.Link.AbsoluteUri, IIf(String.IsNullOrEmpty(objItem.Link.Query), "?", "&"), Uri.EscapeDataString(pageFileName)))
                        End If
                    End If
                End If
            End If
        Next

        ' dSorter is only filled when itemDate is set, and in that case no item was added to the
        ' channel directly. Walking the keys in ascending order and inserting each item at index 0
        ' puts the newest first: keys 1, 2, 3 end up in the order 3, 2, 1.
        If dSorter.Count > 0 Then ' wenn sortierweiche auch aktiv ist, kann das neu erstellte rss-feed noch nicht leer sein
            For Each item As KeyValuePair(Of Long, RssItem) In dSorter
                ' (Achtung, Macke: weil channel.items offensichtlich eine CollectionBase ist, werden die Items jetzt in Pub-Date absteigender Reihenfolge angehangen,
                ' Add fügt zwar immer am Index 0 ein, sodass es einer Ascending Order gleichkommt, aber die Insertion hintereinander von oben nach unten verhält sich umgekehrt zur Einfügenreihenfolge 
                channel.Items.Insert(0, item.Value)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Empty input returns Nothing. Values starting with "http:" or "https:" are used as given; all others are
    ''' appended to LiveServer &amp; LivePath.
    ''' </summary>
    Private Function buildUri(ByVal s As String) As Uri
        If (s <> "") Then
            If s.StartsWith("http:") OrElse s.StartsWith("https:") Then
                Return New Uri(s)
            Else
                Return New Uri(Me.Web.LiveServer & Me.Web.LivePath & s)
            End If
        End If
        Return Nothing
    End Function

End Class
