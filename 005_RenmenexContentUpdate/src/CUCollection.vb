' Holds three types: two keyed collections and an event object. CUCollectionOLD stores entries
' under lowercased keys in a NameObjectCollectionBase and pairs a one-based integer indexer with
' its own enumerator. CUCollection wraps a Visual Basic Collection and stores a value with a
' duplicate name under a GUID-suffixed key instead of rejecting it. CUEvent carries an event id
' and name plus an Obj, and builds its Workflow lazily from a role and contact that are read from
' Identity on first access. Obj must be assigned before Workflow is read.
Imports System.Collections.Specialized

''' <summary>
''' Keys are lowercased on every add, lookup and removal, so "Title" and "title" name the same
''' entry. Item(Integer) is one-based, but Remove(Integer) passes its index straight to
''' BaseRemoveAt, which is zero-based.
''' </summary>
Public Class CUCollectionOLD
    Inherits NameObjectCollectionBase

    ''' <summary>
    ''' ContainerCollectionEnumerator
    ''' An enumerator for the ContainerCollection
    ''' </summary>
    Public Class ContainerCollectionEnumerator
        Implements IEnumerator

        ''' <summary>
        ''' Starts at -1 so the first MoveNext lands on position 0. Current asks for index + 1
        ''' because the one-based indexer subtracts one again.
        ''' </summary>
        Private index As Integer = -1
        Private objContainerCollection As CUCollectionOLD

        Sub New(ByVal objContainerCollection As CUCollectionOLD)
            Me.objContainerCollection = objContainerCollection
        End Sub

        Public ReadOnly Property Current() As Object Implements IEnumerator.Current
            Get
                Return objContainerCollection(index + 1)
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            ' With Count 3, index moves through 0, 1 and 2, and the fourth call returns False
            ' without moving. An empty collection returns False at once.
            If index < objContainerCollection.Count - 1 Then
                index += 1
                Return True
            End If

            Return False
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            index = -1
        End Sub
    End Class

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Keys are compared lowercased, so for "A" and "a" the first entry wins and the second is only
    ''' logged. A Nothing dictionary returns before IsReadOnly is set, which leaves the collection
    ''' writable.
    ''' </summary>
    Public Sub New(ByVal dictionary As IDictionary, ByVal isReadOnly As Boolean)
        If dictionary Is Nothing Then Exit Sub


        For Each de As DictionaryEntry In dictionary
            If Not Me.ContainsKey(de.Key) Then
                MyBase.BaseAdd(CStr(de.Key).ToLower(), de.Value)
            Else
                Utility.LogDev("CUCollection", "new", "CUCollection.vb", "key:" & de.Key, "An entry with the same key already exists.")
            End If
        Next

        Me.IsReadOnly = isReadOnly
    End Sub

    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As Object
        Get
            ' Converts the one-based caller index to the base's zero-based position, so Item(1)
            ' reads BaseGet(0).
            index = index - 1
            Return MyBase.BaseGet(index)
        End Get
    End Property

    Default Public Overloads Property Item(ByVal key As String) As Object
        Get
            ' A Nothing key returns Nothing here instead of failing in ToLower.
            If key Is Nothing Then
                Return Nothing
            End If
            key = key.ToLower()
            Return MyBase.BaseGet(key)
        End Get
        Set(ByVal Value As Object)
            key = key.ToLower()
            MyBase.BaseSet(key, Value)
        End Set
    End Property

    Public Function AllKeys() As String()
        Return MyBase.BaseGetAllKeys()
    End Function

    Public Function AllValues() As Object()
        Return MyBase.BaseGetAllValues()
    End Function

    Public Function HasKeys() As Boolean
        Return MyBase.BaseHasKeys()
    End Function

    Public Overloads Function ContainsKey(ByVal key As String) As Boolean
        If key Is Nothing Then Return False
        key = key.ToLower()

        ' Linear scan over a fresh copy of all keys, so each call costs time proportional to
        ' Count.
        If Array.IndexOf(MyBase.BaseGetAllKeys(), key) > -1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The value comes before the key in the arguments. A Nothing key is silently ignored. A
    ''' duplicate is stored under key &amp; "-" &amp; Count: if "title" exists and Count is 3, the
    ''' new entry is "title-3".
    ''' </summary>
    Public Shadows Sub Add(ByVal value As Object, ByVal key As String)
        If key Is Nothing Then Exit Sub
        key = key.ToLower()

        If Not Me.ContainsKey(key) Then
            MyBase.BaseAdd(key, value)
        Else
            MyBase.BaseAdd(key & "-" & Me.Count, value)
        End If
    End Sub

    Public Overloads Sub Remove(ByVal key As String)
        key = key.ToLower()
        MyBase.BaseRemove(key)
    End Sub

    Public Overloads Sub Remove(ByVal index As Integer)
        MyBase.BaseRemoveAt(index)
    End Sub

    ''' <summary>
    ''' The argument is the source. Entries from its zero-based position index to its end are added
    ''' to Me through Add, so duplicate keys are renamed rather than overwritten.
    ''' </summary>
    Public Sub CopyTo(ByVal array As CUCollectionOLD, ByVal index As Integer)
        If array Is Nothing Then Exit Sub

        For i As Integer = index To array.Count - 1
            Me.Add(array(i + 1), array.Keys(i))
        Next i
    End Sub

    Public Shadows Function GetEnumerator() As ContainerCollectionEnumerator
        Return New ContainerCollectionEnumerator(Me)
    End Function
End Class
''' <summary>
''' Backed by a Visual Basic Collection, so integer indexes are one-based and string keys match
''' case-insensitively.
''' </summary>
Public Class CUCollection
    Implements ICollection
    Implements IEnumerable

    Dim mcol As New Collection()
    Private ReadOnly mSyncRoot As New Object()

    Public Sub CopyTo(array As System.Array, index As Integer) Implements System.Collections.ICollection.CopyTo
        Dim position As Integer = index
        ' Writes items in collection order into consecutive slots from index, so the target array
        ' needs Count free slots starting there.
        For Each item As Object In mcol
            array.SetValue(item, position)
            position += 1
        Next
    End Sub
    Public ReadOnly Property Count As Integer Implements System.Collections.ICollection.Count
        Get
            Return mcol.Count ' get collection count.
        End Get
    End Property
    Public ReadOnly Property IsSynchronized As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property SyncRoot As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return mSyncRoot
        End Get
    End Property
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return mcol.GetEnumerator() ' get the collection enumerator.
    End Function

    Private Function MakeUniqueKey(ByVal name As String) As String
        ' For name "img" the result is "img_" followed by the 32 hex digits of a new GUID, which
        ' makes a clash with an existing key practically impossible.
        Dim additionKey As String = Guid.NewGuid.ToString.Replace("-", "")
        Return String.Format("{0}_{1}", name, additionKey)
    End Function
    ''' <summary>
    ''' A duplicate name is still stored, but under a generated key, so Item(name) keeps returning
    ''' the first value added with that name.
    ''' </summary>
    Public Function Add(ByVal value As Object, ByVal name As String) As Integer
        If Not mcol.Contains(name) Then
            mcol.Add(value, name)
        Else
            mcol.Add(value, MakeUniqueKey(name))
        End If
    End Function
    Public Function AddFirst(ByVal value As Object, ByVal name As String) As Integer
        If Not mcol.Contains(name) Then
            ' Before position 1 puts the new item at the front and shifts every existing item's
            ' index up by one.
            mcol.Add(value, name, 1)
        Else
            mcol.Add(value, MakeUniqueKey(name), 1)
        End If
    End Function
    Public Sub Clear() ' remove all of the components of the collection
        ' Replaces the backing Collection instead of emptying it, so an enumerator obtained
        ' earlier keeps walking the old items.
        mcol = New Collection()
    End Sub
    Public Function Contains(ByVal key As String) As Boolean
        Return mcol.Contains(key)
    End Function
    ''' <summary>
    ''' indexKey may be a one-based integer position or a string key, and it is handed straight to
    ''' the Collection.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal indexKey As Object) As Object
        Get
            Return mcol(indexKey)
        End Get
    End Property

    ''' <summary>
    ''' Casts every item to Obj, so only collections that hold Obj items can be searched. Names are
    ''' compared ordinal and case-insensitive, the first match is returned, and Nothing is returned
    ''' when no item matches.
    ''' </summary>
    Public Function FindByObjName(ByVal objName As String) As Obj
        For Each j As Obj In mcol
            If j IsNot Nothing AndAlso j.ObjName.Equals(objName, StringComparison.OrdinalIgnoreCase) Then
                Return j
            End If
        Next
        Return Nothing
    End Function

    Public Sub Remove(ByVal index As Integer)
        mcol.Remove(index)
    End Sub
End Class
Public Class CUEvent
    Dim mName As String
    Dim mId As Integer
    Dim mObj As Obj
    Dim mWorkflow As Workflow
    Dim mContactId As Integer = -10 'to load Identity only when accessed, -10 used to not load in constructor
    Dim mRoleId As Integer = -10
    Public Enum CU_EVENT
        Publish = 1
        ' The content-monitoring event (013 SelectWorkflow's monitoring column).
        EVENT_CU_CONTENT_MONITORING = 11
    End Enum

    Sub New()
    End Sub
    Sub New(ByVal id As Integer, ByVal name As String)
        mName = name
        mId = id
    End Sub

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property
    Public Property Id() As Integer
        Get
            Return mId
        End Get
        Set(ByVal value As Integer)
            mId = value
        End Set
    End Property

    Public Property Obj() As Obj
        Get
            Return mObj
        End Get
        Set(ByVal value As Obj)
            mObj = value
        End Set
    End Property

    ''' <summary>
    ''' The first read replaces the -10 sentinel with Identity.RoleId, and later reads return the
    ''' cached value.
    ''' </summary>
    Public Property RoleId() As Integer
        Get
            If mRoleId = -10 Then
                mRoleId = Identity.RoleId
            End If
            Return mRoleId
        End Get
        Set(ByVal value As Integer)
            mRoleId = value
            ' Drops the cached Workflow so the next read rebuilds it with the new role. Setting
            ' ContactId does not do this, so a contact change must come before the first Workflow
            ' read.
            mWorkflow = Nothing
        End Set
    End Property

    Public Property ContactId() As Integer
        Get
            If mContactId = -10 Then
                mContactId = Identity.ContactId
            End If
            Return mContactId
        End Get
        Set(ByVal value As Integer)
            mContactId = value
        End Set
    End Property

    Public ReadOnly Property Workflow() As Workflow
        Get
            ' Built once and then cached. It dereferences mObj, so Obj must already be set.
            ' Reading RoleId and ContactId here may pull them from Identity before Load runs.
            If mWorkflow Is Nothing Then
                mWorkflow = New Workflow
                mWorkflow.ObjId = mObj.Id
                mWorkflow.Obj = mObj
                mWorkflow.LanguageId = -1
                mWorkflow.EventId = mId
                mWorkflow.RoleId = RoleId
                mWorkflow.ContactId = ContactId
                mWorkflow.Load()
            End If
            Return mWorkflow
        End Get
    End Property

End Class
