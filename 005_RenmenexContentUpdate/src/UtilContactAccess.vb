' Records that a contact accessed an object by running the udsp_InsertObj_Contact_Access stored
' procedure, either in the main database or in a per-customer database. The overloads that take a
' username first resolve the contact id from CU_CONTACT, then hand off to the integer overloads.
' The API-key path treats the key as a DBList id, looks up that database's name in the CUStats
' database, and rewrites the CUStats connection string to point at it. Database failures in the
' access insert and the name lookup are logged through DevLog instead of being thrown to callers.
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports System.Web



Public NotInheritable Class UtilContactAccess

  ''' <summary>
  ''' Inserts the access row in the database behind Utility.ConnString; a zero in either id skips
  ''' the call and only logs the pair, for example contactId=0;objId=7.
  ''' </summary>
  Public Shared Sub UpdateObjAccess(ByVal contactId As Integer, ByVal objId As Integer)
    If contactId <> 0 AndAlso objId <> 0 Then
      Dim paramsAccess(1) As SqlParameter
      paramsAccess(0) = New SqlParameter("@objId", SqlDbType.Int)
      paramsAccess(0).Value = objId
      paramsAccess(1) = New SqlParameter("@contactId", SqlDbType.Int)
      paramsAccess(1).Value = contactId
      Try
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "udsp_InsertObj_Contact_Access", paramsAccess)
      Catch ex As Exception
        DevLog.Write("UtilContactAccess", String.Format("UpdateObjAccess(contactId={0};objId={1}); Message:{2}", contactId, objId, ex.Message))
      End Try
    Else
      DevLog.Write("UtilContactAccess", String.Format("UpdateObjAccess(contactId={0};objId={1});", contactId, objId))
    End If
  End Sub

  Public Shared Sub UpdateObjAccess(ByVal username As String, objId As Integer)
    Dim contactId = GetContactId(username)
    ' An unknown username resolves to 0, so the call ends in the logged skip branch of the integer
    ' overload.
    UpdateObjAccess(contactId, objId)
  End Sub

  Public Shared Sub UpdateObjAccess(ByVal apiKey As String, ByVal username As String, objId As Integer)
    Dim contactId = GetContactId(username)
    ' An unknown username still yields 0 here and is passed on unchanged.
    UpdateObjAccess(apiKey, contactId, objId)
  End Sub

  Public Shared Sub UpdateObjAccess(ByVal apiKey As String, ByVal contactId As Integer, ByVal objId As Integer)
    Dim dbId = 0
    ' A key that does not parse as an integer ends the call silently, with no log entry.
    If Integer.TryParse(apiKey, dbId) Then
      Dim dbName = GetDatabaseName(dbId)
      ' An empty name means no DBList row matched or the lookup failed, so nothing is written.
      If Not GetDatabaseName(dbId) = String.Empty Then
        Dim cnnCustomer = New SqlConnection(Utility.ConnStringCUStats)
        ' SqlConnection.Database reads the catalog name from the connection string without opening
        ' a connection; every occurrence of that name in the string is replaced with the customer
        ' database name.
        Dim cnnString = Utility.ConnStringCUStats.Replace(cnnCustomer.Database, dbName)
        Dim paramsAccess(1) As SqlParameter
        paramsAccess(0) = New SqlParameter("@objId", SqlDbType.Int)
        paramsAccess(0).Value = objId
        paramsAccess(1) = New SqlParameter("@contactId", SqlDbType.Int)
        paramsAccess(1).Value = contactId
        Try
          SqlHelper.ExecuteNonQuery(cnnString, CommandType.StoredProcedure, "udsp_InsertObj_Contact_Access", paramsAccess)
        Catch ex As Exception
          DevLog.Write("UtilContactAccess", String.Format("UpdateObjAccess(contactId={0};objId={1}); Message:{2}", contactId, objId, ex.Message))
        End Try
      End If
    End If
  End Sub

  ''' <summary>
  ''' Returns DB Name of the databaseId. If id doesn't match a db name, returns string.empty.
  ''' </summary>
  ''' <param name="databaseId">DB.DBId. Primary key.</param>
  ''' <returns>DB.Name</returns>
  Friend Shared Function GetDatabaseName(ByVal databaseId As Integer) As String
    Dim dbName = String.Empty
    Try
      Dim paramDbId As SqlParameter = New SqlParameter("@dbId", SqlDbType.Int)
      paramDbId.Value = databaseId
      ' ExecuteScalar yields Nothing when no row matches, which leaves the empty default in place.
      Dim value = SqlHelper.ExecuteScalar(Utility.ConnStringCUStats, CommandType.Text, "SELECT dbname FROM DBList WHERE DBID = @dbId", paramDbId)
      If value IsNot Nothing Then
        dbName = value.ToString()
      End If
    Catch ex As Exception
      DevLog.Write("UtilContactAccess", String.Format("GetDatabaseName(dbId={0}); Message: {1}", databaseId, ex.Message))
    End Try
    Return dbName
  End Function

  Private Shared Function GetContactId(ByVal userName As String) As Int32
    Dim contactId = 0
    ' Returns 0 when no contact has this username; if several rows match, the first one wins.
    Dim param As SqlParameter = New SqlParameter("@username", userName)
    Dim cmdText = "SELECT top 1 contact_id FROM CU_CONTACT WHERE username = @username "
    Dim param1() As SqlParameter = New SqlParameter() {param}
    Dim objReader As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, Data.CommandType.Text, cmdText, param1)
    If objReader.Read() Then
      contactId = CInt(objReader(0))
    End If
    objReader.Close()
    Return contactId
  End Function

  ''' <summary>
  ''' Only contacts that also have an NL_CONTACT row are found. languageId is reset to 0 before the
  ''' query, so on no match both it and the result are 0.
  ''' </summary>
  Public Shared Function GetContactId(ByVal userName As String, ByRef languageId As Int32) As Int32
    Dim cmdText As String = "SELECT TOP 1 CU_CONTACT.contact_id, CU_CONTACT.UILanguage_id, CU_CONTACT.ContentLanguage_id FROM CU_CONTACT INNER JOIN NL_CONTACT ON CU_CONTACT.contact_id = NL_CONTACT.contact_id WHERE CU_CONTACT.username = @userName"
    Dim paramsGetContact() As SqlParameter = New SqlParameter(0) {}
    paramsGetContact(0) = New SqlParameter("@userName", SqlDbType.NVarChar, 50)
    paramsGetContact(0).Value = userName
    Dim contactId = 0
    languageId = 0
    Using objReader As SqlDataReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, cmdText, paramsGetContact)
      If objReader.Read Then
        contactId = objReader.GetInt32(objReader.GetOrdinal("contact_id"))
        ' Only the UI language is handed back through languageId.
        languageId = objReader.GetInt32(objReader.GetOrdinal("UILanguage_id"))
      End If
    End Using
    Return contactId
  End Function


End Class
