' Renders parts of a container editor and keeps matrix questions in step. The file list comes back
' as an HTML string, while the blog tag, object set and product list rows are written straight to
' an HtmlTextWriter. The container in mContainer supplies the language code, ids and web id that
' these rows embed. Questions that share a MatrixID property form a group. Answers are matched
' across that group by their 1-based position in each question's Answers, not by id, so members
' must keep their answers in the same order.
Imports System.Collections.Generic
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports Renmenex.Labelling
Imports Renmenex.Kalingo


Partial Public Class ContainerEditor
    Inherits WebControl

#Region "Properties"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Each file becomes a list item with its HTML-encoded caption and a link to fileWindow. An
    ''' empty collection returns an empty string rather than an empty list.
    ''' </summary>
    Public Function FileList(ByVal files As Files) As String

        Dim idx As Integer = 0

        Dim sb As New Text.StringBuilder
        Dim escapedString As String = ""

        ' Passing Nothing throws ArgumentNullException, so callers must pass a collection even
        ' when there are no files.
        If files Is Nothing Then
            Throw New ArgumentNullException("files")
        End If

        If files.Count > 0 Then
            For Each fileItem As File In files
                ' The cub file is loaded from the item's templatePath property, file name and
                ' store, so that its ReferFileName can be added to the displayed name by
                ' DisplayReferFilename.
                Dim cub As CubFile = UtilCommon.LoadCubFile(fileItem.Properties("templatePath").Value, fileItem.FileName, fileItem.FileStore)

                idx += 1

                sb.Append("<li><p>")
                sb.Append(HttpUtility.HtmlEncode(fileItem.Caption))
                sb.Append(":</p><a href=javascript:fileWindow(")
                ' The three values are joined with commas and no quotes, so file id 12, language 1
                ' and parent 5 give fileWindow(12,1,5).
                sb.Append(fileItem.Id & "," & mContainer.LanguageCode & "," & mContainer.ParentId)
                sb.Append(") title=""" & HttpUtility.HtmlEncode(fileItem.FileName) & """><img border=""0"" src=""img/class/class9.gif"" alt="""" />")
                sb.Append("<span id=""" & HttpUtility.HtmlEncode(fileItem.ObjName) & """ >" & HttpUtility.HtmlEncode(fileItem.FileName) & UtilCommon.DisplayReferFilename(fileItem.FileName, cub.ReferFileName) & "</span></a></li>")

            Next


            ' The list wrapper is added only after every item has been appended, which is why the
            ' items are first collected in sb.
            escapedString = "<ul class=""filelist"">" & sb.ToString() & "</ul>"

        End If

        Return escapedString

    End Function

    ''' <summary>
    ''' Writes a two-cell row, with the encoded caption and the tag's mask box for the container id.
    ''' The row is written only when LanguageCheck passes for the container's language; otherwise
    ''' nothing is written.
    ''' </summary>
    Public Function RenderBlogTag(ByVal writer As HtmlTextWriter, ByVal o As Obj) As String

        Dim tag As New BlogTag

        tag.LanguageCode = mContainer.LanguageCode
        tag.Load(o.Id)

        If tag.LanguageCheck(mContainer.LanguageCode) = True Then

            writer.WriteFullBeginTag("tr")
            ' Indent is raised for the row content and lowered before the closing tr, so the
            ' writer's indentation returns to its earlier level.
            writer.Indent += 1
            writer.WriteBeginTag("td")
            writer.WriteAttribute("class", "FieldCaption")
            writer.Write(HtmlTextWriter.TagRightChar)
            writer.WriteEncodedText(tag.Caption)
            writer.WriteEndTag("td")
            writer.WriteLine()
            writer.WriteFullBeginTag("td")
            ' The mask box output goes through Write, so it is written without encoding.
            writer.Write(tag.MaskBox(mContainer.Id))
            writer.WriteEndTag("td")
            writer.Indent -= 1
            writer.WriteEndTag("tr")
            writer.WriteLine()

        End If


    End Function

    ''' <summary>
    ''' Writes a caption cell and renders the shared mObjectSetWebUI control into the second cell.
    ''' When that control is Nothing, the cell stays empty.
    ''' </summary>
    Public Sub RenderObjectSet(ByVal writer As HtmlTextWriter, ByVal o As Obj)

        writer.WriteFullBeginTag("tr")
        writer.Indent += 1
        writer.WriteBeginTag("td")
        writer.WriteAttribute("class", "FieldCaption")
        writer.Write(HtmlTextWriter.TagRightChar)
        writer.WriteEncodedText(o.Caption)
        writer.WriteEndTag("td")
        writer.WriteFullBeginTag("td")

        If (mObjectSetWebUI IsNot Nothing) Then

            ' Blog mode is copied from this editor and async is forced on before each render. An
            ' exception is only traced, so the closing td and tr are still written and the rest of
            ' the editor keeps rendering.
            Try
                mObjectSetWebUI.IsBlogMode = Me.isBlogMode
                mObjectSetWebUI.IsAsync = True
                mObjectSetWebUI.RenderControl(writer)

            Catch ex As Exception
                Trace.WriteLine("ContainerEditor.Render() render objectSet error: " & ex.Message)
            End Try

        End If

        writer.WriteEndTag("td")
        writer.Indent -= 1
        writer.WriteEndTag("tr")
    End Sub

    ''' <summary>
    ''' Reads DisplayList, AllowPositionSetting and SortDefinition from o, builds the whole row in
    ''' one StringBuilder and writes it once. When DisplayList is off, the row holds only the
    ''' caption.
    ''' </summary>
    Public Sub RenderProductList(ByVal writer As HtmlTextWriter, ByVal o As Obj)

        Dim mDisplayList As Boolean = False
        Dim mAllowPositionSetting As Boolean = False
        Dim mSortDefinition As String = ""
        Dim html As New System.Text.StringBuilder


        ' DisplayList Property
        If (o.Properties("DisplayList").Value IsNot Nothing) Then
            ' Only "true" or "1", in any letter case, turns the flag on. Any other value, or a
            ' missing one, leaves it False.
            If (o.Properties("DisplayList").Value.ToLower() = "true" Or
                o.Properties("DisplayList").Value.ToLower() = "1") Then
                mDisplayList = True
            End If
        End If

        ' AllowPositionSetting Property
        If (o.Properties("AllowPositionSetting").Value IsNot Nothing) Then
            If (o.Properties("AllowPositionSetting").Value.ToLower() = "true" Or
                o.Properties("AllowPositionSetting").Value.ToLower() = "1") Then
                mAllowPositionSetting = True
            End If
        End If

        ' AllowPositionSetting Property
        If (o.Properties("AllowPositionSetting").Value IsNot Nothing) Then
            If (o.Properties("AllowPositionSetting").Value.ToLower() = "true" Or
                o.Properties("AllowPositionSetting").Value.ToLower() = "1") Then
                mAllowPositionSetting = True
            End If
        End If

        ' SortDefinition Property
        If (o.Properties("SortDefinition").Value IsNot Nothing) Then
            ' SortDefinition is read as a field name that may end in " asc" or " desc".
            mSortDefinition = o.Properties("SortDefinition").Value
        End If


        html.Append("<tr>")
        html.Append(String.Format("<td class='FieldCaption' >{0}</td>", HttpUtility.HtmlEncode(o.Caption)))
        html.Append("<td>")

        If mDisplayList Then

            Dim objWebId As Integer = mContainer.Web.Id
            Dim objPartId As Integer = mContainer.Id
            Dim languageId As Integer = mContainer.LanguageCode
            Dim productListHtml As String = ""
            Dim positionInputHtml As String = ""


            Dim WProdOverview As New WebProductOverviewDto()
            WProdOverview.ObjWebId = objWebId
            WProdOverview.ObjPartId = objPartId
            WProdOverview.LanguageId = languageId
            ' For "Name DESC", IndexOf returns 4, so IsAscending is False. For "name" or "name
            ' asc", it returns -1, which gives ascending.
            WProdOverview.IsAscending = mSortDefinition.IndexOf(" desc", StringComparison.OrdinalIgnoreCase) <= 0
            ' The suffixes are stripped after lowercasing, so "Name DESC" becomes "name desc" and
            ' then "name".
            WProdOverview.SortBy = mSortDefinition.ToLower().Replace(" asc", "").Replace(" desc", "")
            WProdOverview.AllowPositionSetting = mAllowPositionSetting

            Dim mProdList As List(Of ProductListDto)

            ' If ProductList throws, the list is treated as empty, so the table and its header
            ' still render, just without save buttons.
            Try
                mProdList = WProdOverview.ProductList
            Catch ex As Exception
                mProdList = New List(Of ProductListDto)
            End Try

            ' The save button appears only when there are products. The same markup is appended
            ' both above and below the table.
            If mProdList.Count > 0 Then
                productListHtml = "<input class='button' type='button' onclick='prodList.save();' value='" + Me.CULabelling.getString("ProdListSaveLabel") + "' name='btnSaveProdList' style='margin:5px 0px 5px 0px;'>"
            End If

            html.Append(productListHtml)
            html.Append(String.Format("<table class='table-prod' data-obj-web-id='{0}'  data-obj-part-id='{1}'>", objWebId, objPartId))

            html.Append(String.Format("<tr class='table-header'><td>{0}</td><td>{1}</td><td>{2}</td></tr>", Me.CULabelling.getString("PositionLabel"),
                                                                                                Me.CULabelling.getString("PROD_ProductNr"),
                                                                                                Me.CULabelling.getString("PROD_ProductName")))

            positionInputHtml = ""
            ' Both row templates use placeholders 0 to 4: overview id, product id, position (used
            ' in the data attribute and as the input value), product number and product name.
            ' Without position setting, the input gets the prod-inactive class and pointer-events
            ' none. The onkeyup regex has no g flag, so each keystroke removes only the first
            ' non-digit.
            If mAllowPositionSetting Then
                positionInputHtml = "<tr class='table-prod-row' data-web-prod-over-id='{0}' data-prod-id='{1}' data-prod-pos='{2}'> <td><input type='Text' class='prod-position' onkeyup='this.value=this.value.replace(/[^\d]/,"""")'  style='width:30px' value='{2}' /></td> <td>{3}</td> <td>{4}</td> </tr>"
            Else
                positionInputHtml = "<tr class='table-prod-row' data-web-prod-over-id='{0}' data-prod-id='{1}' data-prod-pos='{2}'> <td><input type='Text' class='prod-position prod-inactive' onkeyup='this.value=this.value.replace(/[^\d]/,"""")'  style='width:30px; pointer-events: none;' value='{2}' /></td> <td>{3}</td> <td>{4}</td> </tr>"
            End If


            If mProdList.Count > 0 Then

                For Each prod As ProductListDto In WProdOverview.ProductList

                    ' Only the product number and name are HTML-encoded; the ids and the position
                    ' are inserted as they are.
                    html.Append(String.Format(positionInputHtml, prod.WebProductOverviewId, prod.ProductId, prod.Position, HttpUtility.HtmlEncode(prod.ProductNr), HttpUtility.HtmlEncode(prod.ProductName)))
                Next

            End If

            html.Append("</table>")
            html.Append(productListHtml)

            ' Both alert boxes are emitted with the hide-alert class and localized label and
            ' message texts.
            html.Append(String.Format("<div class='alert-box success hide-alert'><span>{0}: </span>{1}</div>", Me.CULabelling.getString("SuccessLabel"), Me.CULabelling.getString("SaveProdListSuccess")))
            html.Append(String.Format("<div class='alert-box error hide-alert'><span>{0}: </span>{1}</div>", Me.CULabelling.getString("ErrorLabel"), Me.CULabelling.getString("SaveProdListFail")))

        End If
        ' The closing cell and row are appended even when DisplayList is off.
        html.Append("</td></tr>")

        writer.Write(html.ToString)
        writer.WriteLine()

    End Sub


#Region "Matrix - Helper"

    ''' <summary>
    ''' Counts the questions in the list whose MatrixID property equals MatrixID.
    ''' </summary>
    Private Function getMatrixQuestionCount(ByVal QuestionList As Questions, ByVal MatrixID As String) As Integer

        Dim idx As Integer = 0

        For Each q As Question In QuestionList
            If q.Properties("MatrixID").Value = MatrixID Then
                idx = idx + 1
            End If
        Next

        Return idx
    End Function


    ''' <summary>
    ''' Returns the 1-based position of QuestionID among that matrix's questions, in list order. For
    ''' members with ids 7, 9 and 12, question 9 gives 2. If the id is not in the matrix, the result
    ''' equals the member count.
    ''' </summary>
    Private Function getActualMatrixPosition(ByVal QuestionList As Questions, ByVal MatrixID As String, ByVal QuestionID As Integer) As Integer

        Dim idx As Integer = 0

        For Each q As Question In QuestionList
            If q.Properties("MatrixID").Value = MatrixID Then
                idx = idx + 1
                If q.Id = QuestionID Then
                    Exit For
                End If
            End If
        Next

        Return idx
    End Function


    ''' <summary>
    ''' First finds the 1-based position of AnswerID in MatrixQuestion's answers. Then, for every
    ''' other question in the same matrix, it copies Value and MultipleAnswer and sets the answer at
    ''' that same position to Value. If AnswerID is the third answer, each sibling's third answer is
    ''' changed. If AnswerID is not found, the position equals the answer count. Siblings with fewer
    ''' answers than that position are left alone.
    ''' </summary>
    Private Sub SaveMatrixAnswer(ByVal QuestionList As Questions, ByVal MatrixQuestion As Question, ByVal AnswerID As Integer, ByVal Value As String)

        Dim idx As Integer = 0
        Dim i As Integer = 0

        For Each ans As Answer In MatrixQuestion.Answers
            idx = idx + 1
            If ans.Id = AnswerID Then Exit For
        Next

        For Each q As Question In QuestionList

            ' The answer counter is reset for each question, so position matching starts again at
            ' 1.
            i = 0

            If q.Properties("MatrixID").Value = MatrixQuestion.Properties("MatrixID").Value Then

                If q.Id <> MatrixQuestion.Id Then

                    q.Value = MatrixQuestion.Value

                    q.Properties("MultipleAnswer").Value = MatrixQuestion.Properties("MultipleAnswer").Value

                    For Each ans As Answer In q.Answers
                        i = i + 1

                        If i = idx Then
                            ans.Value = Value
                            Exit For
                        End If

                    Next

                End If

            End If

        Next

    End Sub


    ''' <summary>
    ''' Each matrix question with fewer answers than MatrixQuestion gets exactly one new answer per
    ''' call, so a sibling that is two short gets only one. MatrixQuestion itself is never short, so
    ''' it is skipped.
    ''' </summary>
    Private Sub AddMatrixAnswer(ByVal QuestionList As Questions, ByVal MatrixQuestion As Obj)

        For Each q As Question In QuestionList

            If q.Properties("MatrixID").Value = MatrixQuestion.Properties("MatrixID").Value Then

                If q.Answers.Count < MatrixQuestion.Answers.Count Then
                    ' The new answer's object name comes from CheckObjName("Answer", q).
                    q.CreateCUObject(CUClass.Answer, CheckObjName("Answer", q))
                End If

            End If

        Next

    End Sub


    ''' <summary>
    ''' The first pass finds the position j of AnswerID within QuestionID's answers, along with that
    ''' question's MatrixID. The second pass deletes the answer at position j from every other
    ''' question of the matrix. The question's own answer is not deleted here. If QuestionID is not
    ''' in the list, j stays 0, which no position matches, so nothing is deleted.
    ''' </summary>
    Private Sub DeleteMatrixAnswer(ByVal QuestionList As Questions, ByVal QuestionID As Integer, ByVal AnswerID As Integer)

        Dim i As Integer
        Dim j As Integer = 0
        Dim MatrixID As String = ""

        For Each q As Question In QuestionList
            If q.Id = QuestionID Then

                For Each ans As Answer In q.Answers
                    j = j + 1
                    If ans.Id = AnswerID Then Exit For
                Next

                MatrixID = q.Properties("MatrixID").Value
            End If
        Next

        For Each q As Question In QuestionList

            i = 0

            If q.Properties("MatrixID").Value = MatrixID Then
                If q.Id <> QuestionID Then

                    For Each ans As Answer In q.Answers
                        i = i + 1

                        If i = j Then
                            ans.Delete()
                            Exit For
                        End If

                    Next

                End If

            End If

        Next

    End Sub


    ''' <summary>
    ''' The comparison is ordinal and ignores case. Value must not be Nothing, because Equals is
    ''' called on it.
    ''' </summary>
    Private Function CheckSameValueCaptionBeforeChanged(ByVal value As String, ByVal caption As String) As Boolean
        Return value.Equals(caption, StringComparison.OrdinalIgnoreCase)
    End Function

#End Region

#End Region
End Class
