' Writes one object and everything reachable from it to a UTF-8 XML file, which the import class
' in this document reads back. Export builds a document element holding an info element and then
' the object tree. createObjXML recurses through child objects; for each object it adds the
' template file as CDATA, its per-language properties, and relation elements. When an object was
' already written, it emits a relation element instead, so each id appears as an obj element at
' most once. Callers set ObjID, and usually Name and Description, before calling Export.
Imports System.Xml
Imports System.Text
Imports Renmenex.ContentUpdate
Public Class XMLExport

  ''' <summary>
  ''' The document being built; the helper methods create their nodes through it, so it is only
  ''' valid during an Export call.
  ''' </summary>
  Private xmlDoc As XmlDocument
  ''' <summary>
  ''' Grows by one slot for each object written, in write order; Exist scans it.
  ''' </summary>
  Private ObjectArr() As Integer
  Private cnt As Integer
  Private mObj, mObjRoot As Obj
  Private mObjID As Integer
  Private mFilename As String
  Private mName As String
  Private mDescription As String
  ''' <summary>
  ''' Template file paths already written, each wrapped in "?" delimiters, so a shared template file
  ''' is embedded only once per exporter instance.
  ''' </summary>
  Private ExportedFiles As String = ""
  ''' <summary>
  ''' Ids of objects already written, reset by each Export; it is used for the duplicate check and
  ''' by IsInSideRoot.
  ''' </summary>
  Private exportedObjIds As List(Of Integer)
  
  Public Property ObjID() As Integer
    Get
      Return mObjID
    End Get
    Set(ByVal value As Integer)
      mObjID = value
    End Set
  End Property
  
  Public Property Name() As String
    Get
      Return mName
    End Get
    Set(ByVal Value As String)
      mName = Value
    End Set
  End Property
  
  Public Property Description() As String
    Get
      Return mDescription
    End Get
    Set(ByVal Value As String)
      mDescription = Value
    End Set
  End Property
  

  ''' <summary>
  ''' Returns "done" even when nothing is written, which happens when the path is empty or the
  ''' object id is not above zero.
  ''' </summary>
  Public Function Export(ByVal exportPath As String) As String
    exportedObjIds = New List(Of Integer)()
    mObj = New Obj(mObjID)
    mObjRoot = mObj
    If exportPath <> "" And mObj.Id > 0 Then
      cnt = 0
      xmlDoc = New XmlDocument
      ' AddInfo runs before the tree is added, so info is child 0 of the document element and the
      ' starting object's obj element is child 1; createObjXML depends on that index.
      xmlDoc.LoadXml("<document/>")
      AddInfo(xmlDoc)
      cnt = 0
      ' The starting object is written with type 1, mode 0, position 1 and status 1 under the
      ' document element.
      createObjXML(mObj, mObj.Parent, 1, xmlDoc.DocumentElement, 0, 1, 1)
      Dim myXmlTextWriter As New XmlTextWriter(exportPath, UTF8Encoding.UTF8)
      xmlDoc.Save(myXmlTextWriter)
      myXmlTextWriter.Close()
    End If
    Return "done"
  End Function
  
  ''' <summary>
  ''' The version attribute is the configured version with its dots removed, for example "1.2.0"
  ''' becomes "120"; Load compares that string against its own setting.
  ''' </summary>
  Public Sub AddInfo(ByVal xmlDoc As XmlDocument)
    Dim nodeobj As XmlElement = xmlDoc.CreateElement("info")
    Dim nodedesc As XmlElement = xmlDoc.CreateElement("description")
    Dim nodename As XmlElement = xmlDoc.CreateElement("name")
    Dim val As XmlNode = xmlDoc.CreateTextNode(mDescription)
    nodedesc.AppendChild(val)
    val = xmlDoc.CreateTextNode(mName)
    nodename.AppendChild(val)
    nodeobj.AppendChild(nodename)
    nodeobj.AppendChild(nodedesc)
    nodeobj.SetAttribute("created", Now())
    nodeobj.SetAttribute("version", Utility.GetSettingValue("version").Replace(".", ""))
    xmlDoc.DocumentElement.AppendChild(nodeobj)
  End Sub
  
  ''' <summary>
  ''' Writes one obj element under ParentElem, then its template, its properties and its relations,
  ''' and then recurses into its children; the relation values of the parent-child link arrive as
  ''' intType, intMode, intPosition and intStatus.
  ''' </summary>
  Private Sub createObjXML(ByVal Obj As Obj, ByVal parentObj As Obj, ByVal intType As Integer, ByVal ParentElem As XmlElement, ByVal intMode As Integer, ByVal intPosition As Integer, ByVal intStatus As Integer)
  
    ' Stops if this id was already written, which also ends cycles in the object graph.
    For i As Integer = 0 To exportedObjIds.Count - 1
      If exportedObjIds(i) = Obj.Id Then
        Return
      End If
    Next
        
    
    
    exportedObjIds.Add(Obj.Id)
    
    ' ObjectArr stays in step with exportedObjIds: on the first call it becomes one slot long with
    ' index 0 filled.
    ReDim Preserve ObjectArr(cnt)
    ObjectArr(cnt) = Obj.Id
    cnt += 1
    Dim objRelation As Relation
    Dim child, childobj As Obj
    Dim newNode As XmlElement = xmlDoc.CreateElement("obj")
    newNode.SetAttribute("objname", Obj.ObjName)
    newNode.SetAttribute("classid", Obj.ClassId)
    newNode.SetAttribute("id", Obj.Id)
    newNode.SetAttribute("type", intType)
    newNode.SetAttribute("mode", intMode)
    newNode.SetAttribute("position", intPosition)
    newNode.SetAttribute("status", intStatus.ToString)
    
    
    ParentElem.AppendChild(newNode)
    ' The template element must come before the properties element, because the import keeps the
    ' new template path from the former and uses it in the latter.
    Me.createTemplateXML(Obj, newNode)
    Dim propertiesNode As XmlElement = xmlDoc.CreateElement("properties")
    Dim pl As Language
    
    ' For each language of the object, a separate Obj is built with that language code;
    ' createPropertiesXML writes that code as the lang attribute of each property.
    For Each pl In Obj.Languages
      childobj = New Obj(Obj.Id)
      childobj.LanguageCode = pl.Id
      createPropertiesXML(childobj, propertiesNode)
    Next
    
    newNode.AppendChild(propertiesNode)
    
    
    ' Type 3 relations are written with the relation's ParentId as the id, and the import inserts
    ' them in reverse order, with the mapped id as the first argument.
    For Each objRelation In Obj.Relations
      If objRelation.RelationType = 3 Then
        createRelationXML(objRelation.ParentId, objRelation.RelationType, newNode, objRelation.Mode, objRelation.Position, objRelation.Status)
      End If
    Next
    
    
    ' The stored relation between this object and each child is loaded to obtain its type, mode,
    ' position and status.
    For Each child In Obj.Objects ' load relations and check for objects
      objRelation = New Relation
      objRelation.ParentId = Obj.Id
      objRelation.ChildId = child.Id
      objRelation.Load()
      ' A child already in ObjectArr only gets a relation element pointing at its id; otherwise it
      ' is written in full beneath this node.
      If Me.Exist(child.Id) Then
        Me.createRelationXML(child.Id, objRelation.RelationType, newNode, objRelation.Mode, objRelation.Position, objRelation.Status)
      Else
        Me.createObjXML(child, Obj, objRelation.RelationType, newNode, objRelation.Mode, objRelation.Position, objRelation.Status)
      End If
    Next
    
    ' For containers, pages that list this container are exported too, unless the page is the
    ' object's parent or lies under an object already written.
    If Obj.ClassId = CUClass.Container Then
      Dim intpagepos As Integer = 1
      For Each p As Page In Obj.ParentPages
        
        
        If p.Id <> parentObj.Id AndAlso Not IsInSideRoot(p) Then
          ' With a Web or Rubric root, pages are placed inside the root's obj element (child 1,
          ' after info), and pages directly under the root are skipped.
          If mObjRoot.ClassId = CUClass.Web Or mObjRoot.ClassId = CUClass.Rubric Then ' if this equals true, export only the linked pages
            If p.Parent.Id <> mObjRoot.Id Then
              createObjXML(p, mObjRoot, 1, CType(newNode.OwnerDocument.DocumentElement.ChildNodes(1), XmlElement), 0, intpagepos, 1)
              intpagepos += 1
            End If
          Else
            ' For any other root, pages go directly under the document element, next to the root's
            ' obj element.
            createObjXML(p, mObjRoot.Parent, 1, newNode.OwnerDocument.DocumentElement, 0, intpagepos, 1)
            intpagepos += 1
          End If
        End If
      Next
    End If
    
  End Sub
  
  ''' <summary>
  ''' Walks up through the parents until it reaches an object whose ClassId is 0, and returns True
  ''' as soon as any parent id is among the exported ids; the object itself is not checked.
  ''' </summary>
  Private Function IsInSideRoot(ByVal objToCheck As Obj) As Boolean
    While objToCheck.ClassId <> 0
      If exportedObjIds.Contains(objToCheck.Parent.Id) Then
        Return True
      End If
      objToCheck = objToCheck.Parent
    End While
    Return False
  End Function
  
  ''' <summary>
  ''' Nothing is written when the template property is empty.
  ''' </summary>
  Private Sub createTemplateXML(ByVal Obj As Obj, ByVal ObjElem As XmlElement)
    If Obj.Properties("template").Value <> "" Then
      Dim content, FullFilePath As String
      FullFilePath = Utility.GetSettingValue("webpath") & Obj.Properties("template").Value
      Dim NewNode As XmlElement
      ' The "?" wrapping keeps one path from matching inside a longer path.
      If Not (ExportedFiles.Contains("?" & FullFilePath & "?")) Then
        ExportedFiles &= "?" & FullFilePath & "?"
        content = ""
        NewNode = ObjElem.OwnerDocument.CreateElement("template")
        ' The web's template path is replaced with the "[WebTemplatePath]" placeholder so that the
        ' import can substitute the target web's path.
        NewNode.SetAttribute("path", Obj.Properties("template").Value.Replace(Obj.Web.TemplatePath, "[WebTemplatePath]"))
        ' Any read failure is ignored and produces an empty CDATA section.
        Try
          Dim objfile As New System.IO.FileInfo(FullFilePath)
          Dim objStreamReader As System.IO.StreamReader = objfile.OpenText()
          content = objStreamReader.ReadToEnd
          objStreamReader.Close()
        Catch ex As Exception
        End Try
        ' HtmlEncode turns "]]>" in the file into "]]&gt;", so the content can't close the CDATA
        ' section; the import HtmlDecodes it.
        Dim cdata As XmlCDataSection = ObjElem.OwnerDocument.CreateCDataSection(System.Web.HttpUtility.HtmlEncode(content))
        NewNode.AppendChild(cdata)
        ObjElem.AppendChild(NewNode)
      End If
    End If
  End Sub
  
  ''' <summary>
  ''' Writes one property element for each property that has a non-empty value and passes the
  ''' language rule, tagged with the Obj's language code.
  ''' </summary>
  Private Sub createPropertiesXML(ByVal Obj As Obj, ByVal PropsElem As XmlElement)
    Dim newNode As XmlElement
    Dim newNodeValue As XmlNode
    For Each objCUProperty As CUProperty In Obj.Properties
      Dim flagProp As Boolean = False
      ' A LangType 2 property is included only when a second load with the same object, property
      ' and language, passing 1 as the last argument, returns a value.
      If objCUProperty.LangType = 2 Then
        Dim objDefaultCuProperty As New CUProperty
        objDefaultCuProperty.Load(Obj.Id, objCUProperty.PropId, Obj.LanguageCode, 1)
        If objDefaultCuProperty.Value <> "" Then
          flagProp = True
        End If
      End If
      ' The property is included if its LangType is 1, if its LangType is 0 and its language is
      ' the configured default, or if the LangType 2 check above succeeded.
      If objCUProperty.LangType = 1 Or ((objCUProperty.LangType = 0) And (objCUProperty.Language = UtilCommon.GetSettingDefaultLanguage)) Or flagProp Then
        If objCUProperty.Value <> "" Then
          newNode = xmlDoc.CreateElement("property")
          newNode.SetAttribute("name", objCUProperty.Name)
          newNode.SetAttribute("lang", Obj.LanguageCode.ToString)
          ' The same placeholder substitution is applied as for the template path, so the import
          ' can match template values against renamed files.
          Dim strvalue As String = objCUProperty.Value.Replace(Obj.Web.TemplatePath, "[WebTemplatePath]")
          newNodeValue = xmlDoc.CreateTextNode(strvalue)
          newNode.AppendChild(newNodeValue)
          PropsElem.AppendChild(newNode)
        End If
      End If
    Next
  End Sub
  
  ''' <summary>
  ''' id is the export-time id; the import maps it to the new object through GetNewObjID.
  ''' </summary>
  Private Sub createRelationXML(ByVal Objid As Integer, ByVal intType As Integer, ByVal ParentElem As XmlElement, ByVal intMode As Integer, ByVal intPosition As Integer, ByVal intStatus As Integer)
    Dim newNode As XmlElement = xmlDoc.CreateElement("relation")
    newNode.SetAttribute("id", Objid)
    newNode.SetAttribute("type", intType)
    newNode.SetAttribute("mode", intMode)
    newNode.SetAttribute("position", intPosition)
    newNode.SetAttribute("status", intStatus.ToString)
    ParentElem.AppendChild(newNode)
  End Sub
  
  ''' <summary>
  ''' Linear search of ObjectArr; callers reach it only after createObjXML has added at least one
  ''' entry, so UBound is at least 0.
  ''' </summary>
  Private Function Exist(ByVal id As Integer) As Boolean
    Dim counter As Integer
    Dim found As Boolean = False
    For counter = 0 To UBound(ObjectArr)
      If ObjectArr(counter) = id Then
        found = True
        Exit For
      End If
    Next
    Return found
  End Function
End Class
