Imports Renmenex.Utility
Imports System.Web
Imports System.IO
Imports System.Text
Imports System.Data.SqlClient
Imports System.DirectoryServices
Imports System.Management
Imports Microsoft.ApplicationBlocks.Data

''' <summary>
''' Static helpers that keep directory pages in step in three places: the page's own path
''' properties, the path columns in OBJ_PROP_VALUE, _CUB_FILES and DocumentStore, and the physical
''' folder under the web root. Renames and moves rewrite the database by path prefix first and move
''' the folder last, replaying the updates in reverse if the move throws. Creation clones a default
''' page and part when the parent names them. Deletion either hides a page through Status_Obj or
''' removes it with its files. Many members call HttpContext.Current.Server.MapPath and so need a
''' live request.
''' </summary>
Public NotInheritable Class UtilDirectory
#Region "Constructors"

#End Region

#Region " Public Methods "

#Region "Change Page Directory Name"

    ''' <summary>
    ''' Reports failure as the enum name of the error code, e.g. "DIRECTORY_EXIST". On success
    ''' errorMessage is not written, even though the code becomes RENAME_SUCCESS.
    ''' </summary>
    Public Shared Function ChangePageDirectoryName(ByVal pageObject As Page, ByVal newName As String, ByRef errorMessage As String) As Boolean
        Dim errorCode As PublicFileOperationCODE = PublicFileOperationCODE.NONE
        Dim result As Boolean = ChangePageDirectoryName(pageObject, newName, errorCode)
        If (result = False) Then
            errorMessage = errorCode.ToString()
        End If
        Return result
    End Function
    Public Shared Function ChangePageDirectoryName(ByVal pageObject As Page, ByVal newName As String, ByRef errorCode As PublicFileOperationCODE) As Boolean
        ' Passes False for both change flags, so ObjName and Caption are not restored by the
        ' rollback path here.
        Return ChangePageDirectoryName(pageObject, newName, False, False, errorCode)
    End Function
    ''' <summary>
    ''' This function will change the directory name for the page.
    ''' </summary>
    ''' <param name="pageObject"></param>
    ''' <param name="newName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ChangePageDirectoryName(ByVal pageObject As Page, ByVal newName As String, ByVal changePageName As Boolean, ByVal changePageCaption As Boolean, ByRef errorCode As PublicFileOperationCODE) As Boolean
        errorCode = PublicFileOperationCODE.NONE

        Dim result As Boolean = False

        ' A missing page counts as nothing to rename and succeeds with errorCode NONE.
        If (pageObject Is Nothing) Then
            result = True
            Return result
        End If

        ' The stored name is compared without leading or trailing slashes, so "/docs/" and "docs"
        ' are the same name.
        Dim oldDirectoryName As String = pageObject.Properties(UtilCommon.DIRECTORY_PAGE_DIRECTORY_NAME_PROPERTY).Value.Trim("/".ToCharArray())
        Dim newDirectoryName As String = newName

        ' The comparison ignores case, so renaming "Docs" to "docs" counts as no change: it
        ' succeeds with errorCode NONE and touches neither the database nor the disk.
        If oldDirectoryName.Equals(newDirectoryName.Trim("/".ToCharArray()), StringComparison.OrdinalIgnoreCase) Then
            result = True
            Return result
        End If

        ' Rejects blank names and names with a segment made only of dots, such as "..", before
        ' anything is written.
        If newDirectoryName.Trim = "" OrElse HasRelativeSegment(newDirectoryName) Then
            errorCode = PublicFileOperationCODE.INVALID_DIRNAME
            Return result
        End If

        'need to check physical directory is existed or not
        Dim newFolderFilePath As String = BuildNewPath(pageObject, UtilCommon.DIRECTORY_PAGE_FILE_TEMPLATE_PATH, oldDirectoryName, newDirectoryName)
        ' The target folder is the page's current template path with its last segment swapped for
        ' the new name (see BuildNewPath), mapped to disk. A folder already there stops the rename
        ' with PHYSYCAL_DIRECTORY_EXIST.
        Dim newFolderFilePath_MapPath As String = HttpContext.Current.Server.MapPath(newFolderFilePath)
        Dim newFolderDirectory As New DirectoryInfo(newFolderFilePath_MapPath)
        If newFolderDirectory.Exists Then
            errorCode = PublicFileOperationCODE.PHYSYCAL_DIRECTORY_EXIST
            Return result
        End If

        'need to check directory is existed or not
        If (IsDirectoryExisted(pageObject, newDirectoryName)) Then
            ' A sibling under the same parent already has this DirectoryName, compared
            ' case-insensitively, so the rename stops before any change.
            errorCode = PublicFileOperationCODE.DIRECTORY_EXIST
            Return result
        End If

        'save old properties
        Dim oldPageName As String = pageObject.ObjName
        ' The old name and caption are captured before they change, so the catch block below can
        ' restore them if the folder move fails.
        If (changePageName) Then
            pageObject.ObjName = newDirectoryName
        End If
        Dim oldPageCaption As String = pageObject.Caption
        If (changePageCaption) Then
            pageObject.Caption = newDirectoryName
        End If

        ' The old paths are read before ChangePathProperty rewrites them. They are the prefixes
        ' that the _CUB_FILES and DocumentStore updates later search for.
        Dim oldFilePath As String = pageObject.Properties(UtilCommon.DIRECTORY_PAGE_FILE_PATH).Value
        Dim oldFileTemplatePath As String = pageObject.Properties(UtilCommon.DIRECTORY_PAGE_FILE_TEMPLATE_PATH).Value
        ' A page with no template path of its own takes the web's TemplatePath. Writing that value
        ' back first gives ChangePathProperty and the folder move a concrete prefix to work from.
        If (String.IsNullOrEmpty(oldFileTemplatePath)) Then
            oldFileTemplatePath = pageObject.Web.Properties("TemplatePath").Value

            pageObject.Properties(UtilCommon.DIRECTORY_PAGE_FILE_TEMPLATE_PATH).Value = oldFileTemplatePath
        End If


        '1. Change directory name for page
        pageObject.Properties(UtilCommon.DIRECTORY_PAGE_DIRECTORY_NAME_PROPERTY).Value = newDirectoryName

        'change objname, caption
        pageObject.Properties("objName").Value = newDirectoryName
        pageObject.Properties("caption").Value = newDirectoryName

        'need to change file path and template path for all page.
        ChangePathProperty(pageObject, UtilCommon.DIRECTORY_PAGE_FILE_PATH, oldDirectoryName, newDirectoryName)
        ' Each ChangePathProperty call rewrites this page's value and then, by prefix, the same
        ' property on every page, plus the matching Path or TemplatePath on every file object.
        ' This covers the whole subtree in two SQL updates per property.
        ChangePathProperty(pageObject, UtilCommon.DIRECTORY_PAGE_FILE_TEMPLATE_PATH, oldDirectoryName, newDirectoryName)

        'need to change the path and templatepath for all the file on cub file table
        Dim newFilePath As String = pageObject.Properties(UtilCommon.DIRECTORY_PAGE_FILE_PATH).Value
        ' The new FILE_PATH is read back after ChangePathProperty built it. It then moves every
        ' _CUB_FILES.path that starts with the old one, e.g. "/docs/old/a/" becomes
        ' "/docs/new/a/".
        ChangePathForCubFile(oldFilePath, newFilePath)

        Dim newFileTemplatePath As String = pageObject.Properties(UtilCommon.DIRECTORY_PAGE_FILE_TEMPLATE_PATH).Value
        ' One batch moves _CUB_FILES.templatepath, every TemplatePath property row and
        ' DocumentStore.path from the old template prefix to the new one.
        ChangeTemplatePath(oldFileTemplatePath, newFileTemplatePath)

        'need to change the physical directory name on webserver
        Dim oldDirectoryOnServer_MapPath As String = HttpContext.Current.Server.MapPath(oldFileTemplatePath)
        ' The folder is located through the stored old template path, not through the directory
        ' name, so a template path set to a custom location is still found.
        Dim oldDirectoryOnServer As New DirectoryInfo(oldDirectoryOnServer_MapPath)

        ' The disk step runs only when the old folder exists. A page without a folder is renamed
        ' in the database alone and still reports RENAME_SUCCESS.
        If oldDirectoryOnServer.Exists Then
            Dim newDirectoryOnServer_MapPath As String = HttpContext.Current.Server.MapPath(newFileTemplatePath)
            Dim newDirectoryOnServer As New DirectoryInfo(newDirectoryOnServer_MapPath)
            'old directory <> new directory
            If Not (oldDirectoryOnServer.FullName = newDirectoryOnServer.FullName) Then
                Try
                    ' MoveAll rethrows folder-level errors into the catch below. The rollback
                    ' restores database values only; files already moved stay in the new folder.
                    MoveAll(oldDirectoryOnServer, newDirectoryOnServer)
                Catch ex As Exception
                    'rollback its to an old value
                    If (changePageName) Then
                        pageObject.ObjName = oldPageName
                    End If
                    If (changePageCaption) Then
                        pageObject.Caption = oldPageCaption
                    End If
                    ' The rollback replays the forward steps with old and new values swapped, so
                    ' each prefix update reverses the one made before.
                    pageObject.Properties(UtilCommon.DIRECTORY_PAGE_DIRECTORY_NAME_PROPERTY).Value = oldDirectoryName
                    ChangePathProperty(pageObject, UtilCommon.DIRECTORY_PAGE_FILE_PATH, newDirectoryName, oldDirectoryName)
                    ChangePathProperty(pageObject, UtilCommon.DIRECTORY_PAGE_FILE_TEMPLATE_PATH, newDirectoryName, oldDirectoryName)
                    ChangePathForCubFile(newFilePath, oldFilePath)
                    ChangeTemplatePath(newFileTemplatePath, oldFileTemplatePath)

                    ' Every move failure is reported as ACCESS_DENIED, whatever the exception
                    ' type.
                    errorCode = PublicFileOperationCODE.ACCESS_DENIED
                    result = False
                    Return result
                End Try

            Else
                ' Both template paths map to the same folder, so the result is
                ' DIRECTORY_CREATED_BY_ANOTHER. The database updates made above are kept.
                errorCode = PublicFileOperationCODE.DIRECTORY_CREATED_BY_ANOTHER
                result = False
                Return result
            End If
        End If
        errorCode = PublicFileOperationCODE.RENAME_SUCCESS
        result = True
        Return result
    End Function
    ''' <summary>
    ''' Loads the parent again and compares each child page's DirectoryName with directoryName,
    ''' ignoring case. The page being renamed is one of those children; that only matters for an
    ''' unchanged name, which the caller has already returned on. currentPage.Parent must be set.
    ''' </summary>
    Public Shared Function IsDirectoryExisted(ByVal currentPage As Page, ByVal directoryName As String) As Boolean
        Dim parentPage As New Page()
        parentPage.Load(currentPage.Parent.Id)
        For Each childPage As Page In parentPage.Pages()
            If (childPage.Properties(UtilCommon.DIRECTORY_PAGE_DIRECTORY_NAME_PROPERTY).Value.Equals(directoryName, StringComparison.OrdinalIgnoreCase)) Then
                Return True
            End If
        Next
        Return False
    End Function
#End Region

#Region "Change page path property"
    ''' <summary>
    ''' Builds the new value of propertyName by swapping the directory name in the page's stored
    ''' path. Example: stored "/docs/reports/" with old "reports" and new "archive" gives
    ''' "/docs/archive/". If the last segment is not "reports" (compared with case), the new name is
    ''' appended to it instead, so "/docs/other/" gives "/docs/other/archive/". An empty stored
    ''' value gives "/archive/".
    ''' </summary>
    Public Shared Function BuildNewPath(ByVal pageObject As Page, ByVal propertyName As String, ByVal oldValue As String, ByVal newValue As String) As String
        Dim result As String = "/"

        'oldValue and newValue must be only directory name

        newValue = newValue.Trim("/".ToCharArray())

        'need to check newValue is a parent page value
        If (newValue.IndexOf("/") > 1) Then
            ' The trimmed new value still contains a slash at index 2 or later, so it is treated
            ' as a path. Every "/old/" in the stored value is replaced by "/new/", and the
            ' last-segment logic below is skipped.
            oldValue = Utility.AddLastSlash(Utility.AddFirstSlash(oldValue))
            newValue = Utility.AddLastSlash(Utility.AddFirstSlash(newValue))

            Dim propertyValue As String = pageObject.Properties(propertyName).Value
            result = propertyValue.Replace(oldValue, newValue)
            Return result
        End If

        ' RemoveEmptyEntries drops the empty pieces produced by leading, trailing or doubled
        ' slashes. "/docs//reports/" therefore splits into just "docs" and "reports".
        Dim directoryArray() As String = pageObject.Properties(propertyName).Value.Split("/".ToCharArray(), StringSplitOptions.RemoveEmptyEntries)

        If (directoryArray.Length > 0) Then
            'check the last directory equals the old name or not
            If (directoryArray(directoryArray.Length - 1) = oldValue) Then
                'replace the last path with new path
                directoryArray(directoryArray.Length - 1) = newValue
            Else
                ' The last segment is not the old name, so the new name is nested under it inside
                ' the same array entry, e.g. "other" becomes "other/archive".
                directoryArray(directoryArray.Length - 1) = directoryArray(directoryArray.Length - 1) & "/" & newValue
            End If

            ' Rebuilding from "/" with a slash after every part gives this branch exactly one
            ' leading and one trailing slash.
            For Each pathPart As String In directoryArray
                result = result & pathPart & "/"
            Next

        Else
            result = result & newValue & "/"
        End If

        Return result
    End Function
    ''' <summary>
    ''' Sets propertyName on this page, then cascades the old-to-new prefix change to the same
    ''' property on all pages. For the two path properties it also cascades to the file property
    ''' "Path" or "TemplatePath". With buildPath False, newValue must already be the full path, as
    ''' ChangeParentDirectoryPage supplies it. With True, the path is derived from the directory
    ''' names by BuildNewPath.
    ''' </summary>
    Public Shared Sub ChangePathProperty(ByVal pageObject As Page, ByVal propertyName As String, ByVal oldValue As String, ByVal newValue As String, ByVal buildPath As Boolean)
        Dim newPath As String = newValue
        If buildPath Then
            newPath = BuildNewPath(pageObject, propertyName, oldValue, newValue)
        End If

        ' The SQL prefix is the old full value, not the oldValue argument, so descendants are
        ' matched by their whole leading path.
        Dim oldPath As String = pageObject.Properties(propertyName).Value
        pageObject.Properties(propertyName).Value = newPath

        ChangePathPropertyForAllPages(propertyName, oldPath, newPath)

        ' Only FILE_PATH and FILE_TEMPLATE_PATH reach file objects. Any other property name
        ' updates pages only.
        If (propertyName.Equals(UtilCommon.DIRECTORY_PAGE_FILE_PATH, StringComparison.OrdinalIgnoreCase)) Then
            ChangePathPropertyForAllFiles("Path", oldPath, newPath)
        ElseIf (propertyName.Equals(UtilCommon.DIRECTORY_PAGE_FILE_TEMPLATE_PATH, StringComparison.OrdinalIgnoreCase)) Then
            ChangePathPropertyForAllFiles("TemplatePath", oldPath, newPath)
        End If

    End Sub
    ''' <summary>
    ''' Default form: oldValue and newValue are directory names, and the full new path is built from
    ''' them.
    ''' </summary>
    Public Shared Sub ChangePathProperty(ByVal pageObject As Page, ByVal propertyName As String, ByVal oldValue As String, ByVal newValue As String)
        ChangePathProperty(pageObject, propertyName, oldValue, newValue, True)
    End Sub
    ''' <summary>
    ''' Prefix replacement in SQL, limited to class 3 (page) objects and to the field whose
    ''' propertyname matches. Example: oldValue "/docs/old/" (LEN 10), newValue "/docs/new/" and
    ''' stored "/docs/old/2020/" give "/docs/new/" + SUBSTRING(value, 11, 5) = "/docs/new/2020/".
    ''' The field subquery must yield one row, because it is compared with "=".
    ''' </summary>
    Public Shared Sub ChangePathPropertyForAllPages(ByVal propertyName As String, ByVal oldValue As String, ByVal newValue As String)
        Dim arrParam(2) As SqlParameter
        arrParam(0) = New SqlParameter("@propertyName", propertyName)
        arrParam(1) = New SqlParameter("@oldValue", oldValue)
        arrParam(2) = New SqlParameter("@newValue", newValue)
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("UPDATE OBJ_PROP_VALUE ")
        strSQL.AppendLine("SET    [value] = @newValue + SUBSTRING(VALUE, LEN(@oldValue)+1, LEN([value])-LEN(@oldValue)) ")
        strSQL.AppendLine("FROM OBJ_PROP_VALUE INNER JOIN OBJ ON OBJ.obj_id = OBJ_PROP_VALUE.obj_id")
        strSQL.AppendLine("WHERE  obj_prop_field_id = ( ")
        strSQL.AppendLine("           SELECT obj_prop_field_id ")
        strSQL.AppendLine("           FROM   OBJ_PROP_FIELD ")
        strSQL.AppendLine("           WHERE  propertyname = @propertyName ")
        strSQL.AppendLine("       ) ")
        strSQL.AppendLine("       AND [value] LIKE @oldValue + '%' ")
        strSQL.AppendLine("       AND OBJ.obj_class_id = 3 ") 'page
        SqlHelper.ExecuteNonQuery(
            Utility.ConnString, _
            CommandType.Text, _
            strSQL.ToString(), _
            arrParam)
    End Sub
    ''' <summary>
    ''' Same prefix update as for pages, but for class 9 (file) objects. It is called with "Path" or
    ''' "TemplatePath" as the field name.
    ''' </summary>
    Public Shared Sub ChangePathPropertyForAllFiles(ByVal propertyName As String, ByVal oldValue As String, ByVal newValue As String)
        Dim arrParam(2) As SqlParameter
        arrParam(0) = New SqlParameter("@propertyName", propertyName)
        arrParam(1) = New SqlParameter("@oldValue", oldValue)
        arrParam(2) = New SqlParameter("@newValue", newValue)
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("UPDATE OBJ_PROP_VALUE ")
        strSQL.AppendLine("SET    [value] = @newValue + SUBSTRING(VALUE, LEN(@oldValue)+1, LEN([value])-LEN(@oldValue)) ")
        strSQL.AppendLine("FROM OBJ_PROP_VALUE INNER JOIN OBJ ON OBJ.obj_id = OBJ_PROP_VALUE.obj_id")
        strSQL.AppendLine("WHERE  obj_prop_field_id = ( ")
        strSQL.AppendLine("           SELECT obj_prop_field_id ")
        strSQL.AppendLine("           FROM   OBJ_PROP_FIELD ")
        strSQL.AppendLine("           WHERE  propertyname = @propertyName ")
        strSQL.AppendLine("       ) ")
        strSQL.AppendLine("       AND [value] LIKE @oldValue + '%' ")
        strSQL.AppendLine("       AND OBJ.obj_class_id = 9 ") 'file
        SqlHelper.ExecuteNonQuery(
            Utility.ConnString, _
            CommandType.Text, _
            strSQL.ToString(), _
            arrParam)
    End Sub
    ''' <summary>
    ''' Moves every _CUB_FILES.path that starts with oldValue to the same tail under newValue. No
    ''' class or property filter applies here, so any row under the old prefix moves.
    ''' </summary>
    Public Shared Sub ChangePathForCubFile(ByVal oldValue As String, ByVal newValue As String)
        Dim arrParam(1) As SqlParameter
        arrParam(0) = New SqlParameter("@oldValue", oldValue)
        arrParam(1) = New SqlParameter("@newValue", newValue)
        Dim strSQL As New Text.StringBuilder
        strSQL.AppendLine("UPDATE _CUB_FILES ")
        strSQL.AppendLine("SET    path = @newValue + SUBSTRING(path, LEN(@oldValue)+1, LEN([path])-LEN(@oldValue)) ")
        strSQL.AppendLine("WHERE  path LIKE @oldValue + '%' ")
        SqlHelper.ExecuteNonQuery(
            Utility.ConnString, _
            CommandType.Text, _
            strSQL.ToString(), _
            arrParam)
    End Sub
    ''' <summary>
    ''' Three updates share one parameter set and one command: _CUB_FILES.templatepath, the
    ''' OBJ_PROP_VALUE rows of the TemplatePath field for objects of any class, and
    ''' DocumentStore.path.
    ''' </summary>
    Public Shared Sub ChangeTemplatePath(ByVal oldValue As String, ByVal newValue As String)
        Dim arrParam(1) As SqlParameter
        arrParam(0) = New SqlParameter("@oldValue", oldValue)
        arrParam(1) = New SqlParameter("@newValue", newValue)
        Dim strSQL As New Text.StringBuilder
        'change on the cub file table
        strSQL.AppendLine("UPDATE _CUB_FILES ")
        strSQL.AppendLine("SET    templatepath = @newValue + SUBSTRING(templatepath, LEN(@oldValue)+1, LEN([templatepath])-LEN(@oldValue)) ")
        strSQL.AppendLine("WHERE  templatepath LIKE @oldValue + '%' ")

        'change on the OBJ_PROP_VALUE table
        strSQL.AppendLine("DECLARE @PropertyId  AS INT ")
        ' The TemplatePath field id is looked up once into a variable. If no field has that name
        ' the variable stays NULL, and the OBJ_PROP_VALUE update matches no row.
        strSQL.AppendLine("SET @PropertyId = ( ")
        strSQL.AppendLine("        SELECT obj_prop_field_id ")
        strSQL.AppendLine("        FROM   OBJ_PROP_FIELD ")
        strSQL.AppendLine("        WHERE  propertyname = 'TemplatePath' ")
        strSQL.AppendLine("    )  ")
        strSQL.AppendLine("UPDATE OBJ_PROP_VALUE ")
        strSQL.AppendLine("SET    [value] = @newValue + SUBSTRING([value], LEN(@oldValue) + 1, LEN([value]) -LEN(@oldValue)) ")
        strSQL.AppendLine("WHERE  [value] LIKE @oldValue + '%' ")
        strSQL.AppendLine("       AND obj_prop_field_id = @PropertyId ")

        ' change on the document store table
        strSQL.AppendLine("UPDATE DocumentStore ")
        ' DocumentStore rows store the page's template path as their path (see
        ' InsertDocumentStore), so files kept in the database follow a rename or move.
        strSQL.AppendLine("SET    path = @newValue + SUBSTRING(path, LEN(@oldValue)+1, LEN([path])-LEN(@oldValue)) ")
        strSQL.AppendLine("WHERE  path LIKE @oldValue + '%' ")

        SqlHelper.ExecuteNonQuery(
            Utility.ConnString, _
            CommandType.Text, _
            strSQL.ToString(), _
            arrParam)
    End Sub
    ''' <summary>
    ''' Builds the folder path of the page's ancestors from their ObjName values, excluding the page
    ''' itself. Example: parent "b" whose parent is "a", with nothing above that, gives "/a/b/". A
    ''' page whose parent is not among its page ancestors gives "/". Each level reloads its parent
    ''' by id, so there is one load per level.
    ''' </summary>
    Public Shared Function GetFullDirectoryPath(ByVal pageObject As Page) As String
        Dim result As String = ""

        For Each parentPage As Obj In pageObject.GetParentObjects(UtilCommon._PAGE_OBJECT_CLASS_ID)
            ' Only the direct parent is followed at this level; higher levels come from the
            ' recursive call on that parent's id.
            If parentPage.Id = pageObject.ParentId Then
                Dim parentDirectoryName As String = parentPage.ObjName
                If Not parentDirectoryName = "" Then
                    result = parentDirectoryName & "/" & result
                End If
                result = GetFullDirectoryPath(parentPage.Id) & result
                Exit For
            End If
        Next

        ' Appending "/" and collapsing "//" removes the doubled slash where the recursive part
        ' meets a name, e.g. "/a/" & "b/" & "/" is "/a/b//", which becomes "/a/b/".
        result = result & "/"
        Return result.Replace("//", "/")
    End Function
    Public Shared Function GetFullDirectoryPath(ByVal pageId As Integer) As String
        Dim pageObject As New Page()
        pageObject.Load(pageId)
        Return GetFullDirectoryPath(pageObject)
    End Function
#End Region

#Region "Delete Page & Files In the directory structure"
    'this function will run a recursive function.
    Public Shared Sub DeleteDirectoryPage(ByVal pageObject As Page)
        Dim deleteType As String = pageObject.Properties(UtilCommon.DIRECTORY_PAGE_DELETE_TYPE_PROPERTY).Value.Trim
        ' Delete type "1" means hide only: the page and its whole subtree stay, and only this
        ' page's Status_Obj becomes 0.
        If (pageObject.Properties(UtilCommon.DIRECTORY_PAGE_DELETE_TYPE_PROPERTY).Value = "1") Then
            pageObject.Status_Obj = 0
            Return
        End If
        ' Child pages are fetched before anything is deleted. Their count decides whether the page
        ' can go at once or must be emptied first.
        Dim childPages As Objects = pageObject.GetChildObjects(UtilCommon._PAGE_OBJECT_CLASS_ID, False)
        Dim pageType As String = pageObject.Properties(UtilCommon.DIRECTORY_PAGE_DIRECTORY_AS_FILE_PROPERTY).Value
        ' An empty or "0" directory-as-file value marks an ordinary page. Without child pages it
        ' is deleted at once, and its files and folder are not touched.
        If (String.IsNullOrEmpty(pageType) Or pageType = "0") Then
            If (childPages.Count = 0) Then
                pageObject.Delete()
                Return
            End If
        Else
            ' For directory pages, each container directly under this page whose type marks it as
            ' the part-file container has its files deleted first, along with their _CUB_FILES
            ' links.
            Dim partFileContainers As Objects = pageObject.GetChildObjects(UtilCommon._CONTAINER_OBJECT_CLASS_ID)

            For Each partFileContainer As Obj In partFileContainers
                If (partFileContainer.ParentId = pageObject.Id) AndAlso (partFileContainer.Properties(UtilCommon.CONTAINER_TYPE_PROPERTY).Value = UtilCommon._CONTAINER_TYPE_PART_FILE_CONTAINER) Then
                    ' all files will be delete in this container
                    Dim fileObjects As Objects = partFileContainer.GetChildObjects(UtilCommon._FILE_OBJECT_CLASS_ID)
                    For Each fileObject As Obj In fileObjects
                        DeleteFileObject(fileObject)
                    Next

                End If
            Next

            ' With no child pages, DeletePageObject applies the delete type. It removes the folder
            ' only if the folder holds no file.
            If (childPages.Count = 0) Then
                DeletePageObject(pageObject)
                Return
            End If
        End If

        'because the page will be delete too so need to add the page to the list.
        childPages.Add(pageObject)

        'this function will run recursive.
        For Each childPage As Obj In childPages
            ' The page itself was appended after its children, so its own recursive call runs only
            ' after every child has been processed.
            Dim childPageObject As New Page()
            childPageObject.Load(childPage.Id)
            ' Entries that do not load to a positive Id are skipped.
            If Not (childPageObject Is Nothing) AndAlso (childPageObject.Id > 0) Then
                DeleteDirectoryPage(childPageObject)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Objects that are not files are ignored. Link rows are removed first. Each linked _CUB_FILES
    ''' entry then has its usage recounted and, when FileDeleteCompletely is "1", is deleted and
    ''' archived. The object itself is deleted last.
    ''' </summary>
    Public Shared Sub DeleteFileObject(ByVal fileObject As Obj)
        If (fileObject.ClassId <> CUClass.File) Then
            Return
        End If

        Dim cubFileObjectList As List(Of CubFileObject) = CubFileObject.LoadByObjId(fileObject.Id)
        Dim linkObject As CubFileObject
        If (cubFileObjectList.Count > 0) Then
            linkObject = cubFileObjectList(0)

            ' Called once, through the first link, with the file's object id rather than the
            ' link's own key.
            linkObject.DeleteByObjId(fileObject.Id)
        End If

        For i As Integer = 0 To cubFileObjectList.Count - 1
            linkObject = cubFileObjectList(i)
            'update the usage
            Dim usedCubFile As New CubFile
            ' The recount runs after the link rows are gone, and the CubFile is loaded again
            ' afterwards before DeleteAndArchive uses it.
            usedCubFile.UpdateUsageCount(linkObject.CubFileId)

            'need to reload
            usedCubFile = New CubFile
            usedCubFile.Load(linkObject.CubFileId)

            If (fileObject.Properties("FileDeleteCompletely").Value = "1") Then
                usedCubFile.DeleteAndArchive(fileObject)
            End If
        Next
        fileObject.Delete()
    End Sub
    ''' <summary>
    ''' Delete type "" or "0" removes the file-free folder and then the page. "1" hides the page
    ''' through Status_Obj = 0. Any other value leaves the page unchanged.
    ''' </summary>
    Public Shared Sub DeletePageObject(ByVal pageObject As Page)
        'deleteType: if value = 0 then delete forever;  value = 1 then just change status to 0 (not display on the frontend)
        Dim deleteType As String = pageObject.Properties(UtilCommon.DIRECTORY_PAGE_DELETE_TYPE_PROPERTY).Value.Trim()
        If (String.IsNullOrEmpty(deleteType) Or deleteType = "0") Then
            'this directory page will be physical delete
            'need to delete physical directory.
            DeletePhysicalDirectory(pageObject)
            pageObject.Delete()
            Return
        End If

        If (pageObject.Properties(UtilCommon.DIRECTORY_PAGE_DELETE_TYPE_PROPERTY).Value = "1") Then
            pageObject.Status_Obj = 0
            Return
        End If
    End Sub

    'this function will run a recursive function.
    Public Shared Sub DeleteDirectoryPage(ByVal pageObject As Page, ByVal fullDelete As Boolean)
        ' Same traversal as the overload above, but the caller's flag replaces the PageDeleteType
        ' property. With fullDelete False only this page is hidden, and its children are not
        ' visited.
        If fullDelete Then

            Dim childPages As Objects = pageObject.GetChildObjects(UtilCommon._PAGE_OBJECT_CLASS_ID, False)
            Dim pageType As String = pageObject.Properties(UtilCommon.DIRECTORY_PAGE_DIRECTORY_AS_FILE_PROPERTY).Value
            If (String.IsNullOrEmpty(pageType) Or pageType = "0") Then
                If (childPages.Count = 0) Then
                    pageObject.Delete()
                    Return
                End If
            Else
                Dim partFileContainers As Objects = pageObject.GetChildObjects(UtilCommon._CONTAINER_OBJECT_CLASS_ID)

                For Each partFileContainer As Obj In partFileContainers
                    If (partFileContainer.ParentId = pageObject.Id) AndAlso (partFileContainer.Properties(UtilCommon.CONTAINER_TYPE_PROPERTY).Value = UtilCommon._CONTAINER_TYPE_PART_FILE_CONTAINER) Then
                        ' all files will be delete in this container
                        Dim fileObjects As Objects = partFileContainer.GetChildObjects(UtilCommon._FILE_OBJECT_CLASS_ID)
                        For Each fileObject As Obj In fileObjects
                            DeleteFileObject(fileObject)
                        Next

                    End If
                Next

                If (childPages.Count = 0) Then
                    ' fullDelete is True on this path, so DeletePageObject removes the folder (if
                    ' it has no files) and the page.
                    DeletePageObject(pageObject, fullDelete)
                    Return
                End If
            End If

            'because the page will be delete too so need to add the page to the list.
            childPages.Add(pageObject)

            'this function will run recursive.
            For Each childPage As Obj In childPages
                Dim childPageObject As New Page()
                childPageObject.Load(childPage.Id)
                If Not (childPageObject Is Nothing) AndAlso (childPageObject.Id > 0) Then
                    DeleteDirectoryPage(childPageObject, fullDelete)
                End If
            Next
        Else
            'just set status_obj to zero
            pageObject.Status_Obj = 0
        End If

    End Sub
    ''' <summary>
    ''' fullDelete True removes the folder only when it holds no file, then deletes the page. False
    ''' only hides it.
    ''' </summary>
    Public Shared Sub DeletePageObject(ByVal pageObject As Page, ByVal fullDelete As Boolean)
        If fullDelete Then
            DeletePhysicalDirectory(pageObject)

            pageObject.Delete()
        Else
            'just set status_obj to zero
            pageObject.Status_Obj = 0
        End If
    End Sub
#End Region

#Region "Delete Child File Objects"
    ''' <summary>
    ''' Dispatches on class. A page goes through the delete-type-driven DeleteDirectoryPage, and a
    ''' file is deleted directly. For anything else, its file descendants are deleted one by one.
    ''' </summary>
    Public Shared Sub DeleteChildrenFileObjects(ByVal currentObject As Obj)
        If (currentObject.ClassId = CUClass.Page) Then
            Dim directoryPage As New Page()
            directoryPage.Load(currentObject.Id)
            DeleteDirectoryPage(directoryPage)
            Return
        End If

        If (currentObject.ClassId = CUClass.File) Then
            DeleteFileObject(currentObject)
            Return
        End If

        Dim fileList As Objects = currentObject.GetChildObjects(CUClass.File)
        For Each fileObject As Obj In fileList
            ' A file is removed only when GetNumberOfParent returns exactly 1. Any other count,
            ' including 0 on error, leaves the file in place.
            If (GetNumberOfParent(fileObject.Id, currentObject.Id) = 1) Then
                DeleteFileObject(fileObject)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Takes the class-7 ancestors of the file that are also class-7 descendants of the current
    ''' object. It joins them to obj_relations rows of type 1 where they are the child and returns
    ''' the count of the first group. With no row the scalar is Nothing and ToString throws; the
    ''' error is then logged, and the function falls through to its default value 0.
    ''' </summary>
    Public Shared Function GetNumberOfParent(ByVal fileObjectId As Integer, ByVal currentObjectId As Integer) As Integer
        Try
            Dim sql As New StringBuilder()
            Dim parameters(1) As SqlClient.SqlParameter
            parameters(0) = New SqlClient.SqlParameter("@fileObjectId", fileObjectId)
            parameters(1) = New SqlClient.SqlParameter("@currentObjectId", currentObjectId)
            sql.AppendLine(" ;with parents AS ( ")
            sql.AppendLine(" select * from getParentObjects(0, @fileObjectId) ")
            sql.AppendLine(" where obj_class_id = 7 ")
            sql.AppendLine(" ), children AS ( ")
            sql.AppendLine(" select * from getChildObjects(0, @currentObjectId) ")
            sql.AppendLine(" where obj_class_id = 7 ")
            sql.AppendLine(" ) ")
            sql.AppendLine(" select count(parents.obj_id) as numParent from parents ")
            sql.AppendLine(" inner join children on parents.obj_id = children.obj_id ")
            sql.AppendLine(" inner join obj_relations ")
            sql.AppendLine(" ON parents.obj_id = obj_relations.child_obj_id ")
            sql.AppendLine(" where obj_relations.type = 1 ")
            sql.AppendLine(" group by parents.obj_id ")

            Dim result As Integer = 0
            ' TryParse leaves result at 0 when the scalar text is not an integer.
            Int32.TryParse(SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.Text, sql.ToString(), parameters).ToString(), result)

            Return result
        Catch ex As Exception
            CULog.__SaveAsFile("UtilDirectory.GetNumberOfParent", fileObjectId.ToString & "~" & currentObjectId.ToString)
        End Try

    End Function
#End Region

#Region "Delete physical directory on web server"
    ''' <summary>
    ''' Maps the page's template path to disk and removes that folder, subfolders included, only
    ''' when no file exists anywhere beneath it. Errors during the delete are ignored and leave the
    ''' folder. Needs an HTTP context for MapPath.
    ''' </summary>
    Public Shared Sub DeletePhysicalDirectory(ByVal pageObject As Page)
        Dim directoryPath As String = pageObject.Properties(UtilCommon.DIRECTORY_PAGE_FILE_TEMPLATE_PATH).Value
        directoryPath = HttpContext.Current.Server.MapPath(directoryPath)

        Dim currentDirectory As New DirectoryInfo(directoryPath)

        If (currentDirectory.Exists) Then
            If currentDirectory.GetFiles("*.*", SearchOption.AllDirectories).Length = 0 Then
                Try
                    System.IO.Directory.Delete(currentDirectory.FullName, True)
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub
#End Region

#Region "Change parent directory page"
    ''' <summary>
    ''' Moves a directory page under a new parent. It rewrites FILE_PATH and FILE_TEMPLATE_PATH,
    ''' cascades both prefixes to descendants and file tables, and then moves the folder. Pages
    ''' whose directory-as-file value is neither "1" nor "2" need no path change and succeed at
    ''' once. A page or parent that does not load returns False, and so does any exception.
    ''' </summary>
    Public Shared Function ChangeParentDirectoryPage(ByVal currentPageId As Integer, ByVal oldParentPageId As Integer, ByVal newParentPageId As Integer) As Boolean
        Try
            Dim currentPage As New Page()
            currentPage.Load(currentPageId)

            If currentPage.Id <= 0 Then
                Return False
            End If

            Dim currentPageType As String = currentPage.Properties(UtilCommon.DIRECTORY_PAGE_DIRECTORY_AS_FILE_PROPERTY).Value

            If Not (currentPageType.Equals("1") Or currentPageType.Equals("2")) Then
                Return True
            End If

            Dim oldParentPage As New Page()
            oldParentPage.Load(oldParentPageId)

            If oldParentPage.Id <= 0 Then
                Return False
            End If

            Dim newParentPage As New Page()
            newParentPage.Load(newParentPageId)

            If newParentPage.Id <= 0 Then
                Return False
            End If
            'save the current setting
            Dim oldFilePathOfCurrentPage As String = currentPage.Properties(UtilCommon.DIRECTORY_PAGE_FILE_PATH).Value
            Dim oldFileTemplatepathOfCurrentPage As String = currentPage.Properties(UtilCommon.DIRECTORY_PAGE_FILE_TEMPLATE_PATH).Value

            'getnewfilepath of current page
            Dim newFilePathOfCurrentPage As String = newParentPage.Properties(UtilCommon.DIRECTORY_PAGE_FILE_PATH).Value
            ' If the new parent has a FILE_PATH, the page's new path is that path plus its
            ' DirectoryName, e.g. "/docs/" and "2020" give "/docs/2020/". Otherwise the old
            ' parent's path, without its outer slashes, is cut out of the page's current path:
            ' "/old/2020/" minus "old" gives "//2020/".
            If newFilePathOfCurrentPage.Trim = String.Empty Then
                newFilePathOfCurrentPage = currentPage.Properties(UtilCommon.DIRECTORY_PAGE_FILE_PATH).Value.Replace(oldParentPage.Properties(UtilCommon.DIRECTORY_PAGE_FILE_PATH).Value.Trim("/".ToCharArray()), String.Empty)
            Else
                newFilePathOfCurrentPage = newFilePathOfCurrentPage & Utility.AddLastSlash(currentPage.Properties(UtilCommon.DIRECTORY_PAGE_DIRECTORY_NAME_PROPERTY).Value)
            End If


            ' Adds a leading and a trailing slash through the Utility helpers and collapses "//",
            ' so "//2020/" from the example above ends as "/2020/".
            newFilePathOfCurrentPage = Utility.AddLastSlash(Utility.AddFirstSlash(newFilePathOfCurrentPage)).Replace("//", "/")

            ' The template path is built by the same rule, starting from the new parent's template
            ' path and appending DirectoryName.
            Dim newFileTemplatepathOfCurrentPage As String = newParentPage.Properties(UtilCommon.DIRECTORY_PAGE_FILE_TEMPLATE_PATH).Value
            'getnewfiletemplatepath of current page
            If newFileTemplatepathOfCurrentPage.Trim = String.Empty Then
                newFileTemplatepathOfCurrentPage = currentPage.Properties(UtilCommon.DIRECTORY_PAGE_FILE_TEMPLATE_PATH).Value.Replace(oldParentPage.Properties(UtilCommon.DIRECTORY_PAGE_FILE_PATH).Value.Trim("/".ToCharArray()), String.Empty)
            Else
                newFileTemplatepathOfCurrentPage = newFileTemplatepathOfCurrentPage & Utility.AddLastSlash(currentPage.Properties(UtilCommon.DIRECTORY_PAGE_DIRECTORY_NAME_PROPERTY).Value)
            End If
            newFileTemplatepathOfCurrentPage = Utility.AddLastSlash(Utility.AddFirstSlash(newFileTemplatepathOfCurrentPage)).Replace("//", "/")

            ' An empty template path falls back to the web's TemplatePath and is stored first, as
            ' in the rename, so the prefix updates have a concrete old value.
            If String.IsNullOrEmpty(oldFileTemplatepathOfCurrentPage) Then
                oldFileTemplatepathOfCurrentPage = currentPage.Web.Properties("TemplatePath").Value

                currentPage.Properties(UtilCommon.DIRECTORY_PAGE_FILE_TEMPLATE_PATH).Value = oldFileTemplatepathOfCurrentPage
            End If

            'change property of current page
            ChangePathProperty(currentPage, UtilCommon.DIRECTORY_PAGE_FILE_PATH, oldFilePathOfCurrentPage, newFilePathOfCurrentPage, False)
            ' With buildPath False, the full paths computed above are written as they are. The old
            ' full paths serve as prefixes for every descendant.
            ChangePathProperty(currentPage, UtilCommon.DIRECTORY_PAGE_FILE_TEMPLATE_PATH, oldFileTemplatepathOfCurrentPage, newFileTemplatepathOfCurrentPage, False)

            'change property of all files of current page
            ChangePathForCubFile(oldFilePathOfCurrentPage, newFilePathOfCurrentPage)
            ' The same file-table updates as a rename: _CUB_FILES paths, TemplatePath property
            ' rows and DocumentStore paths.
            ChangeTemplatePath(oldFileTemplatepathOfCurrentPage, newFileTemplatepathOfCurrentPage)


            'Move physical directory
            'need to change the physical directory name on webserver
            Dim oldDirectoryOnServer_MapPath As String = HttpContext.Current.Server.MapPath(oldFileTemplatepathOfCurrentPage)
            Dim oldDirectoryOnServer As New DirectoryInfo(oldDirectoryOnServer_MapPath)

            ' The folder is moved only when the old one exists. On failure all four updates are
            ' replayed with the values swapped and False is returned. If both paths map to the
            ' same folder, False is returned and the database updates are kept.
            If oldDirectoryOnServer.Exists Then
                Dim newDirectoryOnServer_MapPath As String = HttpContext.Current.Server.MapPath(newFileTemplatepathOfCurrentPage)
                Dim newDirectoryOnServer As New DirectoryInfo(newDirectoryOnServer_MapPath)
                'old directory <> new directory
                If Not (oldDirectoryOnServer.FullName = newDirectoryOnServer.FullName) Then
                    Try
                        MoveAll(oldDirectoryOnServer, newDirectoryOnServer)
                    Catch ex As Exception
                        'rollback its to an old value
                        ChangePathProperty(currentPage, UtilCommon.DIRECTORY_PAGE_FILE_PATH, newFilePathOfCurrentPage, oldFilePathOfCurrentPage, False)
                        ChangePathProperty(currentPage, UtilCommon.DIRECTORY_PAGE_FILE_TEMPLATE_PATH, newFileTemplatepathOfCurrentPage, oldFileTemplatepathOfCurrentPage, False)
                        ChangePathForCubFile(newFilePathOfCurrentPage, oldFilePathOfCurrentPage)
                        ChangeTemplatePath(newFileTemplatepathOfCurrentPage, oldFileTemplatepathOfCurrentPage)
                        Return False
                    End Try

                Else
                    Return False
                End If
            End If

            Return True
        Catch exc As Exception
            Return False
        End Try

    End Function
#End Region

#Region "CreateDirPage"

    ''' <summary>
    ''' Delegates with a local error code. The return value is the directory page id, or 0 on
    ''' failure.
    ''' </summary>
    Public Shared Function CreateDirPage(ByVal pageObject As Page, _
                                        ByVal newDirectoryName As String, _
                                        ByRef errorMessage As String) As Integer
        Dim errorCode As PublicFileOperationCODE = PublicFileOperationCODE.NONE
        Return CreateDirPage(pageObject, newDirectoryName, errorCode)
    End Function

    ''' <summary>
    ''' Creates a child directory page under parentPage, or reuses one with the same name, and
    ''' returns its id. On failure it returns 0 and sets errorCode; a successful call does not write
    ''' errorCode.
    ''' </summary>
    Public Shared Function CreateDirPage(ByVal parentPage As Page, _
                                         ByVal directoryName As String, _
                                         ByRef errorCode As PublicFileOperationCODE) As Integer
        Dim displayDirectoryName As String = directoryName
        ' directoryPage is the file-name form of the name, e.g. "Über uns!" becomes "ueber_uns".
        ' The raw name is kept for ObjName, Caption and DirectoryName.
        Dim directoryPage As String = ReplaceCharacter(directoryName, False).Trim()
        Dim isValidName As Boolean = IsValidDirectoryName(directoryName)

        If Not isValidName Then
            errorCode = PublicFileOperationCODE.INVALID_DIRNAME
            Return 0
        End If

        'need to check the exist directory 
        Dim existPage As Obj = GetExistingDirectory(parentPage, directoryName)

        ' A sibling with the same DirectoryName (compared with case) is repaired and its id
        ' returned, so no duplicate page is created.
        If Not (existPage Is Nothing) Then
            'Delete file part directoy and only keep one 
            RepairDirectoryPage(existPage)
            Return existPage.Id
        End If


        Dim newDirectoryPage As Obj
        Dim newDirectoryPageId As Integer
        Dim fileContainer As Obj

        Dim defaultPage As Obj = Nothing
        Dim defaultPart As Obj = Nothing
        ' The defaults come from the parent's object-set children; see GetDefaultPageAndPart for
        ' how their ids are chosen.
        GetDefaultPageAndPart(parentPage, defaultPage, defaultPart)

        If Not (defaultPage Is Nothing) Then
            ' A copied default page keeps its own properties, flags and "inhalt" container; only
            ' its names are overwritten here.
            newDirectoryPage = defaultPage.Copy(parentPage.Id)
            newDirectoryPageId = newDirectoryPage.Id
            newDirectoryPage.ObjName = directoryName
            newDirectoryPage.Caption = displayDirectoryName
            newDirectoryPage.Properties(UtilCommon.DIRECTORY_PAGE_DIRECTORY_NAME_PROPERTY).Value = directoryName
            fileContainer = newDirectoryPage.Objects("inhalt")
        Else
            ' Without a default page, a bare page is created with both flexible flags "1", so its
            ' paths derive from the parent. It also gets an "inhalt" container of type "1" to hold
            ' the files.
            newDirectoryPageId = ObjAdmin.CreateCUObject(UtilCommon._PAGE_OBJECT_CLASS_ID, directoryName, parentPage.Id)

            newDirectoryPage = New Obj()
            newDirectoryPage.Load(newDirectoryPageId)
            newDirectoryPage.Caption = directoryName
            newDirectoryPage.Properties(UtilCommon.DIRECTORY_PAGE_DIRECTORY_NAME_PROPERTY).Value = directoryName
            newDirectoryPage.Properties(UtilCommon.DIRECTORY_PAGE_FILE_PATH_FLEXIBLE_PROPERTY).Value = "1"
            newDirectoryPage.Properties(UtilCommon.DIRECTORY_PAGE_FILE_TEMPLATE_PATH_FLEXIBLE_PROPERTY).Value = "1"

            Dim fileContainerId As Integer = ObjAdmin.CreateCUObject(UtilCommon._CONTAINER_OBJECT_CLASS_ID, "inhalt", newDirectoryPageId)
            fileContainer = New Obj(fileContainerId)
            fileContainer.Properties(UtilCommon.CONTAINER_TYPE_PROPERTY).Value = "1"
        End If


        'init for filename[id].aspx
        If String.IsNullOrEmpty(newDirectoryPage.Properties("Filename").Value) Then
            ' With no Filename the page gets "<name>_<id>.aspx", e.g. "ueber_uns_42.aspx".
            ' Otherwise the stored value is a pattern whose "[id]" is filled in and which gets the
            ' name as prefix, so "[id].aspx" gives "ueber_uns42.aspx".
            newDirectoryPage.Properties("Filename").Value = String.Format("{0}_{1}.aspx", directoryPage, newDirectoryPage.Id)
        Else
            newDirectoryPage.Properties("Filename").Value = directoryPage & newDirectoryPage.Properties("Filename").Value.Replace("[id]", newDirectoryPage.Id)
        End If

        If Not (defaultPart Is Nothing) Then
            ' The default part is copied into the file container only when getPartFileContainer
            ' finds none. A copied default page that already carries a file part therefore does
            ' not get a second one.
            Dim partFileContainer As Obj = getPartFileContainer(newDirectoryPage)
            If (partFileContainer Is Nothing) Then
                defaultPart.Copy(fileContainer.Id)
            End If
        End If

        ' Paths are set after the file part exists, so SetPathForFile can push them into that
        ' part's first file.
        SetFilePathForDirectoryPage(parentPage, newDirectoryPage, directoryName)
        SetPathForFile(newDirectoryPage)

        ' The folder is created through MapPath, so this path needs an HTTP request. If creation
        ' fails, the new page is deleted and 0 is returned with DIRECTORY_EXIST.
        Dim templateDirectory As New DirectoryInfo(HttpContext.Current.Server.MapPath(newDirectoryPage.Properties(UtilCommon.DIRECTORY_PAGE_FILE_TEMPLATE_PATH).Value))
        If Not (templateDirectory.Exists) Then
            Try
                templateDirectory.Create()
            Catch ex As Exception
                errorCode = PublicFileOperationCODE.DIRECTORY_EXIST
                newDirectoryPage.Delete()
                newDirectoryPageId = 0

            End Try

        End If

        ' The "create" workflow runs only for a page that survived folder creation.
        If Not (newDirectoryPage Is Nothing) AndAlso (newDirectoryPage.Id > 0) AndAlso (newDirectoryPageId <> 0) Then
            ExecuteWorkflow(newDirectoryPage, "create")
        End If

        Return newDirectoryPageId

    End Function

    ''using for function auto process
    Public Shared Function CreateDirPage(ByVal parentPage As Page, _
                                         ByVal directoryName As String, _
                                         ByVal defaultPageId As Integer, _
                                         ByVal defaultPartId As Integer, _
                                         ByVal callFromWorkflow As Boolean, _
                                         ByRef errorCode As PublicFileOperationCODE) As Integer

        ' Non-workflow callers are passed to the overload above. The rest of this overload builds
        ' disk paths from the webpath setting instead of MapPath, so it does not rely on a
        ' request.
        If Not callFromWorkflow Then
            Return CreateDirPage(parentPage, directoryName, errorCode)
        End If

        Dim displayDirectoryName As String = directoryName
        Dim directoryPage As String = ReplaceCharacter(directoryName, False).Trim()

        ' Only the exact empty string and dot-only segments are rejected here; names made of
        ' spaces or underscores pass, unlike with IsValidDirectoryName.
        If directoryName = String.Empty OrElse HasRelativeSegment(directoryName) Then
            errorCode = PublicFileOperationCODE.INVALID_DIRNAME
            Return 0
        End If

        Dim templateDirectoryPath As String = String.Empty
        Dim websitePath As String = Utility.GetSettingValue("webpath")

        'need to check the exist directory 
        For Each pagecontent As Page In parentPage.Pages
            ' An existing sibling with exactly this DirectoryName is repaired, given its folder
            ' and paths, and its id returned. errorCode is then INVALID_DIRNAME, or
            ' DIRECTORY_EXIST if the folder cannot be made.
            If pagecontent.Properties("DirectoryName").Value = directoryName Then

                RepairDirectoryPage(pagecontent)

                errorCode = PublicFileOperationCODE.INVALID_DIRNAME
                ' Builds the folder from the parent's template path plus the name. Example:
                ' webpath "D:\site\", parent "/docs/" and name "2020" give "D:\site" combined with
                ' "docs\2020", i.e. "D:\site\docs\2020".
                templateDirectoryPath = Path.Combine(websitePath.Trim("\".ToCharArray), parentPage.Properties("FileTemplatePath").Value.Replace("/", "\").Trim("\".ToCharArray) & "\" & directoryName)

                ' No folder is made when the webpath setting is empty or names a directory that
                ' does not exist.
                If Not String.IsNullOrEmpty(websitePath) AndAlso Directory.Exists(websitePath) Then

                    Dim templateDir As New DirectoryInfo(templateDirectoryPath)

                    If Not templateDir.Exists Then
                        Try
                            templateDir.Create()
                        Catch ex As Exception
                            errorCode = PublicFileOperationCODE.DIRECTORY_EXIST
                        End Try
                    End If
                End If

                SetFilePathForDirectoryPage(parentPage, pagecontent, directoryName)
                SetPathForFile(pagecontent)

                Return pagecontent.Id
            End If

        Next

        Dim newDirectoryPage As Obj
        Dim newDirectoryPageId As Integer
        Dim fileContainer As Obj

        Dim defaultPage As Obj = Nothing
        Dim defaultPart As Obj = Nothing

        GetDefaultPageAndPart(parentPage, defaultPage, defaultPart)

        ' The parent's configured defaults take precedence. The ids passed in are used only for a
        ' default the parent does not name.
        If defaultPage Is Nothing Then
            defaultPage = New Obj
            defaultPage.Load(defaultPageId)
        End If

        If defaultPart Is Nothing Then
            defaultPart = New Obj
            defaultPart.Load(defaultPartId)
        End If

        ' After the fallback loads these objects are never Nothing, so the Id check decides
        ' whether a default really exists.
        If Not defaultPage Is Nothing AndAlso defaultPage.Id > 0 Then
            newDirectoryPage = defaultPage.Copy(parentPage.Id)
            newDirectoryPageId = newDirectoryPage.Id
            newDirectoryPage.ObjName = directoryName
            newDirectoryPage.Caption = displayDirectoryName
            newDirectoryPage.Properties(UtilCommon.DIRECTORY_PAGE_DIRECTORY_NAME_PROPERTY).Value = directoryName
            fileContainer = newDirectoryPage.Objects("inhalt")
        Else
            newDirectoryPageId = ObjAdmin.CreateCUObject(UtilCommon._PAGE_OBJECT_CLASS_ID, directoryName, parentPage.Id)

            newDirectoryPage = New Obj
            newDirectoryPage.Load(newDirectoryPageId)
            newDirectoryPage.Caption = displayDirectoryName
            newDirectoryPage.Properties(UtilCommon.DIRECTORY_PAGE_DIRECTORY_NAME_PROPERTY).Value = directoryName
            newDirectoryPage.Properties(UtilCommon.DIRECTORY_PAGE_FILE_PATH_FLEXIBLE_PROPERTY).Value = "1"
            newDirectoryPage.Properties(UtilCommon.DIRECTORY_PAGE_FILE_TEMPLATE_PATH_FLEXIBLE_PROPERTY).Value = "1"

            Dim fileContainerId As Integer = ObjAdmin.CreateCUObject(UtilCommon._CONTAINER_OBJECT_CLASS_ID, "inhalt", newDirectoryPageId)
            fileContainer = New Obj(fileContainerId)
            fileContainer.Properties(UtilCommon.CONTAINER_TYPE_PROPERTY).Value = "1"
        End If


        'init for filename[id].aspx
        If String.IsNullOrEmpty(newDirectoryPage.Properties("Filename").Value) Then
            newDirectoryPage.Properties("Filename").Value = String.Format("{0}_{1}.aspx", directoryPage, newDirectoryPage.Id)
        Else
            newDirectoryPage.Properties("Filename").Value = directoryPage & newDirectoryPage.Properties("Filename").Value.Replace("[id]", newDirectoryPage.Id)
        End If


        ' The part is copied only when a real default part loaded and the new page has no file
        ' part yet.
        If Not defaultPart Is Nothing AndAlso defaultPart.Id > 0 Then
            Dim partFileContainer As Obj = getPartFileContainer(newDirectoryPage)
            If (partFileContainer Is Nothing) Then
                defaultPart.Copy(fileContainer.Id)
            End If
        End If

        SetFilePathForDirectoryPage(parentPage, newDirectoryPage, directoryName)
        SetPathForFile(newDirectoryPage)


        If Not String.IsNullOrEmpty(websitePath) AndAlso Directory.Exists(websitePath) Then

            ' Folder path from the new page's own template path, e.g. "/docs/2020/" under webpath
            ' "D:\site" gives "D:\site\docs\2020". If creation fails, the page is deleted and 0 is
            ' returned with CREATE_FAILED.
            templateDirectoryPath = Path.Combine(websitePath.Trim("\".ToCharArray), newDirectoryPage.Properties("FileTemplatePath").Value.Replace("/", "\").Trim("\".ToCharArray))
            Dim templateDir As New DirectoryInfo(templateDirectoryPath)
            If Not templateDir.Exists Then
                Try
                    templateDir.Create()
                Catch ex As Exception
                    errorCode = PublicFileOperationCODE.CREATE_FAILED
                    newDirectoryPage.Delete()
                    newDirectoryPageId = 0
                End Try
            End If

        End If

        If Not (newDirectoryPage Is Nothing) AndAlso (newDirectoryPage.Id > 0) AndAlso (newDirectoryPageId <> 0) Then
            ExecuteWorkflow(newDirectoryPage, "create")
        End If

        Return newDirectoryPageId
    End Function
    ''' <summary>
    ''' Each path is the parent's value plus the name when its flexible flag is "1", and the web's
    ''' TemplatePath plus the name otherwise. Example: parent "/docs/" and "2020" give
    ''' "//docs/2020/" before the "//" collapse and "/docs/2020/" after it.
    ''' </summary>
    Public Shared Sub SetFilePathForDirectoryPage(ByVal parentPage As Page, ByVal currentPage As Obj, ByVal directoryName As String)
        If currentPage.Properties(UtilCommon.DIRECTORY_PAGE_FILE_PATH_FLEXIBLE_PROPERTY).Value.Equals("1") Then
            currentPage.Properties(UtilCommon.DIRECTORY_PAGE_FILE_PATH).Value = ("/" & parentPage.Properties(UtilCommon.DIRECTORY_PAGE_FILE_PATH).Value & directoryName & "/").Replace("//", "/")
        Else
            currentPage.Properties(UtilCommon.DIRECTORY_PAGE_FILE_PATH).Value = String.Format("{0}/{1}/", currentPage.Web.Properties("TemplatePath").Value, directoryName).Replace("//", "/")
        End If

        'file template path
        If currentPage.Properties(UtilCommon.DIRECTORY_PAGE_FILE_TEMPLATE_PATH_FLEXIBLE_PROPERTY).Value.Equals("1") Then
            currentPage.Properties(UtilCommon.DIRECTORY_PAGE_FILE_TEMPLATE_PATH).Value = ("/" & parentPage.Properties(UtilCommon.DIRECTORY_PAGE_FILE_TEMPLATE_PATH).Value & directoryName & "/").Replace("//", "/")
        Else
            currentPage.Properties(UtilCommon.DIRECTORY_PAGE_FILE_TEMPLATE_PATH).Value = String.Format("{0}/{1}/", currentPage.Web.Properties("TemplatePath").Value, directoryName).Replace("//", "/")
        End If
    End Sub
    ''' <summary>
    ''' Copies the page's two paths into the file of the first entry in the part-file container,
    ''' each only when that file's PathSetting or TemplatepathSetting is "1". The loops end after
    ''' that first entry, and at once if it holds no file.
    ''' </summary>
    Public Shared Sub SetPathForFile(ByVal currentPage As Obj)

        Dim fileContainer As Obj = getPartFileContainer(currentPage)

        If Not (fileContainer Is Nothing) Then

            For Each partContainer As Obj In fileContainer.ObjectSets

                For Each objPage As Obj In partContainer.Objects
                    If Not (objPage.GetChildObjects(CUClass.File).Count > 0) Then
                        Return
                    End If

                    Dim objFile As Obj = objPage.Files(1)
                    'set path
                    If objFile.Properties("PathSetting").Value.Equals("1") Then
                        objFile.Properties("Path").Value = currentPage.Properties(UtilCommon.DIRECTORY_PAGE_FILE_PATH).Value
                    End If

                    'set template path
                    If objFile.Properties("TemplatepathSetting").Value.Equals("1") Then
                        objFile.Properties("TemplatePath").Value = currentPage.Properties(UtilCommon.DIRECTORY_PAGE_FILE_TEMPLATE_PATH).Value
                    End If

                    Return
                Next
            Next

        End If

    End Sub
    ''' <summary>
    ''' Rejects null or empty names and names made only of spaces, underscores and hyphens, e.g. "_
    ''' -". It also rejects names with a dot-only segment and names already used as DirectoryName by
    ''' a child page (compared with case).
    ''' </summary>
    Public Shared Function IsValidDirectory(ByVal parentPage As Page, ByVal dirName As String) As Boolean


        'check directory name is empty or not
        If (String.IsNullOrEmpty(dirName)) OrElse (dirName.Trim(" _-".ToCharArray) = "") OrElse HasRelativeSegment(dirName) Then
            Return False
        End If

        'check directory name is existd or not
        For Each childpage As Page In parentPage.Pages
            If (childpage.Properties("DirectoryName").Value = dirName) Then
                Return False
            End If
        Next

        Return True
    End Function
    ''' <summary>
    ''' Returns the first child page whose DirectoryName equals dirName exactly, or Nothing when
    ''' none does.
    ''' </summary>
    Public Shared Function GetExistingDirectory(ByVal parentPage As Page, ByVal dirName As String) As Obj

        'check directory name is existd or not
        For Each childpage As Page In parentPage.Pages
            If (childpage.Properties("DirectoryName").Value = dirName) Then
                Return childpage
            End If
        Next

        Return Nothing
    End Function
    ''' <summary>
    ''' Same name rules as IsValidDirectory, without the sibling check.
    ''' </summary>
    Public Shared Function IsValidDirectoryName(ByVal dirName As String) As Boolean


        'check directory name is empty or not
        If (String.IsNullOrEmpty(dirName)) OrElse (dirName.Trim(" _-".ToCharArray) = "") OrElse HasRelativeSegment(dirName) Then
            Return False
        End If


        Return True
    End Function
    ''' <summary>
    ''' True when any segment split on "/" or "\" is non-empty after trimming spaces and consists
    ''' only of dots. "a/../b", ".." and " . " are rejected, while "a/.b" and "a..b" pass. Empty
    ''' input returns False, leaving emptiness to each caller's own check.
    ''' </summary>
    Private Shared Function HasRelativeSegment(ByVal dirName As String) As Boolean
        If String.IsNullOrEmpty(dirName) Then
            Return False
        End If
        For Each segment As String In dirName.Split("/\".ToCharArray())
            Dim part As String = segment.Trim()
            If part.Length > 0 AndAlso part.Trim("."c).Trim().Length = 0 Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Scans the parent's object-set children for FileDirectoryDefaultPage and FileDefaultPart and
    ''' stops at the first set holding both. TryParse writes 0 on a failed parse, so otherwise the
    ''' ids kept are those of the last set scanned. For example, page 12 in the first set and
    ''' nothing in the second leaves both ids at 0. An id of 0 yields Nothing.
    ''' </summary>
    Public Shared Sub GetDefaultPageAndPart(ByRef parentPage As Page, ByRef defaultPage As Obj, ByRef defaultPart As Obj)
        'get default part and default template from directory new child

        defaultPage = Nothing
        defaultPart = Nothing

        Dim defaultPartId As Integer = 0
        Dim defaultPageId As Integer = 0

        For Each childCreationContainer As Obj In parentPage.GetChildObjects(CUClass.ObjectSet, False)

            Int32.TryParse(childCreationContainer.Properties("FileDirectoryDefaultPage").Value, defaultPageId)
            Int32.TryParse(childCreationContainer.Properties("FileDefaultPart").Value, defaultPartId)

            If (defaultPageId <> 0) AndAlso (defaultPartId <> 0) Then
                Exit For
            End If
        Next

        If defaultPageId <> 0 Then
            defaultPage = New Obj(defaultPageId)
        End If

        If defaultPartId <> 0 Then
            defaultPart = New Obj(defaultPartId)
        End If

    End Sub
    ''' <summary>
    ''' Returns the first nonzero FileDirectoryDefaultPage among the page's object-set children, or
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetDefaultPage(ByVal directoryPage As Obj) As Obj
        'get default part and default template from directory new child

        Dim defaultPageId As Integer = 0

        For Each childCreationContainer As Obj In directoryPage.GetChildObjects(CUClass.ObjectSet, False)

            Int32.TryParse(childCreationContainer.Properties("FileDirectoryDefaultPage").Value, defaultPageId)

            If (defaultPageId <> 0) Then
                Return New Obj(defaultPageId)
            End If
        Next

        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the first nonzero FileDefaultPart among the page's object-set children, or Nothing.
    ''' </summary>
    Public Shared Function GetDefaultPart(ByVal directoryPage As Obj) As Obj
        'get default part and default template from directory new child

        Dim defaultPartId As Integer = 0

        For Each childCreationContainer As Obj In directoryPage.GetChildObjects(CUClass.ObjectSet, False)

            Int32.TryParse(childCreationContainer.Properties("FileDefaultPart").Value, defaultPartId)

            If (defaultPartId <> 0) Then
                Return New Obj(defaultPartId)
            End If

        Next

        Return Nothing
    End Function
    ''' <summary>
    ''' isInActive True stores "1", which the delete routines treat as hide only; False stores "0",
    ''' a full delete. The property is written only when its value changes.
    ''' </summary>
    Public Shared Sub SetPageDeleteType(ByVal pageId As Integer, ByVal isInActive As Boolean)
        Dim tmpPage As New Obj(pageId)
        Dim newValue As String = IIf(isInActive, "1", "0")

        If tmpPage.Properties("PageDeleteType").Value <> newValue Then
            tmpPage.Properties("PageDeleteType").Value = newValue
        End If
    End Sub
    ''' <summary>
    ''' Finds the first container of type "1" and descends through its containers and object sets.
    ''' The first object reached alone decides the result: True if it carries files, False if not.
    ''' </summary>
    Public Shared Function IsValidDirectoryStructure(ByVal directoryPage As Page) As Boolean
        'get default part

        Dim defaultPartSet As Obj = Nothing

        For Each containerTemp As Obj In directoryPage.Containers
            If containerTemp.Properties("ContainerType").Value = "1" Then
                defaultPartSet = containerTemp
                Exit For
            End If
        Next


        If defaultPartSet Is Nothing Then
            Return False
        End If

        For Each directoryContainer As Container In defaultPartSet.Containers

            For Each ContainersetPart As Obj In directoryContainer.ObjectSets

                For Each objpage As Obj In ContainersetPart.Objects
                    If (objpage.Files.Count > 0) Then
                        Return True
                    End If
                    Return False
                Next
            Next
        Next
        Return False
    End Function
    ''' <summary>
    ''' Walks each container of type "1" down to its object sets. It returns the inner container
    ''' holding the first object reached when that object has files, and Nothing when it has none.
    ''' Callers treat Nothing as "no file part" and create or copy one.
    ''' </summary>
    Public Shared Function getPartFileContainer(ByVal directoryPage As Obj) As Obj
        'files part
        For Each typeContainer As Obj In directoryPage.Containers
            If typeContainer.Properties("ContainerType").Value = "1" Then
                'part container
                For Each container_part As Obj In typeContainer.Containers
                    'directory container

                    For Each objectSet_part As Obj In container_part.ObjectSets
                        'file part
                        For Each objpart As Obj In objectSet_part.Objects
                            If (objpart.Files.Count > 0) Then
                                Return container_part
                            Else
                                Return Nothing
                            End If


                        Next
                    Next

                Next
            End If
        Next

        Return Nothing
    End Function
    ''' <summary>
    ''' Builds the nested structure in which a directory page's files live. It consists of a
    ''' "part_container" under inhalt, a "culist" object set with AllowFileUpload "2", an "entry"
    ''' container and a "file" object. Both path settings are "1", so the file follows its page's
    ''' paths. A blank path or templatePath returns a new empty Obj instead.
    ''' </summary>
    Public Shared Function CreateDefaultPart(ByVal inhalt As Container, ByVal path As String, ByVal templatePath As String) As Obj
        If (path.Trim.Length = 0) Or (templatePath.Trim.Length = 0) Then
            Return New Obj
        End If

        'create container file part,list directory,filepart
        Dim partcontainer As Integer = ObjAdmin.CreateCUObject(CUClass.Container, "part_container", inhalt.Id)
        Dim containerpart As Container = New Container(partcontainer)

        Dim cuListID As Integer = ObjAdmin.CreateCUObject(CUClass.ObjectSet, "culist", partcontainer)
        Dim cuList As ObjectSet = New ObjectSet()
        cuList.Load(cuListID)
        cuList.Properties("AllowFileUpload").Value = "2"

        'add file
        Dim entryID As Integer = ObjAdmin.CreateCUObject(CUClass.Container, "entry", cuListID)
        Dim entry As Container = New Container(entryID)

        Dim filePartId As Integer = ObjAdmin.CreateCUObject(CUClass.File, "file", entryID)
        Dim partfile As File = New File()
        partfile.Load(filePartId)
        partfile.Properties("Path").Value = path
        partfile.Properties("TemplatePath").Value = templatePath
        partfile.Properties("PathSetting").Value = "1"
        partfile.Properties("TemplatepathSetting").Value = "1"

        ' The outer container is returned, which is the level getPartFileContainer yields for a
        ' page.
        Return containerpart

    End Function
#End Region

#Region "Coppy Move Delete Directory and InsertDocumentStoreCUBFile"
    ''' <summary>
    ''' Recursive copy that overwrites files of the same name in target. It returns False on the
    ''' first exception and leaves whatever was already copied.
    ''' </summary>
    Public Shared Function CopyAll(ByVal source As DirectoryInfo, ByVal target As DirectoryInfo) As Boolean
        Try
            ' Check if the target directory exists, if not, create it.
            If Directory.Exists(target.FullName) = False Then
                Directory.CreateDirectory(target.FullName)
            End If

            ' Copy each file into it’s new directory.
            For Each fi As FileInfo In source.GetFiles()
                fi.CopyTo(Path.Combine(target.ToString(), fi.Name), True)
            Next

            ' Copy each subdirectory using recursion.
            For Each diSourceSubDir As DirectoryInfo In source.GetDirectories()
                Dim nextTargetSubDir As DirectoryInfo = target.CreateSubdirectory(diSourceSubDir.Name)
                CopyAll(diSourceSubDir, nextTargetSubDir)
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Copies each file and then deletes the original. A file whose copy or delete fails stays in
    ''' source, because per-file errors are ignored. The source folder is removed only when no file
    ''' is left anywhere in its tree. Errors from creating or listing folders propagate.
    ''' </summary>
    Public Shared Function MoveAll(ByVal source As DirectoryInfo, ByVal target As DirectoryInfo) As Boolean
        Try
            ' Check if the target directory exists, if not, create it.
            If Directory.Exists(target.FullName) = False Then
                Directory.CreateDirectory(target.FullName)
            End If

            ' Copy each file into it’s new directory.
            For Each fi As FileInfo In source.GetFiles()
                Try
                    fi.CopyTo(Path.Combine(target.ToString(), fi.Name), True)
                    fi.Delete()
                Catch ex As Exception
                End Try

            Next

            ' Copy each subdirectory using recursion.
            For Each diSourceSubDir As DirectoryInfo In source.GetDirectories()
                Dim nextTargetSubDir As DirectoryInfo = target.CreateSubdirectory(diSourceSubDir.Name)
                MoveAll(diSourceSubDir, nextTargetSubDir)
            Next

            ' Checking the whole tree keeps a source folder that still holds a file that could not
            ' be moved.
            If source.GetFiles("*.*", SearchOption.AllDirectories).Length = 0 Then
                source.Delete(True)
            End If

            Return True
        Catch ex As Exception
            ' The callers roll the paths back when the move throws.
            Throw
        End Try
    End Function
    Public Shared Sub CorrectFileTemplatePath(ByVal pageObject As Obj)

    End Sub

    ''' <summary>
    ''' Moves a file to targetPath, replacing any file already there. It then sets the creation,
    ''' write and access times from modifiedDate when that parses as "yyyy-M-d H:m:s" in the
    ''' invariant culture. An unparseable date keeps the file system's times, and a missing source
    ''' moves nothing.
    ''' </summary>
    Public Shared Function MoveResetFileDate(ByVal sourcePath As String, ByVal targetPath As String, ByVal modifiedDate As String) As String
        If System.IO.File.Exists(sourcePath) Then
            Try
                If System.IO.File.Exists(targetPath) Then
                    System.IO.File.Delete(targetPath)
                End If
                System.IO.File.Move(sourcePath, targetPath)
            Catch ex As Exception
                Throw ex
            End Try
            Try

                Dim dt As New DateTime()
                If DateTime.TryParseExact(modifiedDate, "yyyy-M-d H:m:s", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, dt) Then
                    System.IO.File.SetCreationTime(targetPath, dt)
                    System.IO.File.SetLastWriteTime(targetPath, dt)
                    System.IO.File.SetLastAccessTime(targetPath, dt)
                End If
            Catch

            End Try
        End If

        Return "<response>File " & sourcePath.Substring(sourcePath.LastIndexOf(".")) & " was successfully uploaded.</response>"
    End Function
    ''' <summary>
    ''' Finds the _CUB_FILES row by template path and file name, using the refer name when the name
    ''' has non-ASCII characters. It inserts a row when none matches, otherwise refreshes size,
    ''' flags and user. It then links the row to objFile for the language and recounts usage.
    ''' </summary>
    Public Shared Sub InsertCUBFile(ByVal objFile As Obj, Optional ByVal language As Integer = -1)
        If (language = -1) Then
            ' -1 marks "no language given"; the configured default language is used instead.
            language = UtilCommon.GetSettingDefaultLanguage()
        End If

        Dim targetCubFile As New CubFile()
        Dim fileName As String = objFile.Properties("filename").Value
        Dim referFileName As String = fileName
        ' Takes the text after the last dot: "report.pdf" gives "pdf". A name without a dot gives
        ' the whole name, because LastIndexOf returns -1 and the substring then starts at 0.
        Dim fileType As String = fileName.Substring(fileName.LastIndexOf(".") + 1)
        Dim fileSize As Decimal = CDec(objFile.Properties("Size").Value)
        Dim templatepath As String = objFile.Properties("Templatepath").Value

        If UtilCommon.HaveNonASCIIChar(referFileName) Then
            targetCubFile.LoadByReferFilePath(templatepath, referFileName, objFile.FileStore)
        Else
            targetCubFile.LoadByFilePath(templatepath, fileName, objFile.FileStore)
        End If


        ' A FileID of 0 or less after the lookup means no row matched, so a new one is filled and
        ' inserted.
        If Not (targetCubFile.FileID > 0) Then
            targetCubFile.Path = objFile.Properties("path").Value
            targetCubFile.TemplatePath = templatepath
            targetCubFile.FileName = fileName
            targetCubFile.FileSize = fileSize
            targetCubFile.ReferFileName = referFileName
            targetCubFile.FileType = fileType
            targetCubFile.Disabled = False
            targetCubFile.Inused = True
            targetCubFile.Hide = False
            targetCubFile.LastUser = Identity.ContactId
            targetCubFile.Created = DateTime.Now
            targetCubFile.Modified = targetCubFile.Created

            targetCubFile.Fk_DocumentStore_id = Utility.GetFk_Document_id(objFile, fileName)

            targetCubFile.Insert()
        Else
            targetCubFile.FileSize = fileSize
            targetCubFile.Disabled = False
            targetCubFile.Inused = True
            targetCubFile.Hide = False
            targetCubFile.LastUser = Identity.ContactId
            targetCubFile.Update()

            ' The DocumentStore key is refreshed by a separate update after the main Update.
            targetCubFile.Fk_DocumentStore_id = Utility.GetFk_Document_id(objFile, fileName)
            targetCubFile.Update_DocumentStore_id()
        End If

        Dim cubFileObj As New CubFileObject()
        cubFileObj.Insert(targetCubFile.FileID, objFile.Id, language, objFile.Web.ClassId, objFile.Web.Id, targetCubFile.LastUser)

        targetCubFile.UpdateUsageCount()

    End Sub
    ''' <summary>
    ''' Turns a display name into file-name-safe text. German and French accented letters are
    ''' transliterated ("ü" to "ue", "é" to "e"), punctuation, brackets and dots are removed, and
    ''' spaces become underscores. Example: "Über uns (neu).txt" gives "ueber_uns_neutxt". Other
    ''' characters, such as "/" or "ß", pass through unchanged.
    ''' </summary>
    Public Shared Function ReplaceCharacter(ByVal Value As String, ByVal tolower As Boolean) As String
        ' Lower-casing happens before the replacements, so capital umlauts are then handled by the
        ' lower-case rules.
        If tolower Then Value = Value.ToLower

        Value = Value.Replace("ü", "ue")
        Value = Value.Replace("ö", "oe")
        Value = Value.Replace("ä", "ae")
        Value = Value.Replace("è", "e")
        Value = Value.Replace("é", "e")
        Value = Value.Replace("à", "a")
        Value = Value.Replace("ç", "c")
        Value = Value.Replace("û", "u")
        Value = Value.Replace("ê", "e")
        Value = Value.Replace("â", "a")
        Value = Value.Replace("ô", "o")
        Value = Value.Replace("ã", "a")

        Value = Value.Replace("Ü", "ue")
        Value = Value.Replace("Ö", "oe")
        Value = Value.Replace("Ä", "ae")
        Value = Value.Replace("È", "e")
        Value = Value.Replace("É", "e")
        Value = Value.Replace("À", "a")
        Value = Value.Replace("Û", "u")
        Value = Value.Replace("Ê", "e")
        Value = Value.Replace("Â", "a")
        Value = Value.Replace("Ô", "o")
        Value = Value.Replace("Ã", "a")


        Value = Value.Replace("!", "")
        Value = Value.Replace("?", "")
        Value = Value.Replace("'", "")
        Value = Value.Replace("""", "")
        Value = Value.Replace("&", "")
        Value = Value.Replace("%", "")
        Value = Value.Replace("*", "")
        Value = Value.Replace("#", "")
        Value = Value.Replace("<", "")
        Value = Value.Replace(">", "")
        Value = Value.Replace(":", "")
        Value = Value.Replace(";", "")
        Value = Value.Replace("(", "")
        Value = Value.Replace(")", "")
        Value = Value.Replace("[", "")
        Value = Value.Replace("]", "")
        Value = Value.Replace("{", "")
        Value = Value.Replace("}", "")
        Value = Value.Replace("+", "")
        Value = Value.Replace("=", "")
        Value = Value.Replace(".", "")
        Value = Value.Replace(" ", "_")

        Return Value

    End Function
    ''' <summary>
    ''' Reads the whole file into memory and saves it as a DBFile row. The row's Path is the page's
    ''' FileTemplatePath, the prefix ChangeTemplatePath later rewrites in DocumentStore. An empty
    ''' file gives a zero-length array.
    ''' </summary>
    Public Shared Sub InsertDocumentStore(ByVal file As FileInfo, ByVal pageDirectory As Obj, ByVal ContentType As String)
        Dim objDBFile As New DBFile()
        Dim arrByte(CInt(file.Length) - 1) As Byte

        objDBFile.Filename = file.Name
        objDBFile.Path = pageDirectory.Properties("FileTemplatePath").Value
        objDBFile.Filetype = file.Extension.Replace(".", "")
        objDBFile.Size = file.Length
        objDBFile.Counter = 0
        objDBFile.ContentType = ContentType
        objDBFile.CreationDate = DateTime.Now

        Dim fileStream As FileStream = Nothing

        Try
            fileStream = file.OpenRead()
            fileStream.Read(arrByte, 0, file.Length)
            objDBFile.File = arrByte
            objDBFile.Save()
        Catch ex As Exception
            Throw ex
        Finally
            ' Closing in Finally releases the file whether or not the save succeeded; errors from
            ' Close itself are ignored.
            If Not (fileStream Is Nothing) Then
                Try
                    fileStream.Close()
                Catch
                End Try
            End If
        End Try
    End Sub


#End Region

#Region "Make & Delete Directory"
    ''' <summary>
    '''This function will create a directory based on parameter
    ''' </summary>
    ''' <param name=the path of directory "path"></param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function MakeFolder(ByVal path As String) As Boolean
        ' Returns True when the folder already exists or was created. Failures are logged and
        ' return False rather than throwing.
        Try
            If Not Directory.Exists(path) Then
                Directory.CreateDirectory(path)
            End If

            Return True
        Catch e As Exception
            Dim errorMessage As String = String.Format("{0}", e.Message)
            DevLog.Write("UtilDirecoty(Extend).MakeFolder()", errorMessage)

            Return False
        End Try

    End Function
    ''' <summary>
    'This function will delete a directoy based on paramter.
    ''' </summary>
    ''' <param name=the path of directoy "path"></param>
    ''' <returns>boolean</returns>
    ''' <remarks></remarks>
    Public Shared Function DeleteFolder(ByVal path As String) As Boolean
        ' Deletes the folder and everything in it when present. Errors are only logged.
        Try
            If Directory.Exists(path) Then
                Directory.Delete(path, True)
            End If
        Catch e As Exception
            Dim errorMessage As String = String.Format("{0}", e.Message)
            DevLog.Write("UtilDirecoty(Extend).DeleteFolder()", errorMessage)
        End Try

    End Function

#End Region

#Region "Create, Add Files and Repair Directory Page"

    ''' <summary>
    ''' Passes no default page, so a new page is always created.
    ''' </summary>
    Public Shared Function CreateDirectoryPage(ByVal parentid As Integer, ByVal directoryname As String) As Obj
        Return CreateDirectoryPage(parentid, directoryname, Nothing)
    End Function

    ''' <summary>
    ''' Creates a directory page under parentId. It copies defaultPage when that is a page;
    ''' otherwise it creates a page typed "2" with flexible paths. It then fills in the file name,
    ''' paths and folder, sets the names and starts the "create" workflow. A name with a dot-only
    ''' segment returns an empty Obj, and no existing sibling is checked for.
    ''' </summary>
    Public Shared Function CreateDirectoryPage(ByVal parentId As Integer, ByVal directoryName As String, ByVal defaultPage As Obj) As Obj
        If HasRelativeSegment(directoryName) Then
            Return New Obj
        End If

        Dim currentParent As New Obj(parentId)
        Dim createdPage As New Obj
        Dim createdPageId As Integer = 0
        Dim directoryPageName As String = ReplaceCharacter(directoryName, False).Trim()

        Dim isNeedCreate As Boolean = True
        If Not defaultPage Is Nothing Then
            If defaultPage.ClassId = UtilCommon._PAGE_OBJECT_CLASS_ID Then
                isNeedCreate = False
            End If
        End If

        If isNeedCreate Then
            createdPageId = ObjAdmin.CreateCUObject((UtilCommon._PAGE_OBJECT_CLASS_ID), directoryName, parentId)

            ' Load the created directory.
            createdPage.Load(createdPageId)

            createdPage.Properties("pageasfiledirectory").Value = "2" 'the type of the page will be a directory page

            'filepath from template page
            createdPage.Properties("filepathflexible").Value = "1"

            'filetemplatepath 
            createdPage.Properties("filetemplatepathflexible").Value = "1"

            ' Paths derive from the parent, e.g. parent "/docs/" and "2020" give "/docs/2020/".
            createdPage.Properties("filepath").Value = ("/" & currentParent.Properties("filepath").Value & directoryName & "/").Replace("//", "/")
            createdPage.Properties("filetemplatepath").Value = ("/" & currentParent.Properties("filetemplatepath").Value & directoryName & "/").Replace("//", "/")
        Else
            ' A copied page takes the default's FileName pattern, which the next step fills in.
            createdPage = defaultPage.Copy(parentId)
            createdPage.Properties("FileName").Value = defaultPage.Properties("FileName").Value
        End If

        ' An empty FileName gives "<name>.aspx". A pattern gets the name as prefix and its "[id]"
        ' replaced by the new id, so "_[id].aspx" with id 42 gives "ueber_uns_42.aspx".
        If createdPage.Properties("FileName").Value.Trim.Length = 0 Then
            createdPage.Properties("FileName").Value = directoryPageName & ".aspx"
        Else
            createdPage.Properties("FileName").Value = directoryPageName & createdPage.Properties("FileName").Value.Replace("[id]", createdPage.Id.ToString())
        End If

        ' Runs for copied pages too, so a flexible default is re-based on the new parent. For
        ' pages created above it writes the same values again.
        If createdPage.Properties("FilePathFlexible").Value.ToLower.Equals("1") Then
            createdPage.Properties("FilePath").Value = ("/" & currentParent.Properties("FilePath").Value & directoryName & "/").Replace("//", "/")
        End If

        If createdPage.Properties("FileTemplatePathFlexible").Value.ToLower.Equals("1") Then
            createdPage.Properties("FileTemplatePath").Value = ("/" & currentParent.Properties("FileTemplatePath").Value & directoryName & "/").Replace("//", "/")
        End If

        ' A failure to create the folder is only logged by MakeFolder; the page is kept.
        MakeFolder(HttpContext.Current.Server.MapPath(createdPage.Properties("filetemplatepath").Value))

        ' The names are set after any copy, so they replace the default page's names.
        createdPage.ObjName = directoryName
        createdPage.Properties("caption").Value = directoryName
        createdPage.Properties(UtilCommon.DIRECTORY_PAGE_DIRECTORY_NAME_PROPERTY).Value = directoryName

        ExecuteWorkflow(createdPage, "create")
        Return createdPage
    End Function
    'Repair file part,create file part directoy and only keep one 
    Public Shared Sub RepairDirectoryPage(ByVal directoryPage As Obj)
        ' Uses the page's own FileDefaultPart setting, if any, as the part to copy.
        RepairDirectoryPage(directoryPage, GetDefaultPart(directoryPage))
    End Sub
    ''' <summary>
    ''' Makes sure the page has an "inhalt" container of part-file type and a file part below it,
    ''' then syncs that part's first file with the page's paths.
    ''' </summary>
    Public Shared Sub RepairDirectoryPage(ByVal directoryPage As Obj, ByRef defaultPart As Obj)
        'create file directory (inhalt)
        Dim partContainer As New Container()
        For Each containerItem As Obj In directoryPage.Containers
            If containerItem.Properties("ContainerType").Value.Equals("1") Then
                partContainer.Load(containerItem.Id)
                Exit For
            End If
        Next


        ' An Id of 1 or less is taken as "no container found", so a new "inhalt" container is
        ' created and typed.
        If partContainer.Id <= 1 Then
            Dim partContainerId As Integer = ObjAdmin.CreateCUObject(CUClass.Container, "inhalt", directoryPage.Id)
            partContainer.Load(partContainerId)
            partContainer.Properties(UtilCommon.CONTAINER_TYPE_PROPERTY).Value = UtilCommon._CONTAINER_TYPE_PART_FILE_CONTAINER
        End If

        'create file part
        Dim partFileContainer As Obj = getPartFileContainer(directoryPage)
        If (partFileContainer Is Nothing) Then


            Dim defaultPartIsExist As Boolean = False
            If Not defaultPart Is Nothing Then
                If defaultPart.Id > 1 Then
                    defaultPartIsExist = True
                End If
            End If

            ' A default part with Id above 1 is copied. Otherwise a fresh part is built from the
            ' page's own paths.
            If defaultPartIsExist = True Then
                partFileContainer = defaultPart.Copy(partContainer.Id)
            Else
                partFileContainer = UtilDirectory.CreateDefaultPart(partContainer, directoryPage.Properties("filepath").Value, directoryPage.Properties("filetemplatepath").Value)
            End If

        End If

        RepairPartFile(partFileContainer, directoryPage)
    End Sub
    ''' <summary>
    ''' Updates only the first entry's file, and stops at once when that entry holds no file.
    ''' </summary>
    Private Shared Sub RepairPartFile(ByVal partFile As Obj, ByVal directoryPage As Obj)
        For Each contentSetPart As Obj In partFile.ObjectSets
            For Each objPart As Obj In contentSetPart.Objects
                If Not (objPart.GetChildObjects(CUClass.File).Count > 0) Then
                    Return
                End If

                Dim objFile As Obj = objPart.Files(1)

                If objFile.Properties("PathSetting").Value.Equals("1") Then
                    objFile.Properties("path").Value = directoryPage.Properties("filepath").Value
                End If

                If (objFile.Properties("TemplatepathSetting").Value.Equals("1")) Then
                    objFile.Properties("templatepath").Value = directoryPage.Properties("filetemplatepath").Value
                End If
                Return
            Next
        Next
    End Sub

    ' Auto transplian
    Public Shared Sub CopyPathTemplatePathToFileObj(ByVal page As Page)
        '<summary>
        ' run this function to copy path and template path to fileObject
        ' only run when transplian data
        '</summary>
        ' 1. Return if page property path and template path is empty
        ' 2. Don't change path setting and template path setting
        '     2.1 Check setting
        'Return if setting = 0

        Dim myTemplatePath As String = page.Properties(UtilCommon.DIRECTORY_PAGE_FILE_TEMPLATE_PATH).Value
        Dim myPath As String = page.Properties(UtilCommon.DIRECTORY_PAGE_FILE_PATH).Value
        '<summary>
        ' check is container_type =1 or not
        If (Not page.Properties(UtilCommon.DIRECTORY_PAGE_DIRECTORY_AS_FILE_PROPERTY).Value = "1" AndAlso _
            Not page.Properties(UtilCommon.DIRECTORY_PAGE_DIRECTORY_AS_FILE_PROPERTY).Value = "2") Then
            Return
        End If
        '<summary>
        ' return if path and template path is nothing
        If myPath = "" AndAlso myTemplatePath = "" Then
            Return
        End If

        Dim tmpObjId As Integer
        Dim tmpCont As Container

        ' Each part child is resolved to its master object through getMasterId, and that
        ' container's files receive the page's paths according to their setting flags.
        For Each tmpPart As Obj In page.GetChildObjects(UtilCommon._PART_OBJECT_CLASS_ID, False)

            tmpObjId = ObjAdmin.getMasterId(tmpPart.Id)
            tmpCont = New Container(tmpObjId)

            ' Set path and template path of File Objects in Container = "create a new child" with value of Partfile Container which is Uebergeordneter Inhalt
            For Each fileObj As Obj In tmpCont.GetChildObjects(UtilCommon._FILE_OBJECT_CLASS_ID, False)

                If fileObj.Properties("PathSetting").Value = "1" Then
                    fileObj.Properties("Path").Value = myPath
                End If

                If fileObj.Properties("TemplatepathSetting").Value = "1" Then
                    fileObj.Properties("TemplatePath").Value = myTemplatePath
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' For each direct part child, every child container has its files deleted first, with their
    ''' _CUB_FILES links, and is then deleted itself.
    ''' </summary>
    Public Shared Sub ClearDirectoryFiles(ByVal pageObject As Page)
        For Each partContainer As Obj In pageObject.GetDirectChildObjects(UtilCommon._PART_OBJECT_CLASS_ID)
            For Each childContainer As Container In partContainer.Containers
                DeleteChildrenFileObjects(childContainer)
                childContainer.Delete()
            Next
        Next
    End Sub

    'Add file to directory page
    Public Shared Sub AddFileToDirectoryPage(ByVal uploadedFile As HttpPostedFile, ByVal directoryPage As Obj)
        ' No existing file is given, so the upload becomes a new entry.
        AddFileToDirectoryPage(uploadedFile, directoryPage, Nothing)
    End Sub

    Public Shared Sub AddFileToDirectoryPage(ByVal uploadedFile As HttpPostedFile, ByVal directoryPage As Obj, ByVal existFile As File)
        ' Keeps the default of removing the old disk file when a replacement has a different name.
        AddFileToDirectoryPage(uploadedFile, directoryPage, existFile, False)
    End Sub
    ''' <summary>
    ''' Saves an uploaded file into a directory page's folder and records it as a file object,
    ''' either in a new entry or by replacing existFile. A missing page, a page with
    ''' PageAsFileDirectory "1" and a missing upload are ignored.
    ''' </summary>
    Public Shared Sub AddFileToDirectoryPage(ByVal uploadedFile As HttpPostedFile, ByVal directoryPage As Obj, ByVal existFile As File, ByVal isKeepOldPhysicalFile As Boolean)

        If directoryPage Is Nothing OrElse directoryPage.Id <= 0 Then
            Return
        End If

        If (directoryPage.Properties("PageAsFileDirectory").Value.Equals("1")) Then
            Return
        End If

        If uploadedFile Is Nothing Then
            Return
        End If

        Dim newEntry As New Obj
        Dim newFile As New Obj
        Dim oldEntryFile As Objects
        ' The page's store mode decides whether the saved disk copy is moved into DocumentStore.
        ' When replacing, the existing file's own mode overrides it below.
        Dim isStoreOnDB As Boolean = directoryPage.FileStore.Equals(FileStoreStatus.Database)

        'check file store
        Dim defaultFileObject As Obj = getPartFileContainer(directoryPage)

        ' Without a file part nothing is saved and no error is raised.
        If Not (defaultFileObject Is Nothing) Then
            ' New entries go into the first object set of the file part, and its first existing
            ' file supplies the folder.
            Dim newListEntry = defaultFileObject.ObjectSets.Item(1)
            'save file entry to  database, and save file to the server.
            oldEntryFile = newListEntry.GetDirectChildObjects(UtilCommon._FILE_OBJECT_CLASS_ID)
            ' UrlDecode followed by GetFileName keeps only the name, so an upload named
            ' "C:\docs\a.pdf" is stored as "a.pdf".
            Dim fileName As String = System.IO.Path.GetFileName(HttpUtility.UrlDecode(uploadedFile.FileName))
            Try

                ' Create a new entry and get the child object file for it.
                Dim filePath As String = String.Empty

                ' Outside a request the folder is built from the webpath setting instead of
                ' MapPath.
                If (HttpContext.Current IsNot Nothing) Then
                    filePath = HttpContext.Current.Server.MapPath(oldEntryFile(1).Properties("templatepath").Value)
                Else
                    filePath = System.IO.Path.Combine(Utility.GetSettingValue("webpath").TrimEnd("\".ToCharArray), oldEntryFile(1).Properties("templatepath").Value.Replace("/", "\").Trim("\".ToCharArray))
                End If

                MakeFolder(filePath)

                ' save the file
                uploadedFile.SaveAs(System.IO.Path.Combine(filePath, fileName))
                ' The file is written to disk before any record changes, and is reopened here to
                ' read its size and extension.
                Dim savedFile As FileInfo = New FileInfo(System.IO.Path.Combine(filePath, fileName))


                Dim oldFileName As String = String.Empty
                If existFile Is Nothing Then
                    newEntry = newListEntry.AddEntry
                    newFile = newEntry.GetChildObjects(UtilCommon._FILE_OBJECT_CLASS_ID)(1)
                Else
                    oldFileName = existFile.FileName
                    isStoreOnDB = existFile.FileStore.Equals(FileStoreStatus.Database)
                    newFile = existFile
                End If


                If newFile.Properties("PathSetting").Value.Equals("1") Then
                    newFile.Properties("path").Value = directoryPage.Properties("filepath").Value
                End If


                If (newFile.Properties("TemplatepathSetting").Value.Equals("1")) Then
                    newFile.Properties("templatepath").Value = directoryPage.Properties("filetemplatepath").Value
                End If

                newFile.Properties("filename").Value = fileName
                newFile.Properties("Filetype").Value = savedFile.Extension.Replace(".", "")
                ' Size is stored in thousands of bytes with two decimals, e.g. 2500 bytes gives
                ' "2.50", formatted with the current culture.
                newFile.Properties("Size").Value = (savedFile.Length / 1000.0).ToString("f2")
                newFile.Properties("Date").Value = DateTime.Now.ToString
                newFile.Properties("Author").Value = Identity.IdentityName
                newFile.Properties("FileStore").Value = CType(directoryPage.FileStore, Integer)

                ' In database mode the bytes go to DocumentStore and the disk copy is removed.
                If isStoreOnDB Then
                    InsertDocumentStore(savedFile, directoryPage, uploadedFile.ContentType)
                    savedFile.Delete()
                End If

                ' New files get their _CUB_FILES row through InsertCUBFile. Names ending in
                ' ".pdf", in any case, are then sent for conversion to images.
                If (existFile Is Nothing) Then
                    InsertCUBFile(newFile)
                    Dim tmpFile As New File
                    tmpFile.Load(newFile.Id)
                    If tmpFile.FileName.LastIndexOf(".pdf", StringComparison.InvariantCultureIgnoreCase) = tmpFile.FileName.Length - ".pdf".Length Then
                        ' convert pdf to images
                        UtilFile.SendPDFConvertRequest(tmpFile)
                    End If
                Else
                    ' When replacing, the _CUB_FILES row found under the old name is renamed to
                    ' the new one.
                    Dim existCubFile As New CubFile()
                    existCubFile.LoadByFilePath(existFile.Properties("TemplatePath").Value, oldFileName)
                    existCubFile.FileName = fileName 'update new file name
                    existCubFile.Update()
                    If existFile.FileName.LastIndexOf(".pdf", StringComparison.InvariantCultureIgnoreCase) = existFile.FileName.Length - ".pdf".Length Then
                        ' convert pdf to images
                        UtilFile.SendPDFConvertRequest(existFile)
                    End If

                    ' The old disk file is removed when the name changed (compared without case)
                    ' and the caller did not ask to keep it. Errors while deleting are ignored.
                    If Not fileName.Equals(oldFileName, StringComparison.OrdinalIgnoreCase) AndAlso Not isKeepOldPhysicalFile Then 'if upload new file with difference name. Then old file will be delete
                        Dim oldFilePath As String = System.IO.Path.Combine(filePath, oldFileName)
                        If System.IO.File.Exists(oldFilePath) Then
                            Try
                                System.IO.File.Delete(oldFilePath)
                            Catch
                            End Try
                        End If
                    End If
                End If

            Catch ex As Exception
                Throw ex
            End Try
        End If

    End Sub

    'get page directory from template page.
    Public Shared Function GetParentDirectoryPage(ByVal objFile As File) As Page
        ' Returns the first page ancestor whose FileTemplatePath equals the file's TemplatePath
        ' exactly. When none matches, the returned Page is not loaded.
        Dim templatePath As String = objFile.Properties("TemplatePath").Value
        Dim fileDirectoryPage As New Page
        For Each objDirectoryPage As Obj In objFile.GetParentObjects(UtilCommon._PAGE_OBJECT_CLASS_ID)
            If objDirectoryPage.Properties("FileTemplatePath").Value = templatePath Then
                fileDirectoryPage.Load(objDirectoryPage.Id)
                Exit For
            End If
        Next

        Return fileDirectoryPage
    End Function
    ''' <summary>
    ''' Reads PageAsDirectory from the first direct page parent of the file. The result is True when
    ''' there is no reader, the value is 0, or reading fails (no row, or a DBNull value that cannot
    ''' be cast). It is False only for a readable nonzero value.
    ''' </summary>
    Public Shared Function IsNormalParentPage(ByVal objFileId As Integer) As Boolean
        Dim pageAsDirectory As Integer = -1
        Dim sql As New Text.StringBuilder
        'get page's pageasdirectory
        sql.AppendFormat(" select * from GetDirectParentObjects({0},{1}) ", UtilCommon._PAGE_OBJECT_CLASS_ID, objFileId)
        Dim dataReader = Utility.getReader(sql.ToString)
        If (dataReader Is Nothing) Then Return True
        Try
            dataReader.Read()
            If dataReader("PageAsDirectory") Is Nothing Then Return True
            If CType(dataReader("PageAsDirectory"), Integer) = 0 Then Return True
            Return False
        Catch ex As Exception
        Finally
            If Not dataReader Is Nothing AndAlso Not dataReader.IsClosed Then dataReader.Close()
        End Try
        Return True
    End Function
#End Region

#Region "Create Mirror File Obj (Ultility for Directoy Page)"
#End Region


#Region "Get Network Drives"
    ''' <summary>
    ''' Lists mapped network drives through WMI Win32_NetworkConnection as "localname\|remotepath\"
    ''' strings, e.g. "Z:\|\\host\share\".
    ''' </summary>
    Public Shared Function GetNetWorkDrives() As List(Of String)

        Dim result As New List(Of String)

        Dim search = New ManagementObjectSearcher("SELECT localname, remotepath FROM Win32_NetworkConnection")
        Dim col = search.Get
        For Each rs As ManagementObject In col
            result.Add(rs("localname").ToString() & "\|" & rs("remotepath").ToString() & "\")
        Next

        Return result

    End Function
#End Region

    ''' <summary>
    ''' build directory structure from IIS virtual directory 
    ''' </summary>
    ''' <param name="serverName"></param>
    ''' <param name="rootVirtualFolder"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetIISStructure(ByVal serverName As String, _
                                           ByVal siteId As String, _
                                           ByVal rootVirtualFolder As String) As List(Of DirectoryVO)
        Dim result As New List(Of DirectoryVO)

        Dim myDirectory = New System.DirectoryServices.DirectoryEntry("IIS://" & _
                       serverName & "/W3SVC/" & siteId & "/ROOT/" & rootVirtualFolder)

        For Each childEntry As DirectoryEntry In myDirectory.Children
            Dim childDirectory As New DirectoryVO()
            childDirectory.DirectoryName = childEntry.Name

            If childEntry.SchemaClassName.Equals("IIsWebVirtualDir", StringComparison.OrdinalIgnoreCase) Then
                If (Not (childEntry.Properties("path").Value Is Nothing)) Then
                    childDirectory.DirectoryPath = childEntry.Properties("path").Value.ToString()
                End If

                result.Add(childDirectory)
            ElseIf childEntry.SchemaClassName.Equals("IIsWebDirectory", StringComparison.OrdinalIgnoreCase) Then
                Dim childResult As New List(Of DirectoryVO)
                childResult = GetIISStructure(serverName, siteId, rootVirtualFolder & "/" & childEntry.Name)

                For Each childVO As DirectoryVO In childResult
                    result.Add(childVO)
                Next
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Get the Id of the website
    ''' </summary>
    ''' <param name="serverName"></param>
    ''' <param name="websiteName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetWebSiteId(ByVal serverName As String, ByVal websiteName As String) As Integer
        ' "localhost" or the server's own name map to site 1 without a lookup. Otherwise the site
        ' whose ServerComment matches websiteName, ignoring case, supplies its numeric entry name
        ' as the id, with 1 as the fallback.
        Dim websiteId As Integer = 1
        If (websiteName.Equals("localhost", StringComparison.OrdinalIgnoreCase) Or _
            websiteName.Equals(serverName, StringComparison.OrdinalIgnoreCase)) Then
            Return websiteId
        End If

        Dim myDirectory = New System.DirectoryServices.DirectoryEntry(String.Format("IIS://{0}/w3svc", serverName))

        For Each childEntry As DirectoryEntry In myDirectory.Children
            If (Not childEntry.Properties("ServerComment") Is Nothing) Then
                If (Not (childEntry.Properties("ServerComment").Value Is Nothing)) Then
                    If (childEntry.Properties("ServerComment").Value.ToString().Equals(websiteName, StringComparison.OrdinalIgnoreCase)) Then
                        If Not Int32.TryParse(childEntry.Name, websiteId) Then
                            websiteId = 1
                        End If
                        Exit For
                    End If
                End If
            End If
        Next

        Return websiteId
    End Function
    ''' <summary>
    ''' Starts the workflow bound to eventName on the object when one is assigned (Id above 0). The
    ''' "create" calls in this class come after the page's names and paths are set.
    ''' </summary>
    Public Shared Sub ExecuteWorkflow(ByVal cuObj As Obj, ByVal eventName As String)

        'Workflow event for obj.
        If cuObj.Events.Item(eventName).Workflow.Id > 0 Then
            cuObj.Events.Item(eventName).Workflow.Start()
        End If
    End Sub

    Public Shared Function getExistingFile(ByVal filename As String, ByVal pageObj As Obj) As File
        ' Searches only the first object set of the file part. Each entry is compared by the name
        ' of its first file, ignoring case.
        Dim filePartContainer As Obj = getPartFileContainer(pageObj)

        'file part.
        If filePartContainer Is Nothing Then
            Return Nothing
        End If

        For Each fileSet As Obj In filePartContainer.ObjectSets
            For Each fileObject As Obj In fileSet.Objects
                If fileObject.Files.Count > 0 Then
                    If (fileObject.Files.Item(1).Properties("filename").Value.ToLower().Equals(filename.ToLower())) Then
                        Return fileObject.Files.Item(1)
                    End If
                End If
            Next

            Return Nothing
        Next

        Return Nothing
    End Function
    Public Shared Function getExistingFile(ByVal filename As String, ByVal cuList As ObjectSet) As File

        ' Same name search, ignoring case, over every entry of the given list.
        For Each fileObject As Obj In cuList.Objects
            If fileObject.Files.Count > 0 Then
                If (fileObject.Files(1).Properties("filename").Value.ToLower.Equals(filename.ToLower())) Then
                    Return fileObject.Files(1)
                End If
            End If
        Next

        Return Nothing
    End Function
#End Region


End Class
