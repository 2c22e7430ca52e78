Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports System.Web.UI
Imports System.Web.UI.WebControls

<DefaultProperty("Text"), _
    ToolboxData("<{0}:CUObjectSet runat=server></{0}:CUObjectSet>")> _
Public Class CUObjectSet
    Inherits System.Web.UI.WebControls.Repeater

    Private mObjectSet As ObjectSet
    Private mName As String
    Private mSort As String
    Private mFilter As String
    Private mMaxRows As Integer = 0
    Private mContainers As Containers
    ''' <summary>
    ''' Holds the markup collected by Idv_ItemDataBound. Render writes it out ahead of the base
    ''' output.
    ''' </summary>
    Private IndividualContent As String = String.Empty
    ''' <summary>
    ''' Counts entries that passed the params condition under option 2. Render sets it to -1 when
    ''' the object set has no individual content, which switches off the clearing rule.
    ''' </summary>
    Private mIndivContCount As Integer = 0
    ''' <summary>
    ''' Filled from Web by getParentContainer. A value above zero is passed as WebId when the set is
    ''' loaded by name.
    ''' </summary>
    Private webId As Integer = 0

    Public Property Web() As String
    ''' <summary>
    ''' When True, the object set checks for active entries while loading, and OnPreRender removes
    ''' inactive entries again. When False, the set ignores that check.
    ''' </summary>
    Public Property ForceActiveEntryCheck() As Boolean

    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        MyBase.OnInit(e)
        ' The capture handler is attached only when the setting is "1". OnPreRender may detach it
        ' again, depending on the object set.
        If Utility.GetSettingValue("NLIndivContent") = "1" Then
            AddHandler ItemDataBound, AddressOf Me.Idv_ItemDataBound
        End If
    End Sub

    ''' <summary>
    ''' Resolves mObjectSet and mContainers once; if Containers was already set, nothing is loaded.
    ''' It walks up the parent chain to the first CUContainer, CUControl, or item of another
    ''' CUObjectSet, and takes that container's object sets. A CUControl also supplies the page's
    ''' language code.
    ''' </summary>
    Private Sub getParentContainer()
        webId = UtilCommon.GetObjIdByNameOrId(Me.Web)
        Dim ctl As System.Web.UI.Control
        ' Without a name there is nothing to load, and mObjectSet keeps its previous value.
        If mName = "" Then
            Return
        End If

        Dim cupageLangCode As Integer
        Dim cuctrl As CUControl
        Dim os As ObjectSets = New ObjectSets
        cupageLangCode = -1

        If mContainers Is Nothing Then
            ctl = Me.Parent

            'Hole ObjectSets
            While ctl IsNot Nothing
                If TypeOf ctl Is CUContainer Then
                    Dim cucont As CUContainer = CType(ctl, CUContainer)
                    os = CType(cucont.Container, Obj).ObjectSets
                    Exit While
                ElseIf TypeOf ctl Is CUControl Then
                    cuctrl = CType(ctl, CUControl)
                    cupageLangCode = CType(cuctrl.CUPage, Obj).LanguageCode
                    If Not cuctrl.Container Is Nothing Then os = CType(cuctrl.Container, Obj).ObjectSets
                    Exit While
                ElseIf TypeOf ctl Is System.Web.UI.WebControls.RepeaterItem Then
                    Dim tmp As System.Web.UI.WebControls.RepeaterItem = CType(ctl, System.Web.UI.WebControls.RepeaterItem)
                    If TypeOf tmp.Parent Is CUObjectSet Then
                        ' The lookup uses ItemIndex + 1, so the first item (index 0) reads
                        ' container 1 of the outer set.
                        os = CType(CType(tmp.Parent, CUObjectSet).Containers(tmp.ItemIndex + 1), Obj).ObjectSets
                        Exit While
                    End If
                End If
                ctl = ctl.Parent
            End While

            ' When parent object sets were found, a numeric name loads the set by id and any other
            ' name is looked up among those sets. Quick load is switched on, and the control hides
            ' itself when the result has no containers.
            If os.Count > 0 Then
                If IsNumeric(mName) Then
                    mObjectSet = New ObjectSet
                    mObjectSet.Load(CInt(mName))
                Else
                    mObjectSet = os.Item(mName)
                End If
                mObjectSet.IsQuickLoad = True
                mObjectSet.IgnoreActiveEntryCheck = Not ForceActiveEntryCheck
                mObjectSet.Sort = mSort
                mObjectSet.Filter = mFilter
                mObjectSet.MaxRows = mMaxRows
                mContainers = mObjectSet.Containers
                If mContainers.Count = 0 Then Me.Visible = False
            Else
                ' With no parent sets, the set loads on its own: by id for a numeric name,
                ' otherwise by name, limited to the web when webId is above zero.
                mObjectSet = New ObjectSet

                If IsNumeric(mName) Then
                    mObjectSet.Load(CInt(mName))
                Else
                    'ContentSharing
                    If webId > 0 Then
                        mObjectSet.WebId = webId
                    End If
                    mObjectSet.LoadByName(mName)
                End If
                ' A value of -1 means no CUControl was found on the way up, so the set keeps its
                ' own language.
                If cupageLangCode > -1 Then
                    mObjectSet.LanguageCode = cupageLangCode
                End If
                mObjectSet.Sort = mSort
                mObjectSet.Filter = mFilter
                mObjectSet.MaxRows = mMaxRows
                mContainers = mObjectSet.Containers
            End If
            'Preview in die Containers übertragen
            If Not mContainers Is Nothing AndAlso Not mObjectSet Is Nothing Then
                Dim c As Container
                ' Each container takes the set's language and preview flag, so its properties are
                ' read in the same language and preview state.
                For Each c In mContainers
                    c.LanguageCode = mObjectSet.LanguageCode
                    c.Preview = mObjectSet.Preview
                Next
            End If
        End If

    End Sub

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    Public Property Sort() As String
        Get
            Return mSort
        End Get
        Set(ByVal Value As String)
            mSort = Value
        End Set
    End Property

    Public Property Filter() As String
        Get
            Return mFilter
        End Get
        Set(ByVal Value As String)
            mFilter = Value
        End Set
    End Property

    Public Property MaxRows() As Integer
        Get
            Return mMaxRows
        End Get
        Set(ByVal Value As Integer)
            mMaxRows = Value
        End Set
    End Property

    Public Property ObjectSet() As ObjectSet
        Get
            Return mObjectSet
        End Get
        Set(ByVal Value As ObjectSet)
            mObjectSet = Value
            mContainers = mObjectSet.Containers
        End Set
    End Property

    Public Property Containers() As Containers
        Get
            Return mContainers
        End Get
        Set(ByVal Value As Containers)
            mContainers = Value
        End Set
    End Property

    ''' <summary>
    ''' Runs the whole pipeline in order: resolve the set, decide whether individual-content capture
    ''' stays on, drop inactive and duplicate entries, then bind.
    ''' </summary>
    Protected Overrides Sub OnPreRender(ByVal e As System.EventArgs)
        getParentContainer()
        Try
            ' Capture is kept only for mail object sets, and even then it is dropped when the
            ' parent CUControl's page object has class Page. Any exception during this test leaves
            ' the handler as it was.
            If CType(Me.mObjectSet, Obj).IsMail = False Then
                RemoveHandler ItemDataBound, AddressOf Me.Idv_ItemDataBound
            Else
                Dim ctl As System.Web.UI.Control = Me.Parent
                If TypeOf ctl Is CUControl Then
                    Dim ctlcu As CUControl = CType(ctl, CUControl)
                    If ctlcu IsNot Nothing Then
                        If CType(ctlcu.CUPage, Obj).ClassId = CUClass.Page Then
                            RemoveHandler ItemDataBound, AddressOf Me.Idv_ItemDataBound
                        End If
                    End If
                End If
            End If

        Catch ex As Exception

        End Try

        If Not mContainers Is Nothing Then
            If ForceActiveEntryCheck = True Then
                ' When the check is forced, inactive entries are removed here as well as during
                ' loading.
                mContainers = Renmenex.ContentUpdate.Utility.RemoveInActiveEntry(mContainers)
            End If

            ' Doppelreinträge entfernen
            Dim conts As New Containers
            Dim lst As New List(Of Integer)
            For Each object2check As Container In mContainers
                ' Keeps only entries whose language is active, and only the first entry with each
                ' Id. For Ids 5, 7, 5 the result holds 5 and 7, in that order.
                If UtilCommon.CheckActiveLanguage(object2check) = True Then
                    If lst.Contains(object2check.Id) = False Then
                        lst.Add(object2check.Id)
                        conts.AddObj(object2check.ObjName, object2check)
                    End If
                End If
            Next
            mContainers = conts

            'Bindung
            Me.DataSource = mContainers
            ' Binding here fires Idv_ItemDataBound, if still attached, for every item before
            ' Render.
            DataBind()
        End If
        Page.Trace.Write("End objset")
        MyBase.OnPreRender(e)
    End Sub

    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        ' In this mode, items were hidden during binding and their markup was collected in
        ' IndividualContent, which is written here before the base output.
        If Utility.GetSettingValue("NLIndivContent") = "1" Then

            Dim strOption As String = String.Empty

            If Not Me.Page.Request.QueryString("option") Is Nothing Then
                strOption = Me.Page.Request.QueryString("option").Trim
            End If

            ' If the object set has no individual content, markers such as
            ' [Start:IndividualContent_12] and [End:IndividualContent_12] are removed. The counter
            ' is set to -1 so the rule below is skipped.
            If Not mObjectSet Is Nothing AndAlso UtilCommon.HasIndividualContent(CStr(CType(mObjectSet, Obj).Id)) = False Then
                Dim _regEx As New Regex("\[(Start|End):IndividualContent_[0-9]{1,8}\]", RegexOptions.IgnoreCase)
                IndividualContent = _regEx.Replace(IndividualContent, "")
                mIndivContCount = -1
            End If

            ' With option 0 or 2 and no matching entry, nothing collected is written for this set.
            If mIndivContCount = 0 Then
                If strOption = "2" Or strOption = "0" Then
                    IndividualContent = ""
                End If
            End If

            ' Any non-empty option value also strips the markers.
            If strOption <> String.Empty Then
                Dim _regEx As New Regex("\[(Start|End):IndividualContent_[0-9]{1,8}\]", RegexOptions.IgnoreCase)
                IndividualContent = _regEx.Replace(IndividualContent, "")
            End If

            writer.Write(IndividualContent)

        End If

        MyBase.Render(writer)

    End Sub

    ''' <summary>
    ''' Renders each item to a string instead of the page, appends it to IndividualContent, then
    ''' hides the item. Header, footer and entries without an IndividualContent value are captured
    ''' unchanged. Marked entries depend on the option query value: 1 renders the entry, 2 renders
    ''' it only if it matches all params, and no option writes an [IndividualContent:id] token.
    ''' </summary>
    Protected Overridable Sub Idv_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs)

        Dim sw As New System.IO.StringWriter(New System.Text.StringBuilder(), System.Globalization.CultureInfo.InvariantCulture)
        Dim writer As New HtmlTextWriter(sw)

        Dim sIstr As String = String.Empty

        If (e.Item.ItemType = ListItemType.Item) Or _
            (e.Item.ItemType = ListItemType.AlternatingItem) Then
            Dim c As Container = CType(e.Item.DataItem, Container)
            ' A value of "0" counts as not marked.
            If Not String.IsNullOrEmpty(c.Properties("IndividualContent").Value) And c.Properties("IndividualContent").Value <> "0" Then
                If Not Me.Page.Request.QueryString("option") Is Nothing Then
                    If Me.Page.Request.QueryString("option").Trim = 1 Then
                        e.Item.RenderControl(writer)
                        sIstr = sw.ToString()
                    ElseIf Me.Page.Request.QueryString("option").Trim = 2 Then
                        ' Params that are empty, or consist only of commas, match nothing, so the
                        ' entry contributes no markup.
                        If Not Me.Page.Request.QueryString("params") Is Nothing AndAlso Me.Page.Request.QueryString("params").Trim(",".ToCharArray) <> String.Empty Then
                            Dim params As String = Me.Page.Request.QueryString("params")
                            If UtilCommon.EntryMatchAllCondition(c.Id, params) Then
                                e.Item.RenderControl(writer)
                                sIstr = sw.ToString()
                                mIndivContCount += 1
                            End If
                        End If
                    End If
                Else
                    ' Without an option, only this token is appended to IndividualContent. The
                    ' item's markup goes into the writer and is used below for storage.
                    sIstr = String.Format("[IndividualContent:{0}]", c.Id.ToString)
                    writer.Write(sIstr)
                    e.Item.RenderControl(writer)
                End If

                ' With a numeric delivery_id, the captured markup is stored for that delivery,
                ' entry and language. In the token case, the token is first removed from the
                ' markup.
                If sIstr <> String.Empty AndAlso Not Me.Page.Request.QueryString("delivery_id") Is Nothing AndAlso Me.Page.Request.QueryString("delivery_id").Trim <> String.Empty Then
                    Dim delivery_id As Integer = 0
                    If Integer.TryParse(Me.Page.Request.QueryString("delivery_id").Trim, delivery_id) Then
                        Dim sHtml As String = sw.ToString().Trim
                        If Me.Page.Request.QueryString("option") Is Nothing Then sHtml = sw.ToString().Replace(sIstr, String.Empty).Trim

                        Dim lang, objid As Integer
                        Integer.TryParse(Me.Page.Request.QueryString("lang").Trim, lang)
                        Integer.TryParse(Me.Page.Request.QueryString("Page_id").Trim, objid)
                        Dim cu As New Obj
                        cu.Load(objid)
                        Try
                            ' URLs are shortened against the page's FormUrl. If that fails, the
                            ' error is logged and the markup is stored unshortened.
                            sHtml = UtilCommon.ToShortURL(sHtml, cu.Properties("FormUrl").Value, False, delivery_id)
                        Catch ex As Exception
                            DevLog.Write("CUObjectSet.ToShortURL", ex.Message)
                        End Try

                        ' Markup that contains [enter], in any letter case, is stored as plain
                        ' text; anything else is stored as HTML.
                        If sHtml.ToLower.IndexOf("[enter]") >= 0 Then
                            UtilCommon.UpdateIndividualContent(delivery_id, c.Id, lang, sIstr, c.Position, sHtml, String.Empty, UpdateIndividualContentStatus.PlainText)
                        Else
                            ' Bild
                            UtilCommon.UpdateIndividualContent(delivery_id, c.Id, lang, sIstr, c.Position, String.Empty, sHtml, UpdateIndividualContentStatus.HtmlText)
                        End If

                        ' individual contents eines kontaktes  löschen um doppelte werte zu verhindern
                        DeleteIndividualContentContact(delivery_id)
                    End If
                End If

            Else
                e.Item.RenderControl(writer)
                sIstr = sw.ToString()
            End If

        Else
            e.Item.RenderControl(writer)
            sIstr = sw.ToString()
        End If

        With e.Item
            ' Hiding the item keeps the base Render from emitting it a second time.
            .Visible = False
            IndividualContent += sIstr
        End With
    End Sub

    Public Shared Sub DeleteIndividualContentContact(ByVal deliverty_id As Integer)
        Dim params(0) As SqlClient.SqlParameter
        params(0) = New SqlClient.SqlParameter("@fk_delivery_id", SqlDbType.Int)
        params(0).Value = deliverty_id
        Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_Delete_IndividualContent_Contact", params)
    End Sub
End Class
