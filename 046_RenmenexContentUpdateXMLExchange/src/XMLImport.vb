' Reads a file written by the export class and recreates its objects beneath the object given by
' ObjID. Load checks the info element's version, then ChildList walks the obj elements
' depth-first. For each one it creates a new object, stores the old and new ids at the same index,
' writes the embedded template file into the web folder (renamed if the name is taken) and applies
' the properties. Relation elements are only collected during the walk; WriteRelations inserts
' them afterwards, once every exported id has a new id. The return value is a status marker
' followed by the renamed file names.
Imports System.Xml
Imports System.Collections.Generic
Imports Renmenex.ContentUpdate
Public Class XMLImport
  Private Obj As Obj
  ''' <summary>
  ''' Parallel arrays that map ids from the file to newly created ids; index 0 is never filled, so a
  ''' lookup of id 0 maps to 0.
  ''' </summary>
  Private oldID() As Integer
  Private newID() As Integer
  Private cnt As Integer
  Private mMsg As String
  Private mObjID As Integer = 0
  Private output As String = ""
  ''' <summary>
  ''' Maps each template path attribute, as found in the file, to the file name that was actually
  ''' written.
  ''' </summary>
  Private renamedFiles As New Dictionary(Of String, String)
  ''' <summary>
  ''' Collected relation elements, keyed by the new id of the object whose element contained them.
  ''' </summary>
  Private relations As New Dictionary(Of Integer, List(Of XmlNode))
  Private mImportOption As ImportOption
  Private mSuffix As String = String.Empty
  
  Public Enum ImportOption
    Rename = 1
    Replace = 2
    NotImportExisting = 3
  End Enum
  
  Public Property ObjID() As Integer
    Get
      Return mObjID
    End Get
    Set(ByVal Value As Integer)
      mObjID = value
    End Set
  End Property
  
  Public Property Message() As String
    Get
      Return mMsg
    End Get
    Set(ByVal Value As String)
      mMsg = value
    End Set
  End Property
  
  Public Property ImportOpt() As ImportOption
    Get
      Return mImportOption
    End Get
    Set(ByVal Value As ImportOption)
      mImportOption = value
    End Set
  End Property
  
  Public Property Suffix() As String
    Get
      Return mSuffix
    End Get
    Set(ByVal Value As String)
      mSuffix = value
    End Set
  End Property
  
  ''' <summary>
  ''' Does nothing unless both the file name is non-empty and ObjID is above zero; in that case it
  ''' returns "&lt;0&gt;" with an empty files list.
  ''' </summary>
  Public Function Load(ByVal filename As String) As String
    Dim nList As XmlNodeList
    Dim xmlDoc As XmlDocument
    Dim xmlRoot As XmlElement
    Dim ChildNode As XmlNode
    Dim strContinue As String = "<0>"
    
    If filename <> "" And mObjID > 0 Then
      cnt = 0
      xmlDoc = New XmlDocument
      ' With no resolver, the parser does not fetch external DTDs or entities that the file
      ' references.
      xmlDoc.XmlResolver = Nothing
      xmlDoc.Load(filename)
      xmlRoot = xmlDoc.DocumentElement
      ChildNode = xmlRoot.GetElementsByTagName("info").Item(0)
      If ChildNode.Attributes("version") IsNot Nothing Then
        Dim version As String = Utility.GetSettingValue("version").Replace(".", "")
        Dim exportversion As String = ChildNode.Attributes("version").Value
        ' This is an ordinal-by-culture string comparison of the digit strings, for example "110"
        ' against "120" gives a negative result, so "<1>" is returned, but the import still runs.
        If String.Compare(version, exportversion) < 0 Then
          strContinue = "<1>"
        End If
      Else
        ' A file whose info element lacks a version attribute is rejected before any object is
        ' created.
        Return "<2>"
      End If
      
      nList = xmlDoc.GetElementsByTagName("obj")
      Obj = New Obj(mObjID)
      ' ReDim n creates indexes 0 to n, so there is one slot per obj element plus the unused index
      ' 0.
      ReDim oldID(nList.Count)
      ReDim newID(nList.Count)
      ChildList(xmlRoot.ChildNodes, Obj)
      ' Relations are written only after the whole tree exists, because they can point at objects
      ' created later in the walk.
      Me.WriteRelations()
    End If
    ' Renamed file names are "?"-terminated and placed between the files tags.
    Return strContinue & "<files>" & output & "</files>"
  End Function
  
  ''' <summary>
  ''' The info element and any unknown element names fall through all the checks and are ignored.
  ''' </summary>
  Private Sub ChildList(ByVal NodeList As XmlNodeList, ByVal CUParent As Obj)
    Dim intID As Integer
    Dim intItem As Integer
    Dim childObj As Obj
    Dim ChildNode As XmlNode
    Dim strTemplate As String = ""
    Dim idAttr, objnameAttr, classidAttr, typeAttr, modeAttr, positionAttr, statusAttr As XmlAttribute
    
    
    For intItem = 0 To NodeList.Count - 1
      ChildNode = NodeList.Item(intItem)
      ' strTemplate carries the written template path to the next properties element and is then
      ' cleared, which relies on the export order of template first, then properties.
      If ChildNode.Name = "template" Then
        strTemplate = CreateTemplate(ChildNode, CUParent)
      End If
      If ChildNode.Name = "properties" Then
        SetProperties(ChildNode, CUParent, strTemplate)
        strTemplate = ""
      End If
      If ChildNode.Name = "obj" Then
        idAttr = ChildNode.Attributes("id")
        objnameAttr = ChildNode.Attributes("objname")
        classidAttr = ChildNode.Attributes("classid")
        typeAttr = ChildNode.Attributes("type")
        modeAttr = ChildNode.Attributes("mode")
        positionAttr = ChildNode.Attributes("position")
        statusAttr = ChildNode.Attributes("status")
        cnt += 1
        ' The new id and the id from the file are stored at the same index for GetNewObjID.
        intID = CUParent.CreateCUObject(CInt(classidAttr.Value), objnameAttr.Value, CInt(positionAttr.Value))
        newID(cnt) = intID
        oldID(cnt) = CInt(idAttr.Value)
        childObj = New Obj
        Dim ChildRelation As New Relation
        ChildRelation.ParentId = CUParent.Id
        ChildRelation.ChildId = intID
        ChildRelation.Load()
        ChildRelation.RelationType = _
                              CInt(typeAttr.Value)
        ChildRelation.Mode = _
                              CInt(modeAttr.Value)
        ChildRelation.Position = CInt(positionAttr.Value)
        ' The status attribute is optional; the other attributes are read without a null check and
        ' must be present.
        If Not (statusAttr Is Nothing) Then
          ChildRelation.Status = CInt(statusAttr.Value)
        End If
        childObj.Load(intID)
        ' Recursing with the new object makes the nested template, properties, obj and relation
        ' elements apply to it.
        ChildList(ChildNode.ChildNodes, childObj)
      End If
      
      If ChildNode.Name = "relation" Then
        ' The relation is recorded under the id of the new object that contains it.
        SaveRelation(CUParent.Id, ChildNode)
      End If
    Next
  End Sub
  
  ''' <summary>
  ''' Creates the list for an id on first use and appends the node, keeping the file order.
  ''' </summary>
  Public Sub SaveRelation(ByVal id As Integer, ByVal node As XmlNode)
    If Not relations.ContainsKey(id) Then
      relations.Add(id, New List(Of XmlNode))
    End If
    relations(id).Add(node)
  End Sub
  
  ''' <summary>
  ''' Relations whose target id has no mapping (GetNewObjID returns 0) are skipped.
  ''' </summary>
  Public Sub WriteRelations()
    Dim idAttr, objnameAttr, classidAttr, typeAttr, modeAttr, positionAttr As XmlAttribute
    For Each child As KeyValuePair(Of Integer, List(Of XmlNode)) In relations
      For Each node As XmlNode In child.Value
        idAttr = node.Attributes("id")
        objnameAttr = node.Attributes("objname")
        classidAttr = node.Attributes("classid")
        typeAttr = node.Attributes("type")
        modeAttr = node.Attributes("mode")
        positionAttr = node.Attributes("position")
        ' Type 3 relations are inserted with the mapped id first and the owning object second; all
        ' other types are inserted the other way round, owner first.
        If typeAttr.Value = "3" Then
          If GetNewObjID(idAttr.Value) > 0 Then
            ObjAdmin.InsertRelation( _
              GetNewObjID(idAttr.Value), child.Key, modeAttr.Value, _
              typeAttr.Value, positionAttr.Value, 0, True)
          End If
        Else
          If GetNewObjID(idAttr.Value) > 0 Then
            ObjAdmin.InsertRelation( _
              child.Key, GetNewObjID(idAttr.Value), modeAttr.Value, _
              typeAttr.Value, positionAttr.Value, 0, True)
          End If
        End If
      Next
    Next
  End Sub
  
  ''' <summary>
  ''' Writes the decoded template text to a file under the web path and returns the
  ''' template-relative path of the file as written.
  ''' </summary>
  Private Function CreateTemplate(ByVal TemplateNode As XmlNode, ByVal parentobj As Obj) As String
    ' The placeholder is replaced with the import root's template path.
    Dim filename As String = TemplateNode.Attributes("path").Value.Replace("[WebTemplatePath]", Obj.Web.TemplatePath)
    Dim tmppath As String = filename
    
    Dim cnt As Integer = 0
    Dim webpath As String = Utility.GetSettingValue("webpath")
    filename = webpath & filename
    ' Aborts the whole import with an exception when the combined path resolves outside the web
    ' folder.
    If Not IsInsideFolder(webpath, filename) Then
      Throw New ArgumentException("Template path lies outside the web folder: " & TemplateNode.Attributes("path").Value)
    End If
    Dim namecopy As String = filename
    Dim objFile As New System.IO.FileInfo(filename)
    Dim tmp As String = ""
    ' A counter is inserted before the extension until a free name is found, using the dot
    ' position of the original name, so "a.htm" becomes "a0.htm", then "a1.htm".
    While objFile.Exists
      filename = filename.Substring(0, namecopy.LastIndexOf(".")) & cnt & filename.Substring(filename.LastIndexOf("."))
      cnt += 1
      objFile = New System.IO.FileInfo(filename)
      tmp = objFile.Name & "?"
    End While
    
    ' Dictionary.Add throws on a repeated path attribute; the export writes each template path
    ' only once.
    renamedFiles.Add(TemplateNode.Attributes("path").Value, objFile.Name)
    ' Only the last renamed name is reported; tmp stays empty when no rename was needed.
    output &= tmp
    Dim objStreamWriter As New System.IO.StreamWriter(filename, False, System.Text.Encoding.UTF8)
    objStreamWriter.Write(System.Web.HttpUtility.HtmlDecode(TemplateNode.ChildNodes(0).Value))
    objStreamWriter.Close()
    
    ' Keeps the folder of the requested path and swaps in the final file name, for example
    ' "/tpl/a.htm" written as a0.htm gives "/tpl/a0.htm".
    Return tmppath.Substring(0, tmppath.LastIndexOf("/") + 1) & filename.Substring(filename.LastIndexOf("/") + 1)
  End Function
  
  ''' <summary>
  ''' Returns True only when path resolves to a location inside basePath.
  ''' </summary>
  Private Shared Function IsInsideFolder(ByVal basePath As String, ByVal path As String) As Boolean
    ' With no base folder, only a ".." segment, split on either slash, rejects the path.
    If String.IsNullOrEmpty(basePath) Then
      For Each segment As String In path.Split(New Char() {"/"c, "\"c})
        If segment = ".." Then
          Return False
        End If
      Next
      Return True
    End If
    Dim baseFull As String = System.IO.Path.GetFullPath(basePath)
    ' The trailing separator stops a sibling folder such as "web2" from passing the prefix test
    ' for "web".
    If Not baseFull.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) Then
      baseFull &= System.IO.Path.DirectorySeparatorChar
    End If
    Dim fullPath As String = System.IO.Path.GetFullPath(path)
    Return fullPath.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
  End Function
  
  ''' <summary>
  ''' Overwrites the file at the given path, and adds its name to output only when the file did not
  ''' exist before.
  ''' </summary>
  Private Sub SaveTemplate(ByVal path As String, ByVal Value As String)
    Dim objFile As New System.IO.FileInfo(path)
    If Not objFile.Exists Then
      output &= objFile.Name
    End If
    Dim objStreamWriter As New System.IO.StreamWriter(path, False, System.Text.Encoding.UTF8)
    objStreamWriter.Write(Value)
    objStreamWriter.Close()
  End Sub
  
  ''' <summary>
  ''' Returns the new id for an exported id string using the first match, or 0 when there is none;
  ''' CInt throws on a non-numeric string.
  ''' </summary>
  Private Function GetNewObjID(ByVal objnr As String) As Integer
    Dim i As Integer
    Dim newobjnr As Integer = 0
    For i = 0 To UBound(oldID)
      If CInt(objnr) = oldID(i) Then
        newobjnr = newID(i)
        Exit For
      End If
    Next
    Return newobjnr
  End Function
  
  Private Sub PrintLine(ByVal strLine As String)
    ' Each line ends with both a CRLF and an HTML line break.
    mMsg &= strLine & vbCrLf & "<br>"
  End Sub
  
  ''' <summary>
  ''' Each child element must have a name attribute that matches an existing property of CUParent.
  ''' </summary>
  Private Sub SetProperties(ByVal ParentNode As XmlNode, ByVal CUParent As Obj, ByVal templatepath As String)
    Dim intItem As Integer
    Dim ChildNodeList As XmlNodeList = ParentNode.ChildNodes
    Dim ChildNode As XmlNode
    Dim propname As XmlAttribute
    Dim propLang As XmlAttribute
    Dim intLang As Integer
    Dim cuprop As CUProperty
    
    For intItem = 0 To ChildNodeList.Count - 1
      intLang = 0
      ChildNode = ChildNodeList.Item(intItem)
      propname = ChildNode.Attributes("name")
      cuprop = CUParent.Properties.Item(propname.Value)
      propLang = ChildNode.Attributes("lang")
      If Not (propLang Is Nothing) Then
        intLang = CInt(propLang.Value)
        ' For a language other than the default, a language-dependent property (LangType above 0)
        ' is replaced by a new CUProperty for that object, name and language.
        If intLang <> UtilCommon.GetSettingDefaultLanguage And cuprop.LangType > 0 Then
          cuprop = New CUProperty()
          cuprop.Language = intLang
          cuprop.ObjId = CUParent.Id
          cuprop.Name = propname.Value
        End If
      End If
      ' A value is applied only when it is non-empty and the lang attribute matches the property's
      ' language; a missing lang attribute counts as 0.
      If ChildNode.InnerText <> "" AndAlso intLang = cuprop.Language Then
        If cuprop.Name.ToLower = "template" Then
          ' Keys match because Export applies the same placeholder substitution to the template
          ' path and to the property value. The folder part ends at the last "/" or at the
          ' placeholder, so "[WebTemplatePath]a.htm" keeps its folder.
          If renamedFiles.ContainsKey(ChildNode.InnerText) Then
            cuprop.Value = (ChildNode.InnerText.Substring(0, ChildNode.InnerText.LastIndexOfAny("/]".ToCharArray()) + 1) & renamedFiles(ChildNode.InnerText)).Replace("[WebTemplatePath]", CUParent.Web.TemplatePath)
          Else
            ' Falls back to the path that CreateTemplate returned for this object's template
            ' element.
            cuprop.Value = templatepath
          End If
        Else
          cuprop.Value = ChildNode.InnerText.Replace("[WebTemplatePath]", CUParent.Web.TemplatePath)
        End If
      End If
    Next
  End Sub
  
End Class
