Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient

''' <summary>
''' Holds a list of FileCategory rows read from FILECATEGORIES and from their path assignments in
''' FILECATEGORIES_CATEGORIES. ShowAll, OnlyUsedCategories, Mandatory and Filename are settings that
''' must be set before calling the loaders that read them. Every loader appends rows with Add and
''' never clears the list, so repeated calls add the same rows again. The shared getsql and GetFiles
''' reuse the search overload of Load to turn free-text words into a query over assigned paths. In
''' that query the search words widen the match, while every category found for andSearch must be
''' present on a path. EscapeSql doubles the quotes in the names and the template path pasted into
''' that text.
''' </summary>
Public Class FileCategories
    Inherits List(Of FileCategory)

    Private mShowAll As Boolean
    Private mOnlyUsedCategories As Boolean
    Private mMandatory As String = ""
    ''' <summary>
    ''' Path key matched against FILECATEGORIES_CATEGORIES.path by LoadFileCategories; Nothing is
    ''' sent as an empty string.
    ''' </summary>
    Private mFilename As String
    ''' <summary>
    ''' alle Filecategories werdne angezeigt; Default ist false d.h. es werden nur Kategories mit Status 1 geladen
    ''' </summary>
    ''' <param name="Value"></param>
    Public Property ShowAll() As Boolean
        Get
            Return mShowAll
        End Get
        Set(ByVal Value As Boolean)
            mShowAll = Value
        End Set
    End Property
    ''' <summary>
    ''' alle Dateien die einer Datei zugewiesen sind werden geladen
    ''' </summary>
    ''' <param name="Value"></param>
    Public Property OnlyUsedCategories() As Boolean
        Get
            Return mOnlyUsedCategories
        End Get
        Set(ByVal Value As Boolean)
            mOnlyUsedCategories = Value
        End Set
    End Property

    Public Property Mandatory() As String
        Get
            Return mMandatory
        End Get
        Set(ByVal Value As String)
            mMandatory = Value
        End Set
    End Property

    Public Property Filename() As String
        Get
            Return mFilename
        End Get
        Set(ByVal Value As String)
            mFilename = Value
        End Set
    End Property

    ''' <summary>
    ''' Alle Filecategorien die der Status 1 aufweisen und nicht fest zugewiesen sind werden geladen
    ''' </summary>
    Public Sub Load()

        Dim lReader As SqlDataReader
        Dim lSQL As String = ""
        ' The clause starts as "where " and is trimmed afterwards. ShowAll False with Mandatory ""
        ' gives "where  status=1 ", and with Mandatory "1" gives "where  status=1 And Mandatory =
        ' @mandatory". ShowAll True with Mandatory "" leaves nothing.
        Dim lWhereClause As String = "where "
        Dim lParams As New List(Of SqlParameter)
        If mOnlyUsedCategories = True Then
            ' Only categories with at least one path assignment are returned; distinct collapses
            ' the join's one row per assignment, since all selected columns come from
            ' FILECATEGORIES.
            lSQL = "SELECT distinct(category_id), category_name, status, type, mandatory FROM FILECATEGORIES inner join FILECATEGORIES_CATEGORIES on category_id = fk_category_id "

        Else
            lSQL = "SELECT * FROM FILECATEGORIES "
        End If
        If ShowAll = False Then
            lWhereClause &= " status=1 And"
        End If
        If Mandatory <> "" Then
            lWhereClause &= " Mandatory = @mandatory"
            lParams.Add(New SqlParameter("@mandatory", Mandatory))
        End If
        ' A trailing And remains only when Mandatory is empty; removing it leaves the status
        ' condition alone.
        If lWhereClause.EndsWith("And") Then
            lWhereClause = lWhereClause.Replace("And", "")
        End If
        ' Nothing was added after "where ", so the clause is dropped and all rows are read.
        If lWhereClause.EndsWith("where ") Then
            lWhereClause = lWhereClause.Replace("where ", "")
        End If

        lSQL &= lWhereClause & " order by category_name"

        lReader = SqlHelper.ExecuteReader(ConnString, CommandType.Text, lSQL, lParams.ToArray())

        While lReader.Read()
            Dim lCategory As New FileCategory

            lCategory.ID = Convert.ToInt32(lReader("category_id"))
            lCategory.Bezeichnung = Convert.ToString(lReader("category_name"))
            lCategory.Status = Convert.ToInt32(lReader("status"))
            ' Null mandatory and type columns leave the FileCategory defaults in place, so type
            ' stays 1.
            If Not IsDBNull(lReader("mandatory")) Then
                lCategory.Mandatory = Convert.ToInt32(lReader("mandatory"))
            End If
            If Not IsDBNull(lReader("type")) Then
                lCategory.Type = Convert.ToInt32(lReader("type"))
            End If

            Add(lCategory)
        End While
        lReader.Close()
    End Sub
    ''' <summary>
    ''' alle Filekategorien die mit einer Suchstring übereinstimmen
    ''' </summary>
    ''' <param name="searchstring"></param>
    Public Sub Load(ByVal searchstring As String)

        Dim lReader As SqlDataReader
        Dim lSQL As String = ""

        Dim lWhereClause As String = ""
        Dim lParams As New List(Of SqlParameter)

        If mOnlyUsedCategories = True Then
            lSQL = "SELECT distinct(category_id), category_name, status, type, mandatory FROM FILECATEGORIES inner join FILECATEGORIES_CATEGORIES on category_id = fk_category_id "

        Else
            lSQL = "SELECT * FROM FILECATEGORIES "
        End If
        ' Splits on spaces and drops empty pieces, so "Stein  Holz" gives two words. Each word
        ' gets its own numbered parameter, @word0 and @word1, because lParams.Count is read before
        ' the Add. ShowAll and Mandatory are not applied by this overload.
        Dim lSplit() As String = searchstring.Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)
        For Each Wort As String In lSplit
            lWhereClause &= " FILECATEGORIES.category_name like @word" & lParams.Count & " or"
            lParams.Add(New SqlParameter("@word" & lParams.Count, "%" & Wort & "%"))

        Next
        ' Strips the final "or". A search made only of spaces leaves the clause empty, so no where
        ' is added and every category is loaded.
        If lWhereClause.EndsWith("or") Then
            lWhereClause = lWhereClause.Substring(0, lWhereClause.Length - 2)
        End If

        If lWhereClause <> "" Then
            lWhereClause = " where (" & lWhereClause & ") "
        End If


        lReader = SqlHelper.ExecuteReader(ConnString, CommandType.Text, lSQL & lWhereClause, lParams.ToArray())
        While lReader.Read()
            Dim lCategory As New FileCategory
            lCategory.ID = Convert.ToInt32(lReader("category_id"))
            lCategory.Bezeichnung = Convert.ToString(lReader("category_name"))
            lCategory.Status = Convert.ToInt32(lReader("status"))
            If Not IsDBNull(lReader("mandatory")) Then
                lCategory.Mandatory = Convert.ToInt32(lReader("mandatory"))
            End If
            If Not IsDBNull(lReader("type")) Then
                lCategory.Type = Convert.ToInt32(lReader("type"))
            End If

            Add(lCategory)


        End While
        lReader.Close()
    End Sub

    ''' <summary>
    ''' Builds, without running it, the path query that GetFiles executes with the same logic.
    ''' Search words pick categories by partial name, and a path qualifies if it carries any of
    ''' them. AndSearch words pick a second set that a path must carry in full.
    ''' </summary>
    Public Shared Function getsql(ByVal search As String, ByVal andSearch As String, ByVal templatepath As String) As String
        Dim lArg As New List(Of String)

        Dim whereclause As String = ""
        Dim whereclauseand As String = ""
        Dim categorySQL As String = ""

        Dim lFileCategories As New FileCategories
        Dim lFoundCategories As New FileCategories
        ' Both sets come from Load(searchstring), so a word matches by substring: "Stein" finds
        ' every category whose name contains it, and each of those then counts for the andSearch
        ' set.
        lFoundCategories.Load(search)
        If andSearch.Length > 0 Then
            lFileCategories.Load(andSearch)
        End If

        ' anschliessend die gefundenen Kategorien behandeln
        For Each lcat As FileCategory In lFoundCategories
            ' Names are compared exactly here; the partial matching already happened in Load.
            whereclause &= " FILECATEGORIES.category_name = '" & EscapeSql(lcat.Bezeichnung) & "' or"
        Next
        If whereclause.EndsWith("or") Then
            whereclause = whereclause.Substring(0, whereclause.Length - 2)
        End If
        If whereclause <> "" Then
            ' The trailing "and" lets the fixed " path <> ''" condition follow directly.
            whereclause = "(" & whereclause & ") and"

        End If


        ' jetzt behandeln wird den And Teil
        For Each lcat As FileCategory In lFileCategories
            whereclauseand &= " FILECATEGORIES.category_name = '" & EscapeSql(lcat.Bezeichnung) & "' or"
        Next
        If whereclauseand.EndsWith("or") Then
            whereclauseand = whereclauseand.Substring(0, whereclauseand.Length - 2)
        End If
        If whereclauseand <> "" Then
            whereclauseand = "(" & whereclauseand & ") and"

        End If
        'Eine Suche nach Kategories in einem Pfad
        If lFileCategories.Count > 0 Then

            ' Subquery of the paths under the template path that carry every andSearch category.
            ' With an empty templatepath the like pattern is just '%'.
            categorySQL = "SELECT FILECATEGORIES_CATEGORIES.path"
            categorySQL &= " FROM   FILECATEGORIES INNER JOIN"
            categorySQL &= " FILECATEGORIES_CATEGORIES ON FILECATEGORIES.category_id = FILECATEGORIES_CATEGORIES.fk_category_id"
            categorySQL &= " WHERE  " & whereclauseand & " path <> ''"
            categorySQL &= " and path like '" & EscapeSql(templatepath) & "%'"
            categorySQL &= " group by path"
            ' The rows of a path matching any andSearch name are counted. With 2 categories found,
            ' a path holding both counts 2 and stays, while a path holding only one counts 1 and
            ' is dropped.
            categorySQL &= " Having count(path) = " & lFileCategories.Count
        ElseIf andSearch.Length > 0 Then
            ' AndSearch had words but matched no category, so 1 = 0 empties the whole result
            ' instead of dropping the condition.
            whereclause &= " 1 = 0 and"
        End If
        If lFoundCategories.Count = 0 Then
            ' No category matched the search words, so no path is returned. An empty search
            ' string, by contrast, loads all categories and so matches every assigned path.
            whereclause &= " 1 = 0 and"
        End If

        Dim lSQL As String
        lSQL = "SELECT distinct(FILECATEGORIES_CATEGORIES.path)"
        lSQL &= " FROM   FILECATEGORIES INNER JOIN"
        lSQL &= " FILECATEGORIES_CATEGORIES ON FILECATEGORIES.category_id = FILECATEGORIES_CATEGORIES.fk_category_id"
        lSQL &= " WHERE  " & whereclause & "   path <> ''"
        ' Unlike in the subquery, this filter is added only for a non-empty templatepath.
        If templatepath <> "" Then
            lSQL &= " and path like '" & EscapeSql(templatepath) & "%'"
        End If
        If categorySQL.Length > 0 Then
            lSQL &= " and path in (" & categorySQL & ")"
        End If
        Return lSQL
    End Function


    ''' <summary>
    ''' Runs the same statement that getsql builds and returns the matching paths.
    ''' </summary>
    Public Shared Function GetFiles(ByVal search As String, ByVal andSearch As String, ByVal templatepath As String) As List(Of String)
        Dim lArg As New List(Of String)

        Dim whereclause As String = ""
        Dim whereclauseand As String = ""
        Dim categorySQL As String = ""

        Dim lFileCategories As New FileCategories
        Dim lFoundCategories As New FileCategories
        lFoundCategories.Load(search)
        If andSearch.Length > 0 Then
            lFileCategories.Load(andSearch)
        End If

        ' anschliessend die gefundenen Kategorien behandeln
        For Each lcat As FileCategory In lFoundCategories
            whereclause &= " FILECATEGORIES.category_name = '" & EscapeSql(lcat.Bezeichnung) & "' or"
        Next
        If whereclause.EndsWith("or") Then
            whereclause = whereclause.Substring(0, whereclause.Length - 2)
        End If
        If whereclause <> "" Then
            whereclause = "(" & whereclause & ") and"

        End If


        ' jetzt behandeln wird den And Teil
        For Each lcat As FileCategory In lFileCategories
            whereclauseand &= " FILECATEGORIES.category_name = '" & EscapeSql(lcat.Bezeichnung) & "' or"
        Next
        If whereclauseand.EndsWith("or") Then
            whereclauseand = whereclauseand.Substring(0, whereclauseand.Length - 2)
        End If
        If whereclauseand <> "" Then
            whereclauseand = "(" & whereclauseand & ") and"

        End If
        'Eine Suche nach Kategories in einem Pfad
        If lFileCategories.Count > 0 Then

            categorySQL = "SELECT FILECATEGORIES_CATEGORIES.path"
            categorySQL &= " FROM   FILECATEGORIES INNER JOIN"
            categorySQL &= " FILECATEGORIES_CATEGORIES ON FILECATEGORIES.category_id = FILECATEGORIES_CATEGORIES.fk_category_id"
            categorySQL &= " WHERE  " & whereclauseand & " path <> ''"
            categorySQL &= " and path like '" & EscapeSql(templatepath) & "%'"

            categorySQL &= " group by path"
            categorySQL &= " Having count(path) = " & lFileCategories.Count
        ElseIf andSearch.Length > 0 Then
            whereclause &= " 1 = 0 and"
        End If
        If lFoundCategories.Count = 0 Then
            whereclause &= " 1 = 0 and"
        End If

        Dim lSQL As String
        lSQL = "SELECT distinct(FILECATEGORIES_CATEGORIES.path)"
        lSQL &= " FROM   FILECATEGORIES INNER JOIN"
        lSQL &= " FILECATEGORIES_CATEGORIES ON FILECATEGORIES.category_id = FILECATEGORIES_CATEGORIES.fk_category_id"
        lSQL &= " WHERE  " & whereclause & "   path <> ''"
        If templatepath <> "" Then
            lSQL &= " and path like '" & EscapeSql(templatepath) & "%'"
        End If
        If categorySQL.Length > 0 Then
            lSQL &= " and path in (" & categorySQL & ")"
        End If
        Dim lReader As SqlDataReader

        ' Executed as plain text without parameters, because every value is already embedded in
        ' lSQL.
        lReader = SqlHelper.ExecuteReader(ConnString, CommandType.Text, lSQL)
        While lReader.Read()
            If templatepath <> "" Then
                Dim Path As String = Convert.ToString(lReader("path"))
                ' With a template path, only files lying directly in it are kept. After removing
                ' templatepath "docs\", "docs\a.pdf" becomes "a.pdf" and stays, while
                ' "docs\sub\b.pdf" still contains a separator and is dropped.
                If Not (Path.Replace(templatepath, "").IndexOf("\") > -1 Or Path.Replace(templatepath, "").IndexOf("/") > -1) Then
                    lArg.Add(Convert.ToString(lReader("path")))
                End If

            Else
                lArg.Add(Convert.ToString(lReader("path")))

            End If


        End While
        lReader.Close()
        Return lArg
    End Function


    ''' <summary>
    ''' nachdem der Filename gesetzt wurde werden alle Filecategories die dem Path zugewiesen sind gelades; Die Categories werden gefiltert wenn der Name mandatory gesetzt wurde
    ''' </summary>
    Public Sub LoadFileCategories()

        Dim lReader As SqlDataReader
        Dim lSQL As String = ""
        Dim lParams As New List(Of SqlParameter)
        ' Reads the categories assigned to the path in Filename, optionally limited by Mandatory,
        ' sorted by name; a Nothing Filename matches only rows whose path is empty.
        lSQL = "SELECT * FROM FILECATEGORIES_CATEGORIES inner join FILECATEGORIES on FILECATEGORIES_CATEGORIES.fk_category_id = FILECATEGORIES.category_id where path = @path "
        lParams.Add(New SqlParameter("@path", If(mFilename, "")))
        If mMandatory <> "" Then
            lSQL &= " and mandatory = @mandatory"
            lParams.Add(New SqlParameter("@mandatory", mMandatory))
        End If
        lSQL &= " order by category_name"
        lReader = SqlHelper.ExecuteReader(ConnString, CommandType.Text, lSQL, lParams.ToArray())
        While lReader.Read()
            Dim lObj As New FileCategory

            lObj.ID = Convert.ToInt32(lReader("category_id"))
            lObj.Bezeichnung = Convert.ToString(lReader("category_name"))
            lObj.Status = Convert.ToInt32(lReader("status"))
            If Not IsDBNull(lReader("mandatory")) Then
                lObj.Mandatory = Convert.ToInt32(lReader("mandatory"))
            End If
            If Not IsDBNull(lReader("type")) Then
                lObj.Type = Convert.ToInt32(lReader("type"))
            End If
            Add(lObj)
        End While
        lReader.Close()
    End Sub

    Public Function ContainsCategory(ByVal id As Integer) As Boolean
        ' Linear search by ID over the loaded items; an empty list gives False.
        For Each fc As FileCategory In Me
            If fc.ID = id Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Loads every category that shares a path with at least one of the given category IDs,
    ''' including those IDs themselves; an empty array loads nothing.
    ''' </summary>
    Public Sub LoadCategoriesByCategories(ByVal cats As Integer(), ByVal query As String)
        Dim lReader As SqlDataReader
        Dim lCats As String = ""

        If cats.Length > 0 Then
            Dim lSql As String

            For Each lCatNr As Integer In cats
                ' Builds a comma list such as "3,7,", and the Substring below drops the trailing
                ' comma to give "3,7".
                lCats &= lCatNr.ToString & ","
            Next
            lCats = lCats.Substring(0, lCats.Length - 1)
            lSql = "Select distinct(fk_category_id) as category_id, category_name, status, mandatory, type "
            lSql &= " FROM(FILECATEGORIES_CATEGORIES inner join filecategories on fk_category_id=category_id)"
            lSql &= " where path in ("
            lSql &= " Select path"
            lSql &= " from FILECATEGORIES_CATEGORIES inner join filecategories on fk_category_id=category_id"
            lSql &= " where fk_category_id in (" & lCats & ")  "
            Dim lParams As New List(Of SqlParameter)
            ' The Mandatory filter sits inside the subquery, so it limits which given categories
            ' select paths, not which categories come back. The closing parenthesis ends the
            ' subquery in both branches.
            If Mandatory.Length > 0 Then
                lSql &= "and mandatory=@mandatory)"
                lParams.Add(New SqlParameter("@mandatory", Mandatory))

            Else
                lSql &= ")"

            End If

            ' Query is appended as raw SQL after the where clause, for example an order by.
            If query.Length > 0 Then
                lSql &= " " & query
            End If

            lReader = SqlHelper.ExecuteReader(ConnString, CommandType.Text, lSql, lParams.ToArray())
            While lReader.Read()
                Dim lObj As New FileCategory
                lObj.ID = Convert.ToInt32(lReader("category_id"))
                lObj.Bezeichnung = Convert.ToString(lReader("category_name"))
                lObj.Status = Convert.ToInt32(lReader("status"))
                If Not IsDBNull(lReader("mandatory")) Then
                    lObj.Mandatory = Convert.ToInt32(lReader("mandatory"))
                End If
                If Not IsDBNull(lReader("type")) Then
                    lObj.Type = Convert.ToInt32(lReader("type"))
                End If
                Add(lObj)
            End While
            lReader.Close()
        End If
    End Sub

    Public Sub LoadCategoriesByCategories(ByVal categories As FileCategories, ByVal query As String)
        ' Count - 1 is the upper bound, so the array holds exactly Count IDs; an empty collection
        ' gives an empty array and no rows are loaded.
        Dim lCategories(categories.Count - 1) As Integer
        Dim i As Integer = 0
        For Each lCategory As FileCategory In categories
            lCategories(i) = lCategory.ID
            i += 1
        Next
        LoadCategoriesByCategories(lCategories, query)
    End Sub

    Private Shared Function EscapeSql(ByVal value As String) As String
        If value Is Nothing Then
            Return value
        End If
        ' Doubles single quotes, so a'b becomes a''b inside a quoted literal; Nothing is returned
        ' unchanged.
        Return value.Replace("'", "''")
    End Function

End Class
