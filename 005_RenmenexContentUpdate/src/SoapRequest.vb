Imports System.Net
Imports System.Net.Sockets
Imports System.IO
Imports System.Xml
Imports System.Text
Imports System.Security
Imports System.Collections.Generic
''' <summary>
''' Builds a SOAP 1.2 envelope from a method name and parameter elements, posts it to svcUrl and
''' keeps the raw reply. Callers add parameters, then call SendReceive, and only after that use
''' GetResult.
''' </summary>
Public Class SoapRequest

    Private soap As String
    Private methodName As String
    Private svcUrl As String
    Private responseString As String
    Private mCorrectResponse As Boolean

    ''' <summary>
    ''' The header credentials are written into the envelope only when _mSoapHeader is True;
    ''' otherwise the two credential fields go unused.
    ''' </summary>
    Private _mSoapHeader As Boolean = False
    Private _mSoapHeaderUser As String = "ContentUpdate"
    Private _mSoapHeaderPassword As String = "<SOAP_HEADER_PASSWORD>"

    ''' <summary>
    ''' Params hands out this same dictionary, so callers can change the parameters directly as well
    ''' as through SetParam.
    ''' </summary>
    Private pars As Dictionary(Of String, String) = New Dictionary(Of String, String)
    Public ReadOnly Property Params() As Dictionary(Of String, String)
        Get
            Return pars
        End Get
    End Property

    Public Sub New()
        ' In the template, {0} is the method element name, {1} the parameter elements and {2} the
        ' namespace, all filled by String.Format in SendReceive.
        soap = "<?xml version=""1.0"" encoding=""utf-8""?>" & vbCrLf & _
                " <soap12:Envelope xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" xmlns:soap12=""http://www.w3.org/2003/05/soap-envelope"">" & vbCrLf & _
                " <soap12:Body>" & vbCrLf & _
                " <{0} xmlns=""{2}"">" & vbCrLf & _
                " {1}" & vbCrLf & _
                "</{0}>" & vbCrLf & _
                "  </soap12:Body>" & vbCrLf & _
                "</soap12:Envelope>"
    End Sub

    Public Sub New(ByVal _methodName As String, ByVal _svcUrl As String)
        Me.New()
        methodName = _methodName
        svcUrl = _svcUrl
    End Sub

    ''' <summary>
    ''' Turns the header on with the given credentials, while the Boolean overload below keeps the
    ''' default credentials and only sets the flag.
    ''' </summary>
    Public Sub New(ByVal _methodName As String, ByVal _svcUrl As String, ByVal _aSoapHeaderUser As String, ByVal _aSoapHeaderPassword As String)
        Me.New()
        _mSoapHeader = True
        _mSoapHeaderUser = _aSoapHeaderUser
        _mSoapHeaderPassword = _aSoapHeaderPassword
        Me.methodName = _methodName
        Me.svcUrl = _svcUrl
    End Sub
    Public Sub New(ByVal _methodName As String, ByVal _svcUrl As String, ByVal _aSoapHeader As Boolean)
        Me.New()
        _mSoapHeader = _aSoapHeader
        Me.methodName = _methodName
        Me.svcUrl = _svcUrl
    End Sub

    ''' <summary>
    ''' Dictionary.Add throws ArgumentException on a duplicate key. Keys later become element names
    ''' without escaping, while values are escaped.
    ''' </summary>
    Public Sub SetParam(ByVal key As String, ByVal val As String)
        pars.Add(key, val)
    End Sub

    Public Function SendReceive() As String
        Dim request As HttpWebRequest = CType(WebRequest.Create(Me.svcUrl), HttpWebRequest)
        request.ContentType = "application/soap+xml; charset=utf-8"
        request.Accept = "text/xml"
        request.Method = "POST"
        Dim buffer As String = ""
        For Each de As KeyValuePair(Of String, String) In pars
            ' For example, key "name" with value "a<b" becomes "<name>a&lt;b</name>".
            buffer += String.Format("<{0}>{1}</{0}>", de.Key, SecurityElement.Escape(de.Value))
        Next
        ' SoapHeader replaces the template, so it has to run before String.Format uses it.
        If _mSoapHeader Then SoapHeader()
        Dim envelope As String = String.Format(soap, Me.methodName, buffer, "http://contentupdate.example")

        ' StreamWriter writes UTF-8 by default, which matches the declared charset. Failures while
        ' opening or writing the request stream are not caught here and reach the caller.
        Using requestStream As Stream = request.GetRequestStream()
            Using streamWriter As StreamWriter = New StreamWriter(requestStream)
                streamWriter.Write(envelope)
            End Using
        End Using

        ' Any failure in GetResponse, including HTTP error statuses that HttpWebRequest raises as
        ' WebException, replaces the reply with fixed text and marks it as not correct.
        Try
            Using responseStream As StreamReader = New StreamReader(request.GetResponse().GetResponseStream)
                responseString = responseStream.ReadToEnd
                mCorrectResponse = True
            End Using
        Catch ex As Exception
            responseString = "WebService server error."
            mCorrectResponse = False
        End Try
        Return responseString
    End Function

    ''' <summary>
    ''' InnerText of the root concatenates every text node in the envelope. Before any successful
    ''' SendReceive, this method returns "Server error.".
    ''' </summary>
    Public Function GetResult() As String
        If mCorrectResponse Then
            Dim xml As New XmlDocument
            xml.LoadXml(responseString)
            Return (xml.DocumentElement.InnerText)
        Else
            Return "Server error."
        End If
    End Function

    Public Property SoapHeaderUser() As String
        Get
            Return _mSoapHeaderUser
        End Get
        Set(ByVal Value As String)
            _mSoapHeaderUser = Value
        End Set
    End Property

    Public Property SoapHeaderPassword() As String
        Get
            Return _mSoapHeaderPassword
        End Get
        Set(ByVal Value As String)
            _mSoapHeaderPassword = Value
        End Set
    End Property

    ''' <summary>
    ''' The credentials are concatenated into the template before String.Format runs, which is why
    ''' they pass through EscapeHeaderValue.
    ''' </summary>
    Private Sub SoapHeader()
        soap = "<?xml version=""1.0"" encoding=""utf-8""?>" & vbCrLf & _
        "<soap12:Envelope xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" xmlns:soap12=""http://www.w3.org/2003/05/soap-envelope"">" & vbCrLf & _
               " <soap12:Header>" & vbCrLf & _
               "  <WebServiceSoapHeader xmlns=""{2}"">" & vbCrLf & _
               "   <Username>" & EscapeHeaderValue(_mSoapHeaderUser) & "</Username>" & vbCrLf & _
               "   <Password>" & EscapeHeaderValue(_mSoapHeaderPassword) & "</Password>" & vbCrLf & _
               "  </WebServiceSoapHeader>" & vbCrLf & _
               " </soap12:Header>" & vbCrLf & _
               " <soap12:Body>" & vbCrLf & _
               "  <{0} xmlns=""{2}"">" & vbCrLf & _
               "   {1}" & vbCrLf & _
               "  </{0}>" & vbCrLf & _
               " </soap12:Body>" & vbCrLf & _
               "</soap12:Envelope>"

    End Sub

    Private Function EscapeHeaderValue(ByVal value As String) As String
        ' XML-escapes the value and then doubles the braces so that String.Format prints them
        ' literally; for example, "p{1}" is stored as "p{{1}}" and sent as "p{1}". Nothing becomes
        ' an empty string.
        Return SecurityElement.Escape(If(value, "")).Replace("{", "{{").Replace("}", "}}")
    End Function

End Class
