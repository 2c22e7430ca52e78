Imports System.Data.SqlClient
Imports System.Web
Imports Microsoft.ApplicationBlocks.Data

''' <summary>
''' Manages relations between objcts
''' </summary>
Public Class Relation
    Private mRelationId As Integer
    Private mParentId As Integer
    Private mChildId As Integer
    Private mStatus As Integer
    Private mMode As Integer
    Private mType As Integer
    Private mPosition As Integer
    Private mChildObj As Obj
    Private mParentObj As Obj

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Constructor used internally from Relations
    ''' </summary>
    Public Sub New(ByVal childObject As Obj)
        mChildObj = childObject
    End Sub

    ''' <summary>
    ''' The relations_obj_id of the relation
    ''' </summary>
    Public Property RelationId() As Integer
        Get
            Return mRelationId
        End Get
        Set(ByVal Value As Integer)
            mRelationId = Value
            ' Assigning RelationId reloads every field from the database; a value of 0 or less
            ' makes Load look the row up by the current ParentId and ChildId instead.
            Load(mRelationId)
        End Set
    End Property

    ''' <summary>
    ''' The OBJ_ID of the parent (typ. mostly the ID of the Page in which the Obj resides)
    ''' </summary>
    Public Property ParentId() As Integer
        Get
            Return mParentId
        End Get
        Set(ByVal Value As Integer)
            mParentId = Value
        End Set
    End Property

    ''' <summary>
    ''' The ID of the child (Obj)
    ''' </summary>
    Public Property ChildId() As Integer
        Get
            Return mChildId
        End Get
        Set(ByVal Value As Integer)
            mChildId = Value
        End Set
    End Property

    ''' <summary>
    ''' Status of the Relation
    ''' </summary>
    Public Property Status() As RelationStatus
        Get
            Return mStatus
        End Get
        Set(ByVal Value As RelationStatus)
            mStatus = Value
            ' Status, RelationType and Mode write through to the database on assignment, so a
            ' relation filled by PopulateData should be changed through these setters only when
            ' the row update is wanted.
            saveField(mStatus, "status")
        End Set
    End Property

    ''' <summary>
    ''' Type of Relation
    ''' </summary>
    Public Property RelationType() As RelationType
        Get
            Return mType
        End Get
        Set(ByVal Value As RelationType)
            mType = Value
            saveField(mType, "type")
        End Set
    End Property

    ''' <summary>
    ''' Mode of the Relation
    ''' </summary>
    Public Property Mode() As RelationMode
        Get
            Return mMode
        End Get
        Set(ByVal Value As RelationMode)
            mMode = Value
            saveField(mMode, "mode")
        End Set
    End Property

    ''' <summary>
    ''' Position in the Context
    ''' </summary>
    Public Property Position() As Integer
        Get
            Return mPosition
        End Get
        Set(ByVal Value As Integer)
            mPosition = Value
            ' Position goes to the ChangeOrder stored procedure with the relation id and the new
            ' position; this runs even when RelationId is 0.
            savePosition()
        End Set
    End Property

    ''' <summary>
    ''' The parent Obj as an OBj
    ''' </summary>
    Public ReadOnly Property ParentObj() As Obj
        Get
            ' Built once from mParentId; assigning ParentId later does not replace the cached
            ' object.
            If (mParentObj Is Nothing) Then mParentObj = New Obj(mParentId)
            Return mParentObj
        End Get
    End Property

    ''' <summary>
    ''' The childobj as an Obj
    ''' </summary>
    Public ReadOnly Property ChildObj() As Obj
        Get
            ' The constructor taking an Obj fills this cache up front, so ChildId is then never
            ' used to build it.
            If (mChildObj Is Nothing) Then mChildObj = New Obj(mChildId)
            Return mChildObj
        End Get
    End Property

    ''' <summary>
    ''' Loads a specific relation. Requires RelationId or ParentId and ChildId to be set (use either one of these props).
    ''' </summary>
    Public Sub Load()
        Load(0)
    End Sub

    ''' <summary>
    ''' Loads the relations
    ''' </summary>
    ''' <param name="relationId">Will load directly on the RelationId</param>
    Public Sub Load(ByVal relationId As Integer)
        Dim strSql As String

        ' A positive id selects by primary key; otherwise the ParentId and ChildId pair already
        ' set on this instance is used.
        If relationId > 0 Then
            strSql = " SELECT obj_relations_id,parent_obj_id, child_obj_id, status, mode, position, type FROM obj_relations WHERE obj_relations_id = " & relationId
        Else
            strSql = " SELECT obj_relations_id,parent_obj_id, child_obj_id, status, mode, position, type FROM obj_relations WHERE parent_obj_id = " & ParentId & " AND child_obj_id = " & ChildId
        End If

        Dim sdrRelations As SqlDataReader = Utility.getReader(strSql)
        ' When no row matches, the fields keep their previous values and no error is raised; only
        ' the first matching row is read.
        If sdrRelations.Read Then
            PopulateData(sdrRelations)
        End If

        sdrRelations.Close()
    End Sub

    ''' <summary>
    ''' The reader must be on a row with all seven columns; a NULL in any of them makes CType throw.
    ''' </summary>
    Public Sub PopulateData(ByVal sdrRelations As SqlDataReader)
        mRelationId = CType(sdrRelations("obj_relations_id"), Integer)
        mParentId = CType(sdrRelations("parent_obj_id"), Integer)
        mChildId = CType(sdrRelations("child_obj_id"), Integer)
        mMode = CType(sdrRelations("mode"), Integer)
        mStatus = CType(sdrRelations("status"), Integer)
        mPosition = CType(sdrRelations("position"), Integer)
        mType = CType(sdrRelations("type"), Integer)
    End Sub

    ''' <summary>
    ''' Deletes this relation
    ''' </summary>
    Public Sub Delete()
        ' The history entry is written before the row is removed, so it still sees the relation's
        ' values.
        UtilHistory.RelationHistory.MakeRelation(Me, UtilHistory.HistoryActivities.Deleted)

        ' For type 1 relations the later siblings under the same parent close the gap, e.g.
        ' deleting position 3 of 5 turns positions 4 and 5 into 3 and 4.
        If mType = 1 Then
            Dim strSql As String
            strSql = "UPDATE obj_relations SET [position] = ([position] -1 )WHERE type=1 AND parent_obj_id = " & mParentId & "  AND [position] > " & mPosition
            Utility.ExecNonQuery(strSql, 720)
        End If

        Dim strSQLDel As String
        strSQLDel = "Delete obj_relations WHERE obj_relations_id = " & mRelationId
        Utility.ExecNonQuery(strSQLDel, 720)
    End Sub

    ''' <summary>
    ''' strName is placed into the SQL text as a column name, so pass only fixed column names. The
    ''' row update is skipped when RelationId is 0, but the history entry is always written.
    ''' </summary>
    Friend Sub saveField(ByVal intValue As Integer, ByVal strName As String)
        If mRelationId > 0 Then
            Dim strSql As String
            strSql = "UPDATE obj_relations SET " & strName & "=" & intValue & " WHERE obj_relations_id = " & mRelationId
            Utility.ExecNonQuery(strSql, 150)
        End If
        UtilHistory.RelationHistory.MakeRelation(Me, UtilHistory.HistoryActivities.Updated)
    End Sub

    Private Sub savePosition()
        Dim sqlParams(1) As SqlParameter
        sqlParams(0) = New SqlParameter("@rel_id", SqlDbType.Int)
        sqlParams(0).Value = mRelationId
        sqlParams(1) = New SqlParameter("@newpos", SqlDbType.Int)
        sqlParams(1).Value = mPosition
        SqlHelper.ExecuteNonQuery(Utility.ConnString, CommandType.StoredProcedure, "ChangeOrder", sqlParams)
        UtilHistory.RelationHistory.MakeRelation(Me, UtilHistory.HistoryActivities.Updated)
    End Sub
End Class

''' <summary>
''' Collection to store relations
''' </summary>
Public Class Relations
    Implements IEnumerable

    ''' <summary>
    ''' Keys are "Id" followed by the relation id, so adding a second relation with the same id
    ''' makes Collection.Add throw ArgumentException.
    ''' </summary>
    Private mCol As New Collection
    Private mObj As Obj

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ByVal currentObj As Obj)
        mObj = currentObj
    End Sub

    ''' <summary>
    ''' Opens a new relation in a context Array
    ''' </summary>
    Public Function Add(ByVal relationId As Integer) As Relation
        Dim objRelation As New Relation
        With objRelation
            .RelationId = relationId
        End With
        mCol.Add(objRelation, "Id" & relationId)
        Return objRelation
    End Function

    ''' <summary>
    ''' Overloaded Function to add a Relationobject
    ''' </summary>
    ''' <param name="Relation">Relation-Object</param>
    Public Sub Add(ByVal Relation As Relation)
        mCol.Add(Relation, "Id" & Relation.RelationId)
    End Sub

    ''' <summary>
    ''' An Integer indexKey is a 1-based position; a String must be the "Id" key, e.g. "Id42".
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal indexKey As Object) As Relation
        Get
            Return CType(mCol(indexKey), Relation)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return mCol.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mCol.GetEnumerator
    End Function

    Public Sub Remove(ByVal indexKey As String)
        mCol.Remove(indexKey)
    End Sub

    ''' <summary>
    ''' Index is 1-based, as in the VB Collection.
    ''' </summary>
    Public Sub Remove(ByVal index As Integer)
        mCol.Remove(index)
    End Sub
End Class
