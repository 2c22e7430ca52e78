Option Strict Off
Option Explicit On 

Imports System.Text
Imports System.Text.RegularExpressions
Imports Renmenex.Labelling
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports edtFTPnet
Imports Renmenex.MessageHandler
Imports Ionic.Zip
''' <summary>
''' Field is an Obj whose text is kept in its "Value" property. The "wysiwyg" property selects the
''' control and the processing path: blank means a plain text field, "2" a checkbox, "3" a
''' drop-down, and "1", "4", "5" and "6" the HTML editors. The "HTMLTextPossible" property, when
''' "1", routes reads and writes through the KeepCode paths instead.
''' </summary>
Public Class Field
    Inherits Obj
    ''' <summary>
    ''' Scratch buffer shared by Value, LinkText and getFieldText. Value's getter clears it after
    ''' each read, so every read rebuilds the text from the stored property. A non-empty buffer, for
    ''' example one left by the setter or by LinkText, is reused instead of reloading.
    ''' </summary>
    Private mValue As String
    ''' <summary>
    ''' CUProperty instance reused by MaskBox for checkbox fields; each use reloads it for this
    ''' field's Id and language.
    ''' </summary>
    Dim Prop As New CUProperty
    Private _mParentPageObjects As Pages
    Private mParentContainer As Container
    Sub New()
        MyBase.New()
    End Sub

#Region "Freigabe der Daten"
    ''' <summary>
    ''' Clears the text buffer before the base class releases its own data.
    ''' </summary>
    Public Overrides Sub Unload()
        mValue = ""
        MyBase.Unload()
    End Sub
#End Region


   
    Public Property ParentPageObjects() As Pages

        Get
            Return _mParentPageObjects
        End Get
        Set(ByVal value As Pages)
            _mParentPageObjects = value
        End Set


    End Property

    Public Property ParentContainer() As Container
        Get
            Return mParentContainer
        End Get
        Set(ByVal value As Container)
            mParentContainer = value
        End Set
    End Property

    ''' <summary>
    ''' The text is read from the stored properties and then shaped for the current output. The
    ''' output can be page, edit mode, mail or plain-text mail. An edit icon linking to
    ''' PathInfo.EditPath is appended when EditMode is on.
    ''' </summary>
    Public Property Value() As String
        Get

            'If the old WYSIWYG editor. return value without encoding

            If (Me.Properties("HTMLTextPossible").Value.Equals("1")) Then
                'need to process the field text and possible errors nmight be return during the process
                If mValue = "" Then
                    ' Uses the HTML-aware loader. For wysiwyg "5" and "6" it cleans internal link
                    ' data and fills in [langid], but does not call EditorEmailEncrypt the way the
                    ' plain loader does.
                    getFieldText(True)

                    If (EditMode) Then
                        mValue = mValue & String.Format("<a href=""{0}"" target=""edit"" ><img src=""{1}/contentupdate/tool/img/cu.gif"" border=""0"" alt="""" /></a>", Me.PathInfo.EditPath, Me.Web.TemplateServer) 'edit icon
                    End If
                End If
                ' KeepCode_SafeOutput runs on every read in this branch, including a buffer left
                ' over from a previous set.
                mValue = UtilWysiwyg.KeepCode_SafeOutput(mValue)
                If Me.IsMail Then 'for mail, some stripping is being done in the Delivery.vb class, so here we remove the where we don't need anymore
                    ' Mail output turns paragraphs into double line breaks, for example
                    ' "<p>A</p><p>B</p>" becomes "A<br/> <br/> B" with the trailing breaks
                    ' dropped.
                    mValue = ParagraphToBreak(mValue)
                End If
            Else
                If mValue = "" Then
                    ' The parameterless loader applies EditorEmailEncrypt for non-mail output in
                    ' every editor case.
                    getFieldText()
                    If (EditMode) Then
                        mValue = mValue & String.Format("<a href=""{0}"" target=""edit"" ><img src=""{1}/contentupdate/tool/img/cu.gif"" border=""0"" alt="""" /></a>", Me.PathInfo.EditPath, Me.Web.TemplateServer) 'edit icon
                    End If
                End If


                If (Me.HtmlEncode) Then
                    mValue = Utility.EncodeToHtml(mValue)
                End If

                If Me.IsMail Then
                    mValue = ParagraphToBreak(mValue)
                End If
                ''if text field

                If Me.Properties("wysiwyg").Value = "" Then
                    mValue = Utility.NewlineToHtmlBreak(mValue)
                End If

                'Replacing with regular space character
                Dim c As Char = Chr(160)
                ' Chr(160) is not a regex metacharacter, so this pattern matches the non-breaking
                ' space literally.
                Dim patr As New Regex(c)
                mValue = patr.Replace(mValue, " ")

                If Me.IsMail Then
                    ' The plain-text mail conversion runs only for editor fields. The order
                    ' matters: rules, links and lists are flattened while their tags still exist,
                    ' and only then are breaks turned into newlines and the remaining tags
                    ' stripped.
                    If Me.IsPlaintext AndAlso Me.Properties("wysiwyg").Value <> "" Then

                        mValue = UtilWysiwyg.HRToNewline(mValue)
                        mValue = UtilWysiwyg.LinkToPlainText(mValue)
                        mValue = UtilWysiwyg.ListToPlaintext(Delivery.RemoveTags(mValue))
                        mValue = UtilWysiwyg.BreakToNewline(mValue)
                        mValue = UtilWysiwyg.TrimStartSpace(mValue)
                        mValue = UtilWysiwyg.StripHTMLTag(mValue)
                        mValue = Utility.EditorReplaceUmlaut(mValue, True)
                        mValue = mValue.Replace("&gt;", ">").Replace("&nbsp;", " ").Replace("&quot;", """")
                        ' The character limit is applied last, to the fully converted text.
                        mValue = UtilCommon.LimitCharacterForPlainTextEmail(mValue)
                    End If
                End If
            End If

            ' The result is copied before the buffer is reset, so the next read starts from the
            ' stored property again.
            Dim result As String = mValue
            mValue = ""
            Return result


        End Get
        Set(ByVal Value As String)
            ' For the HTML-capable editor the incoming text only has its umlauts converted and is
            ' passed through KeepCode. None of the cleaning in the other branch applies.
            If Me.Properties("HTMLTextPossible").Value.Equals("1") Then 'keep the html code if the new html text editor is used
                ' Apostrophes are swapped for this marker before EditorReplaceUmlaut and restored
                ' afterwards, so that call leaves them as they were.
                Dim ReplaceBackSlash As String = "aa-ReverT-thIs-vAluE-ZZ"
                Dim n_value As String = Value
                n_value = n_value.Replace("'", ReplaceBackSlash)
                n_value = Utility.EditorReplaceUmlaut(n_value)
                n_value = n_value.Replace(ReplaceBackSlash, "'")
                n_value = UtilWysiwyg.KeepCode(n_value)
                mValue = n_value
            Else
                ' Editors "4" and "6" may receive plain text. In that case invalid characters are
                ' encoded and newlines become breaks before the ampersand fix below.
                If (Me.Properties("wysiwyg").Value = "4" Or Me.Properties("wysiwyg").Value = "6") Then

                    'for cases when old value has <br />, because in the new html editor <br /> are not convert to new line '"\r\n" in the database
                    'if the user just want to modify some other area of the existing value and not the caption as a whole so he does not delete the <br />
                    'from the database
                    If (Utility.IsPlainText(value)) Then
                        value = UtilWysiwyg.ReserveTags_EncodeInvalids(value)
                        value = Utility.NewlineToBreak(value)
                    End If
                    ' Escapes only ampersands that do not already start an entity. For example "A
                    ' & B &amp; C" becomes "A &amp; B &amp; C".
                    Dim ampPattern As New System.Text.RegularExpressions.Regex("&(?![a-zA-Z0-9#]+;)", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                    value = ampPattern.Replace(value, "&amp;")
                End If

                ' Closes an unbalanced leading paragraph for editors "5" and "6", for example
                ' "<p>A<p>B" becomes "<p>A<p>B </p>".
                If Me.Properties("wysiwyg").Value = "5" Or Me.Properties("wysiwyg").Value = "6" Then
                    value = AddParagraphEndTag(value)
                End If

                'Replace the flag which used to check if the anchor is created by the editor and not by the end-user (See JavaScript Function AddLink and UseLinkToUseForEmbeddedLink on the client)
                'to prevent the flag been added into the database in case link data is wrongly saved by end-user
                Dim regexHrefInAnchor As New Regex("temp_href=""[^""]*""")
                ' The quoted attribute is removed first. The second pattern then removes any bare
                ' "temp_href" left without a quoted value.
                value = regexHrefInAnchor.Replace(value, "")
                Dim regexTempHrefInAnchor As New Regex("temp_href")
                value = regexTempHrefInAnchor.Replace(value, "")

                ' From here on the text lives in mValue; the steps that follow work on the cleaned
                ' copy, not on the argument.
                mValue = Utility.EditorClean(value)

                mValue = Utility.ReverseUmlautForHrefAttr(mValue)

                mValue = Utility.DecodeHTMLForHrefAttr(mValue) '<code>....</code> tag already convert to &lt;%...%&gt;

                ' Restores the encoded server-script markers, for example "<code>x</code>" is
                ' stored as "&lt;%x%&gt;".
                mValue = mValue.Replace("<code>", "&lt;%").Replace("</code>", "%&gt;") 'encoded back the dot net script
                mValue = UtilWysiwyg.StandardizedTags(mValue)
                'htmlEncode the whole text and show code more efficiently 

                If ClassId = CUClass.Field And Me.Properties("wysiwyg").Value = Nothing Then
                    ' Only a plain Field with no wysiwyg setting has its special characters
                    ' converted to entities.
                    mValue = UtilCommon.ConvertSpecialCharacterToHtmlEntites(mValue, False)
                End If

            End If
            ' Applies to both branches: the URL-encoded tilde marker "[%7E]" is stored as "~".
            mValue = mValue.Replace("[%7E]", "~")

            ' Editors "1" and "5" are wrapped whenever AllowAddingPTag allows it. Editors "4" and
            ' "6" are wrapped only when the cleaned text is non-empty.
            If Me.Properties("wysiwyg").Value.Equals("1") Or (Me.Properties("wysiwyg").Value.Equals("4") And Not String.IsNullOrEmpty(mValue)) Or Me.Properties("wysiwyg").Value.Equals("5") Or (Me.Properties("wysiwyg").Value.Equals("6") And Not String.IsNullOrEmpty(mValue)) Then
                ' AllowAddingPTag judges the argument as it stands after the edits above, not the
                ' cleaned mValue. It refuses empty text and any text that already holds a p, ol or
                ' ul block.
                If AllowAddingPTag(value) Then
                    mValue = "<p>" & mValue & "</p>"
                End If
            End If

            ' Paragraphs holding only spaces, &nbsp; or breaks collapse to one placeholder
            ' paragraph. For example "<p> <br/></p>" becomes "<p>&nbsp;</p>".
            Dim rgx As New Regex("<p>(&nbsp;|<br/>|<br>|<br />|[ ])+</p>", RegexOptions.IgnoreCase)
            mValue = rgx.Replace(mValue, "<p>&nbsp;</p>")


            'MUST repeat the assignment to invoke Set Properties change
            Me.Properties("Value").ParentContainer = Me.ParentContainer
            ' The buffer is not cleared here, so a Value read right after a set reuses the
            ' just-set text instead of reloading it.
            Me.Properties("Value").Value = mValue
        End Set
    End Property

    ''' <summary>
    ''' Replaces only the first occurrence, for example ("a-b-b", "b", "c") gives "a-c-b". An empty
    ''' search string is found at index 0, so the replacement is prepended.
    ''' </summary>
    Private Function ReplaceFirst(ByVal text As String, ByVal search As String, ByVal replace As String) As String
        Dim pos As Integer = text.IndexOf(search)
        If pos < 0 Then
            Return text
        End If
        Return text.Substring(0, pos) & replace & text.Substring(pos + search.Length)
    End Function

    Private Function AllowAddingPTag(ByVal mValue As String) As Boolean
        If (String.IsNullOrEmpty(mValue)) Then
            Return False
        End If

        ' The lazy patterns need an opening tag with a matching close somewhere after it; an
        ' unclosed "<p>" alone does not count as a match.
        Dim pRtn As Match = System.Text.RegularExpressions.Regex.Match(mValue, "<p(.*?)>([\w\W]*?)</p>", RegexOptions.IgnoreCase)
        Dim olRtn As Match = System.Text.RegularExpressions.Regex.Match(mValue, "<ol(.*?)>([\w\W]*?)</ol>", RegexOptions.IgnoreCase)
        Dim tRtn As Match = System.Text.RegularExpressions.Regex.Match(mValue, "<ul(.*?)>([\w\W]*?)</ul>", RegexOptions.IgnoreCase)

        If pRtn.Success Or olRtn.Success Or tRtn.Success Then
            Return False
        End If
        Return True
    End Function


    ''' <summary>
    ''' Loads the text like Value does but applies no encoding. Unlike Value, it leaves mValue
    ''' filled after reading. The edit-icon markup opens with a closing &lt;/a&gt; tag ahead of its
    ''' own anchor.
    ''' </summary>
    Public ReadOnly Property LinkText() As String
        Get
            If mValue = "" Then
                getFieldText()
                If (EditMode) Then
                    mValue = mValue & "</a><a href=""" & Me.PathInfo.EditPath & """ target=""edit"" ><img src=""" & Me.Web.TemplateServer & "/contentupdate/tool/img/cu.gif"" border=0 /></a>" 'edit icon
                End If
            End If
            ' Appending "" turns a Nothing buffer into an empty string.
            Return mValue & ""
        End Get

    End Property

    ''' <summary>
    ''' Fills mValue from the stored properties according to the wysiwyg type. Non-mail output of
    ''' editor and plain fields goes through EditorEmailEncrypt; the editor cases pass True as the
    ''' last argument and plain fields pass False.
    ''' </summary>
    Private Sub getFieldText()

        Select Case Me.Properties("wysiwyg").Value
            Case "1"
                mValue = Me.Properties("value").LongValue
                If Not (Me.IsMail) Then
                    mValue = UtilWysiwyg.EditorEmailEncrypt(mValue, False, True)
                End If


            Case "4"
                mValue = Me.Properties("value").LongValue
                If Not (Me.IsMail) Then
                    mValue = UtilWysiwyg.EditorEmailEncrypt(mValue, False, True)
                End If

            Case "5"
                ' Editors "5" and "6" resolve internal link data for the preview state and
                ' language, then substitute the language code for [langid]. Ampersands in links
                ' are adjusted last.
                mValue = UtilWysiwyg.EditorCleanInternalLinkData(Me.Properties("value").LongValue, Me.Preview, Me.LanguageCode)
                mValue = mValue.Replace("[langid]", LanguageCode.ToString)
                If Not (Me.IsMail) Then
                    mValue = UtilWysiwyg.EditorEmailEncrypt(mValue, False, True)
                End If
                mValue = UtilWysiwyg.ReplaceAmpInLink(mValue)

            Case "6"
                mValue = Me.Properties("value").LongValue
                mValue = UtilWysiwyg.EditorCleanInternalLinkData(mValue, Me.Preview, Me.LanguageCode)
                mValue = mValue.Replace("[langid]", LanguageCode.ToString)
                If Not (Me.IsMail) Then
                    mValue = UtilWysiwyg.EditorEmailEncrypt(mValue, False, True)
                End If
                mValue = UtilWysiwyg.ReplaceAmpInLink(mValue)
            Case "2"
                mValue = Me.Properties("Value").Value
                ' A checkbox stored as "-1" or "" is unchecked and shows nothing. Any other stored
                ' value shows the text from "Options".
                If Not (mValue = "-1") And Not (mValue = "") Then
                    mValue = Me.Properties("Options").Value
                Else
                    mValue = ""
                End If

            Case "3"
                ' Inhalt des letzten (höchsten) freien Feld (2) des Containers mit gleicher ReferenceID
                Dim lfield As New CUProperty
                Dim mDelim As String
                Dim i, j As Integer

                lfield.Language = LanguageCode
                ' The selected entry is read from the field's stored property for the current
                ' language. An empty selection leaves mValue empty.
                lfield.Load(Me.Id, 1, LanguageCode)
                mValue = lfield.Value
                If Not (mValue = "") Then
                    mDelim = Me.Properties("Options").Value
                    ' Options in the "#" format map keys to captions. For example, with Options
                    ' "1#Red;2#Blue;" and stored value "2", "2#" is found at position 7, Mid from
                    ' 9 gives "Blue;", and cutting at ";" leaves "Blue".
                    If InStr(mDelim, "#") > 0 Then
                        i = InStr(mDelim, mValue & "#")
                        If i > 0 Then
                            mValue = Mid(mDelim, i + Len(mValue) + 1)
                            j = InStr(mValue, ";")
                            If j > 0 Then mValue = Left(mValue, j - 1)
                        End If
                    Else
                        ' Otherwise the stored value is an object id. A field yields its raw text
                        ' and a page yields its link. If loading fails, for example on a
                        ' non-numeric id, the error is logged and mValue keeps the stored id
                        ' string.
                        Try
                            Dim tmpObj As New Field
                            tmpObj.Load(CInt(mValue))
                            tmpObj.LanguageCode = (LanguageCode)

                            If tmpObj.ClassId = CUClass.Field Then
                                mValue = tmpObj.RawText()
                            ElseIf tmpObj.ClassId = CUClass.Page Then
                                Dim pag As New Page
                                pag.Load(tmpObj.Id)
                                mValue = pag.Link
                                pag = Nothing
                            End If
                            tmpObj = Nothing
                        Catch Ex As Exception
                            Utility.WriteApplicationLog(Ex.Message)
                        End Try
                    End If
                End If

            ' Plain text fields and any unlisted type return the stored long value unchanged,
            ' apart from the email step for non-mail output.
            Case Else
                mValue = Me.Properties("value").LongValue

                If Not (Me.IsMail) Then
                    mValue = UtilWysiwyg.EditorEmailEncrypt(mValue, False, False)
                End If


        End Select
    End Sub
    ''' <summary>
    ''' HTML-aware loader used when HTMLTextPossible is "1". With allowHTML False it simply
    ''' delegates to the plain loader. It never applies EditorEmailEncrypt or ReplaceAmpInLink.
    ''' </summary>
    Private Sub getFieldText(ByVal allowHTML As Boolean)
        If Not allowHTML Then
            getFieldText()
            Return
        End If
        Select Case Me.Properties("wysiwyg").Value
            Case "5"
                mValue = UtilWysiwyg.EditorCleanInternalLinkData(Me.Properties("value").LongValue, Me.Preview, Me.LanguageCode)
                mValue = mValue.Replace("[langid]", LanguageCode.ToString)

            Case "6"
                ' Editor "6" converts stored newlines to breaks before the link cleaning, unlike
                ' editor "5".
                mValue = Utility.NewlineToBreak(Me.Properties("value").LongValue)
                mValue = UtilWysiwyg.EditorCleanInternalLinkData(mValue, Me.Preview, Me.LanguageCode)
                mValue = mValue.Replace("[langid]", LanguageCode.ToString)

            Case "2"
                mValue = Me.Properties("Value").Value
                If Not (mValue = "-1") And Not (mValue = "") Then
                    mValue = Me.Properties("Options").Value
                Else
                    mValue = ""
                End If

            Case "3"
                ' Inhalt des letzten (höchsten) freien Feld (2) des Containers mit gleicher ReferenceID
                Dim lfield As New CUProperty
                Dim mDelim As String
                Dim i, j As Integer

                lfield.Language = LanguageCode
                lfield.Load(Me.Id, 1, LanguageCode)
                mValue = lfield.Value
                If Not (mValue = "") Then
                    mDelim = Me.Properties("Options").Value
                    If InStr(mDelim, "#") > 0 Then
                        i = InStr(mDelim, mValue & "#")
                        If i > 0 Then
                            mValue = Mid(mDelim, i + Len(mValue) + 1)
                            j = InStr(mValue, ";")
                            If j > 0 Then mValue = Left(mValue, j - 1)
                        End If
                    Else
                        Try
                            Dim tmpObj As New Field
                            tmpObj.Load(CInt(mValue))
                            tmpObj.LanguageCode = (LanguageCode)

                            If tmpObj.ClassId = CUClass.Field Then
                                mValue = tmpObj.RawText()
                            ElseIf tmpObj.ClassId = CUClass.Page Then
                                Dim pag As New Page
                                pag.Load(tmpObj.Id)
                                mValue = pag.Link
                                pag = Nothing
                            End If
                            tmpObj = Nothing

                        Catch Ex As Exception
                            Utility.WriteApplicationLog(Ex.Message)
                        End Try
                    End If
                End If
            ' Editors "1" and "4" fall through here and return the stored text untouched.
            Case Else
                mValue = Me.Properties("value").LongValue
        End Select

    End Sub

    Overridable Function MaskBox(ByVal containerId As Integer) As String
        Return MaskBox(containerId, "")
    End Function
    Overridable Function MaskBox() As String
        Return MaskBox(0, "")
    End Function
    Overridable Function MaskBox(ByVal name As String) As String
        Return MaskBox(0, name)
    End Function

    ''' <summary>
    ''' Builds the edit control for this field. An explicit name is used as given and starts
    ''' enabled. Otherwise the name is "Id" plus the field id, or "CT" plus the container id plus
    ''' "XId" plus the field id; for example container 7 and field 42 give "CT7XId42".
    ''' </summary>
    Overridable Function MaskBox(ByVal containerId As Integer, ByVal name As String) As String
        Dim sel As Boolean
        Dim FieldName As String

        Dim DisabledBox As Boolean

        If name <> "" Then
            FieldName = name
            DisabledBox = False
        Else
            If containerId = 0 Then
                FieldName = "Id" & Me.Id
            Else
                FieldName = "CT" & containerId & "XId" & Me.Id
            End If

            ' A blank or "false" locked property leaves the read-only flag in charge. Any other
            ' locked value always disables the control.
            If Me.Properties("locked").Value = "" Or Me.Properties("locked").Value.ToLower = "false" Then
                DisabledBox = Me.IsReadOnly
            Else
                DisabledBox = True
            End If
        End If

        ' This check can disable even an explicitly named control.
        If Not Utility.AllowEditFieldOnShadowObject(Me) Then
            DisabledBox = True
        End If

        Select Case Me.Properties("wysiwyg").Value
            Case "1"
                Return Editor(FieldName, DisabledBox) 'show the new html editor

            Case "2"
                ' The checkbox reads its state from the stored property. It is checked when that
                ' value is neither "-1" nor empty, and it then carries the Options text as its
                ' value.
                Prop.Load(Me.Id, 1, Me.LanguageCode)
                Dim tmpstring As String = ""
                If Not (Prop.Value = "-1") And Not (Prop.Value = "") Then
                    sel = True
                    tmpstring = Me.Properties("Options").Value
                End If
                Return CheckBox(FieldName, tmpstring, sel, DisabledBox)


            Case "3"
                Return DropDown(FieldName, Me.Properties("Options").Value, Me.Properties("Value").Value, DisabledBox, Me.LanguageCode)

            Case "4"
                ' Editor "4" shows the HTML editor only when the stored text has visible content
                ' once tags are removed. Otherwise an empty textarea is shown.
                Dim temp As String = Utility.RemoveTags(Me.Properties("Value").Value, True)
                If Not temp = "" Then
                    Return Editor(FieldName, DisabledBox)
                Else
                    Return EmptyTextBox(FieldName, DisabledBox)
                End If

            Case "5"
                Dim empty As String = Utility.RemoveTags(Me.Properties("Value").LongValue(), True)
                Return Editor(FieldName, DisabledBox)

            Case "6"
                ' Editor "6" decides the same way, but on trimmed whitespace instead of stripped
                ' tags.
                Dim empty As String = UtilWysiwyg.TrimWhitespace(Me.Properties("Value").LongValue())
                If Not empty = "" Then
                    Return Editor(FieldName, DisabledBox)
                Else
                    Return EmptyTextBox(FieldName, DisabledBox)
                End If

            Case Else
                Return TextBox(FieldName, DisabledBox) 'private sub called show the input/textarea control for regular text field

        End Select


    End Function


    Function TextBox() As String
        Return TextBox("", False)
    End Function

    ''' <summary>
    ''' The rows property chooses between a textarea and a single-line input. A blank cols defaults
    ''' to 50 characters.
    ''' </summary>
    Private Function TextBox(ByVal textBoxname As String, ByVal disabled As Boolean) As String

        Dim TextString As String = ""
        Dim n As String
        Dim zE As String = ""
        Dim sE As String = ""
        Dim Status As String = ""

        If disabled Then
            Status = "disabled"
        End If

        If textBoxname <> "" Then
            n = textBoxname
        Else
            n = Me.ObjName
        End If

        TextString = Me.RawText & ""
        zE = Me.Properties("rows").Value
        sE = Me.Properties("cols").Value




        If sE = "" Then
            sE = "50"
        End If

        ' The literal [DATE] placeholder is shown as today's short date.
        TextString = TextString.Replace("[DATE]", Now.Date.ToShortDateString)
        ' Decoding before encoding keeps existing entities from being encoded twice. For example
        ' "a &amp; b" stays "a &amp; b", while "a < b" becomes "a &lt; b".
        TextString = System.Web.HttpUtility.HtmlEncode(System.Web.HttpUtility.HtmlDecode(TextString))

        If zE > "1" Then
            Return "<textarea rows=""" & zE & """ name=""" & n & """ cols=""" & sE & """ " & Status & "  class=""box"" >" & TextString & "</textarea>"

        Else
            Return "<input type=""text"" name=""" & n & """ class=""box"" size=""" & sE & """ value=""" & TextString & """ " & Status & " />"
        End If


    End Function

    ''' <summary>
    ''' Always renders an empty textarea. Unlike TextBox, cols and rows are used as pixel width and
    ''' height in a style attribute, and cols defaults to 50px.
    ''' </summary>
    Private Function EmptyTextBox(ByVal textBoxname As String, ByVal disabled As Boolean) As String


        Dim TextString As String = ""
        Dim n As String
        Dim zE As String = ""
        Dim sE As String = ""
        Dim Status As String = ""

        If disabled Then
            Status = "disabled"
        End If

        If textBoxname <> "" Then
            n = textBoxname
        Else
            n = Me.ObjName
        End If

        TextString = "" & ""
        zE = Me.Properties("rows").Value
        sE = Me.Properties("cols").Value


        If sE = "" Then
            sE = "50"
        End If

        TextString = TextString.Replace("[DATE]", Now.Date.ToShortDateString)

        Dim style As String = String.Format("width: {0}px; height: {1}px", sE, zE)
        Return "<textarea  name=""" & n & """ style=""" & style & """ " & Status & "  class=""box"" ></textarea>"

    End Function

   
    ''' <summary>
    ''' Returns the value of the named field of the container. An empty name, or a lookup that
    ''' throws, falls back to the first field.
    ''' </summary>
    Private Shared Function GetDropDownTextValue(ByVal cont As Container, ByVal fieldName As String) As String
        If (String.IsNullOrEmpty(fieldName)) Then
            Return cont.Fields(1).Value
        End If

        Try
            Return cont.Fields(fieldName).Value
        Catch ex As Exception
            Return cont.Fields(1).Value
        End Try

    End Function

 
   
    ''' <summary>
    ''' Same lookup and fallback as GetDropDownTextValue, but returns the field's id.
    ''' </summary>
    Private Shared Function GetDropDownIDValue(ByVal cont As Container, ByVal fieldName As String) As Integer
        If (String.IsNullOrEmpty(fieldName)) Then
            Return cont.Fields(1).Id
        End If

        Try
            Return cont.Fields(fieldName).Id
        Catch ex As Exception
            Return cont.Fields(1).Id
        End Try

    End Function

   
    ''' <summary>
    ''' Builds a select element from one of three option formats. The first is a text containing
    ''' SELECT, run as SQL, with column 0 as the value and column 1 as the caption. The second is
    ''' the "#;" list. The third is an object id with optional sort settings.
    ''' </summary>
    Private Shared Function DropDown(ByVal Name As String, ByVal dropDownOptions As String, ByVal value As String, ByVal disabled As Boolean, ByVal lang As Integer) As String

        Dim OptionString As String = ""
        Dim o As New ObjectSet
        Dim oId As Integer
        Dim oCapt As String
        Dim oStId As Integer
        Dim myPosList As New Obj
        Dim S1 As Obj
        Dim sStatus As String = ""
        'select field which load from Query
        If Not (dropDownOptions = "") Then
            If InStr(dropDownOptions.ToUpper, "SELECT") > 0 Then
                Dim myReader As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, dropDownOptions)
                While myReader.Read()
                    OptionString = OptionString & "<option value=""" & myReader.Item(0).ToString & """ >" & myReader.Item(1).ToString & "</option>"
                End While
                myReader.Close()

                'old options list method for drop down
            ElseIf InStr(dropDownOptions, "#") > 0 Then        ' Die alte Art (Eintrag durch "#" und ";" getrennt)
                ' The "#;" list is rewritten directly into options. For example "1#Red;2#Blue"
                ' becomes "<option value='1' >Red</option><option value='2' >Blue</option>".
                OptionString = "<option value='" & Replace(Replace(dropDownOptions, "#", "' >"), ";", "</option><option value='") & "</option>"
                'dropwown options in the format {id|attribute|sortorder}
            Else

                Dim listid As String = dropDownOptions
                Dim sortAttr As String = String.Empty
                Dim sortField As String = "position"
                Dim sortOrder As String = "asc"
                ' Sort settings follow "|". For example "12|title|desc" sorts by the title
                ' attribute descending. "12|desc" keeps sorting by position with descending order.
                ' "12|title" passes title as the attribute while the sort field stays "position".
                ' A "|" at index 0 is not treated as a separator.
                If dropDownOptions.IndexOf("|") > 0 Then
                    Dim arrListDef As String() = dropDownOptions.Split(New Char() {"|"c})
                    listid = arrListDef(0).Trim()

                    If arrListDef.Length >= 3 Then
                        sortAttr = arrListDef(1).Trim()
                        sortOrder = arrListDef(2).Trim()
                        sortField = sortAttr
                    Else
                        If arrListDef(1).Trim().ToLower() = "asc" Or arrListDef(1).ToLower() = "desc" Then
                            sortOrder = arrListDef(1).Trim()
                        Else
                            sortAttr = arrListDef(1).Trim()
                        End If
                    End If


                End If


                'new way object id stored
                oId = CInt(listid)
                o.Load(oId)
                o.LanguageCode = lang
                ' Object sets read their entries through the stored procedure; rubrics and pages
                ' list their child pages by id and caption.
                If o.ClassId = CUClass.ObjectSet Then   ' objects referencing Excel files need special treatment
                    OptionString = GetReferenceDataAsDropdown(o.Id, lang, sortAttr, sortField, sortOrder)
                End If
                If o.ClassId = CUClass.Rubric Or o.ClassId = CUClass.Page Then
                    myPosList.Load(o.Id)
                    myPosList.LanguageCode = lang
                    For Each S1 In myPosList.GetChildObjects(CUClass.Page)
                        oCapt = S1.Caption()
                        oStId = S1.Id
                        OptionString = OptionString & "<option value='" & oStId & "' >" & oCapt & "</option>"
                    Next
                    myPosList = Nothing
                    S1 = Nothing
                End If
            End If

            ' bestehenden value-Wert makieren
            If Not (value = "") Then
                ' Selection is marked by text replacement on the single-quoted value='…' form, so
                ' a stored value of "2" turns "='2'" into "='2' selected ".
                OptionString = Replace(OptionString, "='" & value & "'", "='" & value & "' selected ")
            End If

        End If

        If disabled Then
            sStatus = "disabled=""disabled"""
        End If

        Return "<select " & sStatus & " name=""" & Name & """ >" & OptionString & "</select>"
    End Function

    Private Shared Function CheckBox(ByVal fieldName As String, ByVal value As String, ByVal Checked As Boolean, ByVal disabled As Boolean) As String

        Dim Status As String = ""
        Dim dStatus As String = ""

        If Checked Then
            Status = "checked = ""checked"""
        End If
        If disabled Then
            dStatus = "disabled=""disabled"""
        End If

        ' The script sets the box value to "1" when checked and to empty when unchecked. The
        ' hidden "cbox*" input always posts the field name, because an unchecked checkbox is not
        ' submitted by the browser.
        Dim script As String = "<script> function statusChanged(target) {" & vbCrLf
        script = script & "if (target.checked == true) {target.value='1' ;} " & vbCrLf
        script = script & "else {target.value=''; } " & vbCrLf
        script = script & "} </script> " & vbCrLf
        Return script & "<input type=""checkbox"" onclick=""statusChanged(this)"" name=""" & fieldName & """  value=""" & value & """ " & Status & "  " & dStatus & " ><input type=hidden name=cbox*" & fieldName & "  value='" & fieldName & "'  > "

    End Function

    Private Function RawText() As String
        Return Me.Properties("Value").LongValue()

    End Function

    Function Editor(ByVal name As String) As String
        Return Editor(name, False)
    End Function
    ''' <summary>
    ''' Returns the markup for the rich-text editor: a hidden form input named after the field plus
    ''' an iframe named "Editor" plus that name. The editor page is loaded with the language and
    ''' field id.
    ''' </summary>
    Function Editor(ByVal name As String, ByVal disabled As Boolean) As String


        Dim EditBox As String = ""
        Dim lFieldId As Integer
        Dim l_URL As String = ""
        Dim htmlText As String = ""

        lFieldId = Me.Id


        Dim height As String
        Dim width As String
        Dim wysiwygType As String
        height = Me.Properties("rows").Value
        width = Me.Properties("cols").Value
        wysiwygType = Me.Properties("wysiwyg").Value

        If Not Me.IsReadOnly Then 'Display the html text editor if it allows to modify

            'Check whether if the current field is disabled
            Dim [readOnly] As String = ""
            If disabled Then
                ' A disabled field still gets the editor, but its page is requested with
                ' readonly=true.
                [readOnly] = "readonly=true&"
            End If

            If (wysiwygType = "5" Or wysiwygType = "6") Then 'if it is the new wysiwyg text editor

                If height = "" Then
                    height = "230"
                End If
                If width = "" Then
                    width = "390"
                End If

                'the extra amount of width and height is for the border and tab control
                width = (CInt(width) + 30).ToString
                height = (CInt(height) + 39).ToString

                ' The reload parameter below carries the current tick count, so each render
                ' requests a different URL.
                l_URL = "wysiwyg10.aspx?" & [readOnly]

                htmlText = vbCrLf & "<input type=""hidden"" name=""" & name & """>" & vbCrLf

                'for window size, pass the extra width and height to fit the margin and padding
                htmlText = htmlText & "<iframe style=""margin-bottom: 0em; border:0;"" width=""" & width & """ height=""" & height & """ name=""Editor" & name & """ id=""Editor" & name & """  src=""" & l_URL & "reload=" & DateTime.Now.Ticks.ToString & "&Lang=" & LanguageCode & "&Field_id=" & lFieldId & "&webid=" & Me.Web.Id.ToString & "&w=" & width & "&h=" & height & """ onload=""console.log('iframeloaded: " & lFieldId & "')"" frameborder=""0""></iframe>" + vbCrLf
                ' The name is registered in wysiwyg10Array only once, even when the control is
                ' rendered more than once on a page.
                htmlText = htmlText + "<script type=""text/javascript"">" + vbCr + " if(wysiwyg10Array.indexOf('" & name & "') === -1 ) { wysiwyg10Array[wysiwyg10Array.length]= '" & name & "'; }" + vbCrLf
                htmlText = htmlText & "</script>" & vbCrLf

            Else

                'old html text editor

                htmlText = vbCrLf & "<input type=""hidden"" name=""" & name & """  >" & vbCrLf
                ' The old editor's toolbar buttons call doFormat, LinkWindow or RemoveFormat with
                ' the field name to act on that field's editor.
                htmlText = htmlText & "<ol class=""wysiwyg"" disabled >" & vbCrLf
                htmlText = htmlText & "<li><a href=""javascript:doFormat('" & name & "','cut')"" TabIndex=""100"" title=""Ausschneiden"" ><img  border=""0"" src=""img/cut.gif"" alt=""Ausschneiden"" /></a></li>" & vbCrLf
                htmlText = htmlText & "<li><a href=""javascript:doFormat('" & name & "','copy')"" TabIndex=""101"" title=""Kopieren"" ><img border=""0"" src=""img/copy.gif"" alt=""Kopieren"" ></a></li>" & vbCrLf
                htmlText = htmlText & "<li><a href=""javascript:doFormat('" & name & "','paste')"" TabIndex=""102"" title=""Einfügen"" ><img border=""0"" src=""img/paste.gif"" alt=""Einfügen"" ></a></li>" & vbCrLf
                htmlText = htmlText & "</ol>" & vbCrLf
                htmlText = htmlText & "<ol class=""wysiwyg"" >" & vbCrLf
                htmlText = htmlText & "<li><a href=""javascript:doFormat('" & name & "','Bold')"" TabIndex=""103"" title=""Fett"" ><img border=""0"" src=""img/bold.gif"" alt=""Fett"" ></a></li>" & vbCrLf
                htmlText = htmlText & "<li><a href=""javascript:doFormat('" & name & "','Italic')"" TabIndex=""104"" title=""Kursiv"" ><img border=""0"" src=""img/italic.gif"" alt=""Kursiv"" ></a></li>" & vbCrLf
                htmlText = htmlText & "<li><a href=""javascript:doFormat('" & name & "','Underline')"" TabIndex=""105"" title=""Unterstreichen"" ><img border=""0"" src=""img/underline.gif"" alt=""Unterstreichen"" ></a></li>" & vbCrLf
                htmlText = htmlText & "</ol>" & vbCrLf

                htmlText = htmlText & "<ol class=""wysiwyg"" >" & vbCrLf
                htmlText = htmlText & "<li><a href=""javascript:doFormat('" & name & "','InsertUnorderedList')"" TabIndex=""109"" title=""Liste"" ><img border=""0"" src=""img/ul.gif"" alt=""Liste"" ></a></li>" & vbCrLf
                htmlText = htmlText & "<li><a href=""javascript:doFormat('" & name & "','InsertOrderedList')"" TabIndex=""110"" title=""Aufzählungs Liste"" ><img border=""0"" src=""img/ol.gif"" alt=""Aufzählungs Liste"" ></a></li>" & vbCrLf
                htmlText = htmlText & "<li><a href=""javascript:LinkWindow('" & name & "')"" TabIndex=""111"" title=""Hyperlink"" ><img border=""0"" src=""img/link.gif"" alt=""Hyperlink"" ></a></li>" & vbCrLf
                htmlText = htmlText & "</ol>" & vbCrLf
                htmlText = htmlText & "<ol class=""wysiwyg"" >" & vbCrLf
                htmlText = htmlText & "<li><a href=""javascript:RemoveFormat('" & name & "')"" TabIndex=""112"" title=""Formatierungen entfernen"" ><img border=""0"" src=""img/remform.gif"" alt=""Formatierungen entfernen"" ></a></li>" & vbCrLf
                htmlText = htmlText & "</ol>" & vbCrLf

                l_URL = "wysiwyg.aspx?" & [readOnly]

                htmlText = htmlText + "<iframe style=""margin-bottom: 0em"" width=""" & width & """ height=""" & height & """ id=""Editor" & name & """  src=""" & l_URL & "reload=" & DateTime.Now.Ticks.ToString & "&Lang=" & LanguageCode & "&Field_id=" & lFieldId & """ frameborder=""0""></iframe>" + vbCrLf
                ' The old editor registers the name on every render, without a duplicate check.
                htmlText = htmlText + "<script type=""text/javascript"">" + vbCr + " wysiwygArray[wysiwygArray.length]= '" & name & "'; " + vbCrLf
                htmlText = htmlText & "</script>" & vbCrLf
            End If
            EditBox = htmlText


        Else 'Read only
            ' Read-only fields always use the wysiwyg10 page in read-only mode, with the raw rows
            ' and cols values as iframe size.
            l_URL = "wysiwyg10.aspx?readonly=true&"
            EditBox = EditBox & "<iframe width=""" & width & """ height=""" & height & """ id=""Editor" & name & """  src=""" & l_URL & "Lang=" & LanguageCode & "&Field_id=" & lFieldId & """ frameborder=""0""></iframe>" + vbCrLf
        End If
        Return EditBox
    End Function


    ''' <summary>
    ''' Each closing paragraph becomes two breaks with line ends, the opening tags are dropped, and
    ''' up to two trailing breaks are removed. For example
    ''' "&lt;p&gt;A&lt;/p&gt;&lt;p&gt;B&lt;/p&gt;" becomes "A&lt;br/&gt; &lt;br/&gt; B". A Nothing
    ''' input is returned unchanged.
    ''' </summary>
    Protected Function ParagraphToBreak(ByVal strValue As String) As String


        If Not strValue Is Nothing Then

            Dim pattern As New System.Text.RegularExpressions.Regex("</p>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            strValue = pattern.Replace(strValue, String.Format("<br/>{0}<br/>{0}", vbNewLine)) 'Add carriage return to make the text readable for addbr function


            pattern = New System.Text.RegularExpressions.Regex("<p>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            strValue = pattern.Replace(strValue, "")

            'remove the last two <br/>
            Dim RxOptions As System.Text.RegularExpressions.RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.IgnorePatternWhitespace
            ' \W* swallows the line ends after each break, so the breaks added for the last
            ' paragraph are removed together with their newlines.
            pattern = New System.Text.RegularExpressions.Regex("(<br/?>\W*){1,2}$", RxOptions)
            strValue = pattern.Replace(strValue, "")


        End If

        Return strValue
    End Function


    ''' <summary>
    ''' Editor fields keep their HTML and only have paragraphs turned into breaks. Plain text fields
    ''' go through PlaintextWithBreak.
    ''' </summary>
    Public ReadOnly Property Plaintext() As String
        Get
            If Me.Properties("wysiwyg").Value <> "" Then
                Return ParagraphToBreak(Me.Value)
            Else
                Return PlaintextWithBreak

            End If

        End Get
    End Property

    ''' <summary>
    ''' New way to plaintext formating to format table into plaintext format with LF
    ''' </summary>
    Public ReadOnly Property PlaintextWithBreak() As String
        Get
            'removed the </p> and add one more LF 
            Dim dReplacementDict As New Dictionary(Of String, String)
            ' Each tag gets variants with a trailing CR LF, LF or CR ahead of the bare pattern, so
            ' the line break is consumed together with the tag instead of being left behind.
            dReplacementDict.Add("</?td>" & vbCrLf, "  ")
            dReplacementDict.Add("</?td>" & vbLf, "  ")
            dReplacementDict.Add("</?td>" & vbCr, "  ")
            dReplacementDict.Add("</?td>", "  ")

            dReplacementDict.Add("</?tr>" & vbCrLf, vbCrLf)
            dReplacementDict.Add("</?tr>" & vbLf, vbCrLf)
            dReplacementDict.Add("</?tr>" & vbCr, vbCrLf)
            dReplacementDict.Add("</?tr>", vbCrLf)

            dReplacementDict.Add("<tbody>" & vbCrLf, "")
            dReplacementDict.Add("<tbody>" & vbLf, "")
            dReplacementDict.Add("<tbody>" & vbCr, "")

            dReplacementDict.Add("</?table>" & vbCrLf, "")
            dReplacementDict.Add("</?table>" & vbLf, "")
            dReplacementDict.Add("</?table>" & vbCr, "")

            dReplacementDict.Add("<p>", "")
            ' Breaks are held as the "#br/#" marker so they survive the tag stripping below and
            ' are turned back into <br/> at the end.
            dReplacementDict.Add("</p>" & vbCrLf, vbCrLf & "#br/#")

            dReplacementDict.Add("<br/?>", "#br/#")

            Dim plainText As String = ""
            plainText = Me.Value & ""
            Dim r As Regex
            For Each key As KeyValuePair(Of String, String) In dReplacementDict
                r = New Regex(key.Key, RegexOptions.IgnoreCase)
                plainText = r.Replace(plainText, key.Value)
            Next

            ' "&amp;" is turned into "&" before HtmlDecode, so a doubly encoded entity such as
            ' "&amp;lt;" also ends up as "<".
            plainText = plainText.Replace("&amp;", "&")
            plainText = System.Web.HttpUtility.HtmlDecode(plainText)

            'replacing anchor tag in the plaintext data with the link

            Dim aStartTag As String = ""
            Dim aText As String = ""
            Dim ahrefValue As String = ""
            Dim readFromOutput As Boolean = True
            While (readFromOutput)
                ' An anchor is "<a" followed by a space or ">" (not <abbr> or <area>), closed by the
                ' first "</a>" after it; an anchor without a double-quoted href gives its text alone.
                Dim aMatch As Match = Regex.Match(plainText, "<a[\s>]", RegexOptions.IgnoreCase)
                Dim aStart As Integer = If(aMatch.Success, aMatch.Index, -1)
                Dim aEnd As Integer = If(aMatch.Success, plainText.ToLower.IndexOf("</a>", aStart), -1)
                If aEnd > -1 Then

                    aStartTag = plainText.Substring(aStart, aEnd - aStart + 4)
                    ' The link text lies between the first ">" and the final "</a>". For example
                    ' '<a href="x.htm">Go</a>' becomes "Go [x.htm]", and an anchor without a
                    ' double-quoted href gives "Go" alone.
                    aText = aStartTag.Substring(aStartTag.IndexOf(">") + 1, aStartTag.Length - (aStartTag.IndexOf(">") + 5))
                    If aStartTag.ToLower.IndexOf("href=""") > -1 Then
                        ahrefValue = aStartTag.Substring(aStartTag.ToLower.IndexOf("href=""") + 6)
                        ahrefValue = ahrefValue.Substring(0, ahrefValue.IndexOf(""""))

                        plainText = plainText.Replace(aStartTag, aText & " [" & ahrefValue & "]")
                    Else
                        plainText = plainText.Replace(aStartTag, aText)
                    End If
                Else
                    readFromOutput = False
                End If
            End While

            'remove img and all unknown HTML tags 

            r = New Regex("<\S[^>]*>")
            ' Removes every remaining tag that starts with a non-space character; a "<" followed
            ' by a space is kept as text.
            plainText = r.Replace(plainText & "", "")

            'turn the defined LF into a break tag
            r = New Regex("#br/#")
            plainText = r.Replace(plainText & "", "<br/>")

            'remove break tags at the end
            r = New Regex("(<br/?>)+$", RegexOptions.Multiline)
            ' Multiline lets $ also match before each line feed, so break runs directly ahead of a
            ' line feed are removed as well as those at the very end.
            plainText = r.Replace(plainText & "", "")
            r = Nothing

            Return plainText

        End Get
    End Property
    ''' <summary>
    ''' Also drops the text buffer when references are cleared.
    ''' </summary>
    Friend Overrides Sub clearReferences()
        MyBase.clearReferences()
        mValue = Nothing
    End Sub

    ''' <summary>
    ''' Reads the entries of an object set through the stored procedure, filtered by language and
    ''' sorted by the given field and order. The option value is entry_id when the
    ''' ContainerIdInDropDown setting is non-empty and obj_id otherwise, and each caption has its
    ''' tags removed.
    ''' </summary>
    Protected Shared Function GetReferenceDataAsDropdown(ByVal listID As Integer, ByVal language As Integer, ByVal fieldName As String, ByVal sortField As String, ByVal sortOrder As String) As String
        Dim reader As SqlDataReader = Nothing
        Dim dropDownString As String = String.Empty
        Try
            Dim entryLinkID As Integer
            Dim value As String
            Dim containerIdInDropDown As String = Utility.GetSettingValue("ContainerIdInDropDown")
            Dim [paramArray](4) As SqlParameter
            [paramArray](0) = New SqlParameter("@listID", SqlDbType.Int)
            [paramArray](0).Value = listID
            [paramArray](1) = New SqlParameter("@language", SqlDbType.Int)
            [paramArray](1).Value = language
            [paramArray](2) = New SqlParameter("@objname", SqlDbType.NVarChar)
            [paramArray](2).Value = fieldName
            [paramArray](3) = New SqlParameter("@sortField", SqlDbType.NVarChar)
            [paramArray](3).Value = sortField
            [paramArray](4) = New SqlParameter("@sortOrder", SqlDbType.NVarChar)
            [paramArray](4).Value = sortOrder

            reader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.StoredProcedure, "udsp_GetReferenceDataAsDropdown", [paramArray])
            While reader.Read()
                value = reader.GetString(reader.GetOrdinal("value"))
                value = Utility.RemoveTags(value, True)
                If containerIdInDropDown <> "" Then
                    entryLinkID = reader.GetInt32(reader.GetOrdinal("entry_id"))
                Else
                    entryLinkID = reader.GetInt32(reader.GetOrdinal("obj_id"))
                End If

                dropDownString = dropDownString & "<option value='" & entryLinkID & "' >" & value & "</option>"
            End While
        Catch ex As Exception
        Finally
            If reader IsNot Nothing Then
                reader.Close()
            End If
        End Try
        Return dropDownString
    End Function


    Protected Function AddParagraphEndTag(ByVal value As String) As String
        ' Texts shorter than four characters are returned unchanged.
        If (value.Length = 0 Or value.Length < 4) Then
            Return value
        End If
        ' Only text that starts with "<p>", does not end with "</p>" and has unequal counts of the
        ' two tags gets a closing tag. For example "<p>A</p>x" has one of each and is left alone.
        If (value.Substring(0, 3).ToLower = "<p>" And value.Substring(value.Length - 4, 4).ToLower <> "</p>") Then
            If (CountTagExistInString(value, "<p>") <> CountTagExistInString(value, "</p>")) Then
                value = value & " </p>"
            End If
        End If

        Return value
    End Function

    Private Function CountTagExistInString(ByVal value As String, ByVal tag As String) As Integer
        ' The tag is used as a regex pattern and matched against the lower-cased text, so "<P>"
        ' counts as "<p>".
        Dim start As New Regex(tag)
        Dim result As Integer = start.Matches(value.ToLower).Count

        Return result
    End Function

End Class
