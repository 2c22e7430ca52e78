Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient
Imports Renmenex.Contact

''' <summary>
''' Each instance mirrors one CU_CONTACT row, found by contact_id or by username through one of the
''' Load overloads. Every property setter writes its own column back at once rather than waiting for
''' a save call. Those writes use mId in their WHERE clause, so a User must be loaded, or built with
''' the Integer constructor, before any setter runs. On a fresh instance mId is 0, so updates target
''' contact_id 0.
''' </summary>
Public Class User
    Private mUserName As String
    Private mId As Integer
    Private mStatus As Integer
    Private mUILanguageId As Integer
    Private mContentLanguageId As Integer
    Private mRoleId As Integer
    Private mContact As Renmenex.Contact.Contact
    ''' <summary>
    ''' Starts as a fixed mask. Only Load(String) replaces it with the stored password, so after
    ''' Load(Integer), or on a new instance, the getter returns the mask.
    ''' </summary>
    Private mPassword As String = "******"
    Private mRoleName As String
    Private mRole As Role
    Private mGroups As Groups
    Private mPartAdmin As Boolean
    Private mImageAdmin As Boolean
    Private mImageDisable As Boolean
    Private mFileAdmin As Boolean
    Private mFileDisable As Boolean
    Private mSetExecutable As Boolean
    Private mInternal As Boolean
    ''' <summary>
    ''' DeletePage and DeleteNewsletter hold integers read from and written to their columns, unlike
    ''' the Boolean flags around them; 0 is used when the column is null.
    ''' </summary>
    Private mDeletePage As Integer
    Private mCopyNewsletter As Boolean
    Private mDeleteNewsletter As Integer
    Private mNewsletterStatistic As Boolean
    Private mNewsletterTestPersonSetting As Boolean
    Private mDragNDropNavigation As Boolean = False
    Private mSelectionDefinition As Boolean = False
    Private mActive As Boolean
    ''' <summary>
    ''' These initializers matter for Load(Integer): when one of its four Try-wrapped columns cannot
    ''' be read, the field keeps this value.
    ''' </summary>
    Private mAdditionalSelection As Integer = 0
    Private mObjectStatus As Boolean = False
    Private mExtranetUserAdmin As Boolean = False

    Public ReadOnly Property Id() As Integer
        Get
            ' No setter assigns this; it is 0 until a Load overload runs, and Load(Integer) sets
            ' it from the argument even when no row matches.
            Return mId
        End Get
    End Property

    Public Property UserName() As String
        Get
            Return mUserName
        End Get
        Set(ByVal value As String)
            mUserName = value
            ' The new name is persisted at once through a parameterised update, and a Nothing name
            ' is stored as an empty string.
            saveUserName()
        End Set
    End Property

    Public Property Password() As String
        Get

            Return mPassword
        End Get
        Set(ByVal value As String)
            ' Writes only when the new value differs from the held one. After Load(Integer) the
            ' held value is the mask, so assigning the mask writes nothing, while any other string
            ' is written through SetPassword. mPassword itself is not updated here, so the getter
            ' keeps returning the old value.
            If value <> mPassword Then
                SetPassword(value)
            End If
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Return mStatus
        End Get
        Set(ByVal value As Integer)
            mStatus = value
            saveStatus()
        End Set
    End Property

    Public ReadOnly Property FirstName() As String
        Get
            ' The contact-backed properties read mContact, which only a Load overload creates; on
            ' an instance that was never loaded they throw a NullReferenceException.
            Return mContact.FirstName
        End Get
    End Property

    Public ReadOnly Property Contact() As Renmenex.Contact.Contact
        Get
            Return mContact
        End Get
    End Property

    Public ReadOnly Property LastName() As String
        Get
            Return mContact.SurName
        End Get
    End Property

    Public ReadOnly Property Email() As String
        Get
            Return mContact.Email
        End Get
    End Property

    Public Property UILanguageId() As Integer
        Get
            Return mUILanguageId
        End Get
        Set(ByVal value As Integer)
            mUILanguageId = value
            saveUILanguage()
        End Set
    End Property

    Public Property ContentLanguageId() As Integer
        Get
            Return mContentLanguageId
        End Get
        Set(ByVal value As Integer)
            mContentLanguageId = value
            saveContactLanguage()
        End Set
    End Property

    Public Property RoleId() As Integer
        Get
            Return mRoleId
        End Get
        Set(ByVal value As Integer)
            mRoleId = value
            ' Updates only role_id. RoleName keeps coming from a Role that was already created by
            ' the Role getter.
            saveRoleId()
        End Set
    End Property

    Public Property Role() As Role
        Get
            ' Role is created lazily from mRoleId on first read and then cached. Setting RoleId
            ' later does not replace a Role already created, and a Role assigned through this
            ' setter is not saved to the row.
            If mRole Is Nothing Then
                mRole = New Role(mRoleId)
            End If

            Return mRole
        End Get
        Set(ByVal value As Role)
            mRole = value

        End Set
    End Property

    Public Property Groups() As Groups
        Get
            If mGroups Is Nothing Then
                ' Built on first read with this user passed in and cached for the life of the
                ' instance unless the setter replaces it; HasPermissionOnObject reaches it through
                ' this getter.
                mGroups = New Groups(Me)
            End If
            Return mGroups
        End Get
        Set(ByVal value As Groups)
            mGroups = value
        End Set
    End Property

    Public ReadOnly Property RoleName() As String
        Get
            ' Goes through the Role getter, so the first call may construct the Role from mRoleId.
            Return Me.Role.Name
        End Get
    End Property

    Public Property ImageAdmin() As Boolean
        Get
            Return mImageAdmin
        End Get
        Set(ByVal value As Boolean)
            ' Each flag setter stores the value in memory before calling its save routine, so if
            ' the update throws, the field already holds the new value while the row does not.
            mImageAdmin = value
            saveImageAdmin()
        End Set
    End Property

    Public Property ImageDisable() As Boolean
        Get
            Return mImageDisable
        End Get
        Set(ByVal value As Boolean)
            mImageDisable = value
            saveImageDisable()
        End Set
    End Property

    Public Property FileAdmin() As Boolean
        Get
            Return mFileAdmin
        End Get
        Set(ByVal value As Boolean)
            mFileAdmin = value
            saveFileAdmin()
        End Set
    End Property

    Public Property FileDisable() As Boolean
        Get
            Return mFileDisable
        End Get
        Set(ByVal value As Boolean)
            mFileDisable = value
            saveFileDisable()
        End Set
    End Property

    Public Property SetExecutable() As Boolean
        Get
            Return mSetExecutable
        End Get
        Set(ByVal value As Boolean)
            mSetExecutable = value
            saveSetExecutable()
        End Set
    End Property
    Public Property PartAdmin() As Boolean
        Get
            Return mPartAdmin
        End Get
        Set(ByVal value As Boolean)
            mPartAdmin = value
            savePartAdmin()
        End Set
    End Property

    Public Property Internal() As Boolean
        Get
            Return mInternal
        End Get
        Set(ByVal value As Boolean)
            mInternal = value
            saveInternal()
        End Set
    End Property

    Public Property DeletePage() As Integer
        Get
            Return mDeletePage
        End Get
        Set(ByVal value As Integer)
            mDeletePage = value
            saveDeletePage()
        End Set
    End Property

    Public Property CopyNewsletter() As Boolean
        Get
            Return mCopyNewsletter
        End Get
        Set(ByVal value As Boolean)
            mCopyNewsletter = value
            saveCopyNewsletter()
        End Set
    End Property

    Public Property DeleteNewsletter() As Integer
        Get
            Return mDeleteNewsletter
        End Get
        Set(ByVal value As Integer)
            mDeleteNewsletter = value
            saveDeleteNewsletter()
        End Set
    End Property

    Public Property NewsletterStatistic() As Boolean
        Get
            Return mNewsletterStatistic
        End Get
        Set(ByVal value As Boolean)
            mNewsletterStatistic = value
            saveNewsletterStatistic()
        End Set
    End Property

    Public Property NewsletterTestPersonSetting() As Boolean
        Get
            Return mNewsletterTestPersonSetting
        End Get
        Set(ByVal value As Boolean)
            mNewsletterTestPersonSetting = value
            saveNewsletterTestPersonSetting()
        End Set
    End Property

    Public Property DragNDropNavigation() As Boolean
        Get
            Return mDragNDropNavigation
        End Get
        Set(ByVal value As Boolean)
            mDragNDropNavigation = value
            saveDragNDropNavigation()
        End Set
    End Property

    Public Property SelectionDefinition() As Boolean
        Get
            Return mSelectionDefinition
        End Get
        Set(ByVal value As Boolean)
            mSelectionDefinition = value
            saveSelectionDefinition()
        End Set
    End Property

    Public Property Active() As Boolean
        Get
            Return mActive
        End Get
        Set(ByVal value As Boolean)
            mActive = value
            saveActive()
        End Set
    End Property

    Public Property AdditionalSelection() As Integer
        Get
            Return mAdditionalSelection
        End Get
        Set(ByVal value As Integer)
            mAdditionalSelection = value
            saveAdditionalSelection()
        End Set
    End Property

    Public Property ObjectStatus() As Boolean
        Get
            Return mObjectStatus
        End Get
        Set(ByVal value As Boolean)
            mObjectStatus = value
            saveObjectStatus()
        End Set
    End Property

    Public Property ExtranetUserAdmin() As Boolean
        Get
            Return mExtranetUserAdmin
        End Get
        Set(ByVal value As Boolean)
            mExtranetUserAdmin = value
            saveExtranetUserAdmin()
        End Set
    End Property

    ''' <summary>
    ''' Loads by contact id. mId and mContact are set from the argument before the query, so they
    ''' are in place even when no row matches; in that case every other field keeps its current
    ''' value.
    ''' </summary>
    Public Sub Load(ByVal contactId As Integer)
        Dim lsSQL As String
        Dim aoReader As SqlDataReader
        Dim sqlParams(0) As SqlParameter
        mId = contactId
        ' The id is passed as text to the Contact constructor, e.g. 42 becomes "42".
        mContact = New Renmenex.Contact.Contact(contactId.ToString)
        sqlParams(0) = New SqlParameter("@contact_id", contactId)
        lsSQL = "SELECT * FROM CU_CONTACT WHERE contact_id = @contact_id"
        aoReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, lsSQL, sqlParams)
        Try
        If aoReader.Read Then
            mUserName = aoReader.Item("username").ToString & ""
            ' These columns are cast with no null check, so a DBNull in role_id, UILanguage_id,
            ' ContentLanguage_id or Status makes the load throw, and the Finally block still
            ' closes the reader.
            mRoleId = aoReader("role_id")
            mUILanguageId = aoReader("UILanguage_id")
            mContentLanguageId = aoReader("ContentLanguage_id")
            mStatus = aoReader("Status")
            ' Each flag below falls back to False, or to 0 for the integer columns, when the
            ' column is DBNull. A column missing from the result set is not checked here and
            ' raises an exception; only AdditionalSelection and the four Try blocks further down
            ' escape that.
            If Not TypeOf aoReader("partadmin") Is DBNull Then
                mPartAdmin = aoReader("partadmin")
            Else
                mPartAdmin = False
            End If

            If Not TypeOf aoReader("imageadmin") Is DBNull Then
                mImageAdmin = aoReader("imageadmin")
            Else
                mImageAdmin = False
            End If
            If Not TypeOf aoReader("pictureDisable") Is DBNull Then
                mImageDisable = aoReader("pictureDisable")
            Else
                mImageDisable = False
            End If
            If Not TypeOf aoReader("fileadmin") Is DBNull Then
                mFileAdmin = aoReader("fileadmin")
            Else
                mFileAdmin = False
            End If
            If Not TypeOf aoReader("fileDisable") Is DBNull Then
                mFileDisable = aoReader("fileDisable")
            Else
                mFileDisable = False
            End If
            If Not TypeOf aoReader("setExecutable") Is DBNull Then
                mSetExecutable = aoReader("setExecutable")
            Else
                mSetExecutable = False
            End If
            If Not TypeOf aoReader("internal") Is DBNull Then
                mInternal = aoReader("internal")
            Else
                mInternal = False
            End If
            If Not TypeOf aoReader("deletePage") Is DBNull Then
                mDeletePage = aoReader("deletePage")
            Else
                mDeletePage = 0
            End If
            If Not TypeOf aoReader("CopyNewsletter") Is DBNull Then
                mCopyNewsletter = aoReader("CopyNewsletter")
            Else
                mCopyNewsletter = False
            End If
            If Not TypeOf aoReader("DeleteNewsLetter") Is DBNull Then
                mDeleteNewsletter = aoReader("DeleteNewsLetter")
            Else
                mDeleteNewsletter = 0
            End If
            If Not TypeOf aoReader("NewsletterStatistic") Is DBNull Then
                mNewsletterStatistic = aoReader("NewsletterStatistic")
            Else
                mNewsletterStatistic = False
            End If
            If Not TypeOf aoReader("NewsletterTestPersonSetting") Is DBNull Then
                mNewsletterTestPersonSetting = aoReader("NewsletterTestPersonSetting")
            Else
                mNewsletterTestPersonSetting = False
            End If
            If Not TypeOf aoReader("Active") Is DBNull Then
                mActive = aoReader("Active")
            Else
                mActive = False
            End If
            ' AdditionalSelection alone is checked for existence first, so a table without that
            ' column still loads, with 0 as the value.
            If UtilCommon.IsExistedColumn(aoReader, "AdditionalSelection") Then
                If Not TypeOf aoReader("AdditionalSelection") Is DBNull Then
                    mAdditionalSelection = aoReader("AdditionalSelection")
                Else
                    mAdditionalSelection = 0
                End If
            Else
                mAdditionalSelection = 0
            End If

            ' These four reads are wrapped so that any exception, such as a missing column, is
            ' dropped. The field then keeps its previous value, which on a new instance is the
            ' False initializer.
            Try
                If Not TypeOf aoReader("DragNDropNavigation") Is DBNull Then
                    mDragNDropNavigation = aoReader("DragNDropNavigation")
                Else
                    mDragNDropNavigation = False
                End If
            Catch ex As Exception

            End Try

            Try
                If Not TypeOf aoReader("SelectionDefinition") Is DBNull Then
                    mSelectionDefinition = aoReader("SelectionDefinition")
                Else
                    mSelectionDefinition = False
                End If
            Catch ex As Exception

            End Try

            Try
                If Not TypeOf aoReader("ObjectStatus") Is DBNull Then
                    mObjectStatus = aoReader("ObjectStatus")
                Else
                    mObjectStatus = False
                End If
            Catch ex As Exception

            End Try

            Try
                If Not TypeOf aoReader("ExtranetUserAdmin") Is DBNull Then
                    mExtranetUserAdmin = aoReader("ExtranetUserAdmin")
                Else
                    mExtranetUserAdmin = False
                End If
            Catch ex As Exception

            End Try
        End If
        Finally
            ' Closing in Finally means the reader is closed whether the reads succeed or throw.
            aoReader.Close()
        End Try

    End Sub


    ''' <summary>
    ''' Loads by username. Unlike the id overload, it takes mId from the row and loads the stored
    ''' password. When no row matches, every field, including mId and mContact, stays unchanged.
    ''' </summary>
    Public Sub Load(ByVal userName As String)
        Dim lsSQL As String
        Dim aoReader As SqlDataReader
        Dim sqlParams(0) As SqlParameter
        sqlParams(0) = New SqlParameter("@username", userName)
        lsSQL = "SELECT * FROM CU_CONTACT WHERE username = @username"
        aoReader = SqlHelper.ExecuteReader(Utility.ConnString, CommandType.Text, lsSQL, sqlParams)
        Try
        If aoReader.Read Then
            mUserName = aoReader.Item("username").ToString & ""
            mId = aoReader("contact_id")
            mRoleId = aoReader("role_id")
            mUILanguageId = aoReader("UILanguage_id")
            mContentLanguageId = aoReader("ContentLanguage_id")
            mStatus = aoReader("Status")
            mPassword = aoReader("password").ToString & ""
            ' The Contact is created only after contact_id has been read, so it uses the id from
            ' the row.
            mContact = New Renmenex.Contact.Contact(mId.ToString)
            ' readValue covers both a missing column and DBNull, so every optional column here
            ' falls back the same way, e.g. a null partadmin gives False and a null deletePage
            ' gives 0.
            mPartAdmin = readValue(aoReader, "partadmin", False)
            mImageAdmin = readValue(aoReader, "imageadmin", False)
            mImageDisable = readValue(aoReader, "pictureDisable", False)
            mFileAdmin = readValue(aoReader, "fileadmin", False)
            mFileDisable = readValue(aoReader, "fileDisable", False)
            mSetExecutable = readValue(aoReader, "setExecutable", False)
            mInternal = readValue(aoReader, "internal", False)
            mDeletePage = readValue(aoReader, "deletePage", 0)
            mDeleteNewsletter = readValue(aoReader, "DeleteNewsLetter", 0)
            mCopyNewsletter = readValue(aoReader, "CopyNewsletter", False)
            mNewsletterStatistic = readValue(aoReader, "NewsletterStatistic", False)
            mNewsletterTestPersonSetting = readValue(aoReader, "NewsletterTestPersonSetting", False)
            mDragNDropNavigation = readValue(aoReader, "DragNDropNavigation", False)
            mSelectionDefinition = readValue(aoReader, "SelectionDefinition", False)
            mObjectStatus = readValue(aoReader, "ObjectStatus", False)
            mExtranetUserAdmin = readValue(aoReader, "ExtranetUserAdmin", False)
            mActive = readValue(aoReader, "Active", False)
            ' readValue already returns the default for a missing column, so this check gives the
            ' same result as calling it directly.
            If UtilCommon.IsExistedColumn(aoReader, "AdditionalSelection") Then
                mAdditionalSelection = readValue(aoReader, "AdditionalSelection", 0)
            Else
                mAdditionalSelection = 0
            End If
        End If
        Finally
            aoReader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the default when the column is absent or DBNull, and otherwise the raw value as
    ''' Object. The Object parameter lets one helper serve both False and 0 defaults. The caller's
    ''' assignment converts the result to the field's type at run time, so a value that cannot
    ''' convert to Boolean or Integer throws there.
    ''' </summary>
    Private Shared Function readValue(ByVal reader As SqlDataReader, ByVal column As String, ByVal defaultValue As Object) As Object
        If Not UtilCommon.IsExistedColumn(reader, column) OrElse TypeOf reader(column) Is DBNull Then
            Return defaultValue
        End If
        Return reader(column)
    End Function

    Public Sub Delete()
        ' Removes CU_CONTACT_USER rows for this contact before the CU_CONTACT row itself. The two
        ' statements run as separate calls with no shared transaction, so if the second fails the
        ' first has already taken effect. The in-memory fields are left as they were.
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, "DELETE CU_CONTACT_USER WHERE contact_id =" & mId)
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, "DELETE CU_CONTACT WHERE contact_id =" & mId)
    End Sub

    Private Sub saveRoleId()
        Dim lsSQL As String
        ' Both ids are concatenated as bare numbers, e.g. role 3 for contact 42 gives "Update
        ' CU_CONTACT set role_id =3 where contact_id =42".
        lsSQL = "Update CU_CONTACT set role_id =" & mRoleId & " where contact_id =" & mId
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, lsSQL)
    End Sub

    Private Sub saveUILanguage()
        Dim lsSQL As String
        ' The integer is wrapped in quotes, e.g. '2', leaving the database to convert the text to
        ' the column type.
        lsSQL = "Update CU_CONTACT set UILanguage_id ='" & mUILanguageId & "' where contact_id =" & mId
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, lsSQL)
    End Sub


    Private Sub saveContactLanguage()
        Dim lsSQL As String
        ' Called by the ContentLanguageId setter; it writes the ContentLanguage_id column.
        lsSQL = "Update CU_CONTACT set ContentLanguage_id ='" & mContentLanguageId & "' where contact_id =" & mId
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, lsSQL)
    End Sub

    Private Sub saveUserName()
        Dim lsSQL As String
        Dim sqlParams(1) As SqlParameter
        ' If() swaps Nothing for an empty string so the parameter always carries a string value.
        sqlParams(0) = New SqlParameter("@username", If(mUserName, ""))
        sqlParams(1) = New SqlParameter("@contact_id", mId)
        lsSQL = "Update CU_CONTACT set username = @username where contact_id = @contact_id"
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, lsSQL, sqlParams)
    End Sub

    Private Sub saveStatus()
        Dim lsSQL As String
        ' Status is concatenated unquoted, like role_id, e.g. status =1.
        lsSQL = "Update CU_CONTACT set status =" & mStatus & " where contact_id =" & mId
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, lsSQL)
    End Sub

    Private Sub saveImageAdmin()
        Dim lsSQL As String
        ' A Boolean concatenated into the text becomes "True" or "False", so the statement sets
        ' imageadmin ='True' or ='False' and the database converts that text for the column; the
        ' flag saves below all follow this pattern.
        lsSQL = "Update CU_CONTACT set imageadmin ='" & mImageAdmin & "' where contact_id =" & mId
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, lsSQL)
    End Sub

    Private Sub saveImageDisable()
        Dim lsSQL As String
        lsSQL = "Update CU_CONTACT set pictureDisable ='" & mImageDisable & "' where contact_id =" & mId
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, lsSQL)
    End Sub

    Private Sub saveFileAdmin()
        Dim lsSQL As String
        lsSQL = "Update CU_CONTACT set fileadmin ='" & mFileAdmin & "' where contact_id =" & mId
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, lsSQL)
    End Sub

    Private Sub saveFileDisable()
        Dim lsSQL As String
        lsSQL = "Update CU_CONTACT set fileDisable ='" & mFileDisable & "' where contact_id =" & mId
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, lsSQL)
    End Sub
    Private Sub saveSetExecutable()
        Dim lsSQL As String
        lsSQL = "Update CU_CONTACT set setExecutable ='" & mSetExecutable & "' where contact_id =" & mId
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, lsSQL)
    End Sub
    Private Sub savePartAdmin()
        Dim lsSQL As String
        lsSQL = "Update CU_CONTACT set partadmin ='" & mPartAdmin & "' where contact_id =" & mId
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, lsSQL)
    End Sub

    Private Sub saveInternal()
        Dim lsSQL As String
        lsSQL = "Update CU_CONTACT set internal ='" & mInternal & "' where contact_id =" & mId
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, lsSQL)
    End Sub

    Private Sub saveDeletePage()
        Dim lsSQL As String
        ' DeletePage is an integer but is quoted like the flags, e.g. deletePage ='1'.
        lsSQL = "Update CU_CONTACT set deletePage ='" & mDeletePage & "' where contact_id =" & mId
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, lsSQL)
    End Sub

    Private Sub saveCopyNewsletter()
        Dim lsSQL As String
        Try
            ' The Catch rethrows with a bare Throw, which keeps the original stack trace, so a
            ' failure reaches the setter's caller just as it would without the block; the blocks
            ' below behave the same way.
            lsSQL = "Update CU_CONTACT set CopyNewsletter ='" & mCopyNewsletter & "' where contact_id =" & mId
            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, lsSQL)
        Catch ex As Exception
            Throw

        End Try
    End Sub

    Private Sub saveDeleteNewsletter()
        Dim lsSQL As String
        Try
            lsSQL = "Update CU_CONTACT set DeleteNewsLetter ='" & mDeleteNewsletter & "' where contact_id =" & mId
            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, lsSQL)
        Catch ex As Exception
            Throw

        End Try
    End Sub

    Private Sub saveNewsletterStatistic()
        Dim lsSQL As String
        Try
            lsSQL = "Update CU_CONTACT set NewsletterStatistic ='" & mNewsletterStatistic & "' where contact_id =" & mId
            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, lsSQL)
        Catch ex As Exception
            Throw

        End Try
    End Sub

    Private Sub saveNewsletterTestPersonSetting()
        Dim lsSQL As String
        Try
            lsSQL = "Update CU_CONTACT set NewsletterTestPersonSetting ='" & mNewsletterTestPersonSetting & "' where contact_id =" & mId
            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, lsSQL)
        Catch ex As Exception
            Throw

        End Try
    End Sub

    Private Sub saveDragNDropNavigation()
        Dim lsSQL As String
        Try
            lsSQL = "Update CU_CONTACT set DragNDropNavigation ='" & mDragNDropNavigation & "' where contact_id =" & mId
            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, lsSQL)
        Catch ex As Exception
            Throw

        End Try
    End Sub

    Private Sub saveSelectionDefinition()
        Dim lsSQL As String
        Try
            lsSQL = "Update CU_CONTACT set SelectionDefinition ='" & mSelectionDefinition & "' where contact_id =" & mId
            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, lsSQL)
        Catch ex As Exception
            Throw

        End Try
    End Sub

    Private Sub saveActive()
        Dim lsSQL As String
        Try
            lsSQL = "Update CU_CONTACT set Active ='" & mActive & "' where contact_id =" & mId
            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, lsSQL)
        Catch ex As Exception
            Throw

        End Try
    End Sub

    Private Sub saveAdditionalSelection()
        Dim lsSQL As String
        Try
            ' Unlike UILanguage_id and deletePage, this integer is inserted unquoted through
            ' ToString, e.g. AdditionalSelection =2.
            lsSQL = "Update CU_CONTACT set AdditionalSelection =" & mAdditionalSelection.ToString() & " where contact_id =" & mId
            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, lsSQL)
        Catch ex As Exception
            Throw

        End Try
    End Sub

    Private Sub saveExtranetUserAdmin()
        Dim lsSQL As String
        Try
            lsSQL = "Update CU_CONTACT set ExtranetUserAdmin ='" & mExtranetUserAdmin & "' where contact_id =" & mId
            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, lsSQL)
        Catch ex As Exception
            Throw

        End Try
    End Sub

    Private Sub saveObjectStatus()
        Dim lsSQL As String
        Try
            Dim param(1) As SqlParameter
            Dim i As Integer = 0
            ' The parameters are typed explicitly, Int for the id and Bit for the flag, so the
            ' Boolean is sent as a bit value rather than as text.
            param(i) = New SqlParameter("@aContactId", SqlDbType.Int)
            param(i).Value = mId
            i += 1
            param(i) = New SqlParameter("@aObjectStatus", SqlDbType.Bit)
            param(i).Value = mObjectStatus
            lsSQL = "Update CU_CONTACT set ObjectStatus = @aObjectStatus where contact_id = @aContactId "
            ' Any exception from this update is caught and discarded. The caller is not told when
            ' ObjectStatus fails to save, and mObjectStatus still holds the new value.
            SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, lsSQL, param)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Public, so callers can write a password directly. It updates only the database row, not
    ''' mPassword, so the Password getter keeps returning whatever was loaded, or the mask. A
    ''' Nothing argument is stored as an empty string.
    ''' </summary>
    Public Sub SetPassword(ByVal password As String)
        Dim lsSQL As String
        Dim sqlParams(1) As SqlParameter
        sqlParams(0) = New SqlParameter("@password", If(password, ""))
        sqlParams(1) = New SqlParameter("@contact_id", mId)
        lsSQL = "Update CU_CONTACT set password = @password where contact_id = @contact_id"
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.Text, lsSQL, sqlParams)
    End Sub

    Public Sub New()
        ' Leaves mId at 0 and mContact unset; call a Load overload before using the setters or the
        ' contact-backed properties.
        MyBase.New()
    End Sub

    Public Sub New(ByVal userId As Integer)
        MyBase.New()
        ' Runs Load(Integer), so the instance has its id and Contact even when no CU_CONTACT row
        ' matches.
        Load(userId)
    End Sub

    ''' <summary>
    ''' Returns True as soon as the user and the object share at least one group, compared by Id.
    ''' Every user group is checked against every object group, so the cost grows with the product
    ''' of the two group counts. Either set being empty yields False. For example, user groups 1 and
    ''' 5 against object groups 5 and 9 return True at the pair 5 and 5.
    ''' </summary>
    Public Function HasPermissionOnObject(ByVal obj As Obj) As Boolean
        ' Reading Groups here may build the collection on first use.
        For Each userGroup As Group In Groups
            For Each objGroup As Group In obj.Groups
                If userGroup.Id = objGroup.Id Then
                    Return True
                End If
            Next
        Next
        Return False
    End Function

End Class
