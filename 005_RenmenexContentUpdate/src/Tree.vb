' Builds an in-memory hierarchy of named, numbered nodes and renders it as nested HTML lists of
' checkboxes. AddChild links nodes both ways: it sets the child's Parent and appends the child to
' the lazily created Children list. GetParent searches this hierarchy depth-first by id. BuildTree
' writes a hidden field with the selected ids and an outer list, which RenderTree fills
' recursively; RenderLeaf writes each checkbox, and IsChecked marks those whose id is in the
' selection.
Imports System.Collections.Generic
Imports System.Text

Public Class Tree

#Region "Fields"

    Private mParentId As Int32
    Private mId As Int32
    Private mName As String
    Private mLevel As Int32
    ''' <summary>
    ''' Stays Nothing until the first AddChild, which is why HasChild tests for Nothing before it
    ''' reads Count.
    ''' </summary>
    Private mChildren As List(Of Tree)
    Private mParent As Tree

#End Region

#Region "Properties"
    Public Property ParentId() As Int32
        Get
            Return Me.mParentId
        End Get
        Set(ByVal value As Int32)
            mParentId = value
        End Set
    End Property
    Public Property Id() As Int32
        Get
            Return Me.mId
        End Get
        Set(ByVal value As Int32)
            mId = value
        End Set
    End Property
    Public Property Name() As String
        Get
            Return Me.mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property
    Public Property Level() As Int32
        Get
            Return Me.mLevel
        End Get
        Set(ByVal value As Int32)
            mLevel = value
        End Set
    End Property
    Public Property Parent() As Tree
        Get
            Return Me.mParent
        End Get
        Set(ByVal value As Tree)
            mParent = value
        End Set
    End Property
    Public ReadOnly Property Children() As List(Of Tree)
        Get
            Return Me.mChildren
        End Get
    End Property
    Public ReadOnly Property HasChild() As Boolean
        Get
            Return (Not (Me.mChildren Is Nothing)) AndAlso Me.mChildren.Count > 0
        End Get
    End Property
#End Region

#Region "Methods"

    ''' <summary>
    ''' The parent id is taken from the argument, not from Me.Id, so the caller must pass a matching
    ''' value. That value later appears as data-parent-id in the markup.
    ''' </summary>
    Public Function AddChild(ByVal parentTreeId As Int32, ByVal treeId As Int32, ByVal treeName As String, ByVal childLevel As Int32) As Tree
        If mChildren Is Nothing Then
            mChildren = New List(Of Tree)
        End If
        Dim child = New Tree()
        child.ParentId = parentTreeId
        child.Id = treeId
        child.Name = treeName
        child.Level = childLevel
        child.Parent = Me
        mChildren.Add(child)
        Return child
    End Function

    ''' <summary>
    ''' Despite its name, this returns the node whose own Id equals pId. It searches the given node
    ''' first, then its children in order, descending depth-first, and returns the first match. It
    ''' returns Nothing when node is Nothing or no id matches.
    ''' </summary>
    Public Shared Function GetParent(ByVal node As Tree, ByVal pId As Int32) As Tree
        If Not node Is Nothing Then
            If node.Id = pId Then
                Return node
            End If
            If node.HasChild Then
                For Each curNode As Tree In node.Children
                    If curNode.Id = pId Then
                        Return curNode
                    End If
                    If curNode.HasChild Then
                        Dim foundNode As Tree = GetParent(curNode, pId)
                        If Not foundNode Is Nothing Then
                            Return foundNode
                        End If
                    End If
                Next
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the markup for a whole checkbox tree. The hidden field named strName holds the
    ''' selected ids, and the outer ul gets the id "ul" plus strName, with the disabled attribute
    ''' when requested.
    ''' </summary>
    Public Shared Function BuildTree(ByVal root As Tree, ByVal currentNodeIds As List(Of Int32), ByVal strName As String, ByVal disabled As Boolean) As StringBuilder
        Dim strTree As New StringBuilder()
        Dim strIds As String = String.Empty

        'Hidden field containing the selected values (comma separated)
        If Not currentNodeIds Is Nothing AndAlso currentNodeIds.Count > 0 Then
            ' Joins the ids with commas in list order, so 3, 7 and 12 become "3,7,12". A Nothing
            ' or empty list leaves the value empty.
            For Each curId In currentNodeIds
                If String.IsNullOrEmpty(strIds) Then
                    strIds = curId.ToString()
                Else
                    strIds = String.Format("{0},{1}", strIds, curId)
                End If
            Next
        End If
        'Create the tree
        Dim strDisabled As String = ""
        If disabled Then
            strDisabled = "disabled=""disabled"""
        End If
        strTree.AppendLine(String.Format("<input type=""hidden"" id=""{0}"" name=""{0}"" value=""{1}"" />", strName, strIds))

        strTree.AppendLine(String.Format("<ul class='CheckBox vertical cu-tree' id='ul{0}' {1}>", strName, strDisabled))

        Tree.RenderTree(root, strTree, currentNodeIds)

        strTree.AppendLine("</ul>")

        Return strTree
    End Function

    ''' <summary>
    ''' A node without children is written as a single item only when its Id is positive. For a node
    ''' with children, the node itself is not written; each child becomes an li. A child with its
    ''' own children gets a toggle link, its checkbox and a nested ul filled by recursion.
    ''' </summary>
    Private Shared Sub RenderTree(ByVal nodeTree As Tree, ByVal strTree As StringBuilder, ByVal currentNodeIds As List(Of Int32))

        If Not nodeTree.HasChild AndAlso nodeTree.Id > 0 Then
            strTree.AppendLine("<li class='checkbox haslist active'>")
            Tree.RenderLeaf(nodeTree, strTree, currentNodeIds)
            strTree.AppendLine("</li>")
        ElseIf nodeTree.HasChild Then
            For Each node In nodeTree.Children
                strTree.AppendLine("<li class='checkbox haslist active'>")
                If Not node.HasChild Then
                    Tree.RenderLeaf(node, strTree, currentNodeIds)
                Else
                    strTree.AppendLine("<a class='icon iconsublist' href='javascript:void(0)'></a>")
                    Tree.RenderLeaf(node, strTree, currentNodeIds)

                    strTree.AppendLine("<ul style='display: block;'>")
                    Tree.RenderTree(node, strTree, currentNodeIds)
                    strTree.AppendLine("</ul>")
                End If
                strTree.AppendLine("</li>")
            Next
        End If
    End Sub

    ''' <summary>
    ''' Writes one checkbox with a label. The checkbox's id, name and value all come from the node
    ''' Id, and data-has-child is "1" or "0" from HasChild.
    ''' </summary>
    Private Shared Sub RenderLeaf(ByVal nodeTree As Tree, ByVal strTree As StringBuilder, ByVal currentNodeIds As List(Of Int32))

        Dim str_isChecked As String = Tree.IsChecked(nodeTree.Id, currentNodeIds)
        ' IIf returns Object, and the result is converted to String on assignment.
        Dim str_isParent As String = IIf(nodeTree.HasChild, "1", "0")
        strTree.AppendLine("<div>")
        strTree.AppendLine(String.Format("<input id='chk_{0}' class='full' type='checkbox' data-parent-id='{1}' data-has-child='{3}' value='{0}' name='chk_{0}' {2} />", nodeTree.Id, nodeTree.ParentId, str_isChecked, str_isParent))
        strTree.AppendLine(String.Format("<label for='chk_{0}'>{1}</label>", nodeTree.Id, nodeTree.Name))
        strTree.AppendLine("</div>")

    End Sub

    ''' <summary>
    ''' Returns the checked attribute text when the id is in the selection, and an empty string
    ''' otherwise, including when the list is Nothing.
    ''' </summary>
    Private Shared Function IsChecked(ByVal themeId As Int32, ByVal currentNodeIds As List(Of Int32)) As String
        Dim strChecked As String = String.Empty
        If Not currentNodeIds Is Nothing AndAlso currentNodeIds.Contains(themeId) Then
            strChecked = "checked='checked'"
        End If
        Return strChecked
    End Function

#End Region

End Class
