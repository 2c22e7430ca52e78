Imports Microsoft.ApplicationBlocks.Data
Imports System.Data.SqlClient

''' <summary>
''' Models one FILECATEGORIES row: its name (Bezeichnung), status, type and mandatory value, plus
''' the operations that link a category to a file path in FILECATEGORIES_CATEGORIES. Load,
''' IsAssignedToFile, RemoveCategory and SetCategory all work from the current ID, so ID must be set
''' directly or filled by LoadByName first. Save writes through the stored procedure
''' SaveFileCategory and takes back the ID it returns. Both loaders leave the fields untouched when
''' no row is found.
''' </summary>
Public Class FileCategory
    Private mBezeichnung As String
    Private mID As Integer
    Private mStatus As Integer
    'ID eines Wertes in FILECATEGORIES_VALUES; z.bsp 10 für Stein
    Private mType As Integer = 1
    Private mMandatory As Integer

    Public Property ID() As Integer
        Get
            Return mID
        End Get
        Set(ByVal Value As Integer)
            mID = Value
        End Set
    End Property
    Public Property Status() As Integer
        Get
            Return mStatus
        End Get
        Set(ByVal Value As Integer)
            mStatus = Value
        End Set
    End Property

    Public Property Bezeichnung() As String
        Get
            Return mBezeichnung
        End Get
        Set(ByVal Value As String)
            mBezeichnung = Value
        End Set
    End Property
    Public Property Type() As Integer
        Get
            Return mType
        End Get
        Set(ByVal Value As Integer)
            mType = Value
        End Set
    End Property
    Public Property Mandatory() As Integer
        Get
            Return mMandatory
        End Get
        Set(ByVal Value As Integer)
            mMandatory = Value
        End Set
    End Property

    Public Sub LoadByName(ByVal name As String)
        Dim lReader As SqlDataReader
        Dim lSQL As String = ""
        lSQL = "SELECT * FROM FILECATEGORIES where category_name=@name"

        lReader = SqlHelper.ExecuteReader(ConnString, CommandType.Text, lSQL, New SqlParameter("@name", If(name, "")))
        ' Fields change only when a row exists. A name with no match leaves the object as it was,
        ' and null type or mandatory columns keep their previous values, so type defaults to 1.
        If lReader.Read() Then
            ID = Convert.ToInt32(lReader("category_id"))
            Bezeichnung = Convert.ToString(lReader("category_name"))
            Status = Convert.ToInt32(lReader("status"))
            If Not IsDBNull(lReader("type")) Then
                Type = Convert.ToInt32(lReader("type"))
            End If
            If Not IsDBNull(lReader("mandatory")) Then
                Mandatory = Convert.ToInt32(lReader("mandatory"))
            End If
        End If
        lReader.Close()

    End Sub

    Public Sub Load()
        Dim lReader As SqlDataReader
        Dim lSQL As String = ""
        ' ID is written into the text as an integer literal; if no row has that ID, the other
        ' fields stay unchanged.
        lSQL = "SELECT * FROM FILECATEGORIES where category_id=" & ID

        lReader = SqlHelper.ExecuteReader(ConnString, CommandType.Text, lSQL)
        If lReader.Read() Then
            Bezeichnung = Convert.ToString(lReader("category_name"))
            Status = Convert.ToInt32(lReader("status"))
            If Not IsDBNull(lReader("type")) Then
                Type = Convert.ToInt32(lReader("type"))
            End If
            If Not IsDBNull(lReader("mandatory")) Then
                Mandatory = Convert.ToInt32(lReader("mandatory"))
            End If
        End If
        lReader.Close()
    End Sub

    ''' <summary>
    ''' speichern der Filecategory
    ''' </summary>
    Public Sub Save()
        Dim lArPm(4) As SqlParameter
        lArPm(0) = New SqlParameter("@category_id", SqlDbType.Int)
        ' InputOutput: the current ID goes in, and after the call mID takes whatever the procedure
        ' wrote back to @category_id.
        lArPm(0).Direction = ParameterDirection.InputOutput
        lArPm(0).Value = mID

        lArPm(1) = New SqlParameter("@status", SqlDbType.Int)
        lArPm(1).Value = mStatus

        lArPm(2) = New SqlParameter("@category_name", SqlDbType.VarChar, 50)
        lArPm(2).Value = mBezeichnung
        lArPm(3) = New SqlParameter("@type", SqlDbType.Int)
        lArPm(3).Value = mType

        lArPm(4) = New SqlParameter("@mandatory", SqlDbType.Int)
        lArPm(4).Value = mMandatory


        SqlHelper.ExecuteNonQuery(ConnString, CommandType.StoredProcedure, "SaveFileCategory", lArPm)
        mID = Convert.ToInt32(lArPm(0).Value)
    End Sub

    ''' <summary>
    ''' Zuweisen der Filecategorie zu einem File
    ''' </summary>
    ''' <param name="path"></param>
    Public Sub SetCategory(ByVal path As String)
        Dim lArPm(1) As SqlParameter
        lArPm(0) = New SqlParameter("@category_id", SqlDbType.Int)
        lArPm(0).Value = ID

        lArPm(1) = New SqlParameter("@path", SqlDbType.VarChar, 200)
        lArPm(1).Value = path
        ' Links this category's ID to the path through the stored procedure SetFilecategory.
        SqlHelper.ExecuteNonQuery(ConnString, CommandType.StoredProcedure, "SetFilecategory", lArPm)
    End Sub


    Public Function IsAssignedToFile(ByVal path As String) As Boolean
        Dim lReader As SqlDataReader
        Dim lSQL As String = ""
        ' Counts the assignment rows for this ID and path; the reader is closed on every return
        ' path below.
        lSQL = "SELECT count(*) as anz FROM FILECATEGORIES_CATEGORIES where fk_category_id=" & ID & " AND path=@path"

        lReader = SqlHelper.ExecuteReader(ConnString, CommandType.Text, lSQL, New SqlParameter("@path", If(path, "")))
        If lReader.Read() Then
            If Convert.ToInt32(lReader("anz")) > 0 Then
                lReader.Close()
                Return True
            Else
                lReader.Close()
                Return False

            End If
        Else
            lReader.Close()
            Return False
        End If

    End Function

    Public Sub RemoveCategory(ByVal path As String)
        Dim lSQL As String = ""
        ' Removes only this category's assignment for the path, while RemoveCategories drops every
        ' assignment of that path.
        lSQL = "delete from FILECATEGORIES_CATEGORIES where path=@path and fk_category_id=" & ID

        SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, lSQL, New SqlParameter("@path", If(path, "")))
    End Sub

    Public Shared Sub RemoveCategories(ByVal path As String)
        Dim lSQL As String = ""
        lSQL = "delete from FILECATEGORIES_CATEGORIES where path=@path"

        ' Shared, so it needs no instance; a Nothing path is sent as an empty string.
        SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, lSQL, New SqlParameter("@path", If(path, "")))
    End Sub
  
End Class
