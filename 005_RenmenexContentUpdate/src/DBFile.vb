' Maps one row of the DocumentStore table to an object and moves it to and from SQL Server through
' SqlHelper, using the connection string from Utility. Load fills the metadata fields from the row
' picked by ID, and Search fills them from the row picked by path and filename. The binary content
' and the list of linked object ids are fetched only on the first read of File and FileObjects,
' and both read the ID, path and filename already held, so one of those loaders or the setters
' must run first. Save and ChangeFilename call stored procedures. Update writes the counter,
' deleted flag and filename, and for a deleted row it clears the filename on matching class-9
' objects under the same path. Shared functions query the OBJ property tables for objects that
' point at a filename under a template path.
Imports System
Imports System.Text
Imports System.Data
Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient

Public Class DBFile

#Region " Declarations "

  ''' <summary>
  ''' Key of the DocumentStore row: Load, Update, LoadFile, ChangeFilename and DeleteFile all select
  ''' by it, and Search overwrites it from the row it finds.
  ''' </summary>
  Private mID As Integer = 0
  Private mCounter As Integer = 0
  Private mPath As String
  Private mDeleted As Boolean = False
  Private mSize As Integer
  Private mFilename As String
  Private mFiletype As String
  ''' <summary>
  ''' Stays Nothing until it is assigned or the File getter loads it; Save reads this field
  ''' directly, so it must be set before Save.
  ''' </summary>
  Private mFile As Byte()
  Private mCreationDate As DateTime
  Private mContenttype As String

  ''' <summary>
  ''' Filled once on the first read of FileObjects; a value given through the setter stops the
  ''' database query from running at all.
  ''' </summary>
  Private mFileObjects As Files

#End Region 'Declarations

#Region "Properties"

  Public Property ID() As Integer
    Get
      Return mID
    End Get
    Set(ByVal Value As Integer)
      mID = Value
    End Set
  End Property

	''' <summary>
	''' Gibt alle Datei-Objekte zurück, die dieses Objekt benutzen
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks>New: 25.11.2010</remarks>
	Public Property FileObjects() As Files
		Get
			' The empty collection is created before LoadFileObjects runs because that method adds
			' into mFileObjects. After that it is never reloaded, even if Path or Filename change
			' later.
			If mFileObjects Is Nothing Then
				mFileObjects = New Files()
				Me.LoadFileObjects()
			End If
			Return mFileObjects
		End Get
		Set(ByVal Value As Files)
			mFileObjects = Value
		End Set
	End Property

  Public Property Counter() As Integer
    Get
      Return mCounter
    End Get
    Set(ByVal Value As Integer)
      mCounter = Value
    End Set
  End Property

  Public Property Size() As Integer
    Get
      Return mSize
    End Get
    Set(ByVal Value As Integer)
      mSize = Value
    End Set
  End Property

  Public Property Path() As String
    Get
      Return mPath
    End Get
    Set(ByVal Value As String)
      mPath = Value
    End Set
  End Property

  Public Property ContentType() As String
    Get
      Return mContenttype
    End Get
    Set(ByVal Value As String)
      mContenttype = Value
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

  Public Property Filetype() As String
    Get
      Return mFiletype
    End Get
    Set(ByVal Value As String)
      mFiletype = Value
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

  Public Property File() As Byte()
    Get
      ' If the row has no data, mFile stays Nothing and each later read queries the database
      ' again.
      If mFile Is Nothing Then
        Me.LoadFile()
      End If
      Return mFile
    End Get
    Set(ByVal Value As Byte())
      mFile = Value
    End Set
  End Property

  Public Property CreationDate() As DateTime
    Get
      Return mCreationDate
    End Get
    Set(ByVal Value As DateTime)
      mCreationDate = Value
    End Set
  End Property

#End Region 'Properties

#Region "Methods"

  ''' <summary>
  ''' Sends every field except CreationDate to the SaveDBFile stored procedure. mFile is used
  ''' directly rather than through File, so no lazy load takes place here and content must already
  ''' be present.
  ''' </summary>
  Sub Save()
    Dim buffer(mFile.Length + 1 - 1) As Byte 'Saving a File
    Dim parms(8) As SqlParameter

    parms(0) = New SqlParameter("@id", SqlDbType.Int)
    parms(0).Value = mID

    parms(1) = New SqlParameter("@counter", SqlDbType.Int)
    parms(1).Value = mCounter

    parms(2) = New SqlParameter("@path", SqlDbType.VarChar, 255)
    parms(2).Value = Path

    parms(3) = New SqlParameter("@filename", SqlDbType.VarChar, 255)
    parms(3).Value = mFilename

    parms(4) = New SqlParameter("@filetype", SqlDbType.VarChar, 50)
    parms(4).Value = mFiletype

    parms(5) = New SqlParameter("@deleted", SqlDbType.Bit)
    parms(5).Value = mDeleted

    parms(6) = New SqlParameter("@size", SqlDbType.Int)
    parms(6).Value = mSize

    ' The Image type carries the raw bytes of the file content.
    parms(7) = New SqlParameter("@fileobj", SqlDbType.Image)
    parms(7).Value = mFile

    parms(8) = New SqlParameter("@contenttype", SqlDbType.VarChar, 50)
    parms(8).Value = Me.ContentType

    SqlHelper.ExecuteNonQuery(Utility.ConnString(), CommandType.StoredProcedure, "SaveDBFile", parms)

  End Sub

  ''' <summary>
  ''' Counts class-9 objects whose Filename property equals filename and whose id also appears among
  ''' objects with templatepath equal to templatepath. For example, an object with Filename 'a.pdf'
  ''' and templatepath '/docs' counts for ('a.pdf', '/docs') but not for ('a.pdf', '/img').
  ''' </summary>
  Public Shared Function Number_of_Links(ByVal filename As String, ByVal templatepath As String) As Integer
    Dim SqlRead_FileOBJ As SqlDataReader

    Dim str_SQL As String
    str_SQL = "SELECT count(OBJ.obj_id) as anz "
    str_SQL += "FROM OBJ LEFT OUTER JOIN "
    str_SQL += "OBJ_PROP_VALUE ON OBJ.obj_id = OBJ_PROP_VALUE.obj_id INNER JOIN "
    str_SQL += "OBJ_PROP_FIELD ON OBJ_PROP_VALUE.obj_prop_field_id = OBJ_PROP_FIELD.obj_prop_field_id "
    str_SQL += "WHERE     (OBJ.obj_class_id = 9) AND (OBJ_PROP_FIELD.propertyname = 'Filename') AND (OBJ_PROP_VALUE.[value] = @filename) AND "
    str_SQL += " (OBJ.obj_id IN "
    str_SQL += "(SELECT     OBJ.obj_id "
    str_SQL += "FROM   OBJ LEFT OUTER JOIN "
    str_SQL += "OBJ_PROP_VALUE ON OBJ.obj_id = OBJ_PROP_VALUE.obj_id INNER JOIN "
    str_SQL += "OBJ_PROP_FIELD ON OBJ_PROP_VALUE.obj_prop_field_id = OBJ_PROP_FIELD.obj_prop_field_id "
    str_SQL += "WHERE      (OBJ.obj_class_id = 9) AND (OBJ_PROP_FIELD.propertyname = 'templatepath') AND "
    str_SQL += "(OBJ_PROP_VALUE.[value] = @templatepath)))"

    Dim parms(1) As SqlParameter
    ' Nothing is replaced by an empty string, so each parameter always carries a value and only
    ' objects whose property value is empty can match.
    parms(0) = New SqlParameter("@filename", If(filename, ""))
    parms(1) = New SqlParameter("@templatepath", If(templatepath, ""))

    SqlRead_FileOBJ = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, str_SQL, parms)

    ' COUNT always yields one row, so in normal use the first branch runs and a count of 0 comes
    ' back as 0.
    If SqlRead_FileOBJ.Read Then
      Dim Anz As Integer = Convert.ToInt32((SqlRead_FileOBJ("anz")))
      SqlRead_FileOBJ.Close()
      Return Anz
    Else
      SqlRead_FileOBJ.Close()
      Return 0
    End If

  End Function
  ''' <summary>
  ''' Checks wheter an file with the provided name and path already exists for an file-obj
  ''' </summary>
  ''' <param name="filename">Filename of the object (what is shown on the page)</param>
  ''' <param name="templatepath">Path where the file can be found on the page</param>
  ''' <returns></returns>
  ''' <remarks>added 25.11.2010 due invasion</remarks>
  Public Shared Function Exists(ByVal filename As String, ByVal templatepath As String) As Boolean
    ' Runs the same filter as Number_of_Links but returns only whether at least one matching
    ' obj_id row exists. Only the first row is read.
    Dim SqlRead_FileOBJ As SqlDataReader

    Dim str_SQL As String
    str_SQL = "SELECT OBJ.obj_id "
    str_SQL += "FROM OBJ LEFT OUTER JOIN "
    str_SQL += "OBJ_PROP_VALUE ON OBJ.obj_id = OBJ_PROP_VALUE.obj_id INNER JOIN "
    str_SQL += "OBJ_PROP_FIELD ON OBJ_PROP_VALUE.obj_prop_field_id = OBJ_PROP_FIELD.obj_prop_field_id "
    str_SQL += "WHERE     (OBJ.obj_class_id = 9) AND (OBJ_PROP_FIELD.propertyname = 'Filename') AND (OBJ_PROP_VALUE.[value] = @filename) AND "
    str_SQL += " (OBJ.obj_id IN "
    str_SQL += "(SELECT     OBJ.obj_id "
    str_SQL += "FROM   OBJ LEFT OUTER JOIN "
    str_SQL += "OBJ_PROP_VALUE ON OBJ.obj_id = OBJ_PROP_VALUE.obj_id INNER JOIN "
    str_SQL += "OBJ_PROP_FIELD ON OBJ_PROP_VALUE.obj_prop_field_id = OBJ_PROP_FIELD.obj_prop_field_id "
    str_SQL += "WHERE      (OBJ.obj_class_id = 9) AND (OBJ_PROP_FIELD.propertyname = 'templatepath') AND "
    str_SQL += "(OBJ_PROP_VALUE.[value] = @templatepath)))"

    Dim parms(1) As SqlParameter
    parms(0) = New SqlParameter("@filename", If(filename, ""))
    parms(1) = New SqlParameter("@templatepath", If(templatepath, ""))

    SqlRead_FileOBJ = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, str_SQL, parms)

    If SqlRead_FileOBJ.Read Then
      SqlRead_FileOBJ.Close()
      Return True
    Else
      SqlRead_FileOBJ.Close()
      Return False
    End If
  End Function

  ''' <summary>
  ''' Reads metadata for mID but not the content or the linked objects. When no row matches, every
  ''' field keeps its earlier value. Convert.ToString turns a database NULL into an empty string,
  ''' while NULL in the numeric, bit or date columns makes the Convert calls throw.
  ''' </summary>
  Public Sub Load()
    Dim rdr As SqlDataReader
    Dim p(0) As SqlParameter

    p(0) = New SqlParameter("@id", mID)
    Dim strsql As String = "select  accesscounter, path, filename, deleted, size, filetype, contenttype, creationdate from documentstore where id=@id"
    rdr = SqlHelper.ExecuteReader(Utility.ConnString(), CommandType.Text, strsql, p)

    If rdr.Read Then
      Me.Counter = Convert.ToInt32(rdr("accesscounter"))
      Me.Path = Convert.ToString(rdr("path"))
      Me.Filename = Convert.ToString(rdr("filename"))
      Me.Deleted = Convert.ToBoolean(rdr("deleted"))
      Me.Size = Convert.ToInt32(rdr("size"))
      Me.Filetype = Convert.ToString(rdr("filetype"))
      Me.CreationDate = Convert.ToDateTime(rdr("creationdate"))
      Me.ContentType = Convert.ToString(rdr("contenttype"))
    End If

    rdr.Close()

  End Sub

  ''' <summary>
  ''' The UPDATE runs first, so the filename used in the search below is the value just written. The
  ''' template-path match is checked in memory for each object, not in SQL.
  ''' </summary>
  Sub Update()
    Dim strsql As String

    Dim parms(3) As SqlParameter
    parms(0) = New SqlParameter("@deleted", Me.mDeleted)
    parms(1) = New SqlParameter("@filename", Me.mFilename)
    parms(2) = New SqlParameter("@counter", Me.mCounter)
    parms(3) = New SqlParameter("@fileid", Me.mID)
    strsql = "update documentstore set accesscounter=@counter, deleted=@deleted, filename=@filename where id=@fileid"
    SqlHelper.ExecuteNonQuery(Utility.ConnString(), CommandType.Text, strsql, parms)

    If Me.Deleted = True Then
      'filename
      Dim parms2(0) As SqlParameter
      parms2(0) = New SqlParameter("@filename", Me.mFilename)

      ' erst Dateinamen in der Webpage der URL ersetzen
      strsql = "SELECT distinct(Obj.obj_id)"
      strsql += " from Obj inner join obj_prop_value on obj.obj_id=obj_prop_value.obj_id "
      strsql += " where obj.obj_class_id=9 and Obj.obj_id in"
      strsql += " (" & vbTab & "select obj_id "
      strsql += " from obj_prop_value inner join obj_prop_field on obj_prop_value.obj_prop_field_id=obj_prop_field.obj_prop_field_id "
      ' This matches the property name in lower case, while Exists and Number_of_Links use
      ' 'Filename'. Whether both forms find the same rows depends on the database collation.
      strsql += " where value=@filename and obj_prop_field.propertyname='filename'"
      strsql += " )"
      Dim reader As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString(), CommandType.Text, strsql, parms2)

      While reader.Read
        Dim obj_id As Integer = Convert.ToInt32(reader("obj_id"))
        Dim f As New File()
        f.Load(obj_id)
        ' The comparison is exact, so a stored templatepath of '/docs/' does not match an mPath of
        ' '/docs'. Search, by contrast, accepts all four slash variants.
        If f.Properties("templatepath").Value = Me.mPath Then
          f.FileName = ""
        End If

      End While
      reader.Close()

    End If

  End Sub

  ''' <summary>
  ''' Gibt einen neuen Dateinamen zurück, so dass keine Dateinamen doppelt sind
  ''' </summary>
  ''' <param name="path">Pfad, wo die Datei hinkommen soll</param>
  ''' <param name="fileName">Dateiname der zu Ladenden Datei (alter Datename)</param>
  ''' <param name="fileType">Endung des Dateinamens</param>
  ''' <returns>Neuer Dateiname</returns>
  ''' <remarks>Copie of HTMLContent.DBFile.GetNewFileName</remarks>
  Public Shared Function GetNewFileName(ByVal path As String, ByVal fileName As String, ByVal fileType As String) As String
    ' The stored procedure chooses the name, and the first column of its first row is returned as
    ' text.
    Dim parms(2) As SqlParameter
    parms(0) = New SqlParameter("@path", path)
    parms(1) = New SqlParameter("@fileName", fileName)
    parms(2) = New SqlParameter("@fileType", fileType)

    Return SqlHelper.ExecuteScalar(Utility.ConnString, CommandType.StoredProcedure, "udsp_GetNewFileNameForDocumentStore", parms).ToString()

  End Function

  ''' <summary>
  ''' Looks up a row by filename and by a path that may or may not carry a leading or trailing
  ''' slash. If several rows match, only the first one read fills the fields, ID included. When none
  ''' match, all fields stay unchanged.
  ''' </summary>
  Sub Search()
    Dim rdr As SqlDataReader
    Dim p(1) As SqlParameter
    p(0) = New SqlParameter("@path", mPath)
    p(1) = New SqlParameter("@filename", mFilename)
    Dim str As String
    str = "SELECT id, accesscounter,PATH,FILENAME,DELETED,SIZE,filetype,contenttype,creationdate "
    str &= " FROM documentstore "
    str &= "WHERE "
    str &= " ("
    str &= "     [PATH] = @path  "
    str &= "    OR "
    ' With @path = 'docs', stored paths 'docs', '/docs', '/docs/' and 'docs/' all match. A @path
    ' that already has slashes, such as '/docs/', matches only the exact stored form and forms
    ' with extra slashes added.
    str &= "[path] = '/' + @path "
    str &= "    OR "
    str &= "[path] = '/' + @path + '/' "
    str &= "    OR "
    str &= "[path] = @path + '/' "

    str &= ") AND "
    str &= "FILENAME = @filename"

    rdr = SqlHelper.ExecuteReader(Utility.ConnString(), CommandType.Text, str, p)
    If rdr.Read Then
      Me.ID = Convert.ToInt32(rdr("id"))
      Me.Counter = Convert.ToInt32(rdr("accesscounter"))
      Me.Path = Convert.ToString(rdr("path"))
      Me.Filename = Convert.ToString(rdr("filename"))
      Me.Deleted = Convert.ToBoolean(rdr("deleted"))
      Me.Size = Convert.ToInt32(rdr("size"))
      Me.Filetype = Convert.ToString(rdr("filetype"))
      Me.CreationDate = Convert.ToDateTime(rdr("creationdate"))
      Me.ContentType = Convert.ToString(rdr("contenttype"))
    End If
    rdr.Close()
  End Sub

  Private Sub LoadFile()
    Dim rdr As SqlDataReader
    Dim str As String
    str = "select fileobj from documentstore where id=" & Me.ID
    rdr = SqlHelper.ExecuteReader(Utility.ConnString(), CommandType.Text, str)
    If rdr.Read Then
      Dim len As Integer
      ' Calling GetBytes with a Nothing buffer returns the total length of the field. For a
      ' 1,024-byte blob, len is 1024, BArray(1023) holds 1024 bytes, and the second call copies
      ' all of them from offset 0.
      len = CInt(rdr.GetBytes(0, 0, Nothing, 0, Integer.MaxValue))
      Dim BArray(len - 1) As Byte
      rdr.GetBytes(0, 0, BArray, 0, BArray.Length)
      mFile = BArray
    End If
    rdr.Close()

  End Sub

  'Return: neuer Dateiname
  Function ChangeFilename(ByVal newname As String) As String

    ' The filename is passed InputOutput, so the stored procedure can hand back a different name.
    ' Whatever value it leaves there becomes mFilename and the return value, and it is newname
    ' itself if the procedure does not change it.
    Dim p(2) As SqlParameter
    p(0) = New SqlParameter("@id", SqlDbType.Int)
    p(0).Value = Me.mID

    p(1) = New SqlParameter("@path", SqlDbType.VarChar, 255)
    p(1).Value = Me.mPath

    p(2) = New SqlParameter("@filename", SqlDbType.VarChar, 255)
    p(2).Direction = ParameterDirection.InputOutput
    p(2).Value = newname

    SqlHelper.ExecuteNonQuery(Utility.ConnString(), CommandType.StoredProcedure, "ChangeFilename", p)
    Me.mFilename = Convert.ToString(p(2).Value)

    Return Me.mFilename

  End Function

  Private Sub LoadFileObjects()
    Dim rdr As SqlDataReader

    ' Returns the object ids that have value @filename in field 20 and value @path in field 25,
    ' both matched exactly.
    Dim strsql As String = "SELECT obj_id FROM OBJ_PROP_VALUE WHERE (obj_prop_field_id = 25) AND obj_id IN (SELECT obj_id FROM OBJ_PROP_VALUE AS OBJ_PROP_VALUE_1 WHERE (obj_prop_field_id = 20) AND (value = @filename)) AND (value = @path)"
    Dim p(1) As SqlParameter
    p(0) = New SqlParameter("@path", SqlDbType.VarChar, 250)
    p(0).Value = Me.mPath

    p(1) = New SqlParameter("@filename", SqlDbType.VarChar, 250)
    p(1).Value = Me.mFilename

    rdr = SqlHelper.ExecuteReader(Utility.ConnString(), CommandType.Text, strsql, p)
    Dim objId As Integer
    Do While rdr.Read = True
      objId = Convert.ToInt32(rdr("obj_id"))
      ' Each id goes in under its own string form as key.
      Me.mFileObjects.Add(objId.ToString(), objId)
    Loop
    rdr.Close()

  End Sub


  ''' <summary>
  ''' Removes every row in DocumentStore, with an 1800-second command timeout. Errors are passed on
  ''' to the caller.
  ''' </summary>
  Sub DeleteAll()
    Dim connection As SqlConnection = Nothing
    Dim command As SqlCommand
    Dim strsql As String

    ' If the SqlConnection constructor throws, connection is still Nothing, which is why Finally
    ' checks it before closing.
    Try
      connection = New SqlConnection(Utility.ConnString())
      connection.Open()
      strsql = "delete from DocumentStore"
      command = Utility.CreateSqlCommand(connection, strsql, 1800)
      command.ExecuteNonQuery()
    Catch ex As Exception
      Throw
    Finally
      If connection IsNot Nothing Then
        connection.Close()
      End If
    End Try

  End Sub

  ''' <summary>
  ''' Removes only the row with this ID, with a 300-second timeout. A missing row goes unnoticed by
  ''' the caller; errors are passed on.
  ''' </summary>
  Sub DeleteFile()
    Dim connection As SqlConnection = Nothing
    Dim command As SqlCommand
    Dim strsql As String

    Try
      connection = New SqlConnection(Utility.ConnString())
      connection.Open()
      strsql = "delete from DocumentStore where id = @id"
      command = Utility.CreateSqlCommand(connection, strsql, 5 * 60)
      Utility.AddInputParameter(command, "@id", Me.mID)
      command.ExecuteNonQuery()
    Catch ex As Exception
      Throw
    Finally
      If connection IsNot Nothing Then
        connection.Close()
      End If
    End Try

  End Sub

  ''' <summary>
  ''' Uses no instance state. It lists every DocumentStore row that is not deleted and has a
  ''' non-blank path and filename.
  ''' </summary>
  Function GetAll() As List(Of DBFile)
    Dim connection As SqlConnection = Nothing
    Dim command As SqlCommand
    Dim reader As SqlDataReader = Nothing
    Dim allPictures As New List(Of DBFile)
    Dim actualPicture As DBFile
    Dim strsql As String

    Try
      connection = New SqlConnection(Utility.ConnString())
      connection.Open()
      ' The trim and ISNULL tests drop rows whose path or filename is NULL, empty or only spaces,
      ' so GetString below never meets a NULL in those two columns.
      strsql = "select id, path, filename from DocumentStore where deleted = '0' and isnull(ltrim(rtrim([path])), '') <> '' and isnull(ltrim(rtrim([filename])), '') <> ''"
      command = Utility.CreateSqlCommand(connection, strsql, 5 * 60)
      reader = command.ExecuteReader()
      While reader.Read()
        actualPicture = New DBFile()
        ' Only ID, Path and Filename are set. The other fields keep their defaults, such as
        ' Counter 0 and Deleted False, and File loads its content by ID on first read.
        actualPicture.ID = reader.GetInt32(reader.GetOrdinal("id"))
        actualPicture.Path = reader.GetString(reader.GetOrdinal("path"))
        actualPicture.Filename = reader.GetString(reader.GetOrdinal("filename"))
        allPictures.Add(actualPicture)
      End While
    Catch ex As Exception
      Throw ex
    Finally
      ' The reader is closed before its connection, on success and on error alike.
      If reader IsNot Nothing Then
        reader.Close()
      End If
      If connection IsNot Nothing Then
        connection.Close()
      End If
    End Try
    Return allPictures
  End Function

#End Region ' Methods

End Class
