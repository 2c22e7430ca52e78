Option Explicit On
Imports System.Text.RegularExpressions
Imports System.Data.SqlClient
Imports System.Configuration.ConfigurationManager
Imports System.Web
Imports Renmenex.Utility

Partial Public Class CorrectAllInternalLinks
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Nothing runs on load; all the work happens in the button click handler below.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Loads every text value from the view, strips temp_href attributes, then rewrites each
    ''' rel/href pair through UpdateLinkPreviewMode and assigns the result back to the owning Obj,
    ''' but only when the text actually changed.
    ''' </summary>
    Protected Sub CheckAndCorrectInternalLinkBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckAndCorrectInternalLinkBtn.Click
        ' Because IgnorePatternWhitespace is set, spaces written in these patterns are not matched
        ' literally. The "other" group cannot pass "href=" or ">", so a match stays inside one
        ' tag.
        Dim links As String = " (?<rel>rel=""[^\""]*""\W*)(?<other>(((?!(href=|>)).)*))(?<href>href=""[^\""]*"")"
        ' IgnoreCase lets "HREF=" or "Rel=" match as well.
        Dim options As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.IgnorePatternWhitespace
        Dim reg As New Regex(links, options)
        ' Both evaluators point at the same method, so rel-first and href-first tags get identical
        ' treatment.
        Dim evaluator As New MatchEvaluator(AddressOf UpdateLinkPreviewMode)

        ' Covers tags where href comes before rel; both orders go to the same evaluator.
        Dim links2 As String = "(?<href>\s?href=""[^\""]*""\W*)(?<other>(((?!(rel=|>)).)*))(?<rel>rel=""[^\""]*"")"
        Dim reg2 As New Regex(links2, options)
        Dim evaluator2 As New MatchEvaluator(AddressOf UpdateLinkPreviewMode)

        ' Matches the full attribute, including its quoted value, so the value is removed along
        ' with the name.
        Dim tem As String = "temp_href=""[^\""]*"""
        Dim regtemp As New Regex(tem, options)

        Dim temString As String = "temp_href"
        Dim regtempstring As New Regex(temString, options)

        Dim lst As New List(Of TempObj)
        ' The list starts empty and is filled with one TempObj per row of the view.
        SetDataToList(lst)
        For Each ti In lst
            Dim v = ti.Value
            ' Drops the whole temp_href attribute first, then any bare "temp_href" text left over.
            v = regtemp.Replace(v, "")
            v = regtempstring.Replace(v, "")

            ' Runs before reg2. Every result from UpdateLinkPreviewMode places rel before href, so
            ' tags already rewritten here are not matched again by reg2, which needs href first.
            If reg.IsMatch(v) Then
                v = reg.Replace(v, evaluator)
            End If
            If reg2.IsMatch(v) Then
                v = reg2.Replace(v, evaluator2)
            End If

            ' Only values whose text changed are written back.
            If Not v.Equals(ti.Value) Then
                ' The Obj is loaded by the row's obj_id and switched to the row's language before
                ' its Value property is set.
                Dim o As New Obj(ti.obj_id)
                o.LanguageCode = ti.language_id
                o.Properties("Value").Value = v
            End If
        Next
    End Sub

    ''' <summary>
    ''' Appends rows to the caller's list instead of replacing it. Any exception is rethrown to the
    ''' click handler, which stops the whole run.
    ''' </summary>
    Private Sub SetDataToList(ByVal lst As List(Of TempObj))
        Try
            Using conn As New SqlConnection(Utility.ConnString)
            Dim cmd As New SqlCommand("select * from udvw_OBJ_PROP_VALUE_GetTextValue", conn)

            ' The connection is newly created here, so it is always closed at this point and gets
            ' opened.
            If conn.State = ConnectionState.Closed Then conn.Open()
            Using reader As SqlDataReader = cmd.ExecuteReader()

            'Populate the list
            While reader.Read()
                ' A NULL column leaves its field at the default, 0 or Nothing.
                Dim obj As New TempObj
                If Not reader.IsDBNull(reader.GetOrdinal("obj_prop_value_id")) Then obj.obj_prop_value_id = reader.GetInt32(reader.GetOrdinal("obj_prop_value_id"))
                If Not reader.IsDBNull(reader.GetOrdinal("obj_id")) Then obj.obj_id = reader.GetInt32(reader.GetOrdinal("obj_id"))
                If Not reader.IsDBNull(reader.GetOrdinal("language_id")) Then obj.language_id = reader.GetInt32(reader.GetOrdinal("language_id"))
                If Not reader.IsDBNull(reader.GetOrdinal("Value")) Then obj.Value = reader.GetString(reader.GetOrdinal("Value"))

                lst.Add(obj)
            End While
            End Using
            End Using
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Builds the replacement text for one matched tag. The object id comes from "##digits##"
    ''' inside rel, and the language comes from the digit after "Lang=". Example: a rel containing
    ''' ##42## and Lang=2 gives obj_id 42 and language 2.
    ''' </summary>
    Public Function UpdateLinkPreviewMode(ByVal m As Match) As String
        Dim result As String
        Dim link_rel As String
        Dim link_href As String
        Dim link_other As String

        Dim link_objId As String = ""

        If m.Groups("href").Success AndAlso m.Groups("rel").Success Then
            link_rel = m.Groups("rel").Value
            link_href = m.Groups("href").Value
            link_other = m.Groups("other").Value

            Dim tempstring As String = ""
            ' lang is a String that starts as "0", so it is never empty when the condition below
            ' checks it.
            Dim lang As String = 0
            Dim comment As String = "##[0-9]{1,10}##"
            Dim regoption As RegexOptions = RegexOptions.IgnoreCase
            Dim regComment As New Regex(comment)
            ' With no "##digits##" in rel, Value is the empty string, so link_objId stays "" and
            ' the tag falls through to the else branch.
            tempstring = regComment.Match(link_rel).Value

            ' Up to 10 digits are allowed. A value above the Int32 range, such as 9999999999,
            ' fails the TryParse below and takes the else branch.
            link_objId = tempstring.Replace("#", "")

            ' Only one digit after "Lang=" or "&amp;amp" is taken. With no match, lang stays "0".
            comment = "(Lang=|&amp;amp)[0-9]"
            regComment = New Regex(comment, regoption)
            tempstring = regComment.Match(link_rel).Value
            If tempstring.Length > 0 Then
                tempstring = tempstring.ToLower()
                tempstring = tempstring.Replace("lang=", "").Replace("&amp;amp", "")
                Integer.TryParse(tempstring, lang)

            End If

            ' The empty check comes first, so TryParse is never tried on an empty id.
            If link_objId <> "" AndAlso Integer.TryParse(link_objId, link_objId) AndAlso lang <> "" AndAlso Integer.TryParse(lang, lang) Then
                Try
                    Dim o As Obj = New Obj(link_objId)
                    o.LanguageCode = lang
                    Dim v As String = o.Web.LiveServer & o.Web.LivePath & o.Properties("path").Value & o.Properties("filename").Value
                    o.Preview = True
                    Dim link As String = o.Link

                    v = v.Replace("://", "$$").Replace("//", "/").Replace("$$", "://")
                    ' {{ and }} are String.Format escapes for literal braces.
                    link_rel = String.Format("rel=""{{##obj_id##:##{0}##, ##internal##:##true##, ##preview##:##{1}&WebId={2}##}}"" ", o.Id, link, CType(o.Web, Obj).Id)
                    ' The original href is dropped and replaced by the live URL in v. Any other
                    ' attributes follow it.
                    result = link_rel & "href=""" & v & """ " & link_other
                Catch ex As Exception
                    ' If loading or reading the Obj fails, the output matches the else branch: the
                    ' same text, with rel moved ahead of other and href.
                    result = link_rel & link_other & link_href

                End Try
            Else
                ' Without a usable id the tag keeps its text, but rel is moved before href.
                result = link_rel & link_other & link_href
            End If

        Else
            ' Both patterns in the click handler require the rel and href groups, so matches from
            ' those regexes never reach this branch.
            result = ""

        End If
        Return result
    End Function

    ''' <summary>
    ''' Holds one row of the view. A column that was NULL keeps its default value.
    ''' </summary>
    Public Class TempObj
        Private m_obj_prop_value_id As Integer
        Private m_obj_id As Integer
        Private m_language_id As Integer
        Private m_Value As String

        Public Property obj_prop_value_id As Integer
            Get
                Return m_obj_prop_value_id
            End Get
            Set(ByVal value As Integer)
                m_obj_prop_value_id = value
            End Set
        End Property

        Public Property obj_id As Integer
            Get
                Return m_obj_id
            End Get
            Set(ByVal value As Integer)
                m_obj_id = value
            End Set
        End Property

        Public Property language_id As Integer
            Get
                Return m_language_id
            End Get
            Set(ByVal value As Integer)
                m_language_id = value
            End Set
        End Property

        Public Property Value As String
            Get
                Return m_Value
            End Get
            Set(ByVal value As String)
                m_Value = value
            End Set
        End Property

    End Class
End Class
