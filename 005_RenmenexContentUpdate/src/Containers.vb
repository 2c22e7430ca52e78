' Models page containers and the collection that loads them as the children of a parent object.
' Container extends Obj with category data that loads lazily: its category list comes from a SQL
' join on first access and drives IsCategoryMatch, and a per-language category table is fetched
' through a stored procedure and then filtered per category. Containers is filled when ParentObj
' is assigned or when loadChildren is called. Each reader row becomes a Container added under its
' trimmed name, kept only if CategoryMatch holds, and then filled through
' ObjAdmin.fillChildObject.
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data

Public Class Container
    Inherits Obj
    Private mstrSortValue As String
    Private mTblCatLanguages As DataTable
    ''' <summary>
    ''' Cached category rows, each a dictionary with the keys id, category, dimension, checked and
    ''' visible. Nothing means they have not been loaded yet; loading replaces it with a list, which
    ''' may be empty.
    ''' </summary>
    Public mObjList As List(Of Dictionary(Of String, String))
    Private mIsActiveEntry As Nullable(Of Boolean)

    '##################################################
    'Eigenschaften und Funktionen
    '##################################################

    Public Sub New(ByVal id As Integer)
        MyBase.New(id)
    End Sub

    Public Sub New(ByVal id As Integer, ByVal isQuickLoad As Boolean)
        MyBase.New(id, isQuickLoad)
    End Sub

    ''' <summary>
    ''' The parameterless constructor only tags the instance with the Container class id;
    ''' Containers.Add relies on it and then calls Load to supply the object data.
    ''' </summary>
    Public Sub New()
        ClassId = CUClass.Container
    End Sub

    Public Property IsActiveEntry() As Nullable(Of Boolean)
        Get
            Return mIsActiveEntry
        End Get
        Set(ByVal Value As Nullable(Of Boolean))
            mIsActiveEntry = Value
        End Set
    End Property
    
    ''' <summary>
    ''' This Property is used for the sort procedure in the pagelist.
    ''' By default the sortvalue is equal to the _sort variable of the container.
    ''' </summary>
    Public Property SortValue() As String
        Get
            Return mstrSortValue
        End Get
        Set(ByVal strValue As String)
            mstrSortValue = strValue
        End Set
    End Property
    
    Public ReadOnly Property StartTag() As String
        Get
            ' Id is concatenated without quotes, so a container with id 15 yields <obj id=15 >.
            Return "<obj id=" & Id & " >"
        End Get
    End Property

    Public Shared ReadOnly Property EndTag() As String
        Get
            Return "</obj>"
        End Get
    End Property

    ''' <summary>
    ''' Reading this property triggers loadObjCategories on first use. Assigning a list replaces the
    ''' cache, and a later read then returns that list without querying.
    ''' </summary>
    Public Property ObjCategories() As List(Of Dictionary(Of String, String))
        Get
            If IsNothing(mObjList) Then
                loadObjCategories()
            End If
            Return mObjList
        End Get
        Set(ByVal value As List(Of Dictionary(Of String, String)))
            mObjList = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True only when the category is present for this container and its checked text
    ''' equals "True". An unknown id, or a container without categories, gives False.
    ''' </summary>
    Public Function ObjCategory(ByVal CatID As Integer) As Boolean
        If IsNothing(mObjList) Then
            loadObjCategories()
        End If
        For Each dicKeyValue As Dictionary(Of String, String) In mObjList
            '''''''' GLOBAL CHANGE VISIBLE NOT CONSIDERED THERE
            If CatID.ToString() = dicKeyValue("id").ToString AndAlso dicKeyValue("checked") = "True" Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The filter is set on the table's single DefaultView, and that same view object is returned.
    ''' A later call with another id therefore also re-filters any view handed out earlier.
    ''' </summary>
    Public Function ObjCategoryLanguage(ByVal CatID As Integer) As DataView
        ' When the stored procedure returns no table, the field stays Nothing, so the load is
        ' repeated on every call.
        If IsNothing(mTblCatLanguages) Then
            loadObjCategoriesLanguage()
        End If
        If Not mTblCatLanguages Is Nothing Then
            mTblCatLanguages.DefaultView.RowFilter = "CategoryId = " & CatID.ToString
            Return mTblCatLanguages.DefaultView
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Reads the categories assigned to this object in its LanguageCode, joining the object-topic
    ''' links with topics and categories. Both the topic and the category must match the language.
    ''' </summary>
    Private Sub loadObjCategories()
        Dim strSQL As String = " SELECT DISTINCT NL_OBJ_CATEGORIES_TOPICS.fk_categories_topics_id AS catid, " & _
            "NL_OBJ_CATEGORIES_TOPICS.checked, NL_OBJ_CATEGORIES_TOPICS.visible, NL_TOPICS.topics AS category, " & _
            "NL_TOPICS.fk_language_id, NL_CATEGORIES.categories AS dimension FROM NL_OBJ_CATEGORIES_TOPICS " & vbTab & _
            "INNER JOIN NL_CATEGORIES_TOPICS " & vbTab & _
            "ON NL_OBJ_CATEGORIES_TOPICS.fk_categories_topics_id = NL_CATEGORIES_TOPICS.categories_topics_id" & vbTab & " " & vbTab & _
            "INNER JOIN NL_TOPICS ON NL_CATEGORIES_TOPICS.fk_topics_id = NL_TOPICS.topics_id " & vbTab & _
            "INNER JOIN NL_CATEGORIES ON NL_CATEGORIES_TOPICS.fk_categories_id = NL_CATEGORIES.categories_id " & _
            "WHERE fk_obj_id = @objid AND NL_TOPICS.fk_language_id = @langid AND NL_CATEGORIES.fk_language_id = @langid"

        ' The list is created before the query runs. If the query fails, the container keeps an
        ' empty list and does not query again on the next access.
        mObjList = New List(Of Dictionary(Of String, String))
        Dim dr As SqlDataReader
        Dim prmList As New List(Of System.Data.SqlClient.SqlParameter)
        prmList.Add(New System.Data.SqlClient.SqlParameter("@objid", Id))
        prmList.Add(New System.Data.SqlClient.SqlParameter("@langid", LanguageCode))

        Try
            dr = Utility.getReader(strSQL, CommandType.Text, prmList.ToArray)
            While dr.Read
                Dim dictKeyValues As New Dictionary(Of String, String)
                dictKeyValues.Add("id", dr("catid").ToString)
                dictKeyValues.Add("category", dr("category").ToString)
                dictKeyValues.Add("dimension", dr("dimension").ToString)
                ' Values are stored as text through ToString, which is why ObjCategory and
                ' IsCategoryMatch compare against the string "True".
                dictKeyValues.Add("checked", dr("checked").ToString)
                dictKeyValues.Add("visible", dr("visible").ToString)
                If Not mObjList.Contains(dictKeyValues) Then
                    mObjList.Add(dictKeyValues)
                Else
                    Utility.LogDev("Container", "loadObjCategories", "Container.vb", "Key:" & dr("category").ToString, "Double Key")
                End If

            End While
            dr.Close()

        Catch ex As Exception
            'Do nothing if we have no categories
        End Try
    End Sub

    ''' <summary>
    ''' Walks this container's checked categories (loading them if needed) and stops at the first id
    ''' for which the page's ObjCategory reports True. A container with no checked categories never
    ''' matches.
    ''' </summary>
    Public Function IsCategoryMatch(ByVal _page As Page) As Boolean
        Dim blnMatch As Boolean = False
        For Each dctKeyValues As Dictionary(Of String, String) In ObjCategories
            If dctKeyValues("checked") = "True" Then
                If _page.ObjCategory(CInt(dctKeyValues("id"))) Then
                    blnMatch = True
                    Exit For
                End If
            End If
        Next
        Return blnMatch
    End Function

    Private Sub loadObjCategoriesLanguage()
        Dim strSQLObjCategoryLanguage As String = "udsp_Page_ObjCategoriesLanguage"
        Try
            ' SqlHelper.ExecuteDataset assigns the values to the procedure's parameters in order:
            ' the object id first, then the language code.
            Dim dstResultset As DataSet = SqlHelper.ExecuteDataset(Utility.ConnString, strSQLObjCategoryLanguage, Id, LanguageCode)
            If dstResultset.Tables.Count > 0 Then
                mTblCatLanguages = dstResultset.Tables(0)
            Else
                mTblCatLanguages = Nothing
            End If
        Catch ex As Exception
            ' Any failure is replaced by an exception that carries only the method name; the
            ' original exception is not attached.
            Throw New Exception("Container.loadObjCategoriesLanguage")
        End Try

    End Sub

End Class

Public Class Containers
    Inherits CUCollection
    ''' <summary>
    ''' Class id used by the two-argument Add and by the public loadChildren query.
    ''' </summary>
    Private Const classid As Integer = CUClass.Container
    Private mParentObj As Obj

    ''' <summary>
    ''' Assigning a parent queries the database at once and appends its children through
    ''' LoadChildrenForManyClasses. Nothing in this setter clears the collection beforehand, and a
    ''' Nothing value fails when its Id is read.
    ''' </summary>
    Public Property ParentObj() As Obj
        Get
            Return mParentObj
        End Get
        Set(ByVal Value As Obj)
            Dim dr As SqlDataReader
            mParentObj = Value
            ' The class ids are passed to ObjAdmin as one comma-separated string.
            dr = ObjAdmin.getChildObjectReader(mParentObj.Id, "4,43,54")
            LoadChildrenForManyClasses(dr, mParentObj)
        End Set
    End Property

    Private Sub LoadChildrenForManyClasses(ByVal objectReader As SqlDataReader, ByVal ParentObj As Obj)
        Dim objContainer As Container
        Dim cnt As Integer = 0
        While objectReader.Read()
            ' Each row is added under its object name with its own class id, so the collection can
            ' hold several classes.
            objContainer = Me.Add(objectReader("objName").ToString(), CInt(objectReader("obj_id")), CInt(objectReader("obj_class_id")))
            ' When CategoryMatch fails, the entry that was just added is removed again. It is
            ' addressed by the current count, since it is the last item.
            If objContainer.CategoryMatch Then
                If objContainer.ClassId = CUClass.Container Then
                    objContainer.LanguageCode = ParentObj.LanguageCode
                    ' Not applies only to the comparison, so the row is filled when the parent is
                    ' not an object set, when the parent shows all, or when the row's status is
                    ' online. Or does not short-circuit, so Status is converted on every such row.
                    ' Rows that fail this test stay in the collection without being filled.
                    If Not ParentObj.ClassId = CUClass.ObjectSet Or ParentObj.ShowAll Or CInt(objectReader("Status")) = ObjAdmin.ObjectStatus.Online Then
                        ObjAdmin.fillChildObject(ParentObj, objContainer, objectReader, Me.Count)
                    End If
                Else
                    ObjAdmin.fillChildObject(ParentObj, objContainer, objectReader, Me.Count)
                End If
            Else
                'delete from collection and do not add to labels
                Me.Remove(Me.Count)
            End If
        End While
        objectReader.Close()
    End Sub

    ''' <summary>
    ''' Loads in three passes: rows of the given reader, then report children, then video children
    ''' of the same parent. Each reader is closed before the next one opens. Only the first pass
    ''' applies the object-set status test.
    ''' </summary>
    Private Sub loadChildren(ByVal objectReader As SqlDataReader, ByVal ParentObj As Obj)
        Dim objContainer As Container
        While objectReader.Read()
            objContainer = Me.Add(objectReader("objName").ToString(), CInt(objectReader("obj_id")))
            ' The language is copied from the parent before CategoryMatch is evaluated, unlike
            ' LoadChildrenForManyClasses, which sets it only after a match.
            objContainer.LanguageCode = ParentObj.LanguageCode

            If objContainer.CategoryMatch Then
                If Not ParentObj.ClassId = CUClass.ObjectSet Or ParentObj.ShowAll Or CInt(objectReader("Status")) = ObjAdmin.ObjectStatus.Online Then
                    ObjAdmin.fillChildObject(ParentObj, objContainer, objectReader, Me.Count)
                End If
            Else
                'delete from collection and do not add to labels
                Me.Remove(Me.Count)
            End If
        End While
        objectReader.Close()

        ' ALSO GET CONTAINERS WHO HAVE A PDF INSIDE
        objectReader = ObjAdmin.getChildObjectReader(ParentObj.Id, ObjectUtil.ObjectClass.Report)
        While objectReader.Read()
            objContainer = Me.Add(objectReader("objName").ToString(), CInt(objectReader("obj_id")), ObjectUtil.ObjectClass.Report)
            If objContainer.CategoryMatch Then
                ObjAdmin.fillChildObject(ParentObj, objContainer, objectReader, Me.Count)
            Else
                'delete from collection and do not add to labels
                Me.Remove(Me.Count)
            End If
        End While
        objectReader.Close()

        ' ALSO GET CONTAINERS WHO HAVE A VIDEO INSIDE
        objectReader = ObjAdmin.getChildObjectReader(ParentObj.Id, ObjectUtil.ObjectClass.Video)
        While objectReader.Read()
            objContainer = Me.Add(objectReader("objName").ToString(), CInt(objectReader("obj_id")), ObjectUtil.ObjectClass.Video)
            If objContainer.CategoryMatch Then
                ObjAdmin.fillChildObject(ParentObj, objContainer, objectReader, Me.Count)
            Else
                'delete from collection and do not add to labels
                Me.Remove(Me.Count)
            End If
        End While
        objectReader.Close()
    End Sub

    ''' <summary>
    ''' Queries the parent's container children, narrowed by the given category-topic ids, and
    ''' passes the reader to the private loader, which also adds reports and videos.
    ''' </summary>
    Public Sub loadChildren(ByVal userCateTopics As List(Of String), ByVal ParentObj As Obj)
        Dim objectReader As SqlDataReader = ObjAdmin.getChildObjectReader(ParentObj.Id, classid, userCateTopics)
        loadChildren(objectReader, ParentObj)
    End Sub

    Public Overloads Function Add(ByVal objName As String, ByVal objId As Integer) As Container
        Return Me.Add(objName, objId, classid)
    End Function

    ''' <summary>
    ''' Creates and loads the Container, then adds it under its trimmed name. If that key is
    ''' rejected with an ArgumentException, it retries with the current count appended; with three
    ''' items already present, a second "Teaser" becomes "Teaser3". The retry is not wrapped in a
    ''' Try, so an ArgumentException from the second attempt reaches the caller.
    ''' </summary>
    Public Overloads Function Add(ByVal objName As String, ByVal objId As Integer, ByVal classId As Integer) As Container
        Dim newContainer As New Container()
        ' MinValue is passed for both date arguments of Load.
        newContainer.Load(objId, objName, classId, False, DateTime.MinValue, DateTime.MinValue)
        Dim blnError As Boolean
        Try
            Me.Add(newContainer, Trim(objName))
        Catch ex As ArgumentException
            blnError = True
            'при попытки добавления в коллекцию нескольких компонентов (кнтейнеров, листальных объектов и т.д.), 
            'имеющих одинаковые именами возникает ошибка.
        End Try
        If blnError Then
            Me.Add(newContainer, Trim(objName) & Me.Count)
        End If

        Return newContainer
    End Function

    ''' <summary>
    ''' Unlike Add, this overload makes no retry with a suffix when the trimmed name is already in
    ''' use.
    ''' </summary>
    Public Sub AddObj(ByVal objName As String, ByVal containerNew As Container)
        Me.Add(containerNew, Trim(objName))
    End Sub

    Default Public ReadOnly Property Item(ByVal [index] As Integer) As Container
        Get
            ' DirectCast throws InvalidCastException if the stored item is not a Container.
            Return DirectCast(MyBase.Item([index]), Container)
        End Get
    End Property

    ''' <summary>
    ''' When the base lookup throws ArgumentException, a new empty Container is returned instead of
    ''' Nothing. That instance is not added to the collection.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal [key] As String) As Container
        Get
            Dim Result As Container
            Try
                Result = DirectCast(MyBase.Item([key]), Container)
            Catch ex As ArgumentException
                Result = New Container
            End Try
            Return Result
        End Get
    End Property
End Class
