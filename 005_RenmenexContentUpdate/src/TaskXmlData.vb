' Reads and writes named child elements of a `task` XML document that is stored as a string in the
' wrapped Task's Data. The document is built on the first `GetElement` call. `GetElement` must run
' before `Value`, because `Value` works on the node that `GetElement` selected. Each `Value` write
' serializes the whole document back into Data.
Imports System.Xml

Public Class TaskXmlData

    Private xmlDoc As XmlDocument
    Private xmlTask As XmlNode
    Private currentNode As XmlNode
    Private currentTask As Task

    Public Sub New(ByVal task As Task)
        currentTask = task
    End Sub

    Public Sub GetElement(ByVal elementName As String)
        If xmlDoc Is Nothing Then
            xmlDoc = New XmlDocument
            ' An empty Data starts a new document with a bare `task` root. Otherwise Data must
            ' hold XML with a `task` root element, or later lookups on xmlTask fail.
            If currentTask.Data <> "" Then
                xmlDoc.LoadXml(currentTask.Data)
                xmlTask = xmlDoc("task")
            Else
                xmlTask = xmlDoc.CreateNode(XmlNodeType.Element, "task", "")
                xmlDoc.AppendChild(xmlTask)
            End If
        End If

        ' A missing element is created empty, so reading `Value` right after `GetElement` yields
        ' an empty string rather than failing.
        If xmlTask(elementName) Is Nothing Then
            currentNode = xmlDoc.CreateNode(XmlNodeType.Element, elementName, "")
            xmlTask.AppendChild(currentNode)
        Else
            currentNode = xmlTask(elementName)
        End If
    End Sub


    Public Property Value() As String
        Get
            Return currentNode.InnerText
        End Get
        Set(ByVal Value As String)
            currentNode.InnerText = Value
            currentTask.Data = xmlDoc.InnerXml
        End Set
    End Property

End Class
