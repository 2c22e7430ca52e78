Imports System.Web
Imports Renmenex.Utility
Imports System
Imports Renmenex.MessageHandler
Imports System.Collections.Generic
Imports System.Web.HttpContext
Imports Renmenex.ContentUpdate.Utility
Imports System.Threading.Thread
Imports Renmenex.ContentUpdate.PathInfo
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports System.Linq

''' <summary>
''' Content object backed by the obj table. Scalar fields are filled by Load, LoadDeleted or by the
''' loaders that build child objects. Most collections are created lazily on first read and cached
''' until clearReferences drops them. Children built by the loaders copy this object's language,
''' contact, user and display flags through InheritSettings, and most also share its Web instance,
''' so a tree read from one root sees the same context. Changing LanguageCode or reading Admin
''' discards the cached collections so they are read again.
''' </summary>
Public Class Obj
#Region " Properties "

    ''' <summary>
    ''' When True, LoadProperties skips the database and returns the empty shell built by
    ''' QuickLoadProperties, so every property read afterwards sees no stored values until the flag
    ''' is cleared and the cache reset.
    ''' </summary>
    Private mIsQuickLoad As Boolean
    Private mObjName As String
    Private mId As Int32
    Private mClassId As Int32
    Private mCaption As String
    Private mCreated As String
    Private mModified As String
    Private mLastUserId As Integer
    ''' <summary>
    ''' Starts at -1 until a row is read; the Status_Obj getter ignores this cache and asks the
    ''' database on every access.
    ''' </summary>
    Private mStatus_Obj As Integer = -1
    ''' <summary>
    ''' The initialiser runs for every constructor, so each new instance starts in the configured
    ''' default language until Load, InheritSettings or the LanguageCode setter changes it.
    ''' </summary>
    Private mLanguageCode As Integer = UtilCommon.GetSettingDefaultLanguage()
    ''' <summary>
    ''' -1 means no web chosen; LoadByName treats any value of 0 or less as unset and falls back to
    ''' the WebId query value and then to Web.Id.
    ''' </summary>
    Private mWebId As Integer = -1
    Private mUserId As Integer
    Private mEditMode As Boolean
    Private mPreview As Boolean
    Private mMail As Boolean
    Private mIncluded As Boolean
    Private mPlainText As Boolean
    Private mContactId As Integer
    Private mHtmlEncode As Boolean
    Private mCSS As String
    Private mArrange As Boolean
    ''' <summary>
    ''' 0 means not resolved yet: the ParentId getter then scans Relations and caches the first
    ''' hierarchical or master parent it finds.
    ''' </summary>
    Private mParentId As Integer
    ''' <summary>
    ''' 0 means unknown; the Position getter then reads the position from the relation to ParentId
    ''' on each access without storing it here.
    ''' </summary>
    Private mPosition As Integer
    Private mReadonly As Boolean
    Private mShowAll As Boolean
    ''' <summary>
    ''' Collection caches from here on stay Nothing until their property is first read.
    ''' clearReferences resets only part of them, so Areas, Links, Forms, Mails, Surveys, Questions,
    ''' Answers, ParentPages, ParentObjects and Webs keep their contents across a language change.
    ''' </summary>
    Private mObjects As Objects
    Private mObjectSets As ObjectSets
    Private mRubrics As Rubrics
    Private mContainers As Containers
    Private mAreas As Areas
    Private mFields As Fields
    Private mImages As Images
    Private mFiles As Files
    Private mPages As Pages
    Private mParentPages As Pages
    Private mAnswers As Answers
    Private mQuestions As Questions
    Private mSurveys As Surveys
    Private mForms As Forms
    Private mLinks As Links
    Private mMails As Mails
    Private mParentObjects As Objects
    Private mDateFields As DateFields
    Private mProperties As Properties
    Private mGroups As Groups
    Private mRelations As Relations
    Private mLanguages As Languages
    Private mObjectSet As ObjectSet
    Private mWeb As Web
    Private mWebs As Webs
    Private mobjWorkflow As Workflow
    Private mobjParent As Obj
    Private mPathInfo As PathInfo
    ''' <summary>
    ''' Created once on first read of Admin and then reused; the Admin getter still clears the other
    ''' caches on every access.
    ''' </summary>
    Private mAdmin As ObjAdmin
    Private mEvents As CUEvents
    Private mCreatedDate As DateTime
    Private mModifiedDate As DateTime
    ''' <summary>
    ''' Lower bound for the history rows LoadDeleted accepts; it starts at Integer.MaxValue and the
    ''' two-argument LoadDeleted sets it before the query runs.
    ''' </summary>
    Private mTimestampId As Integer = Integer.MaxValue
    ''' <summary>
    ''' Set by LoadDeleted and never reset by Unload. While True, Caption returns the value read
    ''' from history instead of the Caption property, and LanguageCheck uses the check for deleted
    ''' objects.
    ''' </summary>
    Private mDeleted As Boolean = False

#End Region

    ''' <summary>
    ''' Sets only the id and reads nothing, so name, class and dates stay empty until assigned or
    ''' loaded. Together with isQuickLoad this gives a lightweight handle whose Properties come back
    ''' as an empty shell.
    ''' </summary>
    Public Sub New(ByVal id As Integer, ByVal isQuickLoad As Boolean)
        Me.mIsQuickLoad = isQuickLoad
        Me.mId = id
    End Sub

    ''' <summary>
    ''' Changing the flag affects only later LoadProperties calls; a Properties collection that is
    ''' already cached is kept until clearReferences runs.
    ''' </summary>
    Public Property IsQuickLoad() As Boolean
        Get
            Return mIsQuickLoad
        End Get
        Set(ByVal value As Boolean)
            mIsQuickLoad = value
        End Set
    End Property

    ''' <summary>
    ''' ClassId 0 lists every child row returned by udfnc_GetChildObjectsExcludedPage. Any other
    ''' class except Page filters those rows by class. Page uses a direct join on obj_relations
    ''' instead. Rows with status 9 or more are left out in every branch. A row that fails to
    ''' convert is logged and skipped; a failing query is logged and the method returns whatever was
    ''' collected, possibly an empty collection.
    ''' </summary>
    Public Function GetDirectChildObjects(ClassId As Int32) As Objects
        Dim sql As String = ""

        Dim resultObjects As New Objects()
        If ClassId = 0 Then
            sql = "Select Distinct obj_id, ObjName, obj_class_id From udfnc_GetChildObjectsExcludedPage(" & mId & ") WHERE status < 9"
        Else
            If Not ClassId = CUClass.Page Then
                sql = "Select Distinct obj_id, ObjName, obj_class_id From udfnc_GetChildObjectsExcludedPage(" & mId & ") WHERE status < 9 and Obj_class_id = " & ClassId
            Else
                ' The Page branch compares the class with the literal 3 rather than with ClassId,
                ' and reads only relations where this object is the direct parent.
                sql = "select Distinct obj_id, ObjName, obj_class_id from obj_relations inner join obj on obj_relations.child_obj_id=obj.obj_id where parent_obj_id=" & mId & " and obj.obj_class_id=3 AND status<9 "
            End If

        End If
        Try
            Dim reader As SqlDataReader = Utility.getReader(sql)
            ' getReader may yield Nothing; then no rows are read and the empty collection is
            ' returned.
            If Not reader Is Nothing Then
                While reader.Read()
                    Try

                        Dim cuObj As Obj = resultObjects.Add(CInt(reader("obj_id")), reader("objName").ToString, CInt(reader("obj_class_id")), Date.MinValue, Date.MinValue)

                        ' Each child takes over this object's language, contact, user and display
                        ' flags, then receives this object's Web instance instead of building its
                        ' own.
                        cuObj.InheritSettings(Me)
                        cuObj.Web() = Me.Web
                    Catch ex As Exception
                        Utility.WriteApplicationLog(ex.Message)
                    End Try
                End While
                reader.Close()
                reader.Dispose()
            End If
        Catch ex As Exception
            DevLog.Write("Obj.Extend - GetDirectChildObjects()", ex.Message)
        End Try
        Return resultObjects
    End Function

    ''' <summary>
    ''' Same single-level join as the Page branch of GetDirectChildObjects, but for any class id,
    ''' and it also drops children whose Status_Obj is 0. The Using block disposes the reader even
    ''' when a read throws; a failing row is logged and skipped, and the rows before it stay in the
    ''' result.
    ''' </summary>
    Public Function GetActiveDirectChildObjects(ByVal objClassId As Integer) As Objects
        Dim resultObjects As New Objects()
        Try
            Dim sql As String = String.Format("select Distinct obj_id, ObjName, obj_class_id from obj_relations inner join obj on obj_relations.child_obj_id=obj.obj_id where parent_obj_id={0} and obj.obj_class_id={1} AND status<9 and obj.Status_Obj <> 0", mId, objClassId)

            Using reader As SqlDataReader = Utility.getReader(sql)
                While reader.Read()
                    Try
                        Dim cuObj As Obj = resultObjects.Add(CInt(reader("obj_id")), reader("objName").ToString, CInt(reader("obj_class_id")), Date.MinValue, Date.MinValue)
                        cuObj.InheritSettings(Me)
                        cuObj.Web() = Me.Web
                    Catch ex As Exception
                        Utility.WriteApplicationLog(ex.Message)
                    End Try
                End While
            End Using
        Catch ex As Exception
            DevLog.Write("Obj.Extend - GetActiveDirectChildObjects()", ex.Message)
        End Try
        Return resultObjects
    End Function

    ''' <summary>
    ''' Like GetActiveDirectChildObjects, but a child is also dropped when a
    ''' UNDA_Data_Publish_ListPage row points to it as its page with Hide = 0. List rows marked
    ''' hidden do not exclude the child, so a page whose only list entries are hidden is still
    ''' returned.
    ''' </summary>
    Public Function GetActiveDirectChildObjectsNotInAnyContentList(ByVal objClassId As Integer) As Objects
        Dim resultObjects As New Objects()
        Try
            Dim sql As String = String.Format("select Distinct obj_id, ObjName, obj_class_id from obj_relations inner join obj on obj_relations.child_obj_id=obj.obj_id where parent_obj_id={0} and obj.obj_class_id={1} AND status<9 and obj.Status_Obj <> 0 and not EXISTS (Select UNDA_Data_Publish_ListPage_id from UNDA_Data_Publish_ListPage WHERE fk_UNDA_Data_Obj_id_Page = obj_id and Hide = 0)", mId, objClassId)

            Using reader As SqlDataReader = Utility.getReader(sql)
                While reader.Read()
                    Try
                        Dim cuObj As Obj = resultObjects.Add(CInt(reader("obj_id")), reader("objName").ToString, CInt(reader("obj_class_id")), Date.MinValue, Date.MinValue)
                        cuObj.InheritSettings(Me)
                        cuObj.Web() = Me.Web
                    Catch ex As Exception
                        Utility.WriteApplicationLog(ex.Message)
                    End Try
                End While
            End Using
        Catch ex As Exception
            DevLog.Write("Obj.Extend - GetActiveDirectChildObjects()", ex.Message)
        End Try
        Return resultObjects
    End Function

    ''' <summary>
    ''' Loads the object from the database by id, then runs the full delete logic on it.
    ''' </summary>
    Public Shared Sub DeleteContainer(objId As Integer, hardDelete As Boolean)
        Dim containerObject As New Obj(objId)
        DeleteContainer(containerObject, hardDelete)
    End Sub

    ''' <summary>
    ''' Either removes only the shadow objects of a container, or deletes the object outright. In
    ''' the second case the image and file children are collected first, so that the stored image
    ''' and file records they point to can have their status recomputed once the object is gone.
    ''' Both child lists are read before the branch is chosen, and attachId True makes every child
    ''' name end with its id.
    ''' </summary>
    Public Shared Sub DeleteContainer(delObject As Obj, hardDelete As Boolean)
        'Following Procedures should not required in Obj/Common Class 
        Dim tempPath As String = ""
        Dim fileName As String = ""
        Dim isObjectForDelete As Boolean = False
        Dim isFileObjectExists As Boolean = False

        ' Keyed by the templatePath value followed by the Filename value, so an image reached in
        ' several languages or through several objects is updated only once. Each entry stores the
        ' Filename value as Key and the templatePath value as Value.
        Dim dcAllFiles As New Dictionary(Of String, KeyValuePair(Of String, String))
        ' Keyed by object id, so for each file object only the first language that yields both a
        ' file name and a template path is recorded.
        Dim dcAllImages As New Dictionary(Of Integer, KeyValuePair(Of CubFile, FileStoreStatus))

        ' colFiles receives the Image-class children and colImages the File-class children. The
        ' loops below keep that pairing: colFiles feeds UpdateImageStatus and colImages feeds the
        ' file status update.
        Dim colFiles As Objects = delObject.GetChildObjects(CUClass.Image, True)
        Dim colImages As Objects = delObject.GetChildObjects(CUClass.File, True)
        Dim deletable As String = delObject.Properties("ShadowCopyDeletable").Value
        Dim isDeletableObject As Boolean = False
        ' ShadowCopyDeletable counts as set for "1" or for "true" in any letter case; any other
        ' text, including an empty value, leaves it False.
        isDeletableObject = deletable.Equals("1") Or deletable.Equals("true", StringComparison.OrdinalIgnoreCase)

        ' When the CUListEntryDeleteOnPublish setting is "1" or "true", the property above is
        ' overridden, so a non-hard delete of a shadow-linked container always takes the
        ' shadow-only branch.
        If Utility.GetSettingValue("CUListEntryDeleteOnPublish").Equals("1") _
            Or Utility.GetSettingValue("CUListEntryDeleteOnPublish").Equals("true", StringComparison.OrdinalIgnoreCase) Then
            isDeletableObject = False
        End If

        ' The shadow-only branch needs all four conditions: not marked deletable, hardDelete
        ' False, class Container, and the object either bequeaths or inherits a shadow copy. A
        ' hard delete, or any object that is not a container, always goes to the Else branch.
        If Not isDeletableObject AndAlso Not hardDelete AndAlso delObject.ClassId = CUClass.Container _
            AndAlso (delObject.HasShadowCopy Or delObject.IsShadowCopy) Then
            ObjAdmin.DeleteShadowObjects(delObject) 'save: deleted false
        Else
            ' Removes the pending shadow task for this parent and object id before anything else
            ' is deleted.
            Utility.DeleteShadowTask(delObject.ParentId, delObject.Id)

            ' The object itself joins the matching list when it is an image or a file, so its own
            ' record is also re-evaluated after the deletion.
            If delObject.ClassId = CUClass.Image Then
                colFiles.Add(delObject)
            End If
            If delObject.ClassId = CUClass.File Then
                colImages.Add(delObject)
            End If

            ' The language list comes from the deleted object, not from each child, so every child
            ' is read in exactly those languages.
            Dim langs As Languages = delObject.Languages
            Dim colCount As Integer = 0
            Dim langCount As Integer = 0

            For Each img As Obj In colFiles
                colCount = langs.Count
                ' Languages is indexed from 1; with no languages the inner loop does not run and
                ' nothing is collected for that child.
                For langCount = 1 To colCount
                    ' A different LanguageCode clears the child's cached Properties, so the two
                    ' reads below fetch the values stored for this language.
                    img.LanguageCode = langs.Item(langCount).Id
                    tempPath = img.Properties("Filename").Value
                    fileName = img.Properties("templatePath").Value
                    ' Both values must be present; a child with only a file name or only a
                    ' template path in some language adds nothing for that language.
                    If Not String.IsNullOrEmpty(tempPath) And Not String.IsNullOrEmpty(fileName) Then
                        If Not dcAllFiles.ContainsKey(fileName & tempPath) Then
                            dcAllFiles.Add(fileName & tempPath, New KeyValuePair(Of String, String)(tempPath, fileName))
                        End If
                    End If
                Next
            Next

            For Each img As Obj In colImages
                colCount = langs.Count
                For langCount = 1 To colCount
                    img.LanguageCode = langs.Item(langCount).Id
                    tempPath = img.Properties("Filename").Value
                    fileName = img.Properties("templatePath").Value

                    If Not String.IsNullOrEmpty(tempPath) And Not String.IsNullOrEmpty(fileName) Then
                        If Not dcAllImages.ContainsKey(img.Id) Then
                            ' CubFile.LoadByFilePath receives the templatePath value first, then
                            ' the Filename value and the child's FileStore. The loaded record is
                            ' stored together with that FileStore for the status update after the
                            ' deletion.
                            dcAllImages.Add(img.Id, New KeyValuePair(Of CubFile, FileStoreStatus)(New CubFile().LoadByFilePath(fileName, tempPath, img.FileStore), img.FileStore))
                        End If
                    End If
                Next

                ' Physical files of each File-class child are removed right after its paths were
                ' captured, while the child object still exists in the database.
                UtilDirectory.DeleteFileObject(img) ' delete physical files
            Next
            ' The status updates below run only after this call, so their queries read the
            ' database as it stands once the object is gone.
            delObject.Delete()

            'Update available status after deleting pages
            For Each newKey As KeyValuePair(Of String, String) In dcAllFiles.Values
                ' The pair was stored as (Filename value, templatePath value), so this call passes
                ' the templatePath value as the path argument and the Filename value as the name
                ' argument.
                UpdateImageStatus(newKey.Value, newKey.Key)
            Next

            For Each newKey As KeyValuePair(Of CubFile, FileStoreStatus) In dcAllImages.Values
                ' Uses the CubFile loaded before the deletion together with the FileStore recorded
                ' for it.
                UpdateFileStatus(newKey.Key, newKey.Value)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Does nothing when no image record matches the path. Otherwise maps the check result to
    ''' flags: Disable gives in use and disabled, Enable gives in use and enabled, and None, which
    ''' also covers a failed check, gives not in use and enabled. The image is always unhidden and
    ''' stamped with the current user.
    ''' </summary>
    Private Shared Sub UpdateImageStatus(tempPath As String, fileName As String)
        Dim imageObj As New CubImage()
        imageObj.LoadByFilePath(tempPath, fileName)

        If imageObj.ImageID > 0 Then
            Dim imageStatus = New Obj().CheckStatus(tempPath, fileName)
            If imageStatus = Status.Disable Then
                imageObj.Inused = True
                imageObj.Disabled = True
            ElseIf imageStatus = Status.Enable Then
                imageObj.Inused = True
                imageObj.Disabled = False
            Else
                imageObj.Inused = False
                imageObj.Disabled = False
            End If
            imageObj.Hide = False
            ' Reads the user from the current HTTP request, so this path needs a request context.
            imageObj.LastUser = Utility.UserID(Current.Request)
            imageObj.Update()
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as UpdateImageStatus without an in-use flag: only a Disable result sets
    ''' Disabled, while Enable and None both clear it.
    ''' </summary>
    Private Shared Sub UpdateFileStatus(tempPath As String, fileName As String)
        Dim fileObj As New CubFile()
        fileObj.LoadByFilePath(tempPath, fileName)
        If fileObj.FileID > 0 Then
            Dim fileStatus = New Obj().CheckFileStatus(tempPath, fileName)
            If fileStatus = Status.Disable Then
                fileObj.Disabled = True
            ElseIf fileStatus = Status.Enable Then

                fileObj.Disabled = False
            Else
                fileObj.Disabled = False
            End If
            fileObj.Hide = False
            fileObj.LastUser = Utility.UserID(Current.Request)
            fileObj.Update()
        End If
    End Sub

    ''' <summary>
    ''' Variant that takes a CubFile loaded earlier and passes the recorded FileStore on to
    ''' CheckFileStatus. Any exception, including one from a missing request context, is logged and
    ''' swallowed, so one bad file does not stop the loop in DeleteContainer.
    ''' </summary>
    Private Shared Sub UpdateFileStatus(cubFi As CubFile, fileStore As FileStoreStatus)
        Try
            If cubFi.FileID > 0 Then
                Dim fileStatus = New Obj().CheckFileStatus(cubFi.TemplatePath, cubFi.FileName, fileStore)
                If fileStatus = Status.Disable Then
                    cubFi.Disabled = True
                ElseIf fileStatus = Status.Enable Then
                    cubFi.Disabled = False
                Else
                    cubFi.Disabled = False
                End If
                cubFi.Hide = False
                cubFi.LastUser = Utility.UserID(Current.Request)
                cubFi.Update()
            End If
        Catch ex As Exception
            DevLog.Write("ContainerEditor.UpdateFileStatus", ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Builds a Properties collection with only its owner id, language and user set and reads no
    ''' rows; the filterName argument plays no part here.
    ''' </summary>
    Public Function QuickLoadProperties(Optional ByVal filterName As String = "%") As Properties

        Dim objProperties As New Properties
        objProperties.ObjId = mId
        objProperties.LanguageId = mLanguageCode
        objProperties.UserId = UserId

        Return objProperties
    End Function

    Public ReadOnly Property IsBlogContentHolder As Boolean
        Get
            ' True only when the ContainerType property is exactly "2"; the first read loads
            ' Properties if they are not cached yet.
            Return Properties("ContainerType").Value = "2"
        End Get
    End Property

#Region " Load "

    ''' <summary>
    ''' Leaves every field at its initialiser, so Id is 0 until Load or a setter changes it.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Loads the full row at once through Load(id): an id of 0 loads the first object with class 0,
    ''' and a negative id loads nothing and leaves Id at 0.
    ''' </summary>
    Public Sub New(ByVal id As Integer)
        Load(id)
    End Sub

    Public Sub Load(ByVal objectId As Integer)
        Load(objectId, "", 0)
    End Sub

    ''' <summary>
    ''' Always starts with Unload, so cached collections from an earlier load are dropped. A
    ''' positive classId fills the fields from the arguments without a query. Otherwise a
    ''' non-negative id is read from obj, where 0 means the first class-0 row, and IsLoadParent
    ''' replaces the query with one for the first parent whose relation type is not 3. If no row
    ''' matches, mId stays 0 from Unload. The mail flag is reset from the query string in every
    ''' case.
    ''' </summary>
    Public Sub Load(ByVal objectId As Integer, ByVal objName As String, ByVal classId As Integer, Optional ByVal IsLoadParent As Boolean = False, Optional ByVal created As DateTime = Nothing, Optional ByVal modified As DateTime = Nothing)
        Unload()
        If classId > 0 Then ' if the object need to be loaded with dummy data values.
            mId = objectId
            mObjName = objName
            mClassId = classId
            ' Convert.ToString of a DateTime uses the current culture; the CreatedDate and
            ' ModifiedDate getters parse these strings back with Convert.ToDateTime under the same
            ' culture.
            mCreated = Convert.ToString(created)
            mModified = Convert.ToString(modified)
        Else
            If objectId > -1 Then
                Dim sql As String = " SELECT Top 1 obj_id, objname, obj_class_id, caption, created, modified, last_user, Status_Obj FROM obj "

                If objectId = 0 Then
                    sql &= " WHERE obj_class_id =0 "
                Else
                    sql &= " WHERE obj_id = " & objectId
                End If

                If (IsLoadParent) Then
                    sql = String.Format("SELECT TOP 1 obj_id, objname, obj_class_id, caption, created, modified, last_user, Status_Obj FROM obj WHERE obj_id IN (SELECT parent_obj_id FROM dbo.OBJ_RELATIONS WHERE child_obj_id IN ( {0} ) AND type <> 3)", objectId)
                End If

                Using cn As New SqlConnection(UtilCommon.AddApplicationNameToConnString(ConnString, "Obj.Load"))
                    Dim cmd As SqlCommand = CreateSqlCommand(cn, sql, 720)
                    cn.Open()
                    Using rdr As SqlDataReader = cmd.ExecuteReader()
                        ' Only the first row is used; PopulateData throws if a column is missing
                        ' or an integer column holds NULL.
                        If rdr.Read() Then PopulateData(rdr)
                    End Using
                    ' we don´t need to close the reader or connection, since the using statements will do it   
                End Using
            End If
        End If

        SetIsMailBasedOnQueryString()
    End Sub

    ''' <summary>
    ''' Runs on every Load: True only when the mail query value is "true" in any letter case. With
    ''' no HTTP context or no such parameter it becomes False, overwriting any IsMail value set
    ''' earlier.
    ''' </summary>
    Private Sub SetIsMailBasedOnQueryString()
        mMail = False
        If HttpContext.Current IsNot Nothing Then
            If HttpContext.Current.Request.QueryString("mail") IsNot Nothing Then
                mMail = HttpContext.Current.Request.QueryString("mail").ToString.Equals("true", StringComparison.OrdinalIgnoreCase)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Also used by LoadChildRelation on joined rows, so any reader passed in must carry all eight
    ''' columns. Any read or conversion failure is replaced by one generic exception that does not
    ''' include the original error.
    ''' </summary>
    Private Sub PopulateData(ByVal sdrObject As SqlDataReader)
        Try
            mId = CInt(sdrObject("obj_id"))
            mObjName = Convert.ToString(sdrObject("objname"))
            mClassId = CInt(sdrObject("obj_class_id"))
            mCaption = Convert.ToString(sdrObject("caption"))
            mCreated = Convert.ToString(sdrObject("created"))
            mModified = Convert.ToString(sdrObject("modified"))
            mLastUserId = CInt(sdrObject("last_user"))
            mStatus_Obj = CInt(sdrObject("Status_Obj"))
        Catch ex As Exception
            Throw New Exception("Obj.PopulateData was not successful.")
        End Try
    End Sub

    ''' <summary>
    ''' TimestampId has to be set before the query runs, because the query reads it as its lower
    ''' bound.
    ''' </summary>
    Public Sub LoadDeleted(ByVal objectId As Integer,
                           ByVal timestampId As Integer)
        Me.TimestampId = timestampId
        LoadDeleted(objectId)
    End Sub

    ''' <summary>
    ''' Reads the newest history row for the id whose timestamp id is at or above TimestampId and
    ''' whose activity_history is 3; the descending order makes TOP 1 the latest. mDeleted is set
    ''' before Unload, which leaves it alone. If no row matches, mId stays 0. The mail flag is not
    ''' touched here.
    ''' </summary>
    Public Sub LoadDeleted(ByVal objectId As Integer)
        mDeleted = True
        Unload()
        Dim sql As String = String.Format(" SELECT TOP 1 obj_id, objname, obj_class_id, caption, created, modified,last_user, Status_Obj FROM obj_Hist WHERE obj_id ={0} AND fk_obj_hist_timestamp_id>={1} and activity_history=3 ORDER BY fk_obj_hist_timestamp_id DESC", objectId, TimestampId)
        Dim rdr As SqlDataReader = getReader(sql)
        While rdr.Read()
            mId = CInt(rdr("obj_id"))
            mObjName = Convert.ToString(rdr("objname"))
            mClassId = CInt(rdr("obj_class_id"))
            mCaption = Convert.ToString(rdr("caption"))
            mCreated = Convert.ToString(rdr("created"))
            mModified = Convert.ToString(rdr("modified"))
            mLastUserId = CInt(rdr("last_user"))
            mStatus_Obj = CInt(rdr("Status_Obj"))
        End While
        rdr.Close()
        rdr.Dispose()
    End Sub

    ''' <summary>
    ''' Resolves an object by name alone. The preferred web comes from WebId when positive,
    ''' otherwise from a WebId query value, otherwise from Web.Id, whose first read builds a Web for
    ''' this object. ClassId must be set beforehand: 0 matches any class, any other value only that
    ''' class. An empty name does nothing and leaves the object as it was.
    ''' </summary>
    Public Sub LoadByName(ByVal objName As String)
        ' try to find the object with its name without considering its location
        If objName <> "" Then
            Dim sql As String
            Dim objId As Integer = -1

            Dim _WebId As Integer
            _WebId = Me.WebId
            If _WebId <= 0 Then
                If HttpContext.Current IsNot Nothing Then
                    If HttpContext.Current.Request.QueryString("WebId") IsNot Nothing Then
                        Integer.TryParse(HttpContext.Current.Request.QueryString("WebId"), _WebId)
                    End If
                End If
            End If
            If _WebId <= 0 Then
                If Me.Web IsNot Nothing Then
                    If Me.Web.Id > 0 Then
                        _WebId = Me.Web.Id
                    End If
                End If
            End If

            ' Doubles single quotes so the name stays one SQL string literal, for example a'b
            ' becomes a''b.
            Dim safeObjName As String = objName.Replace("'", "''")

            ' The first part lists every match with its web, taken as its first ancestor of class
            ' 1, at position 0. The second adds one match with web -1 at position 1 as a fallback.
            ' The final select keeps matches in the resolved web plus the fallback and orders by
            ' position, so a match in the resolved web wins over the fallback.
            sql = ";WITH tmp as ( " & vbCrLf & _
                "SELECT obj_id, (select TOP 1 obj_id From dbo.GetParentObjects(1,obj_id) WHERE obj_class_id = " & 1 & ") WebId, 0 AS Position " & vbCrLf & _
                "FROM obj WHERE objname = '" & safeObjName & "' AND (obj_class_id = " & Me.ClassId & " OR " & Me.ClassId & " = 0 )" & vbCrLf & _
                "UNION   " & vbCrLf & _
                "SELECT top 1 obj_id, -1 as WebId, 1 Position  " & vbCrLf & _
                "FROM   obj  " & vbCrLf & _
                "WHERE  objname = '" & safeObjName & "' AND (obj_class_id = " & Me.ClassId & " OR " & Me.ClassId & " = 0 )" & vbCrLf & _
                ") " & vbCrLf & _
                " " & vbCrLf & _
                "SELECT TOP 1 obj_id  " & _
                "FROM tmp " & _
                 "WHERE WebId = " & _WebId & " OR WebId = -1 " & _
                 "ORDER BY Position"

            ' The scalar result goes straight into Load, which reads the object again by id and
            ' resets every cached collection.
            objId = Utility.executeScalarSQL(sql)
            Load(objId)
        End If
    End Sub

    ''' <summary>
    ''' Looks for object depends on this object. 
    ''' </summary>
    ''' <remarks>If it finds some, load necessary object properties and settings. Otherwise return nothing</remarks>
    Public Function FindObj(ByVal objName As String) As Obj
        ' ObjAdmin.findObjRecursion searches by name starting at this object's id; only an id
        ' above 0 counts as found, and the hit is fully loaded before it inherits this object's
        ' settings.
        Dim foundId = ObjAdmin.findObjRecursion(Id, objName)
        If foundId > 0 Then
            Dim existingObject = New Obj(foundId)
            existingObject.InheritSettings(Me)
            FindObj = existingObject
        Else
            FindObj = Nothing
        End If
    End Function


    Public Sub LoadByNameAndProperty(ByVal objName As String, ByVal propertyName As String, ByVal propertyValue As String)
        Dim sql As String
        Dim objId As Integer = -1
        Dim scalarValue As Object = Nothing

        sql = "SELECT TOP 1 OBJ.obj_id " & _
            "FROM OBJ_PROP_VALUE INNER JOIN OBJ ON OBJ_PROP_VALUE.obj_id = OBJ.obj_id INNER JOIN OBJ_PROP_FIELD ON OBJ_PROP_VALUE.obj_prop_field_id = OBJ_PROP_FIELD.obj_prop_field_id " & _
            " WHERE (OBJ.objname = @objName) AND (OBJ_PROP_VALUE.value = @propValue) AND (OBJ_PROP_FIELD.propertyname = @propName)"

        Dim param(2) As SqlParameter
        param(0) = New SqlParameter("@objName", SqlDbType.NVarChar)
        param(0).Value = objName
        param(1) = New SqlParameter("@propName", SqlDbType.NVarChar, 50)
        param(1).Value = propertyName
        param(2) = New SqlParameter("@propValue", SqlDbType.NVarChar, 50)
        param(2).Value = propertyValue
        scalarValue = SqlHelper.ExecuteScalar(ConnString, CommandType.Text, sql, param)
        ' When nothing matches, ExecuteScalar yields Nothing, which fails this test; objId stays
        ' -1 and Load(-1) skips the query, leaving the object unloaded with Id 0.
        If TypeOf scalarValue Is Integer Then
            objId = Convert.ToInt32(scalarValue)
        End If
        Load(objId)
    End Sub

#End Region

#Region " Self "

    Public Property Id() As Int32
        Get
            Return mId
        End Get
        Set(ByVal Value As Int32)
            mId = Value
        End Set
    End Property

    Public Property ObjName() As String
        Get
            Return mObjName
        End Get
        Set(ByVal Value As String)
            ' The old name is compared before it is overwritten, so the history entry is written
            ' only on a real rename, while the name itself is saved even when unchanged.
            Dim isChanged As Boolean = False
            If Me.ObjName <> Value Then
                isChanged = True
            End If
            ObjAdmin.saveObjname(mId, Value)
            'Assign new Objname to the Obj of the Instance
            mObjName = Value
            'Only then renaming notificiation if really renamed
            If isChanged Then UtilHistory.ObjHistory.UpdateObjName(Me)
        End Set
    End Property

    Public Property Caption() As String
        Get
            ' For live objects the caption is read again from the Caption property on each call;
            ' for objects loaded by LoadDeleted the value read from history is kept. A missing
            ' value becomes an empty string.
            If Not Me.Deleted Then
                mCaption = Me.Properties("Caption").Value
                If mCaption Is Nothing Then
                    mCaption = ""
                End If
            End If

            ' The encoded text is written back into mCaption, so the field holds the encoded
            ' caption after such a read.
            If Me.HtmlEncode Then
                mCaption = EncodeToHtml(mCaption)
            End If
            Return mCaption
        End Get
        Set(ByVal Value As String)
            ' Writes to the Caption property in the current LanguageCode and to the local cache.
            Me.Properties("Caption").Value = Value
            mCaption = Value
        End Set
    End Property

    Public Property ClassId() As Int32
        Get
            Return mClassId
        End Get
        Set(ByVal Value As Int32)
            mClassId = Value
        End Set
    End Property

    Public Property Position() As Int32
        Get
            Dim rlt As Relation = New Relation
            ' Comparing with Nothing tests for 0, so a real position of 0 also triggers the
            ' lookup; the looked-up value is returned but never stored.
            If mPosition = Nothing Then
                rlt.ChildId = Id
                rlt.ParentId = ParentId
                rlt.Load()
                Return rlt.Position
            End If
            Return mPosition
        End Get
        Set(ByVal Value As Int32)
            mPosition = Value
        End Set
    End Property

    Public Property ParentId() As Int32
        Get
            ' Relations are ordered by parent class id descending, and the first hierarchical or
            ' master relation wins. If none exists the value stays 0 and the scan repeats on the
            ' next read.
            If mParentId = Nothing Then
                For Each rel As Relation In Relations
                    If rel.RelationType = RelationType.Hierarchical Or rel.RelationType = RelationType.Master Then
                        mParentId = rel.ParentId
                        Exit For
                    End If
                Next
            End If
            Return mParentId
        End Get
        Set(ByVal Value As Int32)
            mParentId = Value
        End Set
    End Property

    Public Property Parent() As Obj
        Get
            ' Loaded lazily from ParentId; if ParentId is 0, Load(0) reads the first class-0
            ' object rather than leaving Parent empty.
            If mobjParent Is Nothing Then
                mobjParent = New Obj()
                mobjParent.Load(Me.ParentId)
            End If
            Return mobjParent
        End Get
        Set(ByVal Value As Obj)
            mobjParent = Value
        End Set
    End Property

    Public Property Created() As String
        Get
            Return mCreated
        End Get
        Set(ByVal Value As String)
            mCreated = Value
        End Set
    End Property

    Public Property ModifiedDate() As Date
        Get
            ' Parses mModified on every read, so a value given to the setter is replaced on the
            ' next get. A Nothing string gives DateTime.MinValue, while an empty or unparsable one
            ' throws.
            mModifiedDate = Convert.ToDateTime(mModified)
            Return mModifiedDate
        End Get
        Set(ByVal Value As DateTime)
            mModifiedDate = Value
        End Set
    End Property

    Public Property CreatedDate() As Date
        Get
            ' Works like ModifiedDate, but parses mCreated.
            mCreatedDate = Convert.ToDateTime(mCreated)
            Return mCreatedDate
        End Get
        Set(ByVal Value As DateTime)
            mCreatedDate = Value
        End Set
    End Property

    Public Property Modified() As String
        Get
            Return mModified
        End Get
        Set(ByVal Value As String)
            mModified = Value
        End Set
    End Property

    Public Property LastUserId() As Integer
        Get
            Return mLastUserId
        End Get
        Set(ByVal Value As Integer)
            mLastUserId = Value
        End Set
    End Property

    Public ReadOnly Property LastUserName() As String
        Get
            ' Returns the name of the Last User
            Dim us As New User
            ' Loads the user afresh on each read; id 0 returns an empty string without a query.
            If mLastUserId <> 0 Then
                us.Load(mLastUserId)
                Return us.UserName
            Else
                Return ""
            End If
        End Get
    End Property

    Public Property Visible() As Boolean
        Get
            ' Only the exact value "hidden" hides the object; empty or any other value counts as
            ' visible.
            If Me.Properties("visible").Value = "hidden" Then
                Return False
            End If
            Return True
        End Get
        Set(ByVal Value As Boolean)
            If Value = True Then
                Me.Properties("visible").Value = ""
            Else
                Me.Properties("visible").Value = "hidden"
            End If
        End Set
    End Property

    Public Property Navigable() As Boolean
        Get
            ' A case-insensitive "false" is the only value that makes the object non-navigable.
            ' The setter writes "True" or "False", which this comparison reads back correctly.
            If String.Compare(Me.Properties("Navigable").Value, "false", True) = 0 Then
                Return False
            End If
            Return True
        End Get
        Set(ByVal Value As Boolean)
            Me.Properties("Navigable").Value = Value.ToString
        End Set
    End Property

    Public ReadOnly Property NaviObjects() As NaviObjects
        Get
            ' Wraps Objects, which loads the direct children on first use.
            Return New NaviObjects(Me.Objects)
        End Get
    End Property

    Public Property Status_Obj() As Integer
        Get
            ' Reads the status from the database on every access, so the field only mirrors the
            ' latest read.
            mStatus_Obj = ObjAdmin.getObjectStatus(Id)
            Return mStatus_Obj
        End Get
        Set(ByVal Value As Integer)
            ' Saves first and then updates the field, so a failed save leaves the field unchanged.
            ObjAdmin.saveObjectStatus(mId, Value)
            mStatus_Obj = Value
        End Set
    End Property

    Public Property TimestampId() As Integer
        Get
            Return mTimestampId
        End Get
        Set(ByVal Value As Integer)
            mTimestampId = Value
        End Set
    End Property

    Public Property Deleted() As Boolean
        Get
            Return mDeleted
        End Get
        Set(ByVal Value As Boolean)
            mDeleted = Value
        End Set
    End Property

    Public Property LanguageCode() As Integer
        Get
            Return mLanguageCode
        End Get
        Set(ByVal Value As Integer)
            ' Only a real change clears the caches, so setting the same language keeps them. After
            ' a change, Properties, Languages and the other cleared collections are read again in
            ' the new language.
            If (mLanguageCode <> Value) Then
                clearReferences()
            End If
            mLanguageCode = Value
        End Set
    End Property

    Public Property ContactId() As Integer
        Get
            Return mContactId
        End Get
        Set(ByVal Value As Integer)
            mContactId = Value
        End Set
    End Property

    Public Property EditMode() As Boolean
        Get
            If mEditMode Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            mEditMode = Value
        End Set
    End Property

    Public Property Arrange() As Boolean
        Get
            If mArrange Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal Value As Boolean)
            mArrange = Value
        End Set
    End Property

    Public Property IsMail() As Boolean
        Get
            Return mMail
        End Get
        Set(ByVal Value As Boolean)
            mMail = Value
        End Set
    End Property

    Public Property IsIncluded() As Boolean
        Get
            Return mIncluded
        End Get
        Set(ByVal Value As Boolean)
            mIncluded = Value
        End Set
    End Property

    Public Property HtmlEncode() As Boolean
        Get
            Return mHtmlEncode
        End Get
        Set(ByVal Value As Boolean)
            mHtmlEncode = Value
        End Set
    End Property

    Public Property Preview() As Boolean
        Get
            Return mPreview
        End Get
        Set(ByVal Value As Boolean)
            mPreview = Value
        End Set
    End Property

    Public Property IsPlaintext() As Boolean
        Get
            Return mPlainText
        End Get
        Set(ByVal Value As Boolean)
            mPlainText = Value
        End Set
    End Property

    Public Property WebId() As Integer
        Get
            Return mWebId
        End Get
        Set(ByVal Value As Integer)
            mWebId = Value
        End Set
    End Property

    Public Property Css() As String
        Get
            Return mCSS
        End Get
        Set(ByVal Value As String)
            mCSS = Value
        End Set
    End Property

    ''' <summary>
    ''' Linear scan of Languages, which is loaded on first use with the current language.
    ''' </summary>
    Public Function HasLanguage(ByVal languageId As Integer) As Boolean
        For Each lang As Language In Languages
            If lang.Id = languageId Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region

#Region " Includes "

    Public ReadOnly Property Objects() As Objects
        Get
            ' The empty collection must exist before LoadObjects runs, because LoadObjects adds
            ' straight into mObjects.
            If mObjects Is Nothing Then
                mObjects = New Objects
                LoadObjects(mId)
            End If
            Return mObjects
        End Get
    End Property

    Public ReadOnly Property ObjectSets() As ObjectSets
        Get
            ' Creates the collection and hands it this object as ParentObj without reading
            ' anything here; the collection properties below follow the same pattern.
            If mObjectSets Is Nothing Then
                mObjectSets = New ObjectSets
                mObjectSets.ParentObj = Me
            End If
            Return mObjectSets
        End Get
    End Property

    Public ReadOnly Property Pages() As Pages
        Get
            If mPages Is Nothing Then
                mPages = New Pages
                mPages.ParentObj = Me

            End If
            Return mPages
        End Get
    End Property

    Public Property Webs() As Webs
        Get
            If mWebs Is Nothing Then
                mWebs = New Webs
                ' Builds one Web per ancestor of the Web class, in the order udsp_GetParentObjects
                ' returns them; the result is cached and not reset by clearReferences.
                For Each parentObj As Obj In GetParentObjects(CUClass.Web)
                    mWebs.AddObj(New Web(parentObj))
                Next
            End If
            Return mWebs
        End Get
        Set(ByVal value As Webs)
            mWebs = value
        End Set
    End Property

    Public ReadOnly Property Links() As Links
        Get
            If mLinks Is Nothing Then
                mLinks = New Links()
                mLinks.ParentObj = Me
            End If
            Return mLinks
        End Get
    End Property

    Public ReadOnly Property DateFields() As DateFields
        Get
            If mDateFields Is Nothing Then
                mDateFields = New DateFields
                mDateFields.ParentObj = Me
            End If
            Return mDateFields
        End Get
    End Property

    Public Overridable ReadOnly Property Containers() As Containers
        Get
            If mContainers Is Nothing Then
                mContainers = New Containers
                mContainers.ParentObj = Me
            End If
            Return mContainers
        End Get
    End Property

    Public Overridable ReadOnly Property Areas() As Areas
        Get
            If mAreas Is Nothing Then
                mAreas = New Areas
                mAreas.ParentObj = Me
            End If
            Return mAreas
        End Get
    End Property

    Public ReadOnly Property Rubrics() As Rubrics
        Get
            If mRubrics Is Nothing Then
                mRubrics = New Rubrics
                mRubrics.ParentObj = Me
            End If
            Return mRubrics
        End Get
    End Property

    Public ReadOnly Property Fields() As Fields
        Get
            If mFields Is Nothing Then
                mFields = New Fields
                mFields.ParentObj = Me
            End If
            Return mFields
        End Get
    End Property

    Public ReadOnly Property Files() As Files
        Get
            If mFiles Is Nothing Then
                mFiles = New Files
                mFiles.ParentObj = Me
            End If
            Return mFiles
        End Get
    End Property

    Public ReadOnly Property Images() As Images
        Get
            If mImages Is Nothing Then
                mImages = New Images
                mImages.ParentObj = Me
            End If
            Return mImages
        End Get
    End Property

    Public ReadOnly Property Surveys() As Surveys
        Get
            If mSurveys Is Nothing Then
                mSurveys = New Surveys
                mSurveys.ParentObj = Me
            End If
            Return mSurveys
        End Get
    End Property

    Public ReadOnly Property Forms() As Forms
        Get
            If mForms Is Nothing Then
                mForms = New Forms
                mForms.ParentObj = Me
            End If
            Return mForms
        End Get
    End Property

    Public Overridable Property Questions() As Questions
        Get
            If mQuestions Is Nothing Then
                mQuestions = New Questions
                mQuestions.ParentObj = Me
            End If
            Return mQuestions
        End Get
        Set(ByVal Value As Questions)
            mQuestions = Value
        End Set
    End Property

    Public Property Answers() As Answers
        Get
            If mAnswers Is Nothing Then
                mAnswers = New Answers
                mAnswers.ParentObj = Me
            End If
            Return mAnswers
        End Get
        Set(ByVal Value As Answers)
            mAnswers = Value
        End Set
    End Property

    Public ReadOnly Property Mails() As Mails
        Get
            If mMails Is Nothing Then
                mMails = New Mails
                mMails.ParentObj = Me
            End If
            Return mMails
        End Get
    End Property

    Public ReadOnly Property ParentPages() As Pages
        Get
            If mParentPages Is Nothing Then
                ' The empty Pages created here is immediately replaced by the result of
                ' loadParentPages.
                mParentPages = New Pages
                mParentPages = loadParentPages()
            End If
            Return mParentPages
        End Get
    End Property

    Public ReadOnly Property ParentObjects() As Objects
        Get
            If mParentObjects Is Nothing Then
                ' The placeholder is replaced by GetParentObjects(), which asks for ancestors of
                ' any class.
                mParentObjects = New Objects
                mParentObjects = GetParentObjects()
            End If
            Return mParentObjects
        End Get
    End Property

    Public ReadOnly Property Properties() As Properties
        Get
            If mProperties Is Nothing Then
                ' Loaded with the current language and user; a language change clears it so the
                ' next read reloads it.
                mProperties = LoadProperties()
            End If
            Return mProperties
        End Get
    End Property

    Public ReadOnly Property Groups() As Groups
        Get
            If mGroups Is Nothing Then
                ' Groups are read for this id and cleared again by clearReferences.
                mGroups = New Groups(mId)
            End If
            Return mGroups
        End Get
    End Property

    Public ReadOnly Property Languages() As Languages
        Get
            If mLanguages Is Nothing Then
                mLanguages = New Languages
                ' Loaded for this id and the current language.
                mLanguages.Load(mId, LanguageCode)
            End If
            Return mLanguages
        End Get
    End Property

    Public ReadOnly Property Relations() As Relations
        Get
            If mRelations Is Nothing Then
                ' All parent relations of any type, ordered by parent class id descending;
                ' ParentId, Trash, Restore and Delete iterate this cached list.
                mRelations = LoadParentRelation(RelationType.None)
            End If
            Return mRelations
        End Get
    End Property

    Public ReadOnly Property ParentRelations() As Relations
        Get
            ' ParentRelations and the three properties below build a fresh list on every access
            ' and are never cached.
            Return LoadParentRelation(RelationType.Hierarchical, RelationType.Master)
        End Get
    End Property

    Public ReadOnly Property ChildRelations() As Relations
        Get
            Return LoadChildRelation(RelationType.Hierarchical, RelationType.Master)
        End Get
    End Property

    Public ReadOnly Property InheritingRelations() As Relations
        Get
            Return LoadParentRelation(RelationType.Inheriting)
        End Get
    End Property

    Public ReadOnly Property BequeathingRelations() As Relations
        Get
            Return LoadChildRelation(RelationType.Inheriting)
        End Get
    End Property

    Public ReadOnly Property Events() As CUEvents
        Get
            If mEvents Is Nothing Then
                ' Created once for this object and not reset by clearReferences.
                mEvents = New CUEvents(Me)
            End If
            Return mEvents
        End Get
    End Property

    Public ReadOnly Property IsDropdown() As Boolean
        Get
            ' Compares the wysiwyg property exactly: "3" here, "2" for IsCheckBox below.
            Return Me.Properties("wysiwyg").Value = "3"
        End Get
    End Property

    Public ReadOnly Property IsCheckBox() As Boolean
        Get
            Return Me.Properties("wysiwyg").Value = "2"
        End Get
    End Property

    Public ReadOnly Property [Checked]() As Boolean
        Get
            ' True only for a checkbox whose Value is non-empty and equal to its Options value.
            Return IsCheckBox AndAlso Me.Properties("Value").Value <> "" AndAlso Me.Properties("Value").Value = Me.Properties("Options").Value
        End Get
    End Property

    Public ReadOnly Property IsPublishCheck() As Boolean
        Get
            Dim value = Me.Properties("PublishCheck").Value
            ' "1" or a case-insensitive "true" turn the check on; any other value leaves it off.
            Return value.Equals("1") OrElse value.Equals("true", StringComparison.OrdinalIgnoreCase)
        End Get
    End Property

    Public ReadOnly Property ReadPermission() As Boolean
        Get
            Dim hasRight As Boolean = False
            For Each gr As Group In Groups
                ' True as soon as the current thread principal is in the role named by any one of
                ' the object's groups.
                If (CurrentPrincipal.IsInRole(gr.Name)) Then
                    hasRight = True
                    Exit For
                End If
            Next
            Return hasRight
        End Get
    End Property

    Public ReadOnly Property WritePermission() As Boolean
        Get
            Dim hasRight As Boolean = False
            For Each gr As Group In Groups
                ' Only groups whose Mode is 2 grant write access, checked against Identity's
                ' roles.
                If gr.Mode = 2 Then
                    If Identity.IsInRole(gr.Name) Then
                        hasRight = True
                        Exit For
                    End If
                End If
            Next
            Return hasRight
        End Get
    End Property

    Public Property IsReadOnly() As Boolean
        Get
            ' Recomputed from WritePermission on each read, so a value given to the setter is
            ' overwritten on the next get.
            If WritePermission Then
                mReadonly = False
            Else
                mReadonly = True
            End If
            Return mReadonly
        End Get
        Set(ByVal Value As Boolean)
            mReadonly = Value
        End Set
    End Property

    Public ReadOnly Property CategoryMatch() As Boolean
        Get
            Dim cm As Integer = CountCategoryMatch()
            ' -1 means no check was run and counts as a match; for example a count of 0 gives
            ' False and a count of 3 gives True.
            If cm = -1 Or cm > 0 Then Return True Else Return False
        End Get
    End Property

    Public Function CountCategoryMatch() As Integer
        CountCategoryMatch = -1
        ' The check runs only with a non-negative id, a contact id above 0 and a non-empty
        ' Categories property. Otherwise, or when the procedure returns no row, the result stays
        ' -1.
        If mId > -1 AndAlso mContactId > 0 AndAlso Not Me.Properties("Categories").Value = "" Then
            Dim reader As SqlDataReader = getReader("CU_CheckCategoryMatch " & mId & " , " & mContactId)
            If reader.Read() Then
                CountCategoryMatch = reader.GetInt32(0)
            End If
            reader.Close()
        End If
    End Function

    Public Property UserId() As Integer
        Get
            ' 0 means unread: the cookie named UserId plus the serialnr setting is parsed on each
            ' read until it yields a non-zero id. A missing cookie, a parse failure or no HTTP
            ' context leave 0, and exceptions are swallowed.
            If mUserId = Nothing Then
                Try
                    If HttpContext.Current.Request.Cookies("UserId" & GetSettingValue("serialnr")) IsNot Nothing Then
                        Integer.TryParse(HttpContext.Current.Request.Cookies("UserId" & GetSettingValue("serialnr")).Value, mUserId)
                    End If
                Catch ex As Exception
                End Try
            End If
            Return mUserId
        End Get
        Set(ByVal Value As Integer)
            mUserId = Value
        End Set
    End Property

#End Region

#Region " Admin "

    Public Function Copy() As Obj
        ' Reading Admin clears this object's cached references, so its collections reload after a
        ' copy.
        Return Admin.Copy(0)
    End Function

    Public Function Copy(ByVal targetParentId As Integer) As Obj
        Return Admin.Copy(targetParentId)
    End Function

    Public Function AddEntry() As Container
        ' Target 0 is handed to ObjAdmin.AddEntry unchanged.
        Return Admin.AddEntry(0)
    End Function

    Public Function AddEntry(ByVal targetParentId As Integer) As Container
        Return Admin.AddEntry(targetParentId)
    End Function

    Public Function AddEntry(ByVal targetParentId As Integer, isNotDeleteParentRelation As Boolean) As Container
        Return Admin.AddEntry(targetParentId, isNotDeleteParentRelation)
    End Function

    'START CATALOG 2011-02-21
    Public Sub AddChild(ByVal childId As Integer)
        ' Adds a normal hierarchical relation from this object to the child and records it in
        ' relation history.
        ObjAdmin.InsertRelation(Me.mId, childId, RelationMode.Normal, RelationType.Hierarchical)
        UtilHistory.RelationHistory.MakeRelation(Me.mId, childId)
    End Sub
    'STOP CATALOG

    Public Function CreateCUObject(ByVal classId As Integer, ByVal objName As String) As Integer
        ' Creates the new object under this one at position 0.
        Return ObjAdmin.CreateCUObject(classId, objName, mId, 0)
    End Function

    Public Function CreateCUObject(ByVal classId As Integer, ByVal objName As String, ByVal position As Integer) As Integer
        Return ObjAdmin.CreateCUObject(classId, objName, mId, position)
    End Function

    Public Function CreateParentCUObject(ByVal classId As Integer, ByVal objName As String) As Integer
        Return ObjAdmin.CreateParentCUObject(classId, objName, mId)
    End Function

    Public Sub Trash()
        ' Each hierarchical parent relation gets status Deleted before the object is attached
        ' elsewhere.
        For Each rlt As Relation In Relations
            If rlt.RelationType = RelationType.Hierarchical Then
                rlt.Status = RelationStatus.Deleted
            End If
        Next
        ' The first object with class id 8 becomes the new parent through a hierarchical relation;
        ' if no such object exists, the object is deleted permanently instead.
        Dim reader As SqlDataReader = getReader("Select obj_id FROM obj WHERE obj_class_id =8")
        If reader.Read() Then
            Dim objId As Integer = CInt(reader("obj_id"))
            ObjAdmin.InsertRelation(objId, mId, RelationMode.Normal, RelationType.Hierarchical)
        Else
            Delete()
        End If
        reader.Close()
    End Sub

    Public Sub Restore()
        ' Relations marked Deleted by Trash go back to Changed, and every other relation in
        ' Relations is deleted.
        For Each rel As Relation In Relations
            If rel.Status = RelationStatus.Deleted Then
                rel.Status = RelationStatus.Changed
            Else
                rel.Delete()
            End If
        Next
    End Sub

    Public Sub Delete()
        'delete any instances for personalised e-mailing and the corresponding results
        Try
            ' Event cleanup for pages runs first; any error there is ignored so the deletion goes
            ' on.
            If Me.ClassId.Equals(CUClass.Page) Then
                EventFavoritesRemarks.Delete_EventObject(Me.ParentId, Me.Id)
            End If
        Catch ex As Exception
        End Try

        'remove the object from the cu_history table
        UtilHistory.ObjHistory.DeleteObj(Id, True)

        'if the object is an entry also remove the corresponding entry in the search index, if AdvancedSearch is active
        If Me.ClassId = CUClass.Page OrElse Me.ClassId = CUClass.File Then
            ' Removes the entry from the search index, passing the current contact id.
            UtilCommon.UpdateSearchIndex(Me.Id.ToString, True, Identity.ContactId, 0)
        End If

        ' run workflows for the Delete Event
        If Me.Events("Delete").Workflow.Id > 0 Then
            ' start the delete workflow
            Me.Events("Delete").Workflow.Start()
        End If

        ' delete the entry
        Admin.objDeleter(mId)
        ' delete all relations to this entry
        For Each rel As Relation In Relations
            ' Reading Admin above cleared the cached references, so Relations is queried again
            ' after objDeleter has run and only the relations still stored are deleted here.
            rel.Delete()
        Next
    End Sub

    ''' <summary>
    ''' Deletes every relation to that parent, whatever its type.
    ''' </summary>
    Public Sub DeleteRelationTo(ByVal parentId As Integer)

        For Each r As Relation In Me.Relations
            If r.ParentId = parentId Then
                r.Delete()
            End If
        Next
    End Sub

#End Region

#Region " Relations "

    Public Property Web() As Web
        Get
            If mWeb Is Nothing Then
                ' Created lazily for this object; the child loaders instead assign the parent's
                ' Web, so a loaded tree shares one instance.
                mWeb = New Web(Me)
            End If
            Return mWeb
        End Get
        Set(ByVal Value As Web)
            mWeb = Value
        End Set
    End Property

    ''' <summary>
    ''' Application path with every slash removed, for example "/site" gives "site" and a root path
    ''' "/" gives an empty string; it needs a current HTTP request.
    ''' </summary>
    Public Shared ReadOnly Property Application() As String
        Get
            ' Returns the Application
            Return Current.Request.ApplicationPath.Replace("/", "")
        End Get
    End Property

    Public ReadOnly Property ObjectSet() As ObjectSet
        Get
            ' Built anew on each read from the first entry of ObjectSets and never reused.
            mObjectSet = New ObjectSet
            mObjectSet.Load(ObjectSets.Item(1).Id)
            Return mObjectSet
        End Get
    End Property

    Public ReadOnly Property Workflow() As Workflow
        Get
            ' Loaded once for this object and then cached until clearReferences resets it.
            If mobjWorkflow Is Nothing Then
                mobjWorkflow = New Workflow()
                mobjWorkflow.ObjId = Me.Id
                mobjWorkflow.LanguageId = -1
                mobjWorkflow.EventId = 1
                mobjWorkflow.Load()
            End If

            Return mobjWorkflow
        End Get
    End Property

    Public Property PathInfo() As PathInfo
        ' Returns or sets the Path of an Object
        Get
            If mPathInfo Is Nothing Then
                ' Created lazily for this object; a language change drops it so paths are rebuilt.
                mPathInfo = New PathInfo(Me)
            End If
            Return mPathInfo
        End Get
        Set(ByVal Value As PathInfo)
            mPathInfo = Value
        End Set
    End Property

    Public Property Admin() As ObjAdmin
        Get
            If mAdmin Is Nothing Then
                mAdmin = New ObjAdmin(Me)
            End If
            ' Runs on every read, not only on creation, so any call through Admin drops this
            ' object's cached collections.
            clearReferences()
            Return mAdmin
        End Get
        Set(ByVal Value As ObjAdmin)
            mAdmin = Value
        End Set
    End Property

    Public Overridable ReadOnly Property Link() As String
        Get
            Return Me.PathInfo.Link
        End Get
    End Property

    Public Property ShowAll() As Boolean
        Get
            Return mShowAll
        End Get
        Set(ByVal Value As Boolean)
            mShowAll = Value
        End Set
    End Property

    Public ReadOnly Property FileStore() As FileStoreStatus
        ' Returns the FileStore status of the Object
        Get
            ' "1" forces the database store and "0" the file system; any other value, including
            ' empty, falls back to UtilCommon.IsSaveFileOnDB.
            Dim fs As String = Me.Properties("FileStore").Value
            If fs.Equals("1") Then
                Return FileStoreStatus.Database
            Else
                If fs.Equals("0") Then
                    Return FileStoreStatus.FileSystem
                End If
            End If

            If UtilCommon.IsSaveFileOnDB Then
                Return FileStoreStatus.Database
            Else
                Return FileStoreStatus.FileSystem
            End If
        End Get
    End Property

    Public ReadOnly Property Classes() As Dictionary(Of String, String)
        ' Returns a List of the possible subtypes of an CubeClass
        Get
            Dim classList As New Dictionary(Of String, String)
            ' Lists possible child classes for this class. Names are unique keys, so for a
            ' repeated class name only the first child class id is kept and later ones are
            ' skipped.
            Dim reader As SqlDataReader = getReader("ListClasses " & mClassId)
            While reader.Read()
                If (classList.ContainsKey(reader("classname").ToString()) = False) Then

                    If (classList.ContainsKey(reader("classname").ToString()) = False) Then

                        classList.Add(reader("classname").ToString(), reader("child_class_id").ToString())

                    Else
                        Utility.LogDev("Objecr", "Classes", "Obj.vb", "Key:" & reader("classname").ToString(), "Double Key")
                    End If
                End If
            End While
            reader.Close()
            Return classList
        End Get
    End Property

    Public ReadOnly Property ShowChildObjects As Boolean
        Get
            ' Class ids not named in this Select fall through without a Return, so the property
            ' yields False for them.
            Select Case mClassId
                Case 0
                    Return True
                Case CUClass.Web
                    Return True
                Case CUClass.Rubric
                    Return True
                Case CUClass.Page
                    Return True
                Case CUClass.Container
                    Return False
                Case CUClass.Field
                    Return False
                Case CUClass.Image
                    Return False
                Case CUClass.ObjectSet
                    Return False
                Case CUClass.Trash
                    Return False
                Case CUClass.File
                    Return False
                Case CUClass.Thread
                    Return False
                Case CUClass.Entry
                    Return False
                Case CUClass.Delivery
                    Return True
                Case CUClass.Outbox
                    Return True
                Case CUClass.Mail
                    Return False
                Case CUClass.Archiv
                    Return False
                Case CUClass.Course
                    Return True
                Case CUClass.Contact
                    Return True
                Case 41
                    Return True
                Case 46
                    Return True
                Case 47
                    Return True
                Case CUClass.Statistic
                    Return True


            End Select
        End Get
    End Property

#End Region

#Region " Public Functions "

    Public Function GetRelationTo(ByVal parentId As Integer) As Relation
        ' Returns the first relation to that parent, or a new empty Relation when none exists, so
        ' the result is never Nothing.
        Dim re As New Relation()
        For Each rel As Relation In Relations
            If rel.ParentId = parentId Then
                re = rel
                Exit For
            End If
        Next
        Return re
    End Function

    Public Function LanguageCheck() As Boolean
        Return LanguageCheck(mLanguageCode)
    End Function

    Public Function LanguageCheck(ByVal langId As Integer) As Boolean
        ' Objects loaded by LoadDeleted are checked against their deleted state.
        If mDeleted Then
            Return ObjAdmin.objLangCheckDeleted(Id, langId)
        Else
            Return ObjAdmin.objLangCheck(Id, langId)
        End If
    End Function

    Public Function Publish() As Boolean
        Return Publish(mLanguageCode)
    End Function

    Public Function Publish(ByVal aLanguageId As Integer) As Boolean
        ' Publishes this object in the given language through ObjAdmin.objPublish.
        Return ObjAdmin.objPublish(Id, aLanguageId)
    End Function

    Public Function PublishLanguages() As Dictionary(Of Integer, String)
        Return ObjAdmin.objPublishLanguages(Id)
    End Function

    Public Function GetMaster() As Container
        Dim master As New Container
        Dim masterId As Integer = ObjAdmin.getMasterId(Me.mId)
        ' Comparing with Nothing tests for 0; without a master the returned Container is empty but
        ' never Nothing.
        If masterId <> Nothing Then
            master.Load(masterId)
            master.InheritSettings(Me)
        End If
        Return master
    End Function

    Public Function GetParentObjects() As Objects
        Return GetParentObjects(0)
    End Function

    ''' <summary>
    ''' Ancestors via udsp_GetParentObjects, with classId 0 passed through unchanged. Each result
    ''' takes this object's settings but, unlike the child loaders, is not given this object's Web.
    ''' </summary>
    Public Function GetParentObjects(ByVal classId As Integer) As Objects
        Dim resultObjects As New Objects
        Dim reader As SqlDataReader

        ' create the parameters
        Dim paramValues(1) As SqlParameter
        paramValues(0) = New SqlParameter("@obj_id", SqlDbType.Int)
        paramValues(0).Value = Me.mId
        paramValues(1) = New SqlParameter("@class_id", SqlDbType.Int)
        paramValues(1).Value = classId

        ' call the SP
        reader = SqlHelper.ExecuteReader(ConnString, CommandType.StoredProcedure, "udsp_GetParentObjects", paramValues)
        While reader.Read()
            Dim cuObj As Obj = resultObjects.Add(CInt(reader("obj_id")), reader("objName").ToString, CInt(reader("obj_class_id")), Date.MinValue, Date.MinValue)
            cuObj.InheritSettings(Me)

        End While
        reader.Close()
        Return resultObjects
    End Function

    Public Function GetChildObjects() As Objects
        ' Direct children only, without id suffixes and with relation types up to 1.
        Return GetChildObjects(0)
    End Function

    Public Function GetChildObjects(ByVal classId As Integer, ByVal attachId As Boolean) As Objects
        ' Relation types up to 1 are included by default.
        Return GetChildObjects(classId, attachId, 1)
    End Function

    Public Function GetChildObjects(ByVal classId As Integer, ByVal attachId As Boolean, ByVal MaxRelationType As Int32) As Objects
        Dim sql As String = ""
        Dim resultObjects As New Objects()
        ' 0 lists direct children in relation order, the Web class lists every object with class
        ' id 1 regardless of this object, 99 lists all descendants, and 2 to 98 list descendants
        ' of that class. Every branch leaves out status 9 and above.
        Select Case classId
            Case 0 ' when classid=0 ,that means just take the child objects of this object which are directly attached to this object
                sql = " SELECT obj.obj_id, objname, obj.obj_class_id, created, modified FROM obj INNER JOIN " & _
                    " obj_relations ON " & _
                    " obj.obj_id = obj_relations.child_obj_id Where  obj_relations.type <= " & MaxRelationType & _
                    " AND status < 9 AND obj_relations.parent_obj_id = " & mId & _
                    " Order by obj_relations.position"
            Case CUClass.Web
                sql = " SELECT obj.obj_id, objname, obj.obj_class_id, created, modified FROM obj WHERE obj_class_id = 1 "
            Case 99
                sql = "Select Distinct obj_id, ObjName, obj_class_id, created, modified From getChildObjects(0," & mId & ") WHERE type <= " & MaxRelationType & " and status < 9 "
            Case Else
                If classId >= 2 AndAlso classId <= 98 Then
                    sql = "Select Distinct obj_id, ObjName, obj_class_id, created, modified From GetChildObjectsByClassID(0," & mId & "," & classId & ") WHERE type <= " & MaxRelationType & " AND status < 9 "
                End If
        End Select

        Dim Reader As SqlDataReader = getReader(sql)
        Dim cuObj As Obj
        While Reader.Read()
            ' A NULL created or modified value makes GetDateTime throw; that row is logged and
            ' skipped.
            Try
                ' attachId appends the id to the name, for example "Logo" with id 42 becomes
                ' "Logo_42".
                If attachId Then
                    cuObj = resultObjects.Add(CInt(Reader("obj_id")), Reader("objName").ToString & "_" & CInt(Reader("obj_id")), CInt(Reader("obj_class_id")), Reader.GetDateTime(Reader.GetOrdinal("created")), Reader.GetDateTime(Reader.GetOrdinal("modified")))
                Else
                    cuObj = resultObjects.Add(CInt(Reader("obj_id")), Reader("objName").ToString, CInt(Reader("obj_class_id")), Reader.GetDateTime(Reader.GetOrdinal("created")), Reader.GetDateTime(Reader.GetOrdinal("modified")))
                End If
                cuObj.InheritSettings(Me)
                'New method to add a Web;
                cuObj.Web() = Me.Web

            Catch ex As Exception
                Utility.WriteApplicationLog(ex.Message)
            End Try
        End While
        Reader.Close()
        Return resultObjects
    End Function

    ''' <summary>
    ''' An Integer second argument selects this overload rather than the Boolean one. Distinct
    ''' includes parent_id, so a descendant under two parents yields one row per parent, and each
    ''' result keeps the parent of its row. Results neither inherit settings nor get the Web.
    ''' </summary>
    Public Function GetChildObjects(ByVal classId As Integer, ByVal MaxRelationType As Int32) As Objects
        Dim sql As String = ""
        Dim resultObjects As New Objects()
        sql = String.Format("SELECT distinct parent_id, obj_id, ObjName, obj_class_id FROM dbo.GetChildObjects(0, {0}) WHERE obj_class_id = {1} and type <= {2} AND status < 9 ", mId, classId, MaxRelationType)
        Dim Reader As SqlDataReader = getReader(sql)

        While Reader.Read()
            Try
                Dim cuObj = resultObjects.Add(CInt(Reader("obj_id")), Reader("objName").ToString, CInt(Reader("obj_class_id")), Date.MinValue, Date.MinValue)
                cuObj.ParentId = CInt(Reader("parent_id"))
            Catch ex As Exception
                DevLog.Write("Obj.GetChildObjects", "Obj.vb", String.Format("classId={0}, MaxRelationType={1}", classId, MaxRelationType), ex.ToString())
            End Try
        End While

        Reader.Close()
        Return resultObjects
    End Function

    Public Function GetChildObjects(ByVal classId As Integer) As Objects
        ' attachId False, so names keep no id suffix.
        Return GetChildObjects(classId, False)
    End Function

    ''' <summary>
    ''' Descendants of the class, limited to relation type 1 or lower and to the given status; the
    ''' status is checked again on each row before it is added.
    ''' </summary>
    Public Function GetChildObjects(ByVal classId As Integer, ByVal attachId As Boolean, ByVal status As RelationStatus) As Objects
        Dim sql As String = ""
        Dim resultObjects As New Objects()
        sql = "Select Distinct obj_id, ObjName, obj_class_id, status, created, modified From GetChildObjectsByClassID(0," & mId & "," & classId & ") WHERE type <= 1 AND status = " & status

        Dim Reader As SqlDataReader = getReader(sql)
        While Reader.Read()
            Try
                If CInt(Reader("status")) = status Then
                    Dim cuObj As Obj
                    If attachId Then
                        cuObj = resultObjects.Add(CInt(Reader("obj_id")), Reader("objName").ToString & "_" & CInt(Reader("obj_id")), CInt(Reader("obj_class_id")), Reader.GetDateTime(Reader.GetOrdinal("created")), Reader.GetDateTime(Reader.GetOrdinal("modified")))
                    Else
                        cuObj = resultObjects.Add(CInt(Reader("obj_id")), Reader("objName").ToString, CInt(Reader("obj_class_id")), Reader.GetDateTime(Reader.GetOrdinal("created")), Reader.GetDateTime(Reader.GetOrdinal("modified")))
                    End If
                    cuObj.InheritSettings(Me)
                    'New method to add a Web;
                    cuObj.Web() = Me.Web
                End If

            Catch ex As Exception
                Utility.WriteApplicationLog(ex.Message)
            End Try
        End While
        Reader.Close()
        Return resultObjects
    End Function


    ''' <summary>
    ''' Copies only context and display settings; id, name, class and cached collections stay as
    ''' they are. Reading UserId on the source may read its cookie.
    ''' </summary>
    Public Sub InheritSettings(ByVal sourceObj As Obj)
        mLanguageCode = sourceObj.LanguageCode
        mContactId = sourceObj.ContactId
        mUserId = sourceObj.UserId
        mPreview = sourceObj.Preview
        mPlainText = sourceObj.IsPlaintext
        mEditMode = sourceObj.EditMode
        mArrange = sourceObj.Arrange
        mMail = sourceObj.IsMail
        mWebId = sourceObj.WebId
        mHtmlEncode = sourceObj.HtmlEncode
        mCSS = sourceObj.Css
    End Sub

    ''' <summary>
    ''' Casts the argument to Obj, so any other type throws InvalidCastException, then copies the
    ''' identity fields. Reading Caption, ParentId, Position and Properties on the source may query
    ''' the database.
    ''' </summary>
    Friend Sub InheritFrom(ByVal sourceObj As Object)
        Dim Obj As Obj = CType(sourceObj, Obj)
        InheritSettings(Obj)
        mId = Obj.Id
        mObjName = Obj.ObjName
        mClassId = Obj.ClassId
        mCaption = Obj.Caption
        mCreated = Obj.Created
        mModified = Obj.Modified
        mLastUserId = Obj.LastUserId
        mParentId = Obj.ParentId
        mPosition = Obj.Position
        mProperties = Obj.Properties
    End Sub

    ''' <summary>
    ''' Resets only id, parent id, position and the references clearReferences handles; name, class,
    ''' caption, dates, mDeleted and the display settings keep their values.
    ''' </summary>
    Public Overridable Sub Unload()
        mId = 0
        mParentId = 0
        mPosition = 0
        clearReferences()
    End Sub

#End Region

#Region " Private Functions "

    Private Sub LoadObjects(ByVal objectId As Integer)
        Dim sql As String
        ' Calls the ChildObjects procedure for this id with 0 as its second argument.
        sql = "ChildObjects " & objectId & ",0"
        Dim temp As Obj
        Dim reader As SqlDataReader = getReader(sql)

        While reader.Read
            temp = mObjects.Add(CInt(reader("obj_id")), reader("objName").ToString, CInt(reader("obj_class_id")), Date.MinValue, Date.MinValue)
            temp.ParentId = objectId
            temp.Modified = reader("modified").ToString()
            temp.Created = reader("created").ToString()
            ' Position is the count after each Add, so the first child gets 1 and the third gets
            ' 3.
            temp.Position = mObjects.Count
            ' Setting Parent and Web here means the children neither load their parent nor build a
            ' Web of their own.
            temp.Parent = Me
            temp.Web = Me.Web
            temp.InheritSettings(Me)
        End While

        reader.Close()
        temp = Nothing
    End Sub

    Public Function LoadProperties(Optional ByVal filterName As String = "%") As Properties

        ' Quick-load objects never query; QuickLoadProperties gives them an empty collection.
        If Me.mIsQuickLoad Then
            Return QuickLoadProperties()
        End If

        Dim sql As String
        Dim reader As SqlDataReader
        Dim objProperties As New Properties
        objProperties.ObjId = mId
        objProperties.LanguageId = Me.mLanguageCode
        objProperties.UserId = Me.UserId

        ' A Nothing filter becomes empty, and quotes are doubled so it stays one string literal.
        Dim safeFilterName As String = If(filterName, "").Replace("'", "''")

        ' For File-class objects whose parent is not a normal page,
        ' objectproperties_directoryfiles is used and the filter is not passed.
        If mClassId = CUClass.File Then
            If UtilDirectory.IsNormalParentPage(mId) Then
                sql = String.Format("[objectproperties] {0}, {1}, {2},'{3}'", mId, mClassId, mLanguageCode, safeFilterName)
            Else
                sql = String.Format("objectproperties_directoryfiles {0}, {1}, {2}", mId, mClassId, mLanguageCode)
            End If
        Else
            sql = String.Format("[objectproperties] {0}, {1}, {2},'{3}'", mId, mClassId, mLanguageCode, safeFilterName)
        End If
        ' Only the bracketed name is replaced, so the directoryfiles call keeps its name.
        If UtilCommon.CheckUsingPropertyValueLookup() Then
            sql = sql.Replace("[objectproperties]", "[objectproperties_ext]")
        End If

        reader = getReader(sql)
        While reader.Read()

            Dim propertyName As String = reader("propertyname").ToString
            ' Property Name has to be unique for each Object
            If objProperties.Contains(propertyName) = False Then
                Dim prpty As New CUProperty
                prpty.PopulateData(reader, mId, UserId, mLanguageCode)
                objProperties.AddProperty(prpty, propertyName)
            End If

        End While
        reader.Close()

        Return objProperties
    End Function

    Private Function LoadParentRelation(ByVal relType As RelationType) As Relations
        Return LoadParentRelation(relType, RelationType.None)
    End Function

    ''' <summary>
    ''' RelationType.None as the first type means no type filter, and as the second it means only
    ''' the first type is used. Results are ordered by parent class id descending, which decides the
    ''' parent the ParentId getter picks.
    ''' </summary>
    Private Function LoadParentRelation(ByVal relType As RelationType, ByVal relType2 As RelationType) As Relations
        Dim sql As String
        Dim rel As Relations = New Relations()

        sql = " SELECT obj_relations_id FROM OBJ_RELATIONS INNER JOIN OBJ ON OBJ_RELATIONS.parent_obj_id = OBJ.obj_id WHERE status < 9 and child_obj_id = " & mId & " "

        If relType <> RelationType.None Then
            sql &= " AND  ( type = " & relType
            If relType2 <> RelationType.None Then
                sql &= " OR type = " & relType2
            End If
            sql &= ") "
        End If

        sql &= "ORDER BY OBJ.obj_class_id desc"

        Dim reader As SqlDataReader = getReader(sql)
        ' Populate a relation object for each Relation pointing to the object.
        While reader.Read()
            rel.Add(CInt(reader("obj_relations_id")))
        End While

        reader.Close()
        reader.Dispose()

        Return rel
    End Function

    ''' <summary>
    ''' Each type is turned into its number through its name; an undefined value has no name, so
    ''' Enum.Parse throws and that type is skipped.
    ''' </summary>
    Function LoadParentRelation(ByVal relTypes As System.Collections.Generic.IList(Of RelationType)) As Relations
        Dim sql As String
        Dim relationList As Relations = New Relations()

        sql = " SELECT obj_relations_id FROM OBJ_RELATIONS INNER JOIN OBJ ON OBJ_RELATIONS.parent_obj_id = OBJ.obj_id WHERE status < 9 and child_obj_id = " & mId & " "
        If Not (relTypes Is Nothing OrElse relTypes.Count <= 0) Then
            Dim relTypesStr As String = ""
            For Each relType As RelationType In relTypes
                Try
                    Dim relTypeId As Integer = Convert.ToInt32([Enum].Parse(GetType(RelationType), [Enum].GetName(GetType(RelationType), relType)))
                    relTypesStr &= CStr(IIf(String.IsNullOrEmpty(relTypesStr), relTypeId, String.Format(", {0}", relTypeId)))
                Catch
                End Try
            Next
            sql &= String.Format(" AND type in ({0}) ", relTypesStr)
        End If

        sql &= " ORDER BY OBJ.obj_class_id desc"

        Using reader As SqlDataReader = getReader(sql)
            If Not reader Is Nothing Then
                ' Populate a relation object for each Relation pointing to the object.
                While reader.Read()
                    relationList.Add(CInt(reader("obj_relations_id")))
                End While
            End If
        End Using

        Return relationList
    End Function

    Private Function LoadChildRelation(ByVal relType As RelationType) As Relations
        Return LoadChildRelation(relType, RelationType.None)
    End Function

    ''' <summary>
    ''' classIds is checked by ToIdList before it enters the query, and the scalar count is
    ''' converted to Integer on return.
    ''' </summary>
    Public Function LoadChildRelationCount(ByVal relType As RelationType, ByVal relType2 As RelationType, ByVal classIds As String) As Integer
        Dim sql As String = String.Empty

        sql = " SELECT COUNT(obj_relations_id) FROM obj_relations Inner Join OBJ ON obj_relations.child_obj_id = OBJ.obj_id  WHERE status < 9 and parent_obj_id = " & mId & " "
        If relType <> RelationType.None Then
            sql &= " AND  ( type = " & relType
            If relType2 <> RelationType.None Then
                sql &= " OR type = " & relType2
            End If
            sql &= ")"
        End If
        If Not String.IsNullOrEmpty(classIds) Then
            sql &= " AND obj.obj_class_id in (" & ToIdList(classIds) & ")"
        End If
        Return SqlHelper.ExecuteScalar(ConnString, CommandType.Text, sql)
    End Function

    Public Function LoadChildRelation(ByVal relType As RelationType, ByVal relType2 As RelationType) As Relations
        Return LoadChildRelation(relType, relType2, False, String.Empty)
    End Function

    Public Function LoadChildRelation(ByVal relType As RelationType, ByVal relType2 As RelationType, Optional ByVal loadChildObject As Boolean = False) As Relations
        Return LoadChildRelation(relType, relType2, loadChildObject, String.Empty)
    End Function

    ''' <summary>
    ''' With loadChildObject each row also fills a child Obj from the joined obj columns and sets
    ''' its mail flag from the query string, read once per call; without it only relation columns
    ''' are read. orderBy must pass ToOrderByClause.
    ''' </summary>
    Public Function LoadChildRelation(ByVal relType As RelationType, ByVal relType2 As RelationType, Optional ByVal loadChildObject As Boolean = False, Optional ByVal orderBy As String = "") As Relations
        Dim sql As String = String.Empty
        Dim rel As Relations = New Relations()
        Dim isMailRequest As Boolean

        If Not loadChildObject Then
            sql = " SELECT obj_relations_id,parent_obj_id, child_obj_id, status, mode, position, type FROM obj_relations  WHERE status < 9 and parent_obj_id = " & mId & " "
        Else
            sql = " SELECT obj_relations_id,parent_obj_id, child_obj_id, status, mode, position, type,obj_id, objname, obj_class_id, caption, created, modified,last_user, Status_Obj   FROM obj_relations INNER JOIN obj ON obj_relations.child_obj_id = obj.obj_id  WHERE status < 9 and parent_obj_id = " & mId & " "
            If HttpContext.Current IsNot Nothing Then
                If HttpContext.Current.Request.QueryString("mail") IsNot Nothing Then
                    isMailRequest = HttpContext.Current.Request.QueryString("mail").ToString.Equals("true", StringComparison.OrdinalIgnoreCase)
                End If
            End If
        End If
        If relType <> RelationType.None Then
            sql &= " AND  ( type = " & relType
            If relType2 <> RelationType.None Then
                sql &= " OR type = " & relType2
            End If
            sql &= ")"
        End If
        If Not String.IsNullOrEmpty(orderBy) Then
            sql &= String.Format(" ORDER BY {0} ", ToOrderByClause(orderBy))
        End If
        Dim reader As SqlDataReader = getReader(sql)
        While reader.Read()
            Dim childRelation As Relation = Nothing
            If loadChildObject Then
                Dim childObj As New Obj()
                childObj.PopulateData(reader)
                childObj.IsMail = isMailRequest
                childRelation = New Relation(childObj)
            Else
                childRelation = New Relation()
            End If
            childRelation.PopulateData(reader)
            rel.Add(childRelation)
        End While

        reader.Close()
        reader.Dispose()

        Return rel
    End Function

    Function LoadChildRelation(ByVal relTypes As System.Collections.Generic.IList(Of RelationType)) As Relations
        ' No ordering is applied.
        Return LoadChildRelation(relTypes, "")
    End Function

    ''' <summary>
    ''' Same type filter as the list overload of LoadParentRelation, applied to relations where this
    ''' object is the parent; only relation columns are read and no child objects are built.
    ''' </summary>
    Function LoadChildRelation(ByVal relTypes As System.Collections.Generic.IList(Of RelationType), Optional ByVal orderBy As String = "") As Relations

        Dim sql As String = String.Empty
        Dim relationList As Relations = New Relations()

        sql = " SELECT obj_relations_id,parent_obj_id, child_obj_id, status, mode, position, type FROM obj_relations  WHERE status < 9 and parent_obj_id = " & mId & " "

        If Not (relTypes Is Nothing OrElse relTypes.Count <= 0) Then
            ' (type = relTypes[0] || type = relTypes[x])
            Dim relTypesStr As String = ""
            For Each relType As RelationType In relTypes
                Try
                    Dim relTypeId As Integer = Convert.ToInt32([Enum].Parse(GetType(RelationType), [Enum].GetName(GetType(RelationType), relType)))
                    relTypesStr &= CStr(IIf(String.IsNullOrEmpty(relTypesStr), relTypeId, String.Format(", {0}", relTypeId)))
                Catch
                    'Exception during parsing ignored, error log isn't necessary
                End Try
            Next
            sql &= String.Format(" AND type in ({0}) ", relTypesStr)
        End If

        If Not String.IsNullOrEmpty(orderBy) Then
            sql &= String.Format(" ORDER BY {0} ", ToOrderByClause(orderBy))
        End If

        Using reader As SqlDataReader = getReader(sql)
            If Not reader Is Nothing Then
                While reader.Read()
                    Dim childRelation As New Relation
                    childRelation.PopulateData(reader)
                    relationList.Add(childRelation)
                End While
                'Reader happens to be automatically closed/disposed by the Using clause
            End If
        End Using

        Return relationList
    End Function

    ''' <summary>
    ''' Keeps only whole integers and skips blank parts; for example " 3, 5,,7 " becomes "3,5,7",
    ''' while "3,x" throws ArgumentException.
    ''' </summary>
    Private Shared Function ToIdList(ByVal ids As String) As String
        Dim values As New List(Of String)
        For Each part As String In ids.Split(","c)
            If part.Trim().Length = 0 Then Continue For
            Dim value As Integer
            If Not Integer.TryParse(part.Trim(), value) Then
                Throw New ArgumentException("Invalid id list.", "ids")
            End If
            values.Add(value.ToString())
        Next
        Return String.Join(",", values)
    End Function

    ''' <summary>
    ''' Allows letters, digits, whitespace, underscore, dot, comma and square brackets, so "position
    ''' desc, [objname]" passes and "position)" throws ArgumentException. Input that passes is
    ''' returned unchanged.
    ''' </summary>
    Private Shared Function ToOrderByClause(ByVal orderBy As String) As String
        For Each c As Char In orderBy
            If Not (Char.IsLetterOrDigit(c) OrElse Char.IsWhiteSpace(c) OrElse c = "_"c OrElse c = "."c OrElse c = ","c OrElse c = "["c OrElse c = "]"c) Then
                Throw New ArgumentException("Invalid sort expression.", "orderBy")
            End If
        Next
        Return orderBy
    End Function

    ''' <summary>
    ''' Pages from udsp_LoadParentPages, each taking this object's settings; a row that fails is
    ''' logged and skipped.
    ''' </summary>
    Private Function loadParentPages() As Pages
        Dim pgs As Pages = New Pages()

        ' create the parameters
        Dim paramValues(0) As SqlParameter
        paramValues(0) = New SqlParameter("@obj_id", SqlDbType.Int)
        paramValues(0).Value = mId

        'call the sp and pass the required values
        Dim drObject As SqlDataReader = SqlHelper.ExecuteReader(ConnString, CommandType.StoredProcedure, "udsp_LoadParentPages", paramValues)

        Dim pg As Page

        While drObject.Read()
            Try
                pg = pgs.Add(drObject("objname").ToString, CInt(drObject("obj_id")))
                pg.InheritSettings(Me)
            Catch ex As Exception
                Utility.WriteApplicationLog(ex.Message)
            End Try
        End While
        drObject.Close()

        Return pgs
    End Function

    Public Function IsList() As Boolean

        Dim objclassId As Integer = 0
        Dim sql As String
        ' Takes the class id of the first row in the view where this object is the parent; no row
        ' converts to 0 and gives False.
        sql = " SELECT TOP 1 [Obj_Class_Id] FROM [udvw_GetParentObjectIdByChildObjectIdObjectClassId] WHERE [Parent_Obj_Id] = " & mId
        objclassId = SqlHelper.ExecuteScalar(ConnString, CommandType.Text, sql)

        If Not objclassId.Equals(CUClass.ObjectSet) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Drops the language-dependent caches together with the web, parent and path caches;
    ''' Overridable so derived classes can clear their own.
    ''' </summary>
    Friend Overridable Sub clearReferences()
        mFields = Nothing
        mContainers = Nothing
        mObjects = Nothing
        mProperties = Nothing
        mObjectSets = Nothing
        mImages = Nothing
        mGroups = Nothing
        mRelations = Nothing
        mObjectSet = Nothing
        mPages = Nothing
        mLanguages = Nothing
        mobjWorkflow = Nothing
        mRubrics = Nothing
        mFiles = Nothing
        mWeb = Nothing
        mobjParent = Nothing
        mPathInfo = Nothing
        mDateFields = Nothing
    End Sub

    ''' <summary>
    ''' Calls udsp_CU_GetDefaultPlaceHolder with an output parameter; a NULL output, a parse failure
    ''' or any exception leaves the default return value 0.
    ''' </summary>
    Public Function GetDefaultPlaceHolder(obj_id_page As Integer) As Integer
        Dim _cn As SqlClient.SqlConnection = Nothing

        Try
            _cn = New SqlClient.SqlConnection(ConnString)
            _cn.Open()

            Dim _cmd As New SqlClient.SqlCommand
            With _cmd
                .CommandText = "udsp_CU_GetDefaultPlaceHolder"
                .CommandType = CommandType.StoredProcedure
                .Connection = _cn

                Dim _paramPageId As New SqlClient.SqlParameter
                With _paramPageId
                    .ParameterName = "@obj_id_page"
                    .Direction = ParameterDirection.Input
                    .SqlDbType = SqlDbType.Int
                    .Value = obj_id_page
                End With
                _cmd.Parameters.Add(_paramPageId)

                Dim _paramPlaceHolderId As New SqlClient.SqlParameter
                With _paramPlaceHolderId
                    .ParameterName = "@placeHolderId"
                    .Direction = ParameterDirection.Output
                    .SqlDbType = SqlDbType.Int
                End With
                _cmd.Parameters.Add(_paramPlaceHolderId)

                _cmd.ExecuteNonQuery()

                Dim _placeHolderId As Integer = Nothing
                ' Parameters(1) is the output parameter, added second.
                Integer.TryParse(_cmd.Parameters(1).Value.ToString, _placeHolderId)

                GetDefaultPlaceHolder = _placeHolderId
            End With
        Catch ex As Exception
            ' Do nothing
        Finally
            If _cn IsNot Nothing And _cn.State = ConnectionState.Open Then _cn.Close()
            _cn = Nothing
        End Try
    End Function

    ''' <summary>
    ''' True only when the procedure returns a value above 0; no row, a non-numeric value or any
    ''' exception gives False.
    ''' </summary>
    Public Function IsPlaceHolder(obj_id_page As Integer) As Boolean
        Dim _cn As SqlClient.SqlConnection = Nothing

        Try
            _cn = New SqlClient.SqlConnection(ConnString)
            _cn.Open()

            Dim _cmd As New SqlClient.SqlCommand
            With _cmd
                .CommandText = "udsp_CU_CheckPlaceHolderContainer"
                .CommandType = CommandType.StoredProcedure
                .Connection = _cn

                Dim _paramPageId As New SqlClient.SqlParameter
                With _paramPageId
                    .ParameterName = "@obj_id"
                    .Direction = ParameterDirection.Input
                    .SqlDbType = SqlDbType.Int
                    .Value = obj_id_page
                End With
                _cmd.Parameters.Add(_paramPageId)

                ' ExecuteScalar returns Nothing when the procedure yields no rows.
                Dim _result As Object = _cmd.ExecuteScalar
                If _result Is Nothing Then
                    IsPlaceHolder = False
                Else
                    Dim _resultInt As Integer = Nothing
                    Integer.TryParse(_result.ToString, _resultInt)

                    If _resultInt > 0 Then
                        IsPlaceHolder = True
                    Else
                        IsPlaceHolder = False
                    End If
                End If
            End With
        Catch ex As Exception
            ' Do nothing
        Finally
            If _cn IsNot Nothing And _cn.State = ConnectionState.Open Then _cn.Close()
            _cn = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Forwards the three values to udsp_CU_Update_Image_Status; parameter types are inferred from
    ''' the values and any error is swallowed.
    ''' </summary>
    Public Sub UpdateImageStatus(folderName As String, imageName As String, status As String)
        'Dispose Methods
        Dim _objSqlCon As SqlClient.SqlConnection = Nothing

        Try
            'open connection
            _objSqlCon = New SqlClient.SqlConnection(ConnString)
            _objSqlCon.Open()

            Dim _cmdStoredProcedure As New SqlClient.SqlCommand("udsp_CU_Update_Image_Status", _objSqlCon)
            _cmdStoredProcedure.CommandType = CommandType.StoredProcedure

            Dim _param As New SqlClient.SqlParameter
            _param.ParameterName = "@folder"
            _param.Value = folderName
            _cmdStoredProcedure.Parameters.Add(_param)

            _param = New SqlClient.SqlParameter
            _param.ParameterName = "@filename"
            _param.Value = imageName
            _cmdStoredProcedure.Parameters.Add(_param)

            _param = New SqlClient.SqlParameter
            _param.ParameterName = "@status"
            _param.Value = status
            _cmdStoredProcedure.Parameters.Add(_param)

            _cmdStoredProcedure.ExecuteNonQuery()
        Catch ex As Exception
        Finally
            If _objSqlCon.State = ConnectionState.Open Then
                _objSqlCon.Close()
            End If
            _objSqlCon = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for files through udsp_CU_Update_File_Status.
    ''' </summary>
    Public Sub UpdateFileStatus(folderName As String, fileName As String, status As String)
        'Dispose Methods
        Dim _objSqlCon As SqlClient.SqlConnection = Nothing

        Try
            'open connection
            _objSqlCon = New SqlClient.SqlConnection(ConnString)
            _objSqlCon.Open()

            Dim _cmdStoredProcedure As New SqlClient.SqlCommand("udsp_CU_Update_File_Status", _objSqlCon)
            _cmdStoredProcedure.CommandType = CommandType.StoredProcedure

            Dim _param As New SqlClient.SqlParameter
            _param.ParameterName = "@folder"
            _param.Value = folderName
            _cmdStoredProcedure.Parameters.Add(_param)

            _param = New SqlClient.SqlParameter
            _param.ParameterName = "@filename"
            _param.Value = fileName
            _cmdStoredProcedure.Parameters.Add(_param)

            _param = New SqlClient.SqlParameter
            _param.ParameterName = "@status"
            _param.Value = status
            _cmdStoredProcedure.Parameters.Add(_param)

            _cmdStoredProcedure.ExecuteNonQuery()
        Catch ex As Exception
        Finally
            If _objSqlCon.State = ConnectionState.Open Then
                _objSqlCon.Close()
            End If
            _objSqlCon = Nothing
        End Try
    End Sub

    Public Sub UpdateFileStatus(folderName As String, fileName As String, status As String, fileStore As FileStoreStatus)
        'Dispose Methods
        Dim _objSqlCon As SqlClient.SqlConnection = Nothing

        Try
            'open connection
            _objSqlCon = New SqlClient.SqlConnection(ConnString)
            _objSqlCon.Open()

            Dim _cmdStoredProcedure As New SqlClient.SqlCommand("udsp_CU_Update_File_Status", _objSqlCon)
            _cmdStoredProcedure.CommandType = CommandType.StoredProcedure

            Dim _param As New SqlClient.SqlParameter
            _param.ParameterName = "@folder"
            _param.Value = folderName
            _cmdStoredProcedure.Parameters.Add(_param)

            _param = New SqlClient.SqlParameter
            _param.ParameterName = "@filename"
            _param.Value = fileName
            _cmdStoredProcedure.Parameters.Add(_param)

            _param = New SqlClient.SqlParameter
            _param.ParameterName = "@status"
            _param.Value = status
            _cmdStoredProcedure.Parameters.Add(_param)

            _param = New SqlClient.SqlParameter
            _param.ParameterName = "@fileStore"
            _param.Value = fileStore
            _cmdStoredProcedure.Parameters.Add(_param)

            _cmdStoredProcedure.ExecuteNonQuery()
        Catch ex As Exception
        Finally
            If _objSqlCon.State = ConnectionState.Open Then
                _objSqlCon.Close()
            End If
            _objSqlCon = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Trims both arguments and strips one leading and one trailing slash from the path, so "
    ''' /img/logo/ " becomes "img/logo". A NULL result, no row or any error gives an empty string.
    ''' </summary>
    Public Function GetPropertyByFileName(templatePath As String, filename As String, property_id As Integer) As String
        GetPropertyByFileName = ""

        'Dispose Methods
        Dim _objSqlCon As SqlClient.SqlConnection = Nothing

        Try
            templatePath = templatePath.Trim
            filename = filename.Trim
            If templatePath.StartsWith("/") Then templatePath = templatePath.Substring(1)
            If templatePath.EndsWith("/") Then templatePath = templatePath.Substring(0, templatePath.Length - 1)

            'open connection
            _objSqlCon = New SqlClient.SqlConnection(ConnString)
            _objSqlCon.Open()

            Dim _cmdStoredProcedure As New SqlClient.SqlCommand("udsp_CU_Get_File_Image_Property", _objSqlCon)
            _cmdStoredProcedure.CommandType = CommandType.StoredProcedure

            Dim _param As New SqlClient.SqlParameter
            _param.ParameterName = "@folder"
            _param.Value = templatePath
            _cmdStoredProcedure.Parameters.Add(_param)

            _param = New SqlClient.SqlParameter
            _param.ParameterName = "@filename"
            _param.Value = filename
            _cmdStoredProcedure.Parameters.Add(_param)

            _param = New SqlClient.SqlParameter
            _param.ParameterName = "@property_id"
            _param.Value = property_id
            _cmdStoredProcedure.Parameters.Add(_param)

            Dim _result As Object = _cmdStoredProcedure.ExecuteScalar

            If Not Convert.IsDBNull(_result) Then
                GetPropertyByFileName = _result.ToString
            End If
        Catch ex As Exception
        Finally
            If _objSqlCon.State = ConnectionState.Open Then
                _objSqlCon.Close()
            End If
            _objSqlCon = Nothing
        End Try
    End Function

    Public Function GetPropertyPath(templatePath As String, filename As String) As String
        ' Both wrappers differ only in the property id they pass to GetPropertyByFileName.
        Return GetPropertyByFileName(templatePath, filename, 4)
    End Function

    Public Function GetPropertyDescription(templatePath As String, filename As String) As String
        Return GetPropertyByFileName(templatePath, filename, 44)
    End Function

    ''' <summary>
    ''' Applies the same path normalisation as GetPropertyByFileName. A result of 1 maps to Disable
    ''' and 0 to Enable; anything else, a NULL or a failure maps to None, for example 2 gives None.
    ''' </summary>
    Public Function CheckStatus(tempPath As String, filename As String) As Status
        ' The function name serves as the local holding the raw integer until the mapping at the
        ' end.
        CheckStatus = -1
        'Dispose Methods
        Dim _objSqlCon As SqlClient.SqlConnection = Nothing

        Try
            tempPath = tempPath.Trim
            filename = filename.Trim
            If tempPath.StartsWith("/") Then tempPath = tempPath.Substring(1)
            If tempPath.EndsWith("/") Then tempPath = tempPath.Substring(0, tempPath.Length - 1)

            'open connection
            _objSqlCon = New SqlClient.SqlConnection(ConnString)
            _objSqlCon.Open()

            Dim _cmdStoredProcedure As New SqlClient.SqlCommand("udsp_CU_Check_Image_Status", _objSqlCon)
            _cmdStoredProcedure.CommandType = CommandType.StoredProcedure

            Dim _param As New SqlClient.SqlParameter
            _param.ParameterName = "@folder"
            _param.Value = tempPath
            _cmdStoredProcedure.Parameters.Add(_param)

            _param = New SqlClient.SqlParameter
            _param.ParameterName = "@filename"
            _param.Value = filename
            _cmdStoredProcedure.Parameters.Add(_param)

            Dim _result As Object = _cmdStoredProcedure.ExecuteScalar

            If Not Convert.IsDBNull(_result) Then
                CheckStatus = Convert.ToInt32(_result)
            End If
        Catch ex As Exception
        Finally
            If _objSqlCon.State = ConnectionState.Open Then
                _objSqlCon.Close()
            End If
            _objSqlCon = Nothing
        End Try

        If CheckStatus = 1 Then
            Return [Status].Disable
        ElseIf CheckStatus = 0 Then
            Return Status.Enable
        End If

        Return Status.None
    End Function

    ''' <summary>
    ''' Same as CheckStatus, but queries udsp_CU_Check_File_Status, with parameters added through
    ''' AddInputParameter.
    ''' </summary>
    Public Function CheckFileStatus(tempPath As String, filename As String) As Status
        CheckFileStatus = -1
        'Dispose Methods
        Dim _objSqlCon As SqlClient.SqlConnection = Nothing

        Try
            tempPath = tempPath.Trim
            filename = filename.Trim
            If tempPath.StartsWith("/") Then tempPath = tempPath.Substring(1)
            If tempPath.EndsWith("/") Then tempPath = tempPath.Substring(0, tempPath.Length - 1)

            'open connection
            _objSqlCon = New SqlClient.SqlConnection(ConnString)
            _objSqlCon.Open()

            Dim _cmdStoredProcedure As New SqlClient.SqlCommand("udsp_CU_Check_File_Status", _objSqlCon)
            _cmdStoredProcedure.CommandType = CommandType.StoredProcedure

            AddInputParameter(_cmdStoredProcedure, "@folder", tempPath)
            AddInputParameter(_cmdStoredProcedure, "@filename", filename)

            Dim _result As Object = _cmdStoredProcedure.ExecuteScalar

            If Not Convert.IsDBNull(_result) Then
                CheckFileStatus = Convert.ToInt32(_result)
            End If
        Catch ex As Exception
        Finally
            If _objSqlCon.State = ConnectionState.Open Then
                _objSqlCon.Close()
            End If
            _objSqlCon = Nothing
        End Try

        If CheckFileStatus = 1 Then
            Return [Status].Disable
        ElseIf CheckFileStatus = 0 Then
            Return Status.Enable
        End If

        Return Status.None
    End Function

    ''' <summary>
    ''' Adds the file store as a third parameter; the result mapping is unchanged.
    ''' </summary>
    Public Function CheckFileStatus(tempPath As String, filename As String, fileStore As FileStoreStatus) As Status
        CheckFileStatus = -1
        'Dispose Methods
        Dim _objSqlCon As SqlClient.SqlConnection = Nothing

        Try
            tempPath = tempPath.Trim
            filename = filename.Trim
            If tempPath.StartsWith("/") Then tempPath = tempPath.Substring(1)
            If tempPath.EndsWith("/") Then tempPath = tempPath.Substring(0, tempPath.Length - 1)

            'open connection
            _objSqlCon = New SqlClient.SqlConnection(ConnString)
            _objSqlCon.Open()

            Dim _cmdStoredProcedure As New SqlClient.SqlCommand("udsp_CU_Check_File_Status", _objSqlCon)
            _cmdStoredProcedure.CommandType = CommandType.StoredProcedure

            AddInputParameter(_cmdStoredProcedure, "@folder", tempPath)
            AddInputParameter(_cmdStoredProcedure, "@filename", filename)
            AddInputParameter(_cmdStoredProcedure, "@fileStore", fileStore)

            Dim _result As Object = _cmdStoredProcedure.ExecuteScalar

            If Not Convert.IsDBNull(_result) Then
                CheckFileStatus = Convert.ToInt32(_result)
            End If
        Catch ex As Exception
        Finally
            If _objSqlCon.State = ConnectionState.Open Then
                _objSqlCon.Close()
            End If
            _objSqlCon = Nothing
        End Try

        If CheckFileStatus = 1 Then
            Return [Status].Disable
        ElseIf CheckFileStatus = 0 Then
            Return Status.Enable
        End If

        Return Status.None
    End Function

    ''' <summary>
    ''' Topic ids of this object with checked = 1, returned as strings, using a parameterised query.
    ''' </summary>
    Public Function GetCategoriesTopicsList() As List(Of String)

        Dim sqlScript As String = "SELECT fk_categories_topics_id FROM NL_OBJ_CATEGORIES_TOPICS WHERE fk_obj_id=@fk_obj_id AND checked=1"
        Dim connectionString As String = Utility.ConnString
        Dim reader As SqlDataReader
        Dim paramValues(0) As SqlParameter
        paramValues(0) = New SqlParameter("@fk_obj_id", Me.Id)
        reader = SqlHelper.ExecuteReader(connectionString, System.Data.CommandType.Text, sqlScript, paramValues)

        GetCategoriesTopicsList = New List(Of String)
        Do While reader.Read
            GetCategoriesTopicsList.Add(reader("fk_categories_topics_id").ToString)
        Loop
        reader.Close()

    End Function

    ''' <summary>
    ''' objIds passes ToIdList first. Results are grouped by object id, so for "12,15" each id with
    ''' checked topics gets its own list and ids without any are absent.
    ''' </summary>
    Public Shared Function GetCategoriesTopicsList(objIds As String) As Dictionary(Of String, List(Of String))

        Dim sqlScript As String = String.Format(
                                    "SELECT fk_obj_id,fk_categories_topics_id FROM NL_OBJ_CATEGORIES_TOPICS WHERE fk_obj_id in ({0}) AND checked=1",
                                    ToIdList(objIds))
        Dim connectionString As String = Utility.ConnString
        Dim sqlReader = SqlHelper.ExecuteReader(connectionString, CommandType.Text, sqlScript)

        Dim categoriesTopicList = New Dictionary(Of String, List(Of String))

        Do While sqlReader.Read
            Dim objId As String = sqlReader("fk_obj_id").ToString
            If Not categoriesTopicList.ContainsKey(objId) Then
                categoriesTopicList.Add(objId, New List(Of String))
            End If
            categoriesTopicList(objId).Add(sqlReader("fk_categories_topics_id").ToString)
        Loop
        sqlReader.Close()

        Return categoriesTopicList

    End Function

    Public ReadOnly Property HasShadowCopy As Boolean
        Get
            ' True when a child inheriting relation is in shadow-copy mode, meaning this object
            ' bequeaths a shadow copy.
            Dim rels As Relations = BequeathingRelations
            For Each rel As Relation In rels
                If rel.Mode = RelationMode.ShadowCopy And rel.RelationType = RelationType.Inheriting Then
                    Return True
                End If
            Next

            Return False
        End Get
    End Property

    Public ReadOnly Property IsShadowCopy As Boolean
        Get
            ' True when any inheriting relation from a parent is in shadow-copy mode.
            For Each rel As Relation In InheritingRelations
                If rel.Mode = RelationMode.ShadowCopy Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Nothing when no row exists or the query fails; otherwise the class id of the last row read.
    ''' </summary>
    Public Shared Function GetClassIdOfObj(ByVal objectId As Integer) As Integer?

        Dim result As Integer? = Nothing

        Try
            Dim sql As String
            sql = " SELECT obj_class_id FROM obj WHERE obj_id =" & objectId
            Dim rdr As SqlDataReader = getReader(sql)
            While rdr.Read()
                result = CInt(rdr("obj_class_id"))
            End While

            rdr.Close()
            rdr.Dispose()

        Catch ex As Exception
            ' do nothing
        End Try

        Return result

    End Function

    Public Function CopyBlogPage(targetParentId As Integer, newCaption As String) As Obj
        ' The copy goes through a new ObjAdmin rather than Admin, so this object's cached
        ' collections are kept.
        Dim newPage As Obj = New ObjAdmin(Me).Copy(targetParentId, True)

        ' With an empty caption the copy keeps its name and captions.
        If Not String.IsNullOrEmpty(newCaption) Then
            ' change Name
            newPage.ObjName = Utility.ReplaceCharacter(newCaption)
            '1=list; 2=page; 3=both
            Dim captionAttributeLevel As Integer = newPage.Properties("Caption").LangType
            ' LangType 0 or 2 stores the caption once in the default language and then calls
            ' DeletePageCaptions for that id and language; any other level writes the caption in
            ' each language.
            If captionAttributeLevel = 0 _
            Or captionAttributeLevel = 2 Then ' 3 versions, 2=page
                Dim defaultLanguageId = UtilCommon.GetDefaultLanguage()
                newPage.LanguageCode = defaultLanguageId
                newPage.Caption = newCaption

                Utility.DeletePageCaptions(newPage.Id, defaultLanguageId)
            Else
                ' add caption for each language
                For Each lang As Language In newPage.Languages
                    newPage.LanguageCode = lang.Id
                    newPage.Caption = newCaption
                Next lang
            End If
        End If

        Dim parentList As New Obj(targetParentId)

        ' Categories are copied from the new parent only when its Categories property is "1" after
        ' trimming.
        If parentList.Properties("Categories").Value.Trim = "1" Then
            ObjAdmin.CopyCategoriesWithoutDeletingExisting(parentList.Id, newPage.Id)
            ' search index for page
            Utility.CopyCategoriesForPageContainer(newPage)
        End If

        Return newPage
    End Function

    ''' <summary>
    ''' Cache for ContentProperties; clearReferences does not reset it, so a language change keeps
    ''' the record loaded for the earlier language.
    ''' </summary>
    Private _contentProperties As ContentPropertiesDto


    ' caching of record ContentProperties
    ' use of record_id only as a real content-id could be very intricate here (e.g. we might need a date-range 
    'Caching only works correctly if:
    '(1) MoveOBJ will be replaced by COPY/PASTE
    'OR
    '(2) Requesting/querying for contentproperties will be done by the related object-id and not the record-id!!!!
    Public ReadOnly Property ContentProperties() As ContentPropertiesDto
        Get
            ' A missing record or one with id 0 is looked up again on the next read.
            If _contentProperties Is Nothing OrElse _contentProperties.Id = 0 Then
                _contentProperties = Nothing

                Try
                    ' get id ContentPropertyID, if available 
                    Dim _contentPropertyID As Integer = 0
                    If Integer.TryParse(Me.Properties("ContentPropertyID").Value, _contentPropertyID) AndAlso _contentPropertyID > 0 Then

                        _contentProperties = ContentPropertiesUtility.GetContentProperties(0, Me.Id, Me.LanguageCode) ' loads the current version of the ContentProperty, fks, links etc

                    End If
                Catch
                    ' Do Nothing - we get an error here if the property ContentPropertyID is not coded in the Content Type, which throws an error.
                    ' This is OK. Just Ignore.
                End Try
            End If

            Return _contentProperties
        End Get
    End Property

    Private _contentPropertiesSelectionDef As ContentPropertiesDto
    Public ReadOnly Property ContentPropertiesSelectionDef() As ContentPropertiesDto
        Get
            ' Only a Nothing cache is retried; unlike ContentProperties there is no Try here, so
            ' any exception from reading the property reaches the caller.
            If _contentPropertiesSelectionDef Is Nothing Then

                ' get id ContentPropertySelectionDefID
                Dim _contentPropertyID As Integer = 0
                If Integer.TryParse(Me.Properties("ContentPropertySelectionDefID").Value, _contentPropertyID) AndAlso _contentPropertyID > 0 Then
                    _contentPropertiesSelectionDef = ContentPropertiesUtility.GetContentProperties(0, Me.Id, Me.LanguageCode, 1) ' loads the current version of the ContentProperty, fks, links etc
                End If
            End If

            Return _contentPropertiesSelectionDef
        End Get
    End Property

    Public ReadOnly Property ContentPropertiesTitle() As String
        Get
            Dim _title As String = String.Empty
            If Not ContentProperties Is Nothing Then
                ' The title is HTML-decoded; without a record it is an empty string.
                _title = HttpUtility.HtmlDecode(ContentProperties.ContentName)
            End If

            Return _title
        End Get
    End Property

    Public ReadOnly Property ContentPropertiesVersion() As Integer
        Get
            Dim _version As Integer = 0
            If Not ContentProperties Is Nothing Then
                ' 0 without a record.
                _version = ContentProperties.Version
            End If

            Return _version
        End Get
    End Property

    Public ReadOnly Property ContentPropertyId() As Integer
        Get
            Dim _propertyId As Integer = 0

            Try
                ' 0 when the property is not an integer or reading it throws.
                If Not Integer.TryParse(Me.Properties("ContentPropertyID").Value, _propertyId) Then _propertyId = 0
            Catch
            End Try

            Return _propertyId
        End Get
    End Property

    Public ReadOnly Property ContentPropertyIdSelectionDef() As Integer
        Get
            Dim _propertyId As Integer = 0

            Try
                If Not Integer.TryParse(Me.Properties("ContentPropertySelectionDefID").Value, _propertyId) Then _propertyId = 0
            Catch
            End Try

            Return _propertyId
        End Get
    End Property

    Public Sub LoadParent(ByVal childObjId As Integer)
        ' Loads the parent of the given child into this instance through the IsLoadParent query.
        Load(childObjId, "", 0, True)
    End Sub

#End Region

End Class
