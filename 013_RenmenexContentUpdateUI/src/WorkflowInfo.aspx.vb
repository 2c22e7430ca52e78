Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Xml

Public Class WorkflowInfo
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'Dieser Aufruf ist für den Web Form-Designer erforderlich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    'HINWEIS: Die folgende Prozedur ist für den Web Form-Designer erforderlich.
    'Das Bearbeiten kann mit dem Web Form-Designer erfolgen.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: Diese Methode ist für die Unterstützung des Web Form-Designers erforderlich
        'Hier darf keinesfalls der Code verändert werden. Die Anpassung kann mit
        'dem Web Form-Designer erfolgen.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim obj As New Obj
        Dim objId As Integer
        Dim eventName As String
        Dim work As New Workflow
        objId = Request.QueryString("obj_id")
        eventName = Request.QueryString("eventName")
        obj.Load(objId)

        work = obj.Events.Item(eventName).Workflow

        Dim xmldoc As New XmlDocument
        Dim xmlnode As XmlNode
        xmlnode = xmldoc.CreateNode(XmlNodeType.Element, "workflowinfo", "")
        Dim xmlnode2 As XmlNode
        xmlnode2 = xmldoc.CreateNode(XmlNodeType.Element, "info", "")

        xmlnode.Attributes.Append(xmldoc.CreateAttribute("running")).Value = work.WorkflowInfo.IsRunning
        If work.IsActive AndAlso Not work.WorkflowInfo.Info Is Nothing Then
            xmlnode.Attributes.Append(xmldoc.CreateAttribute("errors")).Value = work.WorkflowInfo.Info.Contains("Error:")
            xmlnode2.InnerText &= work.WorkflowInfo.Info
        Else
            xmlnode2.InnerText = "Kein Workflow hinterlegt"
        End If
        xmlnode.AppendChild(xmlnode2)
        xmldoc.AppendChild(xmlnode)
        Response.ContentType = "text/xml"
        Response.Write(xmldoc.InnerXml)
    End Sub

End Class
