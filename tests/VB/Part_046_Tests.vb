Imports System.Data.SqlClient
Imports System.Web
Imports System.Xml
Imports Renmenex.ContentUpdate
Imports Renmenex.ContentUpdate.XMLExchange

''' <summary>
''' 046: what 013's tool/XMLexporter.aspx and tool/XMLimporter.aspx do with it, inside a request as those
''' pages run: XMLExport.Export writes an object's branch to a file and XMLImport.Load makes it again under
''' another object, through 005's objects against the database of the started stand-in (CU_DSN), with the
''' template files under the CU setting webpath.
''' </summary>
Public Class Part_046_Tests
    Implements IDisposable

    Private ReadOnly written As New List(Of String)

    Public Sub New()
        Utility.ConnString = Site.Dsn
        DevLog.ConnString = Site.Dsn
        HttpContext.Current = New HttpContext(New HttpRequest("", Site.BaseUrl & "/ContentUpdate/tool/XMLexporter.aspx", ""), New HttpResponse(IO.TextWriter.Null))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        HttpContext.Current = Nothing
        For Each f In written
            If IO.Directory.Exists(f) Then IO.Directory.Delete(f, True) Else IO.File.Delete(f)
        Next
    End Sub

    Private Shared Function NewObj(parentId As Integer, classId As Integer, name As String, position As Integer) As Integer
        Dim id = CInt(Scalar("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES (@n, @c, @n); SELECT @@IDENTITY",
                             New SqlParameter("@n", name), New SqlParameter("@c", classId)))
        Hang(parentId, id, position)
        Return id
    End Function

    Private Shared Sub Hang(parentId As Integer, childId As Integer, position As Integer)
        Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (@p, @c, 1, 1, @pos)",
               New SqlParameter("@p", parentId), New SqlParameter("@c", childId), New SqlParameter("@pos", position))
    End Sub

    Private Shared Sub SetProp(objId As Integer, name As String, value As String)
        Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) SELECT @o, obj_prop_field_id, 0, @v FROM OBJ_PROP_FIELD WHERE propertyname = @n",
               New SqlParameter("@o", objId), New SqlParameter("@n", name), New SqlParameter("@v", value))
    End Sub

    Private Shared Function ChildId(parentId As Integer, name As String) As Integer
        Return CInt(If(Scalar("SELECT o.obj_id FROM OBJ_RELATIONS r INNER JOIN OBJ o ON o.obj_id = r.child_obj_id WHERE r.parent_obj_id = @p AND o.objname = @n",
                              New SqlParameter("@p", parentId), New SqlParameter("@n", name)), 0))
    End Function

    Private Shared Function ChildCount(parentId As Integer) As Integer
        Return CInt(Scalar("SELECT COUNT(*) FROM OBJ_RELATIONS WHERE parent_obj_id = @p", New SqlParameter("@p", parentId)))
    End Function

    ''' <summary>
    ''' A web with its own template folder, and on it the page "source" (caption, template file) with the
    ''' container "box" holding the field "text", the page "other" that shows the same container, and the
    ''' empty page "target".
    ''' </summary>
    Private Function MakeWeb(ByRef folder As String, ByRef sourceId As Integer, ByRef targetId As Integer) As Integer
        Dim webId = NewObj(1, 1, "web046", 9)
        folder = "/tpl046_" & webId & "/"
        SetProp(webId, "TemplatePath", folder)
        Dim dir = Utility.GetSettingValue("webpath") & folder
        IO.Directory.CreateDirectory(dir)
        written.Add(dir)
        IO.File.WriteAllText(dir & "source.htm", "<p>A & B ]]> Ü</p>")

        sourceId = NewObj(webId, 3, "source", 1)
        SetProp(sourceId, "Caption", "Quelle")
        SetProp(sourceId, "Template", folder & "source.htm")
        Dim boxId = NewObj(sourceId, 4, "box", 1)
        SetProp(NewObj(boxId, 5, "text", 1), "Value", "Hallo")
        Hang(NewObj(webId, 3, "other", 2), boxId, 1)
        targetId = NewObj(webId, 3, "target", 3)
        Return webId
    End Function

    Private Function TempFile(text As String) As String
        Dim path = IO.Path.GetTempFileName()
        written.Add(path)
        If text IsNot Nothing Then IO.File.WriteAllText(path, text)
        Return path
    End Function

    <Fact>
    Public Sub Export_then_import_makes_the_branch_again_under_another_page()
        Dim folder As String = Nothing, sourceId, targetId As Integer
        MakeWeb(folder, sourceId, targetId)
        Dim path = TempFile(Nothing)

        Assert.Equal("done", New XMLExport With {.ObjID = sourceId, .Name = "Branch", .Description = "046"}.Export(path))

        Dim doc As New XmlDocument
        doc.Load(path)
        Dim root = doc.SelectSingleNode("/document/obj[@objname='source']")
        Assert.Equal("[WebTemplatePath]source.htm", root.SelectSingleNode("template/@path").Value)
        Assert.Equal("Quelle", root.SelectSingleNode("properties/property[@name='Caption']").InnerText)
        ' The container is shown on "other" too, so that page goes beside the branch and refers to it.
        Assert.NotNull(doc.SelectSingleNode("/document/obj[@objname='other']/relation[@id=/document/obj/obj[@objname='box']/@id]"))

        Dim result = New XMLImport With {.ObjID = targetId}.Load(path)

        ' source.htm is there already, so the copy of the template gets the next free name.
        Assert.Equal("<0><files>source0.htm?</files>", result)
        Dim copyId = ChildId(targetId, "source")
        Assert.True(copyId > 0, "no copy of the page under the target")
        Dim copy As New Obj(copyId)
        Assert.Equal(3, copy.ClassId)
        Assert.Equal("Quelle", copy.Properties("Caption").Value)
        Assert.Equal(folder & "source0.htm", copy.Properties("Template").Value)
        Assert.Equal("<p>A & B ]]> Ü</p>", IO.File.ReadAllText(Utility.GetSettingValue("webpath") & folder & "source0.htm"))
        Dim boxCopy = ChildId(copyId, "box")
        Assert.Equal("Hallo", New Obj(ChildId(boxCopy, "text")).Properties("Value").Value)
        Dim otherCopy = ChildId(targetId, "other")
        Assert.Equal(boxCopy, ChildId(otherCopy, "box"))
    End Sub

    ''' <summary>
    ''' An unknown object writes no file; a file without the version of its export, an import without a
    ''' target, and a file that is no XML create nothing; a template path that leads out of webpath
    ''' stops the import before the file is written.
    ''' </summary>
    <Fact>
    Public Sub Unknown_object_and_foreign_files_are_refused()
        Dim folder As String = Nothing, sourceId, targetId As Integer
        MakeWeb(folder, sourceId, targetId)
        Dim path = TempFile(Nothing)
        IO.File.Delete(path)
        Assert.Equal("done", New XMLExport With {.ObjID = 987654321}.Export(path))
        Assert.False(IO.File.Exists(path))

        Call New XMLExport With {.ObjID = sourceId}.Export(path)
        Dim doc As New XmlDocument
        doc.Load(path)
        doc.SelectSingleNode("/document/info").Attributes.RemoveNamedItem("version")
        Dim noVersion = TempFile(doc.OuterXml)
        Assert.Equal("<2>", New XMLImport With {.ObjID = targetId}.Load(noVersion))
        Assert.Equal("<0><files></files>", New XMLImport With {.ObjID = 0}.Load(path))
        Assert.Throws(Of XmlException)(Function() New XMLImport With {.ObjID = targetId}.Load(TempFile("<document><info version=''>")))
        Assert.Equal(0, ChildCount(targetId))

        doc.Load(path)
        doc.SelectSingleNode("/document/obj/template/@path").Value = "[WebTemplatePath]../../../escaped046.htm"
        Assert.Throws(Of ArgumentException)(Function() New XMLImport With {.ObjID = targetId}.Load(TempFile(doc.OuterXml)))
        Assert.False(IO.File.Exists(IO.Path.GetFullPath(Utility.GetSettingValue("webpath") & folder & "../../../escaped046.htm")))
    End Sub
End Class
