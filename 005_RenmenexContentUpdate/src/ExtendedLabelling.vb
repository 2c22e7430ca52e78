' Looks up text labels for one language and module, caching each language's labels in application
' state so the label container is loaded once per language per application. A lookup that finds no
' value or an empty one falls back to Renmenex.Labelling.Labelling for the same language.
Imports Renmenex.Webdesign
Imports Renmenex.Labelling
Imports System.Web

Public Class ExtendedLabelling

#Region "private fields"
    Private _languageCode As Integer
    Private _moduleName As String
#End Region

#Region "Constructor"
    Public Sub New(ByVal LanguageCode As Integer, ByVal ModuleName As String)
        _languageCode = LanguageCode
        _moduleName = ModuleName
    End Sub
#End Region

#Region "private properties"

    ''' <summary>
    ''' The cache lives under the application key "labels" plus the module name, e.g. "labelsNews";
    ''' the unlocked read serves the common case, and the locked re-read means two requests that
    ''' both miss load the language only once.
    ''' </summary>
    Private ReadOnly Property Labels() As Dictionary(Of Integer, Dictionary(Of String, String))
        Get
            Dim varName As String = String.Format("labels{0}", _moduleName)
            Dim _labels = DirectCast(HttpContext.Current.Application(varName), Dictionary(Of Integer, Dictionary(Of String, String)))
            If _labels Is Nothing OrElse Not _labels.ContainsKey(_languageCode) Then
                HttpContext.Current.Application.Lock()
                Try
                    _labels = DirectCast(HttpContext.Current.Application(varName), Dictionary(Of Integer, Dictionary(Of String, String)))
                    If _labels Is Nothing Then _labels = New Dictionary(Of Integer, Dictionary(Of String, String))
                    If Not _labels.ContainsKey(_languageCode) Then
                        ' Copy-on-write: a new dictionary is filled and then swapped in, so
                        ' requests reading the old one without the lock never see it change
                        ' mid-read.
                        Dim copy As New Dictionary(Of Integer, Dictionary(Of String, String))(_labels)
                        copy(_languageCode) = LoadLabels()
                        HttpContext.Current.Application(varName) = copy
                        _labels = copy
                    End If
                Finally
                    HttpContext.Current.Application.UnLock()
                End Try
            End If
            Return _labels
        End Get
    End Property

#End Region

#Region "private methods"

    Private Function LoadLabels() As Dictionary(Of String, String)
        Dim labelContainer As New Container
        labelContainer.LanguageCode = _languageCode
        labelContainer.LoadByName(_moduleName)
        Dim result As New Dictionary(Of String, String)
        If Not (labelContainer Is Nothing) Then
            For Each label As Field In labelContainer.Fields
                ' Field names must be unique in the container, since Dictionary.Add throws on a
                ' duplicate key; values are HTML-decoded once here rather than on each lookup.
                result.Add(label.ObjName, HttpUtility.HtmlDecode(label.Value))
            Next
        End If
        Return result
    End Function

#End Region

#Region "public methods"

    Public Function getString(ByVal [key] As String) As String
        Dim result As String = String.Empty
        ' Only the cache lookup uses the lower-cased key, so it matches entries stored under
        ' lower-case names; the fallback below receives the key as given.
        Dim k As String = key.ToLower()
        If Labels.ContainsKey(_languageCode) Then
            Dim languageLabels As Dictionary(Of String, String) = Labels(_languageCode)
            If languageLabels.ContainsKey(k) Then
                result = languageLabels(k)
            End If
        End If
        If String.IsNullOrEmpty(result) Then
            Dim labeller As New Renmenex.Labelling.Labelling(_languageCode)
            result = labeller.getString([key])
        End If
        Return result
    End Function

#End Region

End Class
