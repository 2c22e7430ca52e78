Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient


''' <summary>
''' Class to load Files with a certain path from Database
''' </summary>
''' <remarks>Should be in Utility</remarks>
Public Class DBFiles
    Inherits List(Of DBFile)
#Region "Property Section"

    ''' <summary>
    ''' Only the parameterless Load reads this; the overloads that take file paths ignore it, so set
    ''' it before calling Load().
    ''' </summary>
    Private mPath As String
    Public Property Path() As String
        Get
            Return mPath
        End Get
        Set(ByVal value As String)
            mPath = value
        End Set
    End Property

    Private mDeleted As Boolean = False
    Public Property Deleted() As Boolean
        Get
            Return mDeleted
        End Get
        Set(ByVal value As Boolean)
            mDeleted = value
        End Set
    End Property

#End Region
#Region "Function Section"


    ''' <summary>
    ''' Permanently removes every documentstore row marked deleted='1' (the rows LoadDeleted lists).
    ''' It is Shared and touches no list state, so entries already loaded into any DBFiles instance
    ''' stay in memory.
    ''' </summary>
    Public Shared Sub DeleteTrash()
        Dim Content As String
        Content = "delete from documentstore where deleted='1'"
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, Content)
    End Sub

    ''' <summary>
    ''' Appends, without clearing first, every row marked deleted='1' regardless of path. Calling it
    ''' twice on the same instance therefore adds each file twice.
    ''' </summary>
    Public Sub LoadDeleted()
        Dim r As SqlDataReader
        Dim Content As String

        Content = "select id, accesscounter, path, filename, deleted, size, contenttype, filetype, creationdate from documentstore where deleted='1'"
        r = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, Content)

        Try
        Dim mFile As DBFile
        ' A fresh DBFile is created after each Add so the next row is filled into a new object and
        ' each list entry keeps its own row's values.
        mFile = New DBFile()
        While (r.Read())
            mFile.ID = r("id")
            mFile.Counter = r("accesscounter")
            mFile.Path = r("path")
            mFile.Filename = r("filename")
            mFile.Deleted = r("deleted")
            mFile.Size = r("size")
            mFile.Filetype = r("filetype")
            mFile.CreationDate = r("creationdate")
            mFile.ContentType = r("contenttype")
            Me.Add(mFile)
            mFile = New DBFile()
        End While

        Finally
            ' Closing in Finally releases the reader even when a column conversion throws partway
            ' through the rows.
            r.Close()
        End Try
    End Sub


    ''' <summary>
    ''' Filters on the Path and Deleted properties, which must be set beforehand, and orders by
    ''' filename. Results are appended to whatever the list already holds.
    ''' </summary>
    Public Sub Load()
        Dim r As SqlDataReader
        Dim p(1) As SqlParameter
        Dim Content As String

        p(0) = New SqlParameter("@path", mPath)
        p(1) = New SqlParameter("@deleted", mDeleted)
        Content = "select id, accesscounter, path, filename, deleted, size, contenttype, filetype, creationdate from documentstore where path=@path and deleted=@deleted order by filename ASC"
        r = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, Content, p)

        Try
        Dim mFile As DBFile
        mFile = New DBFile()
        While (r.Read())
            mFile.ID = r("id")
            mFile.Counter = r("accesscounter")
            mFile.Path = r("path")
            mFile.Filename = r("filename")
            mFile.Deleted = r("deleted")
            mFile.Size = r("size")
            mFile.Filetype = r("filetype")
            mFile.CreationDate = r("creationdate")
            mFile.ContentType = r("contenttype")
            Me.Add(mFile)
            mFile = New DBFile()
        End While

        Finally
            r.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The overloads below wrap a single path into an array and fill in an empty search or filter,
    ''' so all of them end in the four-argument array version.
    ''' </summary>
    Public Sub Load(ByVal filepath As String, ByVal sort As String)
        Dim Paths() As String = {filepath}
        Me.Load(Paths, sort, "")
    End Sub

    Public Sub Load(ByVal filepath() As String, ByVal sort As String)
        Me.Load(filepath, sort, "")
    End Sub

    Public Sub Load(ByVal filepath As String, ByVal sort As String, ByVal search As String)
        Dim Paths() As String = {filepath}
        Me.Load(Paths, sort, search)
    End Sub

    Public Sub Load(ByVal filepath() As String, ByVal sort As String, ByVal search As String)
        Me.Load(filepath, sort, search, "")
    End Sub


    Public Sub Load(ByVal filepath As String, ByVal sort As String, ByVal search As String, ByVal filterExpression As String)
        Dim Paths() As String = {filepath}
        Me.Load(Paths, sort, search, filterExpression)
    End Sub

    ''' <summary>
    ''' Builds one query from several paths and search words, all passed as parameters, and appends
    ''' matching non-deleted files. search must not be Nothing, because Split is called on it
    ''' directly. sort and filterExpression are concatenated into the SQL text as they are.
    ''' </summary>
    Public Sub Load(ByVal filepath() As String, ByVal sort As String, ByVal search As String, ByVal filterExpression As String)
        Dim r As SqlDataReader
        Dim Content As String
        Content = ""

        Dim searchArray() As String = search.Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)

        Dim searchCriterias As String = ""
        Dim pathCriterias As String = ""
        Dim queryParameters As New List(Of SqlParameter)

        For Each mFilepath As String In filepath
            If Not mFilepath Is Nothing Then
                ' Parameter names are numbered by queryParameters.Count, so Nothing entries are
                ' skipped without leaving gaps. For paths {"a", Nothing, "b"} this yields " path =
                ' @path0 OR path = @path1 OR".
                pathCriterias &= " path = @path" & queryParameters.Count & " OR"
                queryParameters.Add(New SqlParameter("@path" & queryParameters.Count, mFilepath))
            End If

        Next

        ' Strips the trailing "OR" left by the loop, so the example becomes " path = @path0 OR
        ' path = @path1 ".
        If pathCriterias.EndsWith("OR") Then
            pathCriterias = pathCriterias.Substring(0, pathCriterias.Length - 2)
        End If
        ' When no non-null path was given, this keeps the clause valid SQL and still restricts to
        ' a single fixed path value instead of dropping the path condition.
        If pathCriterias = "" Then
            pathCriterias = " path = N''"
        End If
        pathCriterias = "(" & pathCriterias & ") "


        ' Search parameters continue the same numbering after the paths, so two paths and the
        ' search "foo bar" give @search2 and @search3. Each word gets its own CONTAINS test, and
        ' the tests are ORed, so a file matching any one word qualifies.
        For Each s As String In searchArray
            searchCriterias &= " CONTAINS(fileobj, @search" & queryParameters.Count & ") OR"
            queryParameters.Add(New SqlParameter("@search" & queryParameters.Count, s))
        Next

        If searchCriterias.EndsWith("OR") Then
            searchCriterias = searchCriterias.Substring(0, searchCriterias.Length - 2)
        End If

        ' The search block, when present, is ANDed with the path block. filterExpression follows
        ' "deleted='0' " directly, so a non-empty value must itself continue the WHERE clause, for
        ' example starting with "and".
        If searchCriterias.Length > 0 Then
            Content = "select id, accesscounter, path, filename, deleted, size, contenttype, filetype, creationdate from documentstore where (" & _
            searchCriterias & ") AND " & pathCriterias & " and deleted='0' " & filterExpression
        Else
            Content = "select id, accesscounter, path, filename, deleted, size, contenttype, filetype, creationdate from documentstore where " & pathCriterias & " and deleted='0' " & filterExpression
        End If
        If sort <> "" Then
            Content &= " order by " & sort
        End If

        r = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, Content, queryParameters.ToArray())

        Try
        Dim mFile As DBFile
        mFile = New DBFile()
        While (r.Read())
            mFile.ID = r("id")
            mFile.Counter = r("accesscounter")
            mFile.Path = r("path")
            mFile.Filename = r("filename")
            mFile.Deleted = r("deleted")
            mFile.Size = r("size")
            mFile.Filetype = r("filetype")
            mFile.CreationDate = r("creationdate")
            mFile.ContentType = r("contenttype")
            Me.Add(mFile)
            mFile = New DBFile()
        End While

        Finally
            r.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Caps the result at 5000 distinct files by default.
    ''' </summary>
    Public Sub Load(ByVal filepath() As String, ByVal sort As String, ByVal contactid As Integer, ByVal language_id As Integer, ByVal search As String)
        Me.Load(filepath, sort, contactid, language_id, search, 5000)
    End Sub


    ''' <summary>
    ''' Finds files whose path equals the field-25 property of an object and whose filename equals
    ''' that object's field-20 property in the requested language. The object must be a type-1 child
    ''' of a parent that is itself the child of a type-1, status-3 relation. One file can match
    ''' several objects, and their ids are collected into FileObjects.
    ''' </summary>
    Public Sub Load(ByVal filepath() As String, ByVal sort As String, ByVal contactid As Integer, ByVal language_id As Integer, ByVal search As String, ByVal anzahl As Integer)

        Dim Content As String = ""
        Dim Searchitems As String = ""
        Dim pathCriterias As String = ""

        Dim r As SqlDataReader
        Dim Parameter(1) As SqlParameter
        Dim relationIDHashInt As New List(Of Integer)
        Dim searchFilter As String = ""
        Dim i As Integer = 0
        Dim queryParameters As New List(Of SqlParameter)

        For Each mFilepath As String In filepath
            If Not mFilepath Is Nothing Then
                pathCriterias &= " (templatepathProp.value = @path" & queryParameters.Count & ") OR"
                queryParameters.Add(New SqlParameter("@path" & queryParameters.Count, mFilepath))
            End If
        Next

        If pathCriterias.EndsWith("OR") Then
            pathCriterias = pathCriterias.Substring(0, pathCriterias.Length - 2)
        End If

        If pathCriterias = "" Then
            pathCriterias &= " (templatepathProp.value = N'')"
        End If


        If search <> "" Then
            ' Unlike the overload above, the whole search string becomes one double-quoted term
            ' with its inner quotes removed. For example, annual "report" becomes "annual report",
            ' which CONTAINS treats as a single phrase.
            searchFilter = " and CONTAINS(fileobj, @search)"
            queryParameters.Add(New SqlParameter("@search", """" & search.Replace("""", "") & """"))
        End If


        Content = "  SELECT  DocumentStore.id, DocumentStore.filename, DocumentStore.accesscounter, DocumentStore.path, DocumentStore.deleted, DocumentStore.size, "
        Content &= " DocumentStore.filetype, DocumentStore.CreationDate, DocumentStore.contenttype, templatepathProp.obj_id"
        Content &= " FROM         DocumentStore INNER JOIN"
        Content &= " OBJ_PROP_VALUE AS templatepathProp ON DocumentStore.path = templatepathProp.value INNER JOIN"
        Content &= " OBJ_RELATIONS ON templatepathProp.obj_id = OBJ_RELATIONS.child_obj_id INNER JOIN"
        Content &= " OBJ_PROP_VALUE ON DocumentStore.filename = OBJ_PROP_VALUE.value AND templatepathProp.obj_id = OBJ_PROP_VALUE.obj_id INNER JOIN"
        Content &= " OBJ_RELATIONS AS OBJ_RELATIONS_1 ON OBJ_RELATIONS.parent_obj_id = OBJ_RELATIONS_1.child_obj_id"
        Content &= " WHERE     (" & pathCriterias & ") AND (templatepathProp.obj_prop_field_id = 25) AND (OBJ_RELATIONS.type = 1) AND "

        ' The category test is only added for a positive contactid. The @contactid parameter is
        ' still supplied below either way.
        If contactid > 0 Then
            Content &= " (dbo.CategoriesMatch(OBJ_RELATIONS.parent_obj_id, @contactid) > 0) AND "
        End If
        Content &= "  (OBJ_PROP_VALUE.language_id = @languageid) AND "

        Content &= " (OBJ_PROP_VALUE.obj_prop_field_id = 20) AND (OBJ_RELATIONS_1.type = 1) AND (OBJ_RELATIONS_1.status = 3) " & searchFilter

        If sort <> "" Then
            Content &= " ORDER BY " & sort
        End If

        ' Both parameters are always appended after any path and search parameters. SQL Server
        ' matches them by name, so their position does not matter.
        Parameter(0) = New SqlParameter("@languageid", SqlDbType.Int)
        Parameter(0).Value = language_id
        Parameter(1) = New SqlParameter("@contactid", SqlDbType.Int)
        Parameter(1).Value = contactid
        queryParameters.AddRange(Parameter)

        r = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, Content, queryParameters.ToArray())

        Try
        ' The joins give one row per matching object, so the same file id can arrive several
        ' times. The first row builds the DBFile, and later rows only add their obj_id to it.
        While r.Read()

            Dim fileID As Integer = CInt(r("id"))
            If relationIDHashInt.Contains(fileID) = False Then

                Dim mFile As New DBFile

                mFile.ID = fileID
                mFile.Counter = r("accesscounter")
                mFile.Path = r("path")
                mFile.Filename = r("filename")
                mFile.Deleted = r("deleted")
                mFile.Size = r("size")
                mFile.Filetype = r("filetype")
                mFile.CreationDate = r("creationdate")
                mFile.ContentType = r("contenttype")

                Dim mFiles As New Files
                Dim mFileID As New File

                ' The object id is stored both as the key text and as the integer value.
                mFiles.Add(r("obj_id").ToString(), CInt(r("obj_id")))
                mFile.FileObjects = mFiles

                relationIDHashInt.Add(fileID)
                Me.Add(mFile)

                i += 1
                ' anzahl counts distinct files, and the loop stops right after the anzahl-th one,
                ' so later rows are not read. A zero or negative anzahl never equals i and leaves
                ' the result uncapped.
                If i = anzahl Then
                    Exit While
                End If
            Else
                ' New files are appended in the same order as relationIDHashInt, so their list
                ' position is the count before this call plus the hash index. For example, with 3
                ' prior items and new ids {7, 9}, Count=5, and id 9 maps to 5-2+1=4.
                Dim mFile As DBFile = Item(Count - relationIDHashInt.Count + relationIDHashInt.IndexOf(fileID))
                mFile.FileObjects.Add(r("obj_id").ToString(), CInt(r("obj_id")))
            End If
        End While
        Finally
            r.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Gets a Top X Downloads
    ''' </summary>
    Public Sub LoadTop(ByVal filepath() As String, ByVal sort As String, ByVal contactid As Integer, ByVal language_id As Integer, ByVal search As String, ByVal anzahl As Integer)

        Dim Content As String = ""
        Dim Searchitems As String = ""
        Dim pathCriterias As String = ""

        Dim r As SqlDataReader
        Dim Parameter(1) As SqlParameter
        Dim relationIDHashInt As New List(Of Integer)
        Dim searchFilter As String = ""
        Dim i As Integer = 0
        Dim queryParameters As New List(Of SqlParameter)

        For Each mFilepath As String In filepath
            If Not mFilepath Is Nothing Then
                pathCriterias &= " (templatepathProp.value = @path" & queryParameters.Count & ") OR"
                queryParameters.Add(New SqlParameter("@path" & queryParameters.Count, mFilepath))
            End If
        Next

        If pathCriterias.EndsWith("OR") Then
            pathCriterias = pathCriterias.Substring(0, pathCriterias.Length - 2)
        End If

        If pathCriterias = "" Then
            pathCriterias &= " (templatepathProp.value = N'')"
        End If


        If search <> "" Then
            searchFilter = " and CONTAINS(fileobj, @search)"
            queryParameters.Add(New SqlParameter("@search", """" & search.Replace("""", "") & """"))
        End If


        ' CategoriesMatch counts topics checked for both the parent object and the contact.
        ' valid_relations_id is the first qualifying type-1, status-3 relation id, or 0 when there
        ' is none. TOP limits rows rather than distinct files, so repeated files can leave fewer
        ' than anzahl entries. sort is applied to the outer query, so it must name columns of tmp.
        Content = ";WITH tmp AS ( 
                 SELECT DocumentStore.id, 
                        DocumentStore.filename, 
                        DocumentStore.accesscounter, 
                        DocumentStore.path, 
                        DocumentStore.deleted, 
                        DocumentStore.size, 
                        DocumentStore.filetype, 
                        DocumentStore.CreationDate, 
                        DocumentStore.contenttype, 
                        templatepathProp.obj_id, 
                        ( 
                            SELECT COUNT(NL_OBJ_CATEGORIES_TOPICS.fk_categories_topics_id) AS  
                                   matchingTopics 
                            FROM   NL_OBJ_CATEGORIES_TOPICS 
                                   INNER JOIN NL_CONTACT_CATEGORIES_TOPICS 
                                        ON  NL_CONTACT_CATEGORIES_TOPICS.fk_categories_topics_id =  
                                            NL_OBJ_CATEGORIES_TOPICS.fk_categories_topics_id 
                                        AND NL_OBJ_CATEGORIES_TOPICS.checked = 1 
                                        AND NL_CONTACT_CATEGORIES_TOPICS.checked = 1 
                                        AND fk_obj_id = OBJ_RELATIONS.parent_obj_id 
                                        AND fk_contact_id = @contactID 
                        ) AS CategoriesMatch, 
                        ISNULL( 
                            ( 
                                SELECT TOP 1 obj_relations_id 
                                FROM   OBJ_RELATIONS AS OBJ_RELATIONS_1 
                                WHERE  OBJ_RELATIONS.parent_obj_id = OBJ_RELATIONS_1.child_obj_id 
                                       AND (OBJ_RELATIONS_1.type = 1) 
                                       AND (OBJ_RELATIONS_1.status = 3) 
                            ),0) AS valid_relations_id 
                 FROM   DocumentStore 
                        INNER JOIN OBJ_PROP_VALUE AS templatepathProp 
                             ON  DocumentStore.path = templatepathProp.value 
                        INNER JOIN OBJ_RELATIONS 
                             ON  templatepathProp.obj_id = OBJ_RELATIONS.child_obj_id 
                        INNER JOIN OBJ_PROP_VALUE 
                             ON  DocumentStore.filename = OBJ_PROP_VALUE.value 
                             AND templatepathProp.obj_id = OBJ_PROP_VALUE.obj_id 
                             AND (OBJ_PROP_VALUE.language_id = @languageid) 
                 WHERE  (" & pathCriterias & ")
                        AND (templatepathProp.obj_prop_field_id = 25) 
                        AND (OBJ_RELATIONS.type = 1) 
                        AND (OBJ_PROP_VALUE.obj_prop_field_id = 20) " & searchFilter & "
             ) 
SELECT TOP " & anzahl.ToString & " * 
FROM   tmp 
WHERE  valid_relations_id > 0 "

        ' With contactid of 0 or less, CategoriesMatch is still computed for @contactID, but it is
        ' not used to filter. The tab and newline only format the SQL text.
        If contactid > 0 Then
            Content &= vbTab & "AND CategoriesMatch > 0 " & vbNewLine
        End If

        If sort <> "" Then
            Content &= " ORDER BY " & sort
        End If

        Parameter(0) = New SqlParameter("@languageid", SqlDbType.Int)
        Parameter(0).Value = language_id
        Parameter(1) = New SqlParameter("@contactid", SqlDbType.Int)
        Parameter(1).Value = contactid
        queryParameters.AddRange(Parameter)

        r = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, Content, queryParameters.ToArray())

        Try
        While r.Read()

            ' Same grouping as in Load: the first row for a file id creates the entry, and
            ' repeated rows add their obj_id to that file's FileObjects.
            Dim fileID As Integer = CInt(r("id"))
            If relationIDHashInt.Contains(fileID) = False Then

                Dim mFile As New DBFile

                mFile.ID = fileID
                mFile.Counter = r("accesscounter")
                mFile.Path = r("path")
                mFile.Filename = r("filename")
                mFile.Deleted = r("deleted")
                mFile.Size = r("size")
                mFile.Filetype = r("filetype")
                mFile.CreationDate = r("creationdate")
                mFile.ContentType = r("contenttype")

                Dim mFiles As New Files
                Dim mFileID As New File

                mFiles.Add(r("obj_id").ToString(), CInt(r("obj_id")))
                mFile.FileObjects = mFiles

                relationIDHashInt.Add(fileID)
                Me.Add(mFile)

                i += 1
                ' Stops once anzahl distinct files have been added, even if the TOP query returned
                ' more rows for files already in the list.
                If i = anzahl Then
                    Exit While
                End If
            Else
                ' Finds the earlier entry by the same position arithmetic as in Load: prior count
                ' plus the id's index in relationIDHashInt.
                Dim mFile As DBFile = Item(Count - relationIDHashInt.Count + relationIDHashInt.IndexOf(fileID))
                mFile.FileObjects.Add(r("obj_id").ToString(), CInt(r("obj_id")))
            End If
        End While
        Finally
            r.Close()
        End Try


    End Sub
#End Region
End Class
