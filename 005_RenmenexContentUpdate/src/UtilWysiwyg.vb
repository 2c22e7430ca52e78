' Turns editor HTML into plain text (breaks, rules, lists, links), rewrites email addresses and
' tel: numbers into reversible tokens, escapes brackets outside tags, and keeps a content object's
' linked-file entries in step with its stored links. Shared helpers build regexes per call and
' pass instance methods of a fresh UtilWysiwyg to Regex.Replace as evaluators, which read no
' instance state. GetLinkFileObject_Wysiwyg collects file names from links whose rel contains
' ism_link-file, and addLinkFile adds or deletes child file entries to match. UpdateWysiwygContent
' writes ##file_obj_id## markers after each name, and EditorCleanInternalLinkData later turns the
' markers into hrefs and strips rel and temp_href.
Imports System.Text.RegularExpressions
Imports System.Text
Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports System.Security
Imports Renmenex.Utility
Imports Renmenex.MessageHandler
Imports Renmenex.ErrorHandler
Imports System.Web
Imports Renmenex.ContentUpdate.UrlRewriteUtils
Imports System.Net.Mail
Imports System.Web.Mail
Imports HtmlAgilityPack

''' <summary>
''' NotInheritable, yet instantiated: the evaluator methods are instance members, so shared callers
''' create a throwaway instance to bind them.
''' </summary>
Public NotInheritable Class UtilWysiwyg

    ''' <summary>
    ''' Three passes collapse a &lt;br&gt; that already sits next to a CRLF into one CRLF instead of
    ''' two, so "a\r\n&lt;br/&gt;b" and "a&lt;br&gt;\r\nb" both become "a\r\nb"; a lone &lt;br&gt;
    ''' becomes CRLF. Empty input, and Nothing (which equals "" in a VB string comparison), comes
    ''' back unchanged.
    ''' </summary>
    Public Shared Function BreakToNewline(ByVal Value As String) As String
        ' Matching is case-sensitive and accepts only <br>, <br/> and <br />, so <BR> or <br
        ' class="x"> stay as they are.
        Dim Expression As String = "\r\n<br[ ]?/?>"
        Dim RegExp As New Regex(Expression)
        If Not Value = "" Then
            Value = RegExp.Replace(Value, vbCrLf)
            RegExp = New Regex("<br[ ]?/?>\r\n")
            Value = RegExp.Replace(Value, vbCrLf)
            RegExp = New Regex("<br[ ]?/?>")
            Value = RegExp.Replace(Value, vbCrLf)
        End If
        Return Value
    End Function

    ''' <summary>
    ''' Each &lt;hr&gt;, &lt;hr/&gt; or &lt;hr /&gt; becomes a row of dashes and a newline; the
    ''' first pass also absorbs a CRLF directly before the tag into that replacement. Matching is
    ''' case-sensitive, and empty or Nothing input is returned unchanged.
    ''' </summary>
    Public Shared Function HRToNewline(ByVal Value As String) As String
        Dim Expression As String = "\r\n<hr[ ]?/?>"
        Dim RegExp As New Regex(Expression)
        If Not Value = "" Then
            Value = RegExp.Replace(Value, "----------------------------------------------------------------------" & vbNewLine)
            RegExp = New Regex("<hr[ ]?/?>")
            Value = RegExp.Replace(Value, "----------------------------------------------------------------------" & vbNewLine)
        End If
        Return Value
    End Function

    ''' <summary>
    ''' Removes every span from a &lt; to the next &gt;, lazily and across newlines, so "a &lt; b
    ''' &gt; c" becomes "a  c" just as real tags vanish; Regex.Replace throws ArgumentNullException
    ''' for Nothing.
    ''' </summary>
    Public Shared Function StripHTMLTag(ByVal value As String) As String
        Dim Expression As String = "<(.|\n)*?>"
        Dim _Regex As New Regex(Expression)
        value = _Regex.Replace(value, String.Empty)
        Return value
    End Function

    ''' <summary>
    ''' Only attribute-free tags are removed: &lt;p&gt;, &lt;/P&gt; and &lt;br/&gt; go, while &lt;a
    ''' href="x"&gt; and &lt;br /&gt; (with a space) stay.
    ''' </summary>
    Public Shared Function EditorRemoveTags(ByVal s As String) As String
        Dim RegExp As New Regex("</?([a-z0-9]+)/?>", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        s = RegExp.Replace(s, "")
        Return s
    End Function

    ''' <summary>
    ''' Unordered lists are flattened before ordered ones, then links become text through
    ''' LinkToPlainText. Without RegexOptions.Singleline the dot stops at a line break, so a list is
    ''' matched only when its markup up to the closing tag sits on one line; Multiline only changes
    ''' ^ and $, which these patterns do not use.
    ''' </summary>
    Public Shared Function ListToPlaintext(ByVal strValue As String) As String
        Dim util As New UtilWysiwyg
        Dim evaluator As New MatchEvaluator(AddressOf util.UnOrderedList)
        Dim ulRegExp As New Regex("<ul\b[^>]*>(.*?)</ul>\s*", RegexOptions.Multiline)
        strValue = ulRegExp.Replace(strValue, evaluator)

        evaluator = New MatchEvaluator(AddressOf util.OrderedList)
        Dim olRegExp As New Regex("<ol\b[^>]*>(.*?)</ol>\s*", RegexOptions.Multiline)
        strValue = olRegExp.Replace(strValue, evaluator)

        strValue = LinkToPlainText(strValue)
        Return strValue
    End Function

    ''' <summary>
    ''' Works on the whole matched list, including whitespace trailing &lt;/ul&gt;.
    ''' "&lt;ul&gt;&lt;li&gt;A&lt;/li&gt;&lt;li&gt;B&lt;/li&gt;&lt;/ul&gt;" becomes "- A", newline,
    ''' "- B", newline, newline. Only bare &lt;ul&gt; and &lt;li&gt; are rewritten, so an opening
    ''' tag with attributes such as &lt;li class="x"&gt; stays in the output.
    ''' </summary>
    Public Function UnOrderedList(ByVal m As Match) As String
        Dim value_ As String = m.Value
        Dim listSub As New Dictionary(Of String, String)

        listSub.Add("<li>", "- ")
        listSub.Add("</li>", vbNewLine)
        listSub.Add("</ul>", vbNewLine)
        listSub.Add("<ul>", "")
        ' Bold, underline and emphasis tags are dropped, keeping their text.
        listSub.Add("</?(strong|u|em)>", "")

        For Each pair As Generic.KeyValuePair(Of String, String) In listSub
            Dim regExp As New Regex(pair.Key, Text.RegularExpressions.RegexOptions.IgnoreCase)

            value_ = regExp.Replace(value_, pair.Value)

        Next

        Return value_
    End Function

    ''' <summary>
    ''' Numbers items in document order: each loop pass rewrites only the first remaining
    ''' &lt;li&gt;, so "&lt;ol&gt;&lt;li&gt;A&lt;/li&gt;&lt;li&gt;B&lt;/li&gt;&lt;/ol&gt;" becomes
    ''' "1. A", newline, "2. B", newline, newline. A test of &gt; 0 suffices since the match starts
    ''' with "&lt;ol"; IndexOf and this regex are case-sensitive, so &lt;LI&gt; or &lt;li
    ''' class="x"&gt; is not numbered.
    ''' </summary>
    Public Function OrderedList(ByVal m As Match) As String
        Dim value_ As String = m.Value
        Dim listSub As New Dictionary(Of String, String)
        Dim idx As Integer = 0
        Dim regExp1 As New Regex("<li>")
        While value_.IndexOf("<li>") > 0
            idx = idx + 1
            value_ = regExp1.Replace(value_, idx.ToString + ". ", 1)
        End While
        listSub.Add("</li>", vbNewLine)
        listSub.Add("</ol>", vbNewLine)
        listSub.Add("<ol>", "")
        listSub.Add("</?(strong|u|em)>", "")

        For Each pair As Generic.KeyValuePair(Of String, String) In listSub
            Dim regExp As New Regex(pair.Key, Text.RegularExpressions.RegexOptions.IgnoreCase)

            value_ = regExp.Replace(value_, pair.Value)
        Next

        Return value_
    End Function

    ''' <summary>
    ''' Every &lt;a ...&gt;caption&lt;/a&gt; is replaced by A2Text's result; an exception from the
    ''' replacement is swallowed and the input comes back unaltered, since strValue is assigned only
    ''' on success.
    ''' </summary>
    Public Shared Function LinkToPlainText(ByVal strValue As String) As String
        Dim util As New UtilWysiwyg
        Dim evaluator As New MatchEvaluator(AddressOf util.A2Text)
        Dim regExp As String = "(?<opena><a\b[^>]*>)(?<caption>.*?)</a>"
        Dim matchOptions As RegexOptions = (RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.IgnorePatternWhitespace)
        Dim aRegExp As New Regex(regExp, matchOptions)
        Try
            strValue = aRegExp.Replace(strValue, evaluator)
        Catch ex As Exception

        End Try

        Return strValue
    End Function

    Public Shared Function ReplaceAmpInLink(ByVal value As String) As String
        Dim Expression As String = "<a[^>]*>"
        Dim matchOptions As RegexOptions = (RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.IgnorePatternWhitespace)
        Dim RegExp As New Regex(Expression, matchOptions)

        ' Only opening <a> tags lose &amp;, while link text keeps it. Replace changes every
        ' identical copy of a tag, and those copies come out the same.
        For Each m As Match In RegExp.Matches(value)
            value = value.Replace(m.Value, m.Value.Replace("&amp;", "&"))
        Next
        Return value
    End Function

    Public Function A2Text(ByVal m As Match) As String
        Dim openA As String = m.Groups("opena").Value
        If openA.IndexOf("href=""") < 0 Then Return m.Groups("caption").Value.Replace("http://", "[-HTTP-]").Replace("https://", "[-HTTPS-]")
        ' Mid is 1-based while IndexOf is 0-based, so IndexOf + 7 is the first character after the
        ' six-character href="; at most 100 characters are taken and then cut at the closing
        ' quote, so a longer URL is truncated to 100.
        openA = Mid(openA, openA.IndexOf("href=""") + 7, 100)
        If openA.IndexOf("""") >= 0 Then openA = Left(openA, openA.IndexOf(""""))
        Dim htmlText As String = m.Groups("caption").Value
        htmlText = htmlText.Replace("http://", "[-HTTP-]").Replace("https://", "[-HTTPS-]")
        Dim strHrefText As String = openA.Replace("mailto:", "").Replace("http://", "").Replace("https://", "")

        If htmlText = strHrefText Then
            Return htmlText
        Else
            Return String.Format("{0} [{1}] ", htmlText, openA)
        End If
    End Function

    ''' <summary>
    ''' Steps run in a fixed order: link classes are normalized, then tel: numbers are encoded
    ''' unless encodePhone is False, the DisablePhoneEncode setting is true, or the text already
    ''' holds an encoding_phone span, and finally email addresses are encoded. isWithoutSpan picks
    ''' the _WithoutSpan evaluators, which return only the token and drop the matched tel: or
    ''' mailto: prefix and the span.
    ''' </summary>
    Public Shared Function EditorEmailEncrypt(ByVal str As String, Optional ByVal isWithoutSpan As Boolean = False, Optional encodePhone As Boolean = True) As String
        Dim util As New UtilWysiwyg
        Dim evaluator As MatchEvaluator = Nothing
        str = AddClassToLinks(str)

        'Encoding Phone Number
        If encodePhone AndAlso Not UtilCommon.IsSettingTrue("DisablePhoneEncode") AndAlso
           str.IndexOf("<span class='encoding_phone'>", StringComparison.OrdinalIgnoreCase) < 0 Then

            evaluator = IIf(isWithoutSpan, New MatchEvaluator(AddressOf EditorPhoneNumber_WithoutSpan), New MatchEvaluator(AddressOf EditorPhoneNumber))
            Dim phonenumberRegexStr = "^(?<attr>tel:)(?<phonenumber>(\+)?[\(\)\d\s-]{7,})$"

            ' When the text has any href=, each whole <a ...href="tel:...">...</a> is found, only
            ' the href and number inside it are encoded, and String.Replace then swaps every
            ' identical copy of that anchor. The number must be an optional + and a digit followed
            ' by at least seven digits, spaces, hyphens or parentheses.
            If str.Contains("href=") Then
                'id like to put + anywhere as that coule be a seperator
                'tel number is usually formated somehow
                phonenumberRegexStr = "<a(.+?)(?<attr>href=['""]tel:)(?<phonenumber>(\+)?\d[\(\)\d\s-]{7,}).+?</a>"
                Dim collMatches = Regex.Matches(str, phonenumberRegexStr, RegexOptions.IgnoreCase)
                For Each phoneMatch As Match In collMatches
                    Dim phonenumber = phoneMatch.Value
                    phonenumber = Regex.Replace(phonenumber, "(?<attr>href=['""]tel:)(?<phonenumber>(\+)?\d[\(\)\d\s-]{7,})", evaluator, RegexOptions.IgnoreCase)
                    str = str.Replace(phoneMatch.Value, phonenumber)
                Next
            Else
                ' With no href=, the pattern is anchored by ^ and $ without Multiline, so it
                ' matches only when the entire input is "tel:" followed by the number.
                str = Regex.Replace(str, phonenumberRegexStr, evaluator, RegexOptions.IgnoreCase)
            End If


        End If

        ' The encoded email form contains no @, so text already holding encoded addresses is not
        ' encoded again by this pattern.
        evaluator = IIf(isWithoutSpan, New MatchEvaluator(AddressOf util.EditorEmailAddress_WithoutSpan), New MatchEvaluator(AddressOf util.EditorEmailAddress))


        ' The attr group is optional: after href="mailto: or href='mailto: the prefix is kept and
        ' the token stays inside the attribute, otherwise EditorEmailAddress wraps the token in an
        ' encoding_mail span.
        Dim emailRegEx = New Regex("(?<attr>href=['""]mailto:)?(?<email>[A-Z0-9._%+-]+@(?:[A-Z0-9-]+\.)+[A-Z]{2,})", RegexOptions.IgnoreCase)

        str = emailRegEx.Replace(str, evaluator)
        Return str

    End Function

    ''' <summary>
    ''' Wrapping the fragment in a &lt;div&gt; gives HtmlAgilityPack one root whose InnerHtml is
    ''' returned, so the caller gets back only its own markup. Each link's class is rebuilt by
    ''' UtilCommon.FormatClassNameForLinks from the link type of its href, and a blank result
    ''' removes the class attribute.
    ''' </summary>
    Public Shared Function AddClassToLinks(str As String) As String
        Dim _doc As HtmlDocument = New HtmlDocument()
        _doc.LoadHtml("<div>" & str & "</div>")
        Dim nodes As HtmlNodeCollection = _doc.DocumentNode.SelectNodes("//a")

        If nodes IsNot Nothing Then
            For Each _node As HtmlNode In nodes
                Dim href As String = _node.GetAttributeValue("href", String.Empty)
                Dim linkType As Link.LinkType = UtilCommon.GetLinkType(href)
                Dim classVal As String = _node.GetAttributeValue("class", String.Empty)
                classVal = UtilCommon.FormatClassNameForLinks(classVal, linkType).Trim()
                If Not String.IsNullOrEmpty(classVal) Then
                    _node.SetAttributeValue("class", classVal)
                Else
                    _node.Attributes.Remove("class")
                End If
            Next
        End If

        Return _doc.DocumentNode.FirstChild.InnerHtml
    End Function

    Public Shared Function EditorEmailDecrypt(ByVal encryptEmail As String) As String
        encryptEmail = StripHTMLTag(encryptEmail)

        If (encryptEmail.IndexOf("L_") >= 0) Then
            Dim email As String = String.Empty

            email = encryptEmail.Replace("L_", "")
            email = email.Replace("__", ".")
            email = email.Replace("--", "@")

            Dim ary() As Char = email.ToCharArray()
            Array.Reverse(ary)
            email = New String(ary)

            Return email
        Else
            Return encryptEmail
        End If

    End Function

    ''' <summary>
    ''' Each digit is shifted 17 code points, so 0 becomes A and 9 becomes J while other characters
    ''' stay: "+1 (555) 123-4567" becomes "P_+B (FFF) BCD-EFGH". Double quotes are removed first and
    ''' %20 turned into a space last. Returns the token only, without the matched tel: prefix.
    ''' </summary>
    Public Shared Function EditorPhoneNumber_WithoutSpan(ByVal m As Match) As String
        Dim phonenumber = String.Empty
        If m.Groups("phonenumber").Success Then
            phonenumber = m.Groups("phonenumber").Value
            phonenumber = phonenumber.Replace("""", "")

            Dim digitsAry As Char() = phonenumber.ToCharArray()
            For index As Integer = 0 To digitsAry.Length - 1
                If Not Char.IsNumber(digitsAry(index)) Then Continue For

                Dim c As Char = digitsAry(index)
                digitsAry(index) = Convert.ToChar(Convert.ToInt32(c) + 17)
            Next

            phonenumber = New String(digitsAry)
            phonenumber = "P_" + phonenumber
        End If

        Return phonenumber.Replace("%20", " ")
    End Function

    ''' <summary>
    ''' Puts the matched attr text (tel: or href="tel:) back in front of the token so the link keeps
    ''' its scheme.
    ''' </summary>
    Public Shared Function EditorPhoneNumber(ByVal m As Match) As String
        Dim phonenumber = EditorPhoneNumber_WithoutSpan(m)
        phonenumber = m.Groups("attr").Value + phonenumber
        Return phonenumber
    End Function

    Public Function EditorEmailAddress_WithoutSpan(ByVal m As Match) As String
        Dim email As String
        Dim retStr As String = ""

        If (m.Groups("email").Success) Then
            email = m.Groups("email").Value

            email = email.Replace("""", "")
            email = email.Replace("email=", "")

            retStr = email.Replace(".", "__")
            retStr = retStr.Replace("@", "--")

            Dim ary() As Char = retStr.ToCharArray()
            Array.Reverse(ary)
            retStr = New String(ary)

            retStr = "L_" + retStr
        End If

        Return retStr
    End Function

    ''' <summary>
    ''' Builds the same token as EditorEmailAddress_WithoutSpan; the two differ only in how the
    ''' match's prefix is handled below.
    ''' </summary>
    Public Function EditorEmailAddress(ByVal m As Match) As String
        Dim email As String
        Dim retStr As String = ""

        If (m.Groups("email").Success) Then
            email = m.Groups("email").Value

            email = email.Replace("""", "")
            email = email.Replace("email=", "")

            retStr = email.Replace(".", "__")
            retStr = retStr.Replace("@", "--")

            Dim ary() As Char = retStr.ToCharArray()
            Array.Reverse(ary)
            retStr = New String(ary)

            retStr = "L_" + retStr
        End If

        ' Without a mailto prefix the token is wrapped in <span class='encoding_mail'>; with one,
        ' the prefix is put back in front and no span is added.
        If String.IsNullOrEmpty(m.Groups("attr").Value) Then
            retStr = "<span class='encoding_mail'>" + retStr + "</span>"
        Else
            retStr = m.Groups("attr").Value + retStr
        End If

        Return retStr
    End Function



    Public Shared Function TrimStartSpace(ByVal strValue As String) As String
        ' With Multiline, ^ matches at every line start, so each line loses its leading <br>,
        ' spaces and &nbsp;. Appending "" turns Nothing into "".
        Dim regExp As New Regex("^(<br/?>| |&nbsp;)+", RegexOptions.Multiline)
        strValue = regExp.Replace(strValue & "", "")
        Return strValue
    End Function

    ''' <summary>
    ''' Mirror of TrimStartSpace: with Multiline, $ matches before each \n and at the end, so runs
    ''' of &lt;br&gt;, &lt;br/&gt;, spaces and &amp;nbsp; are removed from every line end; &lt;br
    ''' /&gt; with a space is not in the pattern.
    ''' </summary>
    Public Shared Function TrimEndSpace(ByVal strValue As String) As String
        Dim regExp As New Regex("(<br/?>| |&nbsp;)+$", RegexOptions.Multiline)
        strValue = regExp.Replace(strValue & "", "")
        Return strValue
    End Function

    ''' <summary>
    ''' End trimming runs first, then start, so "&amp;nbsp;&lt;br&gt;Hi &lt;br/&gt;" becomes "Hi".
    ''' </summary>
    Public Shared Function TrimWhitespace(ByVal strValue As String) As String
        strValue = TrimStartSpace(TrimEndSpace(strValue))
        Return strValue
    End Function

    ''' <summary>
    ''' Applies one of two evaluators to every &lt;a ...&gt;caption&lt;/a&gt;; isAddSafeChars also
    ''' marks title and target values. Exceptions from the replacement are swallowed and the input
    ''' is returned unchanged.
    ''' </summary>
    Public Shared Function LinkSafeOutput(ByVal strValue As String, ByVal isAddSafeChars As Boolean) As String
        Dim util As New UtilWysiwyg
        Dim evaluator As MatchEvaluator
        If isAddSafeChars Then
            evaluator = New MatchEvaluator(AddressOf util.LinkSafeDoReplace)
        Else
            evaluator = New MatchEvaluator(AddressOf util.LinkSafeDoReplaceWithoutChars)
        End If
        Dim regExp As String = "(?<opena><a\b[^>]*>)(?<caption>.*?)</a>"
        Dim matchOptions As RegexOptions = (RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.IgnorePatternWhitespace)
        Dim aRegExp As New Regex(regExp, matchOptions)
        Try
            strValue = aRegExp.Replace(strValue, evaluator)
        Catch ex As Exception

        End Try

        Return strValue
    End Function

    Public Function LinkSafeDoReplace(ByVal m As Match) As String
        Dim openA As String = m.Groups("opena").Value
        Dim callText As String = m.Groups("caption").Value
        Dim regExp As New Regex("title=""(?<title>[^""]+)""")
        ' title="Home" becomes title="+= =+Home" and target="_blank" becomes target="+= =+_blank";
        ' any &quot; left in the tag becomes [quot].
        openA = regExp.Replace(openA, "title=[QUOT_TMP]+= =+${title}[QUOT_TMP]")
        openA = openA.Replace("&quot;", "[quot]")
        openA = openA.Replace("[QUOT_TMP]", """")

        regExp = New Regex("target=""(?<target>[^""]+)""")
        openA = regExp.Replace(openA, "target=""+= =+${target}""")

        If openA.IndexOf("href=""https://" + callText) >= 0 Then
            callText = "[" + callText + "]"
        End If
        Return String.Format("{0}{1}</a>", openA, callText)
    End Function

    ''' <summary>
    ''' Same bracket rule as LinkSafeDoReplace, with the opening tag passed through unchanged.
    ''' </summary>
    Public Function LinkSafeDoReplaceWithoutChars(ByVal m As Match) As String
        Dim openA As String = m.Groups("opena").Value
        Dim callText As String = m.Groups("caption").Value

        If openA.IndexOf("href=""https://" + callText) >= 0 Then
            callText = "[" + callText + "]"
        End If
        Return String.Format("{0}{1}</a>", openA, callText)
    End Function

    ''' <summary>
    ''' True only for a bare opening &lt;p&gt;, &lt;ol&gt; or &lt;ul&gt;, spaces allowed inside the
    ''' brackets as in "&lt; p &gt;"; &lt;p class="x"&gt; does not count.
    ''' </summary>
    Public Shared Function IsParagraphExists(ByVal str As String) As Boolean
        Dim regExp As New Regex("<\s*(p|ol|ul)\s*>", RegexOptions.IgnoreCase)
        Return regExp.IsMatch(str)
    End Function

    ''' <summary>
    ''' Applies to every double-quoted title attribute in the string, case-insensitively and not
    ''' only on links; the rewritten attribute is always spelled lower-case title=.
    ''' </summary>
    Public Shared Function LinkTitleEncode(ByVal str As String) As String
        Dim util As New UtilWysiwyg
        Dim evaluator As New MatchEvaluator(AddressOf util.LinkTitleEncode_MatchEvaluator)
        Dim regExp As New Regex("(?<title>title="")(?<value>[^""]+)""", RegexOptions.IgnoreCase)
        str = regExp.Replace(str, evaluator)
        Return str
    End Function

    Public Function LinkTitleEncode_MatchEvaluator(ByVal m As Match) As String
        If m.Groups("title").Success Then
            ' &lt; and &gt; inside title values become [lt] and [gt], which StandardizedTags later
            ' turns into real brackets.
            Return String.Format("title=""{0}""", m.Groups("value").Value.Replace("&lt;", "[lt]").Replace("&gt;", "[gt]"))
        Else
            Return ""
        End If
    End Function

    Public Shared Function StandardizedTags(ByVal str As String) As String
        ' Each span from < to the next > with no other bracket inside counts as a tag.
        Dim regExp As New Regex("<[^><]+>", RegexOptions.IgnoreCase)
        Dim util As New UtilWysiwyg
        Dim evaluator As New MatchEvaluator(AddressOf util.StandardizedTags_MatchEvaluator)
        ' Both branches of the evaluator hand every span matching <[^><]+> back with its brackets
        ' as [lt] and [gt], so every such tag survives. Only brackets outside such spans are
        ' escaped, and "a < b <i>c</i>" becomes "a &lt; b <i>c</i>".
        str = regExp.Replace(str, evaluator)
        ' After the evaluator every tag's brackets are placeholders, so the remaining < and > are
        ' stray text and get escaped; any [lt] or [gt] already in the input, including those from
        ' LinkTitleEncode, turns into a real bracket here.
        str = str.Replace("<", "&lt;").Replace(">", "&gt;")
        str = str.Replace("[lt]", "<").Replace("[gt]", ">")
        Return str
    End Function

    ''' <summary>
    ''' The whitelist pattern names bare tags such as &lt;b&gt;, &lt;/p&gt;, &lt;br/&gt; or &lt;br
    ''' /&gt;; when it matches, that match is the whole tag, because the span holds only one &lt;
    ''' and one &gt;.
    ''' </summary>
    Public Function StandardizedTags_MatchEvaluator(ByVal m As Match) As String
        Dim regExp As New Regex("</?(a|hr|br|strong|em|i|u|b|p|ol|ul|li)[ ]?[/]?>", RegexOptions.IgnoreCase)
        If regExp.IsMatch(m.Value) Then
            Return m.Value.Replace(regExp.Match(m.Value).Value, regExp.Match(m.Value).Value.Replace(">", "[gt]").Replace("<", "[lt]"))
        Else
            Return m.Value.Replace("<", "[lt]").Replace(">", "[gt]")
        End If
    End Function

    ''' <summary>
    ''' Same steps as StandardizedTags plus an up-front rewrite of "&lt;&gt;", which the tag pattern
    ''' cannot match as it needs at least one character between brackets. It binds
    ''' StandardizedTags_MatchEvaluator, whose body is identical to
    ''' ReserveTags_EncodeInvalids_MatchEvaluator.
    ''' </summary>
    Public Shared Function ReserveTags_EncodeInvalids(ByVal str As String) As String
        Dim regExp As New Regex("<[^><]+>", RegexOptions.IgnoreCase)
        str = str.Replace("<>", "&lt;&gt;")
        Dim util As New UtilWysiwyg
        Dim evaluator As New MatchEvaluator(AddressOf util.StandardizedTags_MatchEvaluator)
        str = regExp.Replace(str, evaluator)
        str = str.Replace("<", "&lt;").Replace(">", "&gt;")
        str = str.Replace("[lt]", "<").Replace("[gt]", ">")
        Return str
    End Function

    Public Function ReserveTags_EncodeInvalids_MatchEvaluator(ByVal m As Match) As String
        Dim regExp As New Regex("</?(a|hr|br|strong|em|i|u|b|p|ol|ul|li)[ ]?[/]?>", RegexOptions.IgnoreCase)
        If regExp.IsMatch(m.Value) Then
            Return m.Value.Replace(regExp.Match(m.Value).Value, regExp.Match(m.Value).Value.Replace(">", "[gt]").Replace("<", "[lt]"))
        Else
            Return m.Value.Replace("<", "[lt]").Replace(">", "[gt]")
        End If
    End Function

    Public Shared Function KeepCode(ByVal str As String) As String
        Dim regExp As New Regex("((<code>)|(&lt;%))", RegexOptions.IgnoreCase)
        ' "<code>x</code>" becomes "<%x%>", and KeepCode_SafeOutput then gives "&lt;%x%&gt;".
        str = regExp.Replace(str, "<%")
        ' Closing markers follow the same rule: </code> and an already escaped %&gt; both become
        ' %>.
        regExp = New Regex("((</code>)|(%&gt;))", RegexOptions.IgnoreCase)
        str = regExp.Replace(str, "%>")
        Return str
    End Function

    ''' <summary>
    ''' Only the marker brackets are escaped; whatever sits between &lt;% and %&gt; keeps its own
    ''' markup.
    ''' </summary>
    Public Shared Function KeepCode_SafeOutput(ByVal str As String) As String
        str = str.Replace("<%", "&lt;%")
        str = str.Replace("%>", "%&gt;")
        Return str
    End Function

    ''' <summary>
    ''' Runs the udsp_Wysiwyg_FileLink procedure for the page and adds one Obj per row, both dates
    ''' set to Date.MinValue. A row that fails to convert is logged and skipped, and the reader is
    ''' closed in Finally; a failure opening it is logged and whatever was collected is returned,
    ''' possibly empty.
    ''' </summary>
    Public Shared Function GetChildWysiwygObjects(ByVal PageID As Integer) As Objects
        Dim sSql As String = ""
        Dim listObj As New Objects
        Try
            'file link
            sSql = "exec udsp_Wysiwyg_FileLink " & PageID
            Dim drFilelink As SqlDataReader = Utility.getReader(sSql)
            Try
            While drFilelink.Read
                Try
                    Dim childObj As Obj = listObj.Add(CInt(drFilelink("obj_id")), drFilelink("objName").ToString(), CInt(drFilelink("obj_class_id")), Date.MinValue, Date.MinValue)
                Catch ex As Exception
                    Utility.WriteApplicationLog(ex.Message)
                End Try
            End While
            Finally
                drFilelink.Close()
            End Try

        Catch ex As Exception
            DevLog.Write("UtilWysiwyg.GetChildWysiwygObjects()", ex.Message)
        End Try

        Return listObj
    End Function

    ''' <summary>
    ''' Keeps the file entries under the first class-7 child in step with the file names linked from
    ''' the content. The first class-9 child acts as a template: its filename, type and size are
    ''' cleared, and its path, template path and security flag are copied to new entries. Linked
    ''' names without a child get a new entry; children whose names are no longer linked lose their
    ''' whole entry. Exits when there is no class-7 or no class-9 child.
    ''' </summary>
    Public Shared Sub addLinkFile(ByVal wysiwyg As Obj, ByVal request As HttpRequest)
        Dim listLinkFile As New List(Of String)
        Dim dicLinkObject = New Dictionary(Of String, String)

        'Insert file obj
        Dim parentid As Integer
        Dim NewParent As New Obj
        Dim newEntry As New Obj
        Dim link_fileEntry As New Obj
        Dim fileName As String

        Dim listChildWysiwygObject As Objects = wysiwyg.GetChildObjects(9)
        Dim listChildFileObjectName As List(Of String) = New List(Of String)()

        If wysiwyg.GetChildObjects(7).Count = 0 Or listChildWysiwygObject.Count = 0 Then Exit Sub
        Dim defaultchild_FileObj As Obj
        ' Objects is indexed from 1 here: (1) is the first child and (Count) the last.
        defaultchild_FileObj = listChildWysiwygObject(1)
        defaultchild_FileObj.Properties("filename").Value = ""
        defaultchild_FileObj.Properties("Filetype").Value = ""
        defaultchild_FileObj.Properties("Size").Value = ""

        For Each childFileObject As Obj In listChildWysiwygObject
            ' Collected after the template's filename was cleared, so the template contributes an
            ' empty name.
            listChildFileObjectName.Add(childFileObject.Properties("filename").Value)
        Next

        'Add new file object
        parentid = wysiwyg.GetChildObjects(7)(1).Id
        GetLinkFileObject_Wysiwyg(wysiwyg.Id, listLinkFile)
        'check and reset Category of LinkFileObj
        Dim LinkFileObjCat = New Obj(ObjAdmin.getMasterId(parentid))
        Dim ParentObjs As Objects = wysiwyg.GetParentObjects(3)
        If ParentObjs.Count > 0 Then
            Dim ParentCategories As String = ParentObjs(ParentObjs.Count).Properties("Categories").Value
            If LinkFileObjCat.Properties("Categories").Value <> ParentCategories Then
                LinkFileObjCat.Properties("Categories").Value = ParentCategories
            End If
        End If
        ' Registers the template's now empty name, so the deletion pass keeps children whose
        ' filename is empty.
        dicLinkObject(defaultchild_FileObj.Properties("filename").Value) = defaultchild_FileObj.Properties("filename").Value

        For Each linkFileName As String In listLinkFile
            fileName = linkFileName
            dicLinkObject(fileName) = fileName

            ' Names that already have a child file object are kept but not recreated.
            If listChildFileObjectName.Contains(fileName) Then Continue For

            NewParent.Load(parentid)
            newEntry = NewParent.AddEntry()
            'check and reset Category of LinkFileObj
            newEntry.Properties("Categories").Value = LinkFileObjCat.Properties("Categories").Value

            link_fileEntry = newEntry.GetChildObjects(9)(1)
            link_fileEntry.Properties("path").Value = defaultchild_FileObj.Properties("Path").Value
            link_fileEntry.Properties("templatePath").Value = defaultchild_FileObj.Properties("templatePath").Value
            link_fileEntry.Properties("filename").Value = fileName
            link_fileEntry.Properties("FileSecure").Value = defaultchild_FileObj.Properties("FileSecure").Value
            ' Takes the text after the last dot, so "report.pdf" gives "pdf"; a name with no dot
            ' gives the whole name, since LastIndexOf returns -1.
            link_fileEntry.Properties("filetype").Value = fileName.Substring(fileName.LastIndexOf(".") + 1, fileName.Length - (fileName.LastIndexOf(".") + 1))
            dicLinkObject(fileName) = link_fileEntry.Id.ToString()

            Dim fileRecord As New CubFile()
            ' The file record is looked up by template path and name, linked to the new entry for
            ' the current UI language and web, and its usage count refreshed.
            fileRecord.LoadByFilePath(link_fileEntry.Properties("templatePath").Value, fileName, link_fileEntry.FileStore)
            Dim cubFileObj As CubFileObject = New CubFileObject()
            cubFileObj.Insert(fileRecord.FileID, link_fileEntry.Id, Identity.UILanguageId, link_fileEntry.Web.ClassId, link_fileEntry.Web.Id, fileRecord.LastUser)
            fileRecord.UpdateUsageCount()
        Next

        'Remove default file object
        listChildWysiwygObject.Remove(1)
        For Each childFileObject As Obj In listChildWysiwygObject
            ' Key lookup is case-sensitive, so a name differing only in case from a linked name is
            ' deleted.
            If Not dicLinkObject.ContainsKey(childFileObject.Properties("filename").Value) Then
                Utility.UpdateFileStatus(childFileObject.Properties("templatepath").Value, childFileObject.Properties("filename").Value, childFileObject, request)
                Dim fileRecord As CubFile = New CubFile()
                fileRecord.LoadByFilePath(childFileObject.Properties("templatePath").Value, childFileObject.Properties("filename").Value, childFileObject.FileStore)

                ' Deletes the file object's parent entry, then recounts usage for the file record
                ' loaded just before.
                childFileObject.Parent.Delete()
                fileRecord.UpdateUsageCount()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rewrites the Value property in every language so each linked file name carries its file
    ''' object id. Old markers are stripped first so they never stack, then every "name##}" becomes
    ''' "name##,##file_obj_id##:##id##}": "report.pdf##}" with id 42 gives
    ''' "report.pdf##,##file_obj_id##:##42##}". Languages whose Value property has id 0 are skipped.
    ''' </summary>
    Public Shared Sub UpdateWysiwygContent(ByVal wysiwyg As Obj)
        Dim listLinkFile As New List(Of String)
        Dim dicLinkObject = New Dictionary(Of String, String)
        GetLinkFileObject_Wysiwyg(wysiwyg.Id, listLinkFile)

        'List child file object
        Dim objs As Objects = wysiwyg.GetChildObjects(9)
        For Each a As Obj In objs
            If a.Properties("Filename").Value = "" Then Continue For
            ' Children with an empty Filename are left out; two children with the same Filename
            ' make Dictionary.Add throw.
            dicLinkObject.Add(a.Properties("Filename").Value, a.Id.ToString())
        Next

        'Update Wysiwyg Content
        Dim fileIdRegex As New Regex(",##file_obj_id(##)?:(##)?[0-9]+##", RegexOptions.IgnoreCase)
        Dim strValue As String
        For Each lang As Language In wysiwyg.Languages
            wysiwyg.LanguageCode = lang.Id
            If wysiwyg.Properties("Value").Id = 0 Then Continue For

            ' The long-text form is preferred; the short Value is the fallback when it is empty.
            strValue = wysiwyg.Properties("Value").LongValue
            If String.IsNullOrEmpty(strValue) Then
                strValue = wysiwyg.Properties("Value").Value
            End If
            strValue = fileIdRegex.Replace(strValue, "")

            For Each ob As KeyValuePair(Of String, String) In dicLinkObject
                If ob.Key = "" Then Continue For
                ' In String.Format the doubled }} stands for one literal brace.
                strValue = strValue.Replace(String.Format("{0}##}}", ob.Key), String.Format("{0}##,##file_obj_id##:##{1}##}}", ob.Key, ob.Value))
            Next
            wysiwyg.Properties("Value").Value = strValue
        Next

    End Sub

    'check if there is no file object in wysiwyg then add new
    Public Shared Function buildListLinkFileStructure(ByVal wysiwyg As Obj, ByRef FileID As Integer, ByRef imageid As Integer) As Obj
        ' check if there is not a file list
        Dim defaultChild As New Obj
        ' Only the first class-7 child is examined: if it holds a file object, FileID and imageid
        ' get that object's id and an empty new Obj is returned, otherwise Nothing is returned at
        ' once. The creation path below runs only when there is no class-7 child.
        For Each a As Obj In wysiwyg.GetChildObjects(7) 'Tim file
            If a.GetChildObjects(9).Count > 0 Then
                FileID = a.GetChildObjects(9)(1).Id
                imageid = FileID
                Return New Obj
            Else
                Return Nothing
            End If
        Next
        ' find default value file
        Dim f As Obj = DefaultFileLookup(wysiwyg)
        If f IsNot Nothing Then
            Dim imageListId, fileObjId, FileEntryId As Integer
            ' Builds a list (class 7), an entry under it (class 4) and a file object under the
            ' entry (class 9), then links the found default file to the new file object with an
            ' inheriting relation and copies its path, template path and security flag.
            imageListId = ObjAdmin.CreateCUObject(7, "WysiwygFileList", wysiwyg.Id) 'Tao file
            Dim ImageFileObj = New Obj
            ImageFileObj.Load(imageListId)
            FileEntryId = ObjAdmin.CreateCUObject(4, "WysiwygFileEntry", imageListId) 'Tao entry
            fileObjId = ObjAdmin.CreateCUObject(9, "WysiwygFile", FileEntryId) 'Tao file object

            defaultChild.Load(fileObjId)
            'Associate image to defaultfile
            ObjAdmin.InsertRelation(f.Id, fileObjId, RelationMode.None, RelationType.Inheriting)
            defaultChild.Properties("Path").Value = f.Properties("Path").Value
            defaultChild.Properties("TemplatePath").Value = f.Properties("TemplatePath").Value
            defaultChild.Properties("FileSecure").Value = f.Properties("FileSecure").Value
            ' Both ByRef outputs receive the new file object's id; the return value is the new
            ' list object.
            FileID = fileObjId
            imageid = FileID
            Return ImageFileObj
        Else
            Return Nothing
        End If

    End Function


    ''' <summary>
    ''' Adds to the caller's list each distinct file name linked from the object's long-text values,
    ''' only when its filelinkset property is "1". The query prefilters rows containing
    ''' ism_link-file; an error in a row is logged and that row skipped.
    ''' </summary>
    Public Shared Sub GetLinkFileObject_Wysiwyg(ByVal wysiwyg_id As Integer, ByRef linkFileObjList As List(Of String))
        Dim fileObj As New File
        Dim sql As New StringBuilder()
        Dim fileName As String
        fileObj.Load(wysiwyg_id)

        If fileObj.Properties("filelinkset").Value <> "1" Then
            Exit Sub
        End If

        sql.Append(" SELECT value FROM LONGTEXT  ")
        sql.Append(" WHERE obj_prop_value_id IN ")
        sql.AppendFormat("( SELECT obj_prop_value_id FROM OBJ_PROP_VALUE WHERE OBJ_PROP_VALUE.obj_id= {0} )", wysiwyg_id)
        sql.Append(" AND LONGTEXT.value like '%ism_link-file%' ")
        Dim dr As SqlDataReader = Utility.getReader(sql.ToString())

        Dim content As String
        ' Accepts rel, optional target and href in either order, separated by non-word characters.
        ' In the rel-first branch the href group stops before the closing quote; in the href-first
        ' branch it includes the quote and any following non-word characters, which the TrimEnd
        ' below removes.
        Dim regexstr As String = "(((?<rel>rel=""[^""]*""\W*)(?<target>target=""[^""]*""\W*)?(?<href>href=""[^""]*))|((?<href>href=""[^""]*""\W*)(?<target>target=""[^""]*""\W*)?(?<rel>rel=""[^""]*"")))"
        Dim linkRegex As New Regex(regexstr)
        While dr.Read
            Try
                content = dr("value").ToString()
                For Each m As Match In linkRegex.Matches(content)
                    If m.Groups("rel").Value.IndexOf("ism_link-file") > -1 Then
                        ' lay ten file 
                        fileName = m.Groups("href").Value.Substring(m.Groups("href").Value.LastIndexOf("/") + 1)

                        fileName = fileName.TrimEnd(""" ".ToCharArray())

                        If Not linkFileObjList.Contains(fileName) Then
                            linkFileObjList.Add(fileName)
                        End If
                    End If
                Next
            Catch ex As Exception
                DevLog.Write("UtilWysiwyg", "GetLinkFileObject_Wysiwyg()", "wysiwyg_id = " & wysiwyg_id, "Error: " & ex.Message)
            End Try
        End While
        dr.Close()
    End Sub

    ''' <summary>
    ''' Uses only the first ##obj_id##:##N## marker and the first href in the string, and does
    ''' nothing for a negative languageId (the default of EditorCleanInternalLinkData), no marker,
    ''' or an id that is not a positive integer. When the object has a UrlRewrite value and
    ''' rewriting is allowed for its web, that href gets the rewritten URL, prefixed by the live
    ''' server for mail objects outside preview; every identical copy of that href text is replaced.
    ''' </summary>
    Public Shared Sub ChangeToUrlRewrite(ByRef str As String, ByVal languageId As Integer)
        Dim regExp As New Regex("\#\#obj_id\#\#:\#\#[0-9]+\#\#", RegexOptions.IgnoreCase)
        If languageId < 0 OrElse Not regExp.IsMatch(str) Then Exit Sub
        Dim strId As String = regExp.Match(str).Value.Replace("##", "").Replace("obj_id:", "")
        Dim id As Integer = 0
        If Not Integer.TryParse(strId, id) OrElse id <= 0 Then Exit Sub
        Dim wysiwyg = New Obj(id)
        wysiwyg.LanguageCode = languageId
        Dim webId As Integer = Utility.GetDirectParentId(id, CUClass.Web)

        If Not String.IsNullOrEmpty(wysiwyg.Properties("UrlRewrite").Value) AndAlso
                UrlRewriteUtils.CheckAllowUrlRewrite(webId) Then
            Dim url As String = UrlRewriteUtils.MakeUrlRewrite(wysiwyg)
            If wysiwyg.IsMail And Not wysiwyg.Preview Then url = wysiwyg.Web.LiveServer + url
            regExp = New Regex("href\s?=\s?[""'][^""']*\s?[""']", RegexOptions.IgnoreCase)
            If regExp.IsMatch(str) Then
                Dim hrefPart As String = regExp.Match(str).Value
                str = str.Replace(hrefPart, String.Format("href=""{0}""", url))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Secure file links are rewritten first, then either the URL-rewrite step (live) or the
    ''' preview evaluator (preview), and only afterwards are rel and temp_href removed, since
    ''' SecureFileLinkMode and InternalLinkPreviewMode read their markers from rel. The pattern
    ''' pairs a double-quoted rel directly next to a double-quoted href, in either order.
    ''' </summary>
    Public Shared Function EditorCleanInternalLinkData(ByVal str As String, ByVal isPreviewMode As Boolean, Optional ByVal languageId As Integer = -1) As String
        Dim util As New UtilWysiwyg
        Dim regexStr As String = "((?<rel>rel=""[^\""]*""\W*)(?<href>href=""[^\""]*""))|((?<href>href=""[^\""]*""\W*)(?<rel>rel=""[^\""]*""))"
        Dim options As RegexOptions = (RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.IgnorePatternWhitespace)
        Dim regExp As New Regex(regexStr, options)

        Dim secureFileLinkModeEvaluator As New MatchEvaluator(AddressOf util.SecureFileLinkMode)
        Dim internalLinkPreviewEvaluator As New MatchEvaluator(AddressOf util.InternalLinkPreviewMode)

        str = regExp.Replace(str, secureFileLinkModeEvaluator)
        If Not isPreviewMode Then ChangeToUrlRewrite(str, languageId)
        If isPreviewMode Then str = regExp.Replace(str, internalLinkPreviewEvaluator)


        'remove rel attribute
        Dim regExpFile As New Regex("rel=""({[^}]*})?""")

        ' Only rel values that are empty or a single {...} block are removed; any other rel stays.
        str = regExpFile.Replace(str, "")

        ' remove temp_href attribute
        regExpFile = New Regex("temp_href=""[^""]*""")

        str = regExpFile.Replace(str, "")

        ' Any leftover temp_href text, such as a valueless attribute, is removed wherever it
        ' appears.
        regExpFile = New Regex("temp_href")
        str = regExpFile.Replace(str, "")

        Return str
    End Function

    ''' <summary>
    ''' When rel carries ##file_obj_id##:##N## and that file object's FileSecure is "1", the whole
    ''' rel-and-href match becomes one href to the handler: id 42 with no UrlFileSecure setting
    ''' gives href="GetFile.ashx?obj=42~[langid]~Secure", with the literal [langid] token. Every
    ''' other case returns the match unchanged.
    ''' </summary>
    Public Function SecureFileLinkMode(ByVal m As Match) As String
        If m.Groups("href").Success AndAlso m.Groups("rel").Success Then
            Dim regExp As New Regex("\#\#file_obj_id\#\#:\#\#[0-9]+\#\#", RegexOptions.IgnoreCase)
            If regExp.IsMatch(m.Groups("rel").Value) Then
                Dim relPart As String = m.Groups("rel").Value
                Dim hrefPart As String = m.Groups("href").Value
                Dim strId As String = regExp.Match(relPart).Value.Replace("##", "").Replace("file_obj_id:", "")
                Dim fileId As Integer = 0
                Integer.TryParse(strId, fileId)

                If fileId <> 0 Then
                    Dim fileObj As New Obj()
                    fileObj.Load(fileId)
                    If fileObj.Properties("FileSecure").Value = "1" Then
                        Dim urlFilePath As String = ConfigurationManager.AppSettings("UrlFileSecure")
                        ' AppSettings yields Nothing for a missing key, and Nothing equals "" in
                        ' VB, so a missing or empty setting both fall back to GetFile.ashx.
                        If urlFilePath = "" Then
                            urlFilePath = "GetFile.ashx"
                        End If
                        Return String.Format("href=""{1}?obj={0}~[langid]~Secure""", strId, urlFilePath)
                    End If
                Else
                    Return m.Value
                End If
            Else
                Return m.Value
            End If
        End If
        Return m.Value
    End Function
    ''' <summary>
    ''' Logs every match. The text between ##preview##:## (14 characters) and the next ## in rel
    ''' becomes the new href and the rel is dropped, so rel="{##preview##:##/page.aspx##}" beside
    ''' any href gives href="/page.aspx". A rel without the preview marker leaves the match
    ''' unchanged.
    ''' </summary>
    Public Function InternalLinkPreviewMode(ByVal m As Match) As String
        DevLog.Write("InternalLinkPreviewMode()", m.Value)
        If m.Groups("href").Success AndAlso m.Groups("rel").Success Then
            Dim relPart As String = m.Groups("rel").Value
            Dim hrefPart As String = m.Groups("href").Value
            If relPart.IndexOf("##preview##:##") < 0 Then Return m.Value
            relPart = relPart.Substring(relPart.IndexOf("##preview##:##") + 14)
            relPart = relPart.Substring(0, relPart.IndexOf("##"))
            Dim fileIdRegex As New Regex("##,##file_obj_id(##)?:(##)?[0-9]+##", RegexOptions.IgnoreCase)
            relPart = fileIdRegex.Replace(relPart, "")
            Return "href=""" + relPart + """"
        Else
            Return ""
        End If
    End Function


    ''' <summary>
    ''' Returns the first class-9 file object with a non-empty TemplatePath, searching the
    ''' container's children, then the container's parent's children, then the class-3 ancestor's
    ''' children, then that ancestor's class-3 parents' children. Failing all, the root web's
    ''' DefaultFileObj id is loaded without a TemplatePath check.
    ''' </summary>
    Private Shared Function DefaultFileLookup(ByVal wysiwyg As Obj) As Obj
        Dim resObj As Obj = Nothing
        'Find file in the wysiwyg container
        For Each f As Obj In wysiwyg.Parent.GetChildObjects(9)
            If String.IsNullOrEmpty(f.Properties("TemplatePath").Value) Then Continue For

            resObj = f
            Return resObj

        Next
        'Find file in the parent of wysiwyg container
        If wysiwyg.Parent IsNot Nothing And wysiwyg.Parent.Parent IsNot Nothing Then
            For Each f As Obj In wysiwyg.Parent.Parent.GetChildObjects(9)
                If String.IsNullOrEmpty(f.Properties("TemplatePath").Value) Then Continue For

                resObj = f
                Return resObj

            Next
        End If
        Dim parentClassObj As Obj = Utility.ParentClassObject(3, wysiwyg)
        'Find file directly in the parent class object
        For Each f As Obj In parentClassObj.GetChildObjects(9)
            If String.IsNullOrEmpty(f.Properties("TemplatePath").Value) Then Continue For

            resObj = f
            Return resObj

        Next
        'Then find file in the parents of that object
        For Each c As Obj In parentClassObj.GetParentObjects(3)
            For Each f As Obj In c.GetChildObjects(9)
                If String.IsNullOrEmpty(f.Properties("TemplatePath").Value) Then Continue For

                resObj = f
                Return resObj

            Next
        Next
        'last try - the default file on the root web
        Dim rootWeb As Obj = wysiwyg.Web

        ' resObj is still Nothing here, because every search above returns as soon as it finds a
        ' file.
        If rootWeb.Id = 0 Then Return resObj

        Dim defaultFileId As Integer = 0
        Integer.TryParse(rootWeb.Properties("DefaultFileObj").Value, defaultFileId)

        ' A missing or non-numeric DefaultFileObj parses to 0 and also yields Nothing.
        If defaultFileId = 0 Then Return resObj

        Dim defaultFileObj As Obj = New Obj(defaultFileId)
        resObj = defaultFileObj
        Return resObj
    End Function

End Class
