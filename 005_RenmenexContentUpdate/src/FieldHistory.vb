Imports System.Web.HttpUtility
Imports System.Text.RegularExpressions

''' <summary>
''' History view of a Field: Properties is shadowed so every read goes to the versioned
''' PropertiesHistory.
''' </summary>
Public Class FieldHistory
	Inherits Field

	Public Enum EnumPropertyType
		Html = CUClass.Field
	End Enum

	Private mValue As String
	Private mCaption As String
	Private Prop As New CUPropertyHistory
	Private mProperties As PropertiesHistory

	Sub New()

	End Sub

	''' <summary>
	''' Lädt das letzte gelöschte Objekt mit dem gegebenen Key . Dabei wird auch der Datensatz, der um Mitternacht gespeichert wurden, als Wiederherstellungspunkt angesehen.
	''' </summary>
	''' <param name="objectId"></param>
	Public Overloads Sub LoadDeleted(ByVal objectId As Int32)
		' Deleted objects load their properties another way, replacing any loaded before.
		MyBase.LoadDeleted(objectId)

		' laden des Properties Objekts ist unterschiedlich , wenn das Objekt gelöscht ist . 
		mProperties = UtilHistory.LoadPropertiesForDeletedObject(Me)

	End Sub


	''' <summary>
	''' Lädt das letzte gelöschte Objekt mit den gegebenen Key und Timestamp
	''' </summary>
	''' <param name="objectId"></param>
	''' <param name="timestampId"></param>
	Public Overloads Sub LoadDeleted(ByVal objectId As Int32, ByVal timestampId As Int32)
		MyBase.LoadDeleted(objectId, timestampId)

		' laden des Properties Objekts ist unterschiedlich , wenn das Objekt gelöscht ist . 
		mProperties = UtilHistory.LoadPropertiesForDeletedObject(Me)

	End Sub

#Region " Properties "

	''' <summary>
	''' Gets or Sets the Caption of the Field.
	''' </summary>
	''' <value>String</value>
	''' <returns>String - The caption of the field.</returns>
	Public Property Caption() As String
		Get
			mCaption = Me.Properties("Caption").Value
			' A missing caption becomes "" before encoding.
			If mCaption Is Nothing Then mCaption = ""

			If HtmlEncode Then
				mCaption = Utility.EncodeToHtml(mCaption)
			End If
			Return mCaption
		End Get
		Set(ByVal Value As String)
			Me.Properties("Caption").Value = Value
			mCaption = Value
		End Set
	End Property


	''' <summary>
	''' Gets or Sets the Value of the Field.
	''' </summary>
	''' <value>String</value>
	''' <returns>String - The value of the field.</returns>
	Public Property Value() As String
		Get
			Dim ValueRet As String

			' HTML-class fields are not HTML-encoded; their output passes through
			' KeepCode_SafeOutput instead.
			If ClassId = Me.EnumPropertyType.Html Then
				If mValue = "" Then

					getFieldText(True)
					'Zur Kennzeichnung der Felder
					If EditMode Then
						mValue &= String.Format("<a href=""{0}"" target=""edit"" ><img src=""{1}/contentupdate/tool/img/cu.gif"" border=""0"" alt="""" /></a>", Me.PathInfo.EditPath, Me.Web.TemplateServer)
					End If
				End If

				' safeouput is sometimes not enough , for Example Objects in a Markup Loop which have to be fetched with return Value, cause the Container Context doeas not say that it should be replaced
				' which is the case in TC Sync Code
				' beacuse of that we have to double protect the Code here and use KeepCodeSafeOutput
				mValue = UtilWysiwyg.KeepCode_SafeOutput(mValue)

				If IsMail Then mValue = ParagraphToBreak(mValue)

			Else

				If mValue = "" Then

					getFieldText()
					'Zur Kennzeichnung der Felder
					If EditMode Then

						mValue &= String.Format("<a href=""{0}"" target=""edit"" ><img src=""{1}/contentupdate/tool/img/cu.gif"" border=""0"" alt="""" /></a>",
												 Me.PathInfo.EditPath, Me.Web.TemplateServer)

					End If
				End If

				If HtmlEncode Then
					' Wandelt zum Beispiel < in &lt
					mValue = Utility.EncodeToHtml(mValue)
				End If

				' Convert Paragraph encoded in mail as breaks
				If IsMail Then mValue = ParagraphToBreak(mValue)

				'die Breaks erhalten nach dem eine alte Version gecopyed wird
				If Me.Properties("wysiwyg").Value = "" Then
					' Newlines become breaks only for fields with no wysiwyg type.
					mValue = Utility.NewlineToHtmlBreak(mValue)
				End If

				Dim x As Char = Chr(160)
				Dim RE As New Regex(x)
				' Every Chr(160) character becomes a plain space.
				mValue = RE.Replace(mValue, " ")

				' Plaintext bei Emails erzeugen bei diesen Feldern
				'WYSIWYG Feld
				If IsMail AndAlso GetParentObjects(Enums.PropertyType.Label).Count > 0 Then

					If IsPlaintext AndAlso Not Me.Properties("wysiwyg").Value = "" Then

						' Keep this order: rule and link conversion run on the markup before
						' the tag-removing calls.
						mValue = UtilWysiwyg.HRToNewline(mValue)
						mValue = UtilWysiwyg.LinkToPlainText(mValue)
						mValue = UtilWysiwyg.ListToPlaintext(Delivery.RemoveTags(mValue))
						mValue = UtilWysiwyg.BreakToNewline(mValue)
						mValue = UtilWysiwyg.TrimStartSpace(mValue)
						mValue = UtilWysiwyg.StripHTMLTag(mValue)
						mValue = Utility.EditorReplaceUmlaut(mValue, True)
						' Only "&gt;" and "&nbsp;" are decoded; "&lt;" and "&amp;" stay
						' encoded.
						mValue = mValue.Replace("&gt;", ">").Replace("&nbsp;", " ")

					End If
				End If
			End If

			ValueRet = mValue
			' Clearing mValue makes the next read fetch again from the properties; a value
			' left in mValue by the setter or by LinkText is returned only once.
			mValue = ""
			Return ValueRet
		End Get
		Set(ByVal value As String)
			'get Content
			'Umlaute umrechnen
			'in <p> einbetten und evtl in Attribute eine hrefID setzen

			If Me.Properties("HTMLTextPossible").Value.Equals("1") Then
				' Apostrophes are swapped for this marker around EditorReplaceUmlaut and
				' restored afterwards, so that call never sees them. Any copy of the marker
				' already in the input also comes back as an apostrophe.
				Dim TmpStr As String = "aa-ReverT-thIs-vAluE-ZZ"
				Dim mTemp As String = value

				mTemp = mTemp.Replace("'", TmpStr)
				mTemp = Utility.EditorReplaceUmlaut(mTemp)
				mTemp = mTemp.Replace(TmpStr, "'")
				mTemp = UtilWysiwyg.KeepCode(mTemp)

				mValue = mTemp
				' This path only sets mValue and never writes Properties("Value").
				Exit Property
			End If

			' Types 4 and 6 encode plain-text input and escape stray ampersands; types 5 and 6
			' get closing paragraph tags.
			If (Me.Properties("wysiwyg").Value = "4") Or (Me.Properties("wysiwyg").Value = "6") Then

				If Utility.IsPlainText(value) Then

					value = UtilWysiwyg.ReserveTags_EncodeInvalids(value)
					value = Utility.NewlineToBreak(value) ' gegen nicht erwünschte Paragraphen
				End If

				' Matches "&" not followed by letters, digits or "#" and a ";". "A & B"
				' becomes "A &amp; B", while "&nbsp;" and "&#160;" stay unchanged.
				Dim regexAmp As New Regex("&(?![a-zA-Z0-9#]+;)",
									  RegexOptions.IgnoreCase)

				value = regexAmp.Replace(value, "&amp;")

			End If


			If (Me.Properties("wysiwyg").Value = "5") Or (Me.Properties("wysiwyg").Value = "6") Then
				value = AddParagraphEndTag(value)
			End If


			' The attribute with its value is removed first, then any remaining "temp_href"
			' text anywhere in the value.
			Dim regexTempHREF As New Regex("temp_href=""[^""]*""")
			value = regexTempHREF.Replace(value, "")
			Dim regexTempHref2 As New Regex("temp_href")
			value = regexTempHref2.Replace(value, "")


			mValue = Utility.EditorClean(value)

			' Wieder Codeschnipsel reinbekommen, da diese durch das CleanCode Verfahren ausgescnitten wird.
			mValue = mValue.Replace("<code>", "&lt;%").Replace("</code>", "%&gt;")
			' standardisierung der Tags , inkl. css classes, um max flexibilität , verarbeitung zu gewährleisten, da es immertuelle uneindeutige tags gibt
			mValue = UtilWysiwyg.StandardizedTags(mValue)


			' <> in &gt; konvertieren
			' bei css output
			If ClassId = Me.EnumPropertyType.HTML And Me.Properties("wysiwyg").Value = "" Then
				' HTML-class fields with no wysiwyg type store special characters as entities.
				mValue = UtilCommon.ConvertSpecialCharacterToHtmlEntites(mValue, False)
			End If

			' replace softgrenze
			mValue = mValue.Replace("[%7E]", Chr(126))

			If (Me.Properties("wysiwyg").Value.Equals("1")) _
			Or (Me.Properties("wysiwyg").Value.Equals("4") And Not String.IsNullOrEmpty(mValue)) _
			Or (Me.Properties("wysiwyg").Value.Equals("5")) _
			Or (Me.Properties("wysiwyg").Value.Equals("6") And Not String.IsNullOrEmpty(mValue)) _
			Then
				' add <p> Tag only if it is  allowed
				'(don't add if text starts with <ul> or <ol> tag)
				If AllowAddingPTag(value) Then
					mValue = "<p>" & mValue & "</p>"
				End If

			End If

			Dim replacer As Regex
			' A paragraph holding only spaces, &nbsp; or breaks collapses to one: "<p> <br/>
			' </p>" becomes "<p>&nbsp;</p>".
			replacer = New Regex("<p>(&nbsp;|<br\/>|<br>|<br \/>|[ ])+<\/p>", RegexOptions.IgnoreCase)
			mValue = replacer.Replace(mValue, "<p>&nbsp;</p>")


			Me.Properties("Value").Value = mValue

		End Set
	End Property

	''' <summary>
	''' Returns text unchanged when search is absent; otherwise only the first occurrence is
	''' replaced.
	''' </summary>
	Private Function ReplaceFirst(ByVal text As String, ByVal search As String, ByVal replace As String) As String
		Dim pos As Integer = text.IndexOf(search)
		If pos < 0 Then
			Return text
		End If
		Return text.Substring(0, pos) & replace & text.Substring(pos + search.Length)
	End Function

	''' <summary>
	''' A matched &lt;p&gt;, &lt;ol&gt; or &lt;ul&gt; element anywhere in the text blocks
	''' wrapping, not only at the start. An opening tag without its closing tag does not block
	''' it.
	''' </summary>
	Private Function AllowAddingPTag(ByVal mValue As String) As Boolean
		' add <p> Tag only if it is  allowed
		If String.IsNullOrEmpty(mValue) Then Return False
		'(don't add if text starts with <p>, <ul> or <ol> tag)
		Dim matchP As Match = Regex.Match(mValue, "<p(.*?)>([\w\W]*?)</p>",
			RegexOptions.IgnoreCase)
		Dim matchOL As Match = Regex.Match(mValue, "<ol(.*?)>([\w\W]*?)</ol>",
			RegexOptions.IgnoreCase)
		Dim matchUL As Match = Regex.Match(mValue, "<ul(.*?)>([\w\W]*?)</ul>",
			RegexOptions.IgnoreCase)
		If matchP.Success Or matchOL.Success Or matchUL.Success Then
			' it is already a p-Tag or a list --> list or Box should not be closed by <p>
			Return False
		Else
			'add <p>
			Return True
		End If

	End Function

	''' <summary>
	''' Gets the Linked Text of the field.
	''' </summary>
	''' <value>String</value>
	''' <returns>String - The linked text.</returns>
	Public ReadOnly Property LinkText() As String
		Get

			If mValue = "" Then
				getFieldText()
				'Zur Kennzeichnung der Felder
				If EditMode Then mValue &= "</a><a href=""" & Me.PathInfo.EditPath & """ target=""edit"" ><img src=""" & Me.Web.TemplateServer & "/contentupdate/tool/img/cu.gif"" border=0 /></a>"
			End If
			' Unlike Value, this getter keeps mValue, so the next Value or LinkText read
			' returns this text, edit link included, without fetching again.
			Return If(mValue, "")

		End Get
	End Property
#End Region
	''' <summary>
	''' Fetch Actaul Text
	''' </summary>
	Private Sub getFieldText()
		' Types 1, 4, 5 and 6 and the default read LongValue. E-mail encryption is applied
		' only outside mail output.
		Select Case Me.Properties("wysiwyg").Value
			Case "1"
				mValue = Me.Properties("value").LongValue
				If Not IsMail Then
					mValue = UtilWysiwyg.EditorEmailEncrypt(mValue, False, True)
				End If
			Case "4"
				mValue = Me.Properties("value").LongValue
				If Not IsMail Then
					mValue = UtilWysiwyg.EditorEmailEncrypt(mValue, False, True)
				End If
			Case "5"
				mValue = UtilWysiwyg.EditorCleanInternalLinkData(Me.Properties("value").LongValue, Me.Preview, -1)
				mValue = mValue.Replace("[langid]", Me.LanguageCode.ToString)
				If Not IsMail Then mValue = UtilWysiwyg.EditorEmailEncrypt(mValue, False, True)
				mValue = UtilWysiwyg.ReplaceAmpInLink(mValue)
			Case "6"
				mValue = Me.Properties("value").LongValue
				mValue = UtilWysiwyg.EditorCleanInternalLinkData(mValue, Me.Preview, -1)
				mValue = mValue.Replace("[langid]", Me.LanguageCode.ToString)
				If Not IsMail Then mValue = UtilWysiwyg.EditorEmailEncrypt(mValue, False, True)
				mValue = UtilWysiwyg.ReplaceAmpInLink(mValue)
			Case "2"    'dropdown
				mValue = Me.Properties("Value").Value
				' Value was not set from template ->  set default option
				If Not mValue = "-1" And Not mValue = "" Then
					mValue = Me.Properties("Options").Value
				Else
					mValue = ""
				End If
			Case "3"
				'Auslesen für option und value
				Dim ValueProp As New CUPropertyHistory
				ValueProp.Language = Me.LanguageCode
				ValueProp.Load(Me.Id, 1, Me.LanguageCode, Me.TimestampId)
				mValue = ValueProp.Value  'muss id sein

				If Not mValue = "" Then
					Dim opt As String = Me.Properties("Options").Value
					' A "#" means the options are an inline "key#label;" list; otherwise the
					' stored value is taken as an object id.
					If InStr(opt, "#") > 0 Then
						Dim ind As Integer = 0
						Dim ind2 As Integer = 0


						'wenn opt code enthält
						ind = InStr(opt, mValue & "#")
						If ind > 0 Then
							mValue = Mid(opt, ind + Len(mValue) + 1)
							ind2 = InStr(mValue, ";")
							If ind2 > 0 Then mValue = Left(mValue, ind2 - 1)
						End If
					Else
						'für Pages die ID wird als Wert gesetzt, dann options ausgelesen
						Try
							Dim ObjSet As New FieldHistory
							ObjSet.Load(CInt(mValue))
							ObjSet.LanguageCode = Me.LanguageCode

							' ClassId 5 yields that field's raw text and ClassId 3 that page's
							' link. Any other class, or an exception (only logged), leaves
							' mValue as the id.
							If ObjSet.ClassId = CUClass.Field Then
								mValue = ObjSet.RawText
								ObjSet = Nothing
							ElseIf ObjSet.ClassId = CUClass.Page Then

								Dim oPage As New Page
								oPage.Load(ObjSet.Id)
								mValue = oPage.Link
								oPage = Nothing
							End If
						Catch exp As Exception
							Utility.WriteApplicationLog(exp.Message)
						End Try
					End If
				End If
			Case Else
				mValue = Me.Properties("value").LongValue
				If Not IsMail Then
					mValue = UtilWysiwyg.EditorEmailEncrypt(mValue, False, True)
				End If
		End Select


	End Sub

	''' <summary>
	''' Fetch Actaul Text
	''' </summary>
	Private Sub getFieldText(ByVal allowHTML As Boolean)
		' Without HTML this overload only delegates to the parameterless one.
		If allowHTML = False Then
			getFieldText()
			Exit Sub
		End If

		Select Case Me.Properties("wysiwyg").Value
			Case "5"
				mValue = UtilWysiwyg.EditorCleanInternalLinkData(Me.Properties("value").LongValue, Me.Preview, -1)
				mValue = mValue.Replace("[langid]", Me.LanguageCode.ToString)
			Case "6"
				' Type 6 here turns newlines into breaks before link cleaning. This overload
				' applies neither e-mail encryption nor ReplaceAmpInLink.
				mValue = Utility.NewlineToBreak(Me.Properties("value").LongValue)
				mValue = UtilWysiwyg.EditorCleanInternalLinkData(mValue, Me.Preview, -1)
				mValue = mValue.Replace("[langid]", Me.LanguageCode.ToString)
			Case "2"
				mValue = Me.Properties("Value").Value
				If Not mValue = "-1" And Not mValue = "" Then
					mValue = Me.Properties("Options").Value
				Else
					mValue = ""
				End If
			Case "3"
				'Auslesen für option und value
				Dim Options As String
				Dim ValueProp As New CUPropertyHistory
				ValueProp.Language = Me.LanguageCode
				ValueProp.Load(Me.Id, 1, Me.LanguageCode, Me.TimestampId)
				mValue = ValueProp.Value  'muss id sein
				If Not mValue = "" Then
					Options = Me.Properties("Options").Value
					If InStr(Options, "#") > 0 Then
						Dim ind As Integer = 0
						Dim ind2 As Integer = 0


						'wenn opt code enthält
						ind = InStr(Options, mValue & "#")
						If ind > 0 Then
							mValue = Mid(Options, ind + Len(mValue) + 1)
							ind2 = InStr(mValue, ";")
							If ind2 > 0 Then mValue = Left(mValue, ind2 - 1)
						End If
					Else
						'für Pages die ID wird als Wert gesetzt, dann options ausgelesen
						Try
							Dim ObjSet As New FieldHistory
							ObjSet.Load(CInt(mValue))
							ObjSet.LanguageCode = Me.LanguageCode
							If ObjSet.ClassId = CUClass.Field Then
								mValue = ObjSet.RawText
								ObjSet = Nothing
							ElseIf ObjSet.ClassId = CUClass.Page Then

								Dim oPage As New Page
								oPage.Load(ObjSet.Id)
								mValue = oPage.Link
								oPage = Nothing
							End If
						Catch exp As Exception
							Utility.WriteApplicationLog(exp.Message)
						End Try
					End If
				End If
			Case Else
				mValue = Me.Properties("value").LongValue
		End Select


	End Sub

#Region "Maskbox Region"

	''' <summary>
	''' Writes the Maskbox to the output stream.
	''' </summary>
	''' <param name="containerId">The id of the container.</param>
	Public Overloads Function MaskBox(ByVal containerId As Integer) As String
		Return MaskBox(containerId, "")
	End Function

	''' <summary>
	''' Writes the Maskbox to the output stream.
	''' </summary>
	Public Overloads Function MaskBox() As String
		Return MaskBox(0, "")
	End Function

	''' <summary>
	''' Writes the maskbox to the output stream.
	''' </summary>
	''' <param name="name">The name of the maskbox.</param>
	Public Overloads Function MaskBox(ByVal name As String) As String
		Return MaskBox(0, name)
	End Function

	''' <summary>
	''' The name is used as given when set. Otherwise it is "Id&lt;id&gt;", or
	''' "CT&lt;container&gt;XId&lt;id&gt;" for a container: container 4 and id 17 give
	''' "CT4XId17".
	''' </summary>
	Public Overloads Function MaskBox(ByVal containerId As Integer, ByVal name As String) As String
		' f - Status of checkbox for dropdown
		' maskBoxName - der Name der Textbox ( z.B. ch136)

		'Aufruf aus der Templatedatei
		Dim f As Boolean
		Dim maskBoxString, maskBoxName As String
		Dim disabled As Boolean

		If Not name = "" Then
			maskBoxName = name
			disabled = False
		Else
			If containerId = 0 Then
				maskBoxName = "Id" & Id
			Else
				maskBoxName = "CT" & containerId & "XId" & Id
			End If

			' if field is locked -> not editable -> disabled
			If Properties("locked").Value = "" Or Properties("locked").Value.ToLower = "false" Then
				disabled = IsReadOnly
			Else
				disabled = True
			End If
			
		End If
		' Every control built below is disabled, whatever name or lock state was found above.
		disabled = True
		
		Select Case Me.Properties("wysiwyg").Value
			Case "1"
				maskBoxString = Editor(maskBoxName, disabled)

			Case "2"    'checkbox

				' Checked only when the value stored at TimestampId is neither "" nor "-1".
				' The checkbox value is then the Options text.
				Prop.Load(Me.Id, 1, Me.LanguageCode, Me.TimestampId)
				Dim options As String = ""

				' Value was not set from template ->  set default option
				If Not Prop.Value = "-1" And Not Prop.Value = "" Then
					f = True
					options = Me.Properties("Options").Value
				End If
				maskBoxString = CheckBox(maskBoxName, options, f, disabled)

			Case "3"
				maskBoxString = DropDown(maskBoxName, Me.Properties("Options").Value, Me.Properties("Value").Value, disabled, Me.LanguageCode)

			Case "4"
				' A value that holds only markup counts as empty and gets an empty textarea
				' instead of an editor.
				Dim plainValue As String = Utility.RemoveTags(Me.Properties("Value").Value, True)
				If Not plainValue = "" Then
					maskBoxString = Editor(maskBoxName, disabled)
				Else
					maskBoxString = EmptyTextBox(maskBoxName, disabled)
				End If

			Case "5"
				' note: for the interactive contentsite CS , it does not make senes to preload links if the connected Page has only
				' following languages : 0 , 2 , 3 . in these cases the next Language should be used

				Dim plainLongValue As String = Utility.RemoveTags(Me.Properties("Value").LongValue, True)
				
				maskBoxString = Editor(maskBoxName, disabled)
				
			Case "6"
				Dim value As String = UtilWysiwyg.TrimWhitespace(Me.Properties("Value").LongValue)

				If Not value = "" Then
					maskBoxString = Editor(maskBoxName, disabled)
				Else
					maskBoxString = EmptyTextBox(maskBoxName, disabled)
				End If
				
			Case Else
				maskBoxString = TextBox(maskBoxName, disabled)

		End Select
		Return maskBoxString
	End Function

	''' <summary>
	''' Kreiert eine Textbox ohne Namen , um eine text box zu erhalten
	''' </summary>
	Public Function TextBox() As String
		Return TextBox("", False)
	End Function


	''' <param name="textBoxname">Der Texboxname</param>
	''' <param name="disabled">Die Textbox ist gesperrt</param>
	''' <returns>Maskenbox Html</returns>
	Private Function TextBox(ByVal textBoxname As String, ByVal disabled As Boolean) As String
		'Put content in textbox if any value exists
		Dim disabledStr As String = ""
		If disabled Then
			disabledStr = "disabled"
		End If

		Dim boxname As String
		If Not textBoxname = "" Then
			boxname = textBoxname
		Else
			boxname = ObjName
		End If

		' Get content of the text
		Dim ExValue As String = RawText & ""

		' create textbox
		Dim rows As String = Me.Properties("rows").Value
		Dim cols As String = Me.Properties("cols").Value
		If cols = "" Then
			cols = "50"    ' set default value
		End If

		' "[DATE]" is replaced with today's short date in the server culture.
		ExValue = ExValue.Replace("[DATE]", Now.Date.ToShortDateString)
		' Decoding before encoding keeps entities from being encoded twice: "&amp;" stays
		' "&amp;", not "&amp;amp;".
		ExValue = System.Web.HttpUtility.HtmlEncode(HtmlDecode(ExValue))

		'Maskenbox erzeugen und zurückliefern
		If rows > "1" Then
			Return "<textarea rows=""" & rows & """ name=""" & boxname & """ cols=""" & cols & """ " & disabledStr & "  class=""box"" >" & ExValue & "</textarea>"
		Else
			' input statt textarea weil das nur ein Zeile ist
			Return "<input type=""text"" name=""" & boxname & """ class=""box"" size=""" & cols & """ value=""" & ExValue & """ " & disabledStr & " />"
		End If
	End Function

	Private Function EmptyTextBox(ByVal textBoxname As String, ByVal disabled As Boolean) As String
		Dim disabledStr As String = ""
		If disabled Then
			disabledStr = "disabled"
		End If

		Dim boxname As String
		If Not textBoxname = "" Then
			boxname = textBoxname
		Else
			boxname = ObjName
		End If

		' Get content of the text
		Dim ExValue As String = "" & ""

		' create textbox
		Dim rows As String = Me.Properties("rows").Value
		Dim cols As String = Me.Properties("cols").Value
		If cols = "" Then
			cols = "50"    ' set default value
		End If

		ExValue = ExValue.Replace("[DATE]", Now.Date.ToShortDateString)
		' cols and rows are used as pixel sizes here: cols "" and rows "5" give "width: 50px;
		' height: 5px".
		Dim style As String = String.Format("width: {0}px; height: {1}px", cols, rows)
		'Maskenbox erzeugen und zurückliefern
		Return "<textarea  name=""" & boxname & """ style=""" & style & """ " & disabledStr & "  class=""box"" ></textarea>"

	End Function
	''' <summary>
	''' Falls back to the field at index 1 when the name is empty or the lookup throws.
	''' </summary>
	Private Shared Function GetDropDownTextValue(ByVal cont As Container, ByVal fieldName As String) As String
		Dim fieldValue As String
		If String.IsNullOrEmpty(fieldName) Then
			fieldValue = cont.Fields.Item(1).Value
		Else
			Try
				fieldValue = cont.Fields.Item(fieldName).Value
			Catch ex As Exception
				fieldValue = cont.Fields.Item(1).Value
			End Try

		End If
		Return fieldValue
	End Function
	''' <summary>
	''' Same fallback as GetDropDownTextValue, returning the field id.
	''' </summary>
	Private Shared Function GetDropDownIDValue(ByVal cont As Container, ByVal fieldName As String) As Integer
		Dim fieldValue As Integer
		If String.IsNullOrEmpty(fieldName) Then
			fieldValue = cont.Fields.Item(1).Id
		Else
			Try
				fieldValue = cont.Fields.Item(fieldName).Id
			Catch ex As Exception
				fieldValue = cont.Fields.Item(1).Id
			End Try

		End If
		Return fieldValue
	End Function
	Private Shared Function DropDown(ByVal Name As String, ByVal dropDownOptions As String, ByVal value As String, ByVal disabled As Boolean, ByVal lang As Int32) As String
		Dim strItem, dd As String
		Dim selected As String = ""
		Dim objId As Integer
		Dim p As New ObjectSet
		Dim t As New Obj
		Dim cnt As Integer

		Dim ddreader As SqlClient.SqlDataReader

		dd = ""

		'Query String or Array of VL or OL ID in table 'name'
		If Not dropDownOptions = "" Then

			' Options containing "SELECT" in any case run as SQL text. Column 0 becomes the
			' option value and column 1 the label.
			If dropDownOptions.ToUpper.Contains("SELECT") Then
				'-----------------------------
				ddreader = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(Utility.ConnString, _
																		CommandType.Text, _
																		dropDownOptions)

				Try
					Do While ddreader.Read()
						dd += "<option value=""" & ddreader(0).ToString & """ >" & ddreader(1).ToString & "</option>"
					Loop
				Finally
					ddreader.Close()
				End Try
			Else
				If InStr(dropDownOptions, "#") > 0 Then
					'dropdown options as input from dropdown
					dd = "<option value='" & Replace(Replace(dropDownOptions, "#", "' >"), ";", "</option><option value='") & "</option>"
				Else
					' se mform options from vl or ol that are planned in the form field options
					' option e.g. 6|title|desc
					Dim queryObjectIdDataAsString As String = dropDownOptions
					Dim orderBy As String = String.Empty
					Dim orderByOption As String = "position"
					Dim orderByDirection As String = "asc"

					' Forms: "6|title|desc" sets id 6, sort column and direction. "6|desc" (or
					' "asc") sets only the direction. "6|title" sets orderBy but leaves
					' orderByOption at "position". A pipe at position 0 is not split, so the
					' whole string goes to CType below.
					If (dropDownOptions.IndexOf("|") > 0) Then
						Dim queryString() As String
						queryString = dropDownOptions.Split("|"c)
						queryObjectIdDataAsString = queryString(0).Trim
						If queryString.Length > 2 Then
							orderBy = queryString(1).Trim
							orderByDirection = queryString(2).Trim
							orderByOption = orderBy
						Else
							If queryString(1).Trim.ToLower = "asc" Or queryString(1).ToLower = "desc" Then
								orderByDirection = queryString(1).Trim
							Else
								orderBy = queryString(1).Trim
							End If


						End If

					End If
					' sort by column
					' only sort by columns which are vl ol fields
					objId = CType(queryObjectIdDataAsString, Integer)

					p.Load(objId)
					p.LanguageCode = lang
					' ClassId 7 takes reference data. ClassId 2 or 3 lists the captions of
					' child objects of type 3, with their ids as values. Other classes give no
					' options.
					If p.ClassId = CUClass.ObjectSet Then
						dd = Field.GetReferenceDataAsDropdown(p.Id, lang, orderBy,
						 orderByOption, orderByDirection)
					End If

					If p.ClassId = CUClass.Rubric _
					   Or p.ClassId = CUClass.Page Then
						t.Load(p.Id)
						t.LanguageCode = lang
						For Each valueobject As Obj In t.GetChildObjects(CUClass.Page)
							strItem = valueobject.Caption
							cnt = valueobject.Id
							dd &= "<option value='" & cnt & "' >" & strItem & "</option>"
						Next
						t = Nothing
						p = Nothing
					End If
				End If


			End If

			'selected - Wert der ausgewählten Dropdown-Box
			If value <> "" Then
				' Only options written with single-quoted values can be marked selected; the
				' SQL branch writes double quotes. Matching is on the exact text "='value'".
				dd = Replace(dd, "='" & value & "'", "='" & value & "' selected ")
			End If
		End If

		If disabled Then selected = "disabled=""disabled"""  'falls doch kein Eigentümer


		Return "<select " & selected & " name=""" & Name & """ >" & dd & "</select>"

	End Function

	Private Shared Function CheckBox(ByVal fieldName As String, ByVal value As String, ByVal Checked As Boolean, ByVal disabled As Boolean) As String
		Dim selectedStr As String = ""
		Dim disabledStr As String = ""
		If Checked Then
			selectedStr = "checked = ""checked"""
		End If
		If disabled Then
			disabledStr = "disabled=""disabled"""
		End If

		Dim sCheckbox As String
		' The script and a hidden "cbox*<name>" input are written with every checkbox. The
		' hidden input carries the field name, because browsers do not post unchecked boxes.
		sCheckbox = "<script> function statusChanged(target) {" & vbCrLf
		sCheckbox = sCheckbox & "if (target.checked == true) {target.value='1' ;} " & vbCrLf
		sCheckbox = sCheckbox & "else {target.value=''; } " & vbCrLf
		sCheckbox = sCheckbox & "} </script> " & vbCrLf

		Return sCheckbox & "<input type=""checkbox"" onclick=""statusChanged(this)"" name=""" & fieldName & """  value=""" & value & """ " & selectedStr & "  " & disabledStr & " >" & _
			   "<input type=hidden name=cbox*" & fieldName & "  value='" & fieldName & "'  > "

	End Function

	''' <summary>
	''' Get Raw Text under the field, do not replace other fields in this code
	''' </summary>
	Private Function RawText() As String
		Return Me.Properties("Value").LongValue

	End Function

	''' <summary>
	''' Returns the "Editor" for the field.
	''' </summary>
	''' <param name="name">The name of the Maskbox.</param>
	''' <returns>String - the Maskbox.</returns>
	Public Function Editor(ByVal name As String) As String
		Return Editor(name, False)
	End Function

	''' <summary>
	''' Returns the "Editor" for the field.
	''' </summary>
	''' <param name="name">The name of the Maskbox.</param>
	''' <returns>String - the Maskbox.</returns>
	Public Function Editor(ByVal name As String, ByVal disabled As Boolean) As String
		Dim ah As Integer
		Dim src, content, rows, cols, wysiwyg As String

		src = ""
		ah = Me.Id
		content = ""

		rows = Me.Properties("rows").Value
		cols = Me.Properties("cols").Value
		wysiwyg = Me.Properties("wysiwyg").Value

		If Not IsReadOnly Then
			Dim disabledEditor As String = ""
			If disabled Then
				' A disabled editor is passed to the editor page as "readonly=true&". In the
				' read-only branch below the disabled argument is not used.
				disabledEditor = "readonly=true&"
			End If
			' Editor types 5 and 6 default to 390 by 230 and add a frame margin: 390 becomes
			' 420 wide and 230 becomes 269 high.
			If wysiwyg = "5" Or wysiwyg = "6" Then
				If rows = "" Then rows = "230"
				If cols = "" Then cols = "390"
				cols = (CInt(cols) + 30).ToString
				rows = (CInt(rows) + 39).ToString
				src = "wysiwyg10History.aspx?timestampId=" & Me.TimestampId.ToString & "&" & disabledEditor

				content = vbCrLf & "<input type=""hidden"" name=""" & name & """  >" & vbCrLf
				' The tick count gives every iframe URL a unique reload value, so the editor
				' page is fetched fresh each time.
				content &= "<iframe style=""margin-bottom: 0em; border:0;"" width=""" & cols & """ height=""" & rows & """ name=""Editor" & name & """ id=""Editor" & name & """  src=""" & src & "reload=" & DateTime.Now.Ticks.ToString & "&Lang=" & LanguageCode & "&Field_id=" & ah & "&webid=" & Me.Web.Id.ToString() & "&w=" & cols & "&h=" & rows & """ frameborder=""0""></iframe>" & vbCrLf
				' Registers the field in wysiwyg10Array, which must already exist in the page
				' script.
				content &= "<script type=""text/javascript"">" & vbCr & " wysiwyg10Array[wysiwyg10Array.length]= '" & name & "'; " & vbCrLf
				content &= "</script>" & vbCrLf

			Else
				content &= vbCrLf & "<input type=""hidden"" name=""" & name & """  >" & vbCrLf
				'Menü drucken
				content &= "<ol class=""wysiwyg"" disabled >" & vbCrLf
				content &= "<li><a href=""javascript:doFormat('" & name & "','cut')"" TabIndex=""100"" title=""Ausschneiden"" ><img  border=""0"" src=""img/cut.gif"" alt=""Ausschneiden"" /></a></li>" & vbCrLf
				content &= "<li><a href=""javascript:doFormat('" & name & "','copy')"" TabIndex=""101"" title=""Kopieren"" ><img border=""0"" src=""img/copy.gif"" alt=""Kopieren"" ></a></li>" & vbCrLf
				content &= "<li><a href=""javascript:doFormat('" & name & "','paste')"" TabIndex=""102"" title=""Einfügen"" ><img border=""0"" src=""img/paste.gif"" alt=""Einfügen"" ></a></li>" & vbCrLf
				content &= "</ol>" & vbCrLf
				content &= "<ol class=""wysiwyg"" >" & vbCrLf
				content &= "<li><a href=""javascript:doFormat('" & name & "','Bold')"" TabIndex=""103"" title=""Fett"" ><img border=""0"" src=""img/bold.gif"" alt=""Fett"" ></a></li>" & vbCrLf
				content &= "<li><a href=""javascript:doFormat('" & name & "','Italic')"" TabIndex=""104"" title=""Kursiv"" ><img border=""0"" src=""img/italic.gif"" alt=""Kursiv"" ></a></li>" & vbCrLf
				content &= "<li><a href=""javascript:doFormat('" & name & "','Underline')"" TabIndex=""105"" title=""Unterstreichen"" ><img border=""0"" src=""img/underline.gif"" alt=""Unterstreichen"" ></a></li>" & vbCrLf

				content &= "</ol>" & vbCrLf
				content &= "<ol class=""wysiwyg"" >" & vbCrLf
				content &= "<li><a href=""javascript:doFormat('" & name & "','InsertUnorderedList')"" TabIndex=""109"" title=""Liste"" ><img border=""0"" src=""img/ul.gif"" alt=""Liste"" ></a></li>" & vbCrLf
				content &= "<li><a href=""javascript:doFormat('" & name & "','InsertOrderedList')"" TabIndex=""110"" title=""Aufzählungs Liste"" ><img border=""0"" src=""img/ol.gif"" alt=""Aufzählungs Liste"" ></a></li>" & vbCrLf
				content &= "<li><a href=""javascript:LinkWindow('" & name & "')"" TabIndex=""111"" title=""Hyperlink"" ><img border=""0"" src=""img/link.gif"" alt=""Hyperlink"" ></a></li>" & vbCrLf

				content &= "</ol>" & vbCrLf
				content &= "<ol class=""wysiwyg"" >" & vbCrLf
				content &= "<li><a href=""javascript:RemoveFormat('" & name & "')"" TabIndex=""112"" title=""Formatierungen entfernen"" ><img border=""0"" src=""img/remform.gif"" alt=""Formatierungen entfernen"" ></a></li>" & vbCrLf
				content &= "</ol>" & vbCrLf

				'direkt den Editor laden
				src = "wysiwyg10History.aspx?timestampId=" & Me.TimestampId.ToString & "&" & disabledEditor
				content &= "<iframe style=""margin-bottom: 0em"" width=""" & cols & """ height=""" & rows & """ id=""Editor" & name & """  src=""" & src & "reload=" & DateTime.Now.Ticks.ToString & "&Lang=" & LanguageCode & "&Field_id=" & ah & """ frameborder=""0""></iframe>" & vbCrLf
				content &= "<script type=""text/javascript"">" & vbCr & " wysiwygArray[wysiwygArray.length]= '" & name & "'; " & vbCrLf
				content &= "</script>" & vbCrLf


			End If


		Else
			'Readonly
			src = "wysiwyg10History.aspx?timestampId=" & Me.TimestampId.ToString & "&"
			content &= "<iframe width=""" & cols & """ height=""" & rows & """ id=""Editor" & name & """  src=""" & src & "Lang=" & LanguageCode & "&Field_id=" & ah & """ frameborder=""0""></iframe>" & vbCrLf
		End If

		Return content

	End Function

#End Region

	''' <summary>
	''' Properties
	''' </summary>
	Public Shadows ReadOnly Property Properties() As PropertiesHistory
		Get
			' Loaded once per instance; LoadDeleted sets the field directly instead.
			If mProperties Is Nothing Then
				mProperties = UtilHistory.LoadProperties(Me)
			End If
			Return mProperties
		End Get
	End Property

End Class
