Imports System.Security.Permissions
Imports System.IO
Imports System.Collections
Imports System.Web
Imports System.Diagnostics
Imports Microsoft.ApplicationBlocks.Data
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports Renmenex.Utility

''' <summary>
''' Shared helper class for a content-update web application. It reads two connection strings from
''' appSettings and keeps them in static fields, and nearly every database helper here builds on
''' them; GetSettingValue and GetStatsValue add a per-application cache in HttpContext Application
''' state. It also transforms text and HTML: entity encoding through the DictUmlaut table, tag
''' whitelisting, slug and path cleanup, and time and date normalization. ImportData and
''' ImportContentListData run a container set's configured stored procedure and create one entry per
''' new row, using IsImportedData to skip duplicates and InsertCUListLoadLog to record each run.
''' Lazily filled static fields use the sentinel -10 or an empty string, so whatever the first
''' successful read returns holds for the rest of the process.
''' </summary>
Public NotInheritable Class Utility

    ''' <summary>
    ''' Cached main connection string; an empty value or Nothing means it has not been read yet (see
    ''' ConnString).
    ''' </summary>
    Private Shared dbConnection As String
    ''' <summary>
    ''' Cached connection string of the statistics database used by DBID, escalation and
    ''' GetStatsValue lookups; empty means not read yet.
    ''' </summary>
    Private Shared dbConnectionCUStats As String
    ''' <summary>
    ''' Character-to-HTML-entity table, built on the first read of DictUmlaut and shared by every
    ''' encode and decode helper below.
    ''' </summary>
    Private Shared _dictUmlaut As Dictionary(Of String, String)

#Region "Properties Declaration"
    ''' <summary>
    ''' -10 marks "not looked up yet"; CurrentDBID leaves it at -10 when the lookup fails, so the
    ''' next read tries the database again.
    ''' </summary>
    Private Shared _DBID As Integer = -10
    ''' <summary>
    ''' Same -10 sentinel for DefaultEscalationMinutes; a failed read keeps it and returns -10 to
    ''' the caller.
    ''' </summary>
    Private Shared _EscalationMinutes As Integer = -10
#End Region

    ''' <summary>
    ''' The private constructor keeps outside code from creating instances; EditorLowerTags still
    ''' creates one internally, because ToLowerTags is an instance method that it binds as a
    ''' MatchEvaluator.
    ''' </summary>
    Private Sub New()
    End Sub

#Region "Properties"
    ''' <summary>
    ''' Built on first access and then reused. Each key must be unique, because Dictionary.Add
    ''' throws on a duplicate; the field is assigned before the adds, so a throw would leave a
    ''' partly filled table in place for every later call.
    ''' </summary>
    Public Shared ReadOnly Property DictUmlaut() As Dictionary(Of String, String)
        Get
            If _dictUmlaut Is Nothing Then

                _dictUmlaut = New Dictionary(Of String, String)
                _dictUmlaut.Add("Â", "&Acirc;")
                _dictUmlaut.Add("â", "&acirc;")
                _dictUmlaut.Add("´", "&acute;")
                _dictUmlaut.Add("Æ", "&AElig;")
                _dictUmlaut.Add("æ", "&aelig;")
                _dictUmlaut.Add("Á", "&Aacute;")
                _dictUmlaut.Add("á", "&aacute;")
                _dictUmlaut.Add("À", "&Agrave;")
                _dictUmlaut.Add("à", "&agrave;")
                _dictUmlaut.Add("Α", "&Alpha;")
                _dictUmlaut.Add("α", "&alpha;")
                ' The apostrophe is mapped to its numeric reference, so forward encoding turns
                ' every ' into &#39; and reverse decoding turns it back.
                _dictUmlaut.Add("'", "&#39;")
                _dictUmlaut.Add("Å", "&Aring;")
                _dictUmlaut.Add("å", "&aring;")
                _dictUmlaut.Add("≈", "&asymp;")
                _dictUmlaut.Add("Ã", "&Atilde;")
                _dictUmlaut.Add("ã", "&atilde;")
                _dictUmlaut.Add("Ä", "&Auml;")
                _dictUmlaut.Add("ä", "&auml;")
                _dictUmlaut.Add("„", "&bdquo;")
                _dictUmlaut.Add("Β", "&Beta;")
                _dictUmlaut.Add("β", "&beta;")
                _dictUmlaut.Add("¦", "&brvbar;")
                _dictUmlaut.Add("•", "&bull;")
                _dictUmlaut.Add("∩", "&cap;")
                _dictUmlaut.Add("Ç", "&Ccedil;")
                _dictUmlaut.Add("ç", "&ccedil;")
                _dictUmlaut.Add("¸", "&cedil;")
                _dictUmlaut.Add("¢", "&cent;")
                _dictUmlaut.Add("Χ", "&Chi;")
                _dictUmlaut.Add("χ", "&chi;")
                _dictUmlaut.Add("ˆ", "&circ;")
                _dictUmlaut.Add("♣", "&clubs;")
                _dictUmlaut.Add("©", "&copy;")
                _dictUmlaut.Add("¤", "&curren;")
                _dictUmlaut.Add("‡", "&Dagger;")
                _dictUmlaut.Add("†", "&dagger;")
                _dictUmlaut.Add("↓", "&darr;")
                _dictUmlaut.Add("°", "&deg;")
                _dictUmlaut.Add("Δ", "&Delta;")
                _dictUmlaut.Add("δ", "&delta;")
                _dictUmlaut.Add("♦", "&diams;")
                _dictUmlaut.Add("÷", "&divide;")
                _dictUmlaut.Add("É", "&Eacute;")
                _dictUmlaut.Add("é", "&eacute;")
                _dictUmlaut.Add("Ê", "&Ecirc;")
                _dictUmlaut.Add("ê", "&ecirc;")
                _dictUmlaut.Add("È", "&Egrave;")
                _dictUmlaut.Add("è", "&egrave;")
                _dictUmlaut.Add("Ε", "&Epsilon;")
                _dictUmlaut.Add("ε", "&epsilon;")
                _dictUmlaut.Add("≡", "&equiv;")
                _dictUmlaut.Add("Η", "&Eta;")
                _dictUmlaut.Add("η", "&eta;")
                _dictUmlaut.Add("Ð", "&ETH;")
                _dictUmlaut.Add("ð", "&eth;")
                _dictUmlaut.Add("Ë", "&Euml;")
                _dictUmlaut.Add("ë", "&euml;")
                _dictUmlaut.Add("€", "&euro;")
                _dictUmlaut.Add("ƒ", "&fnof;")
                _dictUmlaut.Add("½", "&frac12;")
                _dictUmlaut.Add("¼", "&frac14;")
                _dictUmlaut.Add("¾", "&frac34;")
                _dictUmlaut.Add("⁄", "&frasl;")
                _dictUmlaut.Add("Γ", "&Gamma;")
                _dictUmlaut.Add("γ", "&gamma;")
                _dictUmlaut.Add("≥", "&ge;")
                _dictUmlaut.Add("↔", "&harr;")
                _dictUmlaut.Add("♥", "&hearts;")
                _dictUmlaut.Add("…", "&hellip;")
                _dictUmlaut.Add("Í", "&Iacute;")
                _dictUmlaut.Add("í", "&iacute;")
                _dictUmlaut.Add("Î", "&Icirc;")
                _dictUmlaut.Add("î", "&icirc;")
                _dictUmlaut.Add("¡", "&iexcl;")
                _dictUmlaut.Add("Ì", "&Igrave;")
                _dictUmlaut.Add("ì", "&igrave;")
                _dictUmlaut.Add("∞", "&infin;")
                _dictUmlaut.Add("∫", "&int;")
                _dictUmlaut.Add("Ι", "&Iota;")
                _dictUmlaut.Add("ι", "&iota;")
                _dictUmlaut.Add("¿", "&iquest;")
                _dictUmlaut.Add("Ï", "&Iuml;")
                _dictUmlaut.Add("ï", "&iuml;")
                _dictUmlaut.Add("Κ", "&Kappa;")
                _dictUmlaut.Add("κ", "&kappa;")
                _dictUmlaut.Add("Λ", "&Lambda;")
                _dictUmlaut.Add("λ", "&lambda;")
                _dictUmlaut.Add("«", "&laquo;")
                _dictUmlaut.Add("←", "&larr;")
                _dictUmlaut.Add("≤", "&le;")
                _dictUmlaut.Add("◊", "&loz;")
                ' Invisible characters (direction marks, and the soft hyphen further down) are
                ' written with ChrW so that the source still shows which entry they are.
                _dictUmlaut.Add(ChrW(&H200E), "&lrm;")
                _dictUmlaut.Add("‹", "&lsaquo;")
                _dictUmlaut.Add("‘", "&lsquo;")
                ' The key is "<" followed by a space, so only that two-character pair is encoded;
                ' in reverse mode "&lt;" becomes "< ", which TableCellSafe then collapses back to
                ' "<".
                _dictUmlaut.Add("< ", "&lt;")
                _dictUmlaut.Add("¯", "&macr;")
                _dictUmlaut.Add("—", "&mdash;")
                _dictUmlaut.Add("µ", "&micro;")
                _dictUmlaut.Add("·", "&middot;")
                _dictUmlaut.Add("−", "&minus;")
                _dictUmlaut.Add("Μ", "&Mu;")
                _dictUmlaut.Add("μ", "&mu;")
                _dictUmlaut.Add("–", "&ndash;")
                _dictUmlaut.Add("≠", "&ne;")
                _dictUmlaut.Add("¬", "&not;")
                _dictUmlaut.Add("Ñ", "&Ntilde;")
                _dictUmlaut.Add("ñ", "&ntilde;")
                _dictUmlaut.Add("Ν", "&Nu;")
                _dictUmlaut.Add("ν", "&nu;")
                _dictUmlaut.Add("Ó", "&Oacute;")
                _dictUmlaut.Add("ó", "&oacute;")
                _dictUmlaut.Add("Ô", "&Ocirc;")
                _dictUmlaut.Add("ô", "&ocirc;")
                _dictUmlaut.Add("Œ", "&OElig;")
                _dictUmlaut.Add("œ", "&oelig;")
                _dictUmlaut.Add("Ò", "&Ograve;")
                _dictUmlaut.Add("ò", "&ograve;")
                _dictUmlaut.Add("‾", "&oline;")
                _dictUmlaut.Add("Ω", "&Omega;")
                _dictUmlaut.Add("ω", "&omega;")
                _dictUmlaut.Add("ª", "&ordf;")
                _dictUmlaut.Add("º", "&ordm;")
                _dictUmlaut.Add("Ø", "&Oslash;")
                _dictUmlaut.Add("ø", "&oslash;")
                _dictUmlaut.Add("Õ", "&Otilde;")
                _dictUmlaut.Add("õ", "&otilde;")
                _dictUmlaut.Add("Ö", "&Ouml;")
                _dictUmlaut.Add("ö", "&ouml;")
                _dictUmlaut.Add("¶", "&para;")
                _dictUmlaut.Add("∂", "&part;")
                _dictUmlaut.Add("‰", "&permil;")
                _dictUmlaut.Add("Φ", "&Phi;")
                _dictUmlaut.Add("φ", "&phi;")
                _dictUmlaut.Add("Π", "&Pi;")
                _dictUmlaut.Add("π", "&pi;")
                _dictUmlaut.Add("±", "&plusmn;")
                _dictUmlaut.Add("£", "&pound;")
                _dictUmlaut.Add("″", "&Prime;")
                _dictUmlaut.Add("′", "&prime;")
                _dictUmlaut.Add("∏", "&prod;")
                _dictUmlaut.Add("Ψ", "&Psi;")
                _dictUmlaut.Add("ψ", "&psi;")
                _dictUmlaut.Add("√", "&radic;")
                _dictUmlaut.Add("»", "&raquo;")
                _dictUmlaut.Add("→", "&rarr;")
                _dictUmlaut.Add("®", "&reg;")
                _dictUmlaut.Add("Ρ", "&Rho;")
                _dictUmlaut.Add("ρ", "&rho;")
                _dictUmlaut.Add(ChrW(&H200F), "&rlm;")
                _dictUmlaut.Add("›", "&rsaquo;")
                _dictUmlaut.Add("’", "&rsquo;")
                _dictUmlaut.Add("‚", "&sbquo;")
                _dictUmlaut.Add("Š", "&Scaron;")
                _dictUmlaut.Add("š", "&scaron;")
                _dictUmlaut.Add("§", "&sect;")
                _dictUmlaut.Add(ChrW(&HAD), "&shy;")
                _dictUmlaut.Add("Σ", "&Sigma;")
                _dictUmlaut.Add("σ", "&sigma;")
                _dictUmlaut.Add("ς", "&sigmaf;")
                _dictUmlaut.Add("♠", "&spades;")
                _dictUmlaut.Add("∑", "&sum;")
                _dictUmlaut.Add("¹", "&sup1;")
                _dictUmlaut.Add("²", "&sup2;")
                _dictUmlaut.Add("³", "&sup3;")
                _dictUmlaut.Add("ß", "&szlig;")
                _dictUmlaut.Add("Τ", "&Tau;")
                _dictUmlaut.Add("τ", "&tau;")
                _dictUmlaut.Add("Θ", "&Theta;")
                _dictUmlaut.Add("θ", "&theta;")
                _dictUmlaut.Add("Þ", "&THORN;")
                _dictUmlaut.Add("þ", "&thorn;")
                _dictUmlaut.Add("˜", "&tilde;")
                _dictUmlaut.Add("×", "&times;")
                _dictUmlaut.Add("™", "&trade;")
                _dictUmlaut.Add("Ú", "&Uacute;")
                _dictUmlaut.Add("ú", "&uacute;")
                _dictUmlaut.Add("↑", "&uarr;")
                _dictUmlaut.Add("Û", "&Ucirc;")
                _dictUmlaut.Add("û", "&ucirc;")
                _dictUmlaut.Add("Ù", "&Ugrave;")
                _dictUmlaut.Add("ù", "&ugrave;")
                _dictUmlaut.Add("¨", "&uml;")
                _dictUmlaut.Add("Υ", "&Upsilon;")
                _dictUmlaut.Add("υ", "&upsilon;")
                _dictUmlaut.Add("Ü", "&Uuml;")
                _dictUmlaut.Add("ü", "&uuml;")
                _dictUmlaut.Add("Ξ", "&Xi;")
                _dictUmlaut.Add("ξ", "&xi;")
                _dictUmlaut.Add("Ý", "&Yacute;")
                _dictUmlaut.Add("ý", "&yacute;")
                _dictUmlaut.Add("¥", "&yen;")
                _dictUmlaut.Add("Ÿ", "&Yuml;")
                _dictUmlaut.Add("ÿ", "&yuml;")
                _dictUmlaut.Add("Ζ", "&Zeta;")
                _dictUmlaut.Add("ζ", "&zeta;")
                ' The last three entries map an optionally superscript-wrapped mark to a
                ' superscript-wrapped entity; the trade mark comes out as the letters TM inside
                ' sup tags.
                _dictUmlaut.Add("(<sup>)?©\s*(</sup>)?", "<sup>&copy;</sup>")
                _dictUmlaut.Add("(<sup>)?®\s*(</sup>)?", "<sup>&reg;</sup>")
                _dictUmlaut.Add("(<sup>)?™\s*(</sup>)?", "<sup>TM</sup>")

            End If

            ' The same instance is returned on every call, and callers only read it.
            Return _dictUmlaut
        End Get
    End Property

#End Region

#Region "InsertData"

    Public Shared Function InsertData(tableName As String, Values As Dictionary(Of String, String)) As Integer
        Dim columns(Values.Keys.Count - 1) As String
        ' CopyTo keeps the keys' enumeration order, so the column list and the parameter list
        ' built from the same array line up position by position.
        Values.Keys.CopyTo(columns, 0)
        Dim colSt As String = String.Join(",", columns)
        For i As Integer = 0 To columns.Length - 1
            ' The array is rewritten in place after colSt has been joined, so the column names are
            ' captured before the "@" prefixes are added.
            columns(i) = "@" + columns(i)
        Next
        Dim paramSt As String = String.Join(",", columns)
        ' SELECT @@IDENTITY runs in the same batch, so ExecuteScalar returns the identity value
        ' generated by the insert.
        Dim sqlCmd As String = String.Format("INSERT INTO {0}({1}) VALUES ({2}); SELECT @@IDENTITY;", tableName, colSt, paramSt)

        Dim params = New List(Of SqlClient.SqlParameter)
        For Each item In Values
            params.Add(New SqlClient.SqlParameter(item.Key, item.Value))
        Next

        ' A table without an identity column yields NULL here, and Convert.ToInt32 throws on
        ' DBNull.
        Dim identityId As Integer = Convert.ToInt32(SqlHelper.ExecuteScalar(ConnString, CommandType.Text, sqlCmd, params.ToArray))

        Return identityId
    End Function

    Public Shared Sub UpdateData(tableName As String, PrimaryKeyColumn As String, PrimaryKeyValue As String, Values As Dictionary(Of String, String), Optional updateEmptyOnly As Boolean = True)
        Dim upd_statements As String = String.Empty
        For Each item In Values
            If updateEmptyOnly Then
                upd_statements &= String.Format("{0} = coalesce(nullif({0},''), {1}),", item.Key, "@" + item.Key)
            Else
                upd_statements &= String.Format("{0} = {1},", item.Key, "@" + item.Key)
            End If
        Next
        ' Removes the comma left after the last assignment; an empty Values dictionary leaves "SET
        ' " with nothing after it and the statement fails.
        upd_statements = upd_statements.Trim(","c)
        ' PrimaryKeyColumn and PrimaryKeyValue are placed into the WHERE clause verbatim, so a
        ' numeric key works as given, while a text key reaches SQL exactly as the caller wrote it.
        Dim sqlCmd As String = String.Format("UPDATE {0} SET {1} WHERE {2}={3}", tableName, upd_statements, PrimaryKeyColumn, PrimaryKeyValue)

        Dim params = New List(Of SqlClient.SqlParameter)
        For Each item In Values
            params.Add(New SqlClient.SqlParameter(item.Key, item.Value))
        Next
        SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, sqlCmd, params.ToArray)
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Builds an identifier from the current date and time by stripping separators from its
    ''' culture-formatted string, e.g. a value shown as dd.MM.yyyy HH:mm:ss collapses to
    ''' ddMMyyyyHHmmss. Resolution is one second, so calls within the same second return the same
    ''' value; letters such as an AM/PM designator are kept.
    ''' </summary>
    Public Shared Function UIdName() As String
        ' Replace receives Now() through VB's implicit Date-to-String conversion, which uses the
        ' current culture's format.
        Dim Result As String = Replace(Now(), ".", "")
        Result = Replace(Result, " ", "")
        Result = Replace(Result, ":", "")
        Result = Replace(Result, "/", "")
        Result = Replace(Result, "-", "")
        Return Result
    End Function

    Public Shared ReadOnly Property DefaultEscalationMinutes() As Integer
        Get
            ' Reads the setting from WFMon_Setting on the statistics connection only while the
            ' sentinel is still in place.
            If Utility._EscalationMinutes = -10 Then
                Try
                    Dim sqlcommand = String.Format("Select Setting_Value From WFMon_Setting where Setting_Key = '{0}'", "DefaultEscalationMinutes")
                    ' Integer.Parse throws on a missing row (Nothing.ToString) or on non-numeric
                    ' text; the empty Catch swallows both, so the property returns -10 and tries
                    ' again on the next read.
                    Utility._EscalationMinutes = Integer.Parse(SqlHelper.ExecuteScalar(ConnStringCUStats, CommandType.Text, sqlcommand).ToString)
                Catch ex As Exception
                End Try
            End If

            Return Utility._EscalationMinutes
        End Get

    End Property

    Public Shared ReadOnly Property CurrentDBID() As Integer
        Get
            ' Looks up this database's DBID in dblist once, matching it by the Initial Catalog of
            ' the main connection string.
            If Utility._DBID = -10 Then
                ' get DBName
                Dim builder As New SqlClient.SqlConnectionStringBuilder(ConnString)
                Dim dbName As String = builder.InitialCatalog

                Dim sqlcommand = "Select DBID From dblist where DBName = @dbName"
                Try
                    Dim dbParams(0) As SqlClient.SqlParameter
                    ' InitialCatalog normally comes back as an empty string when absent; If(...)
                    ' still guards against Nothing before it becomes a parameter value.
                    dbParams(0) = New SqlClient.SqlParameter("@dbName", If(dbName, ""))
                    ' The value is cached only after a successful parse; a missing row or bad
                    ' value lands in the Catch below.
                    Utility._DBID = Integer.Parse(SqlHelper.ExecuteScalar(ConnStringCUStats, CommandType.Text, sqlcommand, dbParams).ToString)
                Catch ex As Exception
                    ' Failure is only logged, and -10 is returned to the caller.
                    DevLog.Write("CurrentDBID", String.Format("DBname '{0}' is not in DBList", dbName))
                End Try
            End If
            Return Utility._DBID
        End Get
    End Property


    Public Shared Property ConnString() As String
        Get
            ' In VB, comparing Nothing with "" is True, so this branch runs both before the first
            ' read and after the setter stored Nothing or "".
            If dbConnection = "" Then
                ' A missing "DSN" appSetting is stored as "", so every later access reads the
                ' configuration again.
                dbConnection = System.Configuration.ConfigurationManager.AppSettings("DSN") : If dbConnection Is Nothing Then dbConnection = ""
            End If
            Return dbConnection
        End Get
        Set(ByVal value As String)
            ' Setting a value overrides the configuration for the whole process, because the field
            ' is shared; setting "" makes the next read go back to appSettings.
            dbConnection = value
        End Set
    End Property

    Public Shared Property ConnStringCUStats() As String
        Get
            If dbConnectionCUStats = "" Then
                ' Same lazy read as ConnString, from the "LabellingDSN" appSetting.
                dbConnectionCUStats = System.Configuration.ConfigurationManager.AppSettings("LabellingDSN") : If dbConnectionCUStats Is Nothing Then dbConnectionCUStats = ""
            End If
            Return dbConnectionCUStats
        End Get
        Set(ByVal value As String)
            dbConnectionCUStats = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' The attribute demands unrestricted EnvironmentPermission from callers before the method body
    ''' runs.
    ''' </summary>
    <EnvironmentPermissionAttribute(SecurityAction.Demand, Unrestricted:=True)> _
    Friend Shared Sub WriteEventLog(ByVal strText As String)
        Try
            ' Logging is turned off only when the application value "EventLog" is exactly "false"
            ' in any letter case; if that value is Nothing, ToLower throws and the Catch logs it.
            If CUSettings.__GetApplicationValue("EventLog").ToLower.Equals("false") Then Exit Sub
            ' The event source is registered on first use, together with the custom log
            ' "ContentUpdateLog"; registering a source needs administrative rights, and any
            ' failure goes to DevLog instead.
            If Not EventLog.SourceExists("ContentUpdate") Then
                EventLog.CreateEventSource("ContentUpdate", "ContentUpdateLog")
            End If
            Dim logEvent As New EventLog
            logEvent.Source = "ContentUpdate"
            logEvent.WriteEntry(strText)
        Catch ex As Exception
            DevLog.Write("[Utility.vb].WriteEventLog", ex.Message)
        End Try
    End Sub

    Public Overloads Shared Sub WriteApplicationLog(ByVal errorMessage As String)
        ' Every call goes to DevLog under the fixed area "WriteApplicationLog"; Base64Encode and
        ' Base64Decode use it to report null input.
        DevLog.Write("WriteApplicationLog", errorMessage)
    End Sub

    Private Shared Sub testSub(ByRef value As String, code As String)
        ' Appends code to the caller's variable, since value is passed ByRef.
        value = value & code
    End Sub

    'Returns the value stored in table cu_Settings with a passed key
    Public Shared Function GetSettingValue(ByVal key As String) As String
        ' In a web request the whole cu_Settings table is loaded once into
        ' Application("CUSettings") and later calls read from memory, so database changes
        ' (including those made by WriteSettingValue) show up only after the application restarts.
        ' Without an HttpContext, each call runs a single-row query. A missing key returns "".
        Dim vReturn As String = ""
        Dim r As SqlClient.SqlDataReader
        Dim applicationSettings As New Dictionary(Of String, String)
        If System.Web.HttpContext.Current IsNot Nothing Then
            If System.Web.HttpContext.Current.Application("CUSettings") Is Nothing Then
                r = SqlHelper.ExecuteReader(ConnString, CommandType.Text, "Select cu_value, cu_key From cu_Settings ")
                Do While r.Read
                    ' Keys are stored in lowercase so lookups ignore case; when two rows differ
                    ' only in case, the first one read wins.
                    If Not applicationSettings.ContainsKey(r("cu_key").ToString.ToLower) Then
                        applicationSettings.Add(r("cu_key").ToString.ToLower, r("cu_value").ToString)
                    End If

                Loop
                r.Close()

                ' The write happens under the application lock; the read-back below takes whatever
                ' object is now stored under "CUSettings".
                System.Web.HttpContext.Current.Application.Lock()
                System.Web.HttpContext.Current.Application.Add("CUSettings", applicationSettings)
                System.Web.HttpContext.Current.Application.UnLock()
            End If

            applicationSettings = System.Web.HttpContext.Current.Application("CUSettings")

            ' key.ToLower throws on Nothing in the web path, while the non-web path turns Nothing
            ' into "".
            If applicationSettings.ContainsKey(key.ToLower) Then
                vReturn = applicationSettings(key.ToLower)
            Else
                vReturn = ""
            End If
        Else
            Dim keyParams(0) As SqlClient.SqlParameter
            keyParams(0) = New SqlClient.SqlParameter("@key", If(key, ""))
            ' Outside a request (background work) the value is read directly; TOP 1 picks a single
            ' row when a key exists more than once, and whether the match ignores case depends on
            ' the column's collation.
            r = SqlHelper.ExecuteReader(ConnString, CommandType.Text, "Select TOP 1 cu_value From cu_Settings where cu_key = @key ORDER BY cu_key ASC ", keyParams)
            Do While r.Read
                vReturn = r("cu_value").ToString
            Loop
            r.Close()
        End If

        Return vReturn
    End Function

    Public Shared Function GetPublicUrl() As String
        ' Removes every trailing slash, so a configured URL ending in "/" or "//" comes back with
        ' no trailing slash.
        Return GetSettingValue("PublicURL").TrimEnd("/".ToCharArray)
    End Function

    ''' <summary>
    ''' An integer value is true when greater than 0 ("1" is true, "0" and "-1" are false).
    ''' Otherwise it is true only for true, yes, active, ja, aktiv, on or ein in any letter case.
    ''' Anything else, including a missing setting, is false.
    ''' </summary>
    Public Shared Function GetSettingValueBoolean(ByVal key As String) As Boolean
        Dim vString = GetSettingValue(key)
        If String.IsNullOrEmpty(vString) Then
            Return False
        Else
            Dim value As Integer = 0
            If Integer.TryParse(vString, value) Then
                Return value > 0
            Else
                If vString.ToLower = "true" Or vString.ToLower = "yes" Or vString.ToLower = "active" Or vString.ToLower = "ja" Or vString.ToLower = "aktiv" Or vString.ToLower = "on" Or vString.ToLower = "ein" Then
                    Return True
                Else
                    Return False
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Upserts one setting: the reader only tests whether the key exists, then an UPDATE or an
    ''' INSERT runs through a separate SqlHelper call while the reader is still open. New rows
    ''' always get cu_settings_id 34. The cached Application copy used by GetSettingValue is left
    ''' unchanged.
    ''' </summary>
    Public Shared Sub WriteSettingValue(ByVal key As String, ByVal value As String)
        Dim r As SqlClient.SqlDataReader
        Dim selectParams(0) As SqlClient.SqlParameter
        selectParams(0) = New SqlClient.SqlParameter("@key", If(key, ""))
        r = SqlHelper.ExecuteReader(ConnString, CommandType.Text, "Select cu_value From cu_Settings where cu_key = @key", selectParams)
        Dim writeParams(1) As SqlClient.SqlParameter
        writeParams(0) = New SqlClient.SqlParameter("@key", If(key, ""))
        writeParams(1) = New SqlClient.SqlParameter("@value", If(value, ""))
        ' r.Read is True when at least one row has this key; the UPDATE then changes every row
        ' with that key.
        If r.Read Then
            SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, "Update cu_Settings SET cu_value=@value where cu_key = @key", writeParams)
        Else
            SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, "INSERT INTO CU_SETTINGS (cu_settings_id, cu_key, cu_value) VALUES    (34, @key, @value)", writeParams)
        End If
        ' The reader is closed only after the write, so both connections are open at the same time
        ' during the write.
        r.Close()
    End Sub

    ''' <summary>
    ''' Returns a column of the dblist row whose DBID equals the "serialnr" setting, read from the
    ''' statistics database. In a web request every column of that row is cached once as a
    ''' lowercase-name-to-text map in Application("CUStats"); if no row exists, an empty map is
    ''' cached and every key returns "" until restart.
    ''' </summary>
    Public Shared Function GetStatsValue(ByVal key As String) As String
        Dim vReturn As String = ""
        Dim r As DataSet
        Dim applicationSettings As New Dictionary(Of String, String)
        If System.Web.HttpContext.Current IsNot Nothing Then
            If System.Web.HttpContext.Current.Application("CUStats") Is Nothing Then
                Dim statsParams(0) As SqlClient.SqlParameter
                statsParams(0) = New SqlClient.SqlParameter("@serialnr", GetSettingValue("serialnr"))
                r = SqlHelper.ExecuteDataset(ConnStringCUStats, CommandType.Text, "Select * From dblist where DBID = @serialnr", statsParams)
                If r.Tables(0).Rows.Count > 0 Then
                    For Each co As DataColumn In r.Tables(0).Columns
                        ' Only the first column with a given lowercase caption is kept; later ones
                        ' are reported through LogDev.
                        If Not applicationSettings.ContainsKey(co.Caption.ToLower) Then
                            applicationSettings.Add(co.Caption.ToLower, r.Tables(0).Rows(0).Item(co.Caption).ToString)
                        Else
                            LogDev("Utility", "GetStatsValue", "Utility.vb", "key:" & applicationSettings.ContainsKey(co.Caption.ToLower), "An entry with the same key already exists.")
                        End If
                    Next

                End If
                System.Web.HttpContext.Current.Application.Lock()
                System.Web.HttpContext.Current.Application.Add("CUStats", applicationSettings)
                System.Web.HttpContext.Current.Application.UnLock()
            End If
            applicationSettings = System.Web.HttpContext.Current.Application("CUStats")

            If applicationSettings.ContainsKey(key.ToLower) Then
                vReturn = applicationSettings(key.ToLower)
            Else
                vReturn = ""
            End If
        Else
            Dim statsParams(0) As SqlClient.SqlParameter
            statsParams(0) = New SqlClient.SqlParameter("@serialnr", GetSettingValue("serialnr"))
            ' Outside a request only the requested column is selected; the name is lowercased and
            ' every "]" is doubled so it stays inside the bracketed identifier. An unknown column
            ' raises a SqlException, which is not caught here.
            r = SqlHelper.ExecuteDataset(ConnStringCUStats, CommandType.Text, "Select [" & key.ToLower.Replace("]", "]]") & "] From DBList where DBID = @serialnr", statsParams)
            If r.Tables(0).Rows.Count > 0 Then
                ' Looking up the item by the caller's original key works because DataRow lookup by
                ' column name ignores case when the name is unambiguous.
                vReturn = r.Tables(0).Rows(0).Item(key).ToString
            End If
        End If

        Return vReturn
    End Function

    ''' <summary>
    ''' Feature switch: the setting stored under key must Base64-decode to the lowercase text of key
    ''' followed by the serial number. Example: key "Feature" and serial "123" need a stored value
    ''' that decodes to "feature123". An empty key is always False, and a missing setting decodes to
    ''' "" and gives False. A value that is not valid Base64 throws a FormatException out of
    ''' Base64Decode.
    ''' </summary>
    Public Shared Function IsEnabled(ByVal key As String) As Boolean
        Dim vReturn As Boolean = False
        If key <> "" Then
            Dim value As String = GetSettingValue(key)
            Dim serial As String = GetSettingValue("serialnr")
            ' The comparison is case-sensitive, so only the left side is lowercased; the decoded
            ' value must already be lowercase.
            If (LCase(key & serial) = Base64Decode(value)) Then
                vReturn = True
            End If
        End If
        Return vReturn
    End Function

    Public Shared Function GenerateTicket() As String
        ' Generates a ticket without writing a cookie.
        Return GenerateTicket(False)

    End Function

    ''' <summary>
    ''' A ticket is the second-resolution timestamp from UIdName; with setCookie it is also stored
    ''' in the "Ticket" response cookie. HttpContext.Current must be available.
    ''' </summary>
    Public Shared Function GenerateTicket(ByVal setCookie As Boolean) As String
        Dim myContext As HttpContext = HttpContext.Current
        Dim myResponse As HttpResponse = myContext.Response
        Dim newTicket As String = UIdName()
        If setCookie Then
            myResponse.Cookies("Ticket").Value = newTicket
        End If
        Return newTicket
    End Function

    Public Shared Function GetTicket() As String
        Dim vReturn As String = ""
        Dim myContext As HttpContext = HttpContext.Current
        Dim myRequest As HttpRequest = myContext.Request
        ' Request("Ticket") searches the query string, form, cookies and server variables in that
        ' order; the explicit cookie check is a second source.
        If myRequest("Ticket") <> "" Then
            vReturn = myRequest("Ticket")
        ElseIf myRequest.Cookies("Ticket") IsNot Nothing Then
            vReturn = myRequest.Cookies("Ticket").Value
        End If
        If vReturn = "" Then
            ' With no ticket anywhere a new one is generated but not stored, so repeated calls in
            ' such a request can each return a fresh value.
            vReturn = GenerateTicket()
        End If
        Return vReturn

    End Function

    ''' <summary>
    ''' Reads SurveyID from the request collections, then from its cookie, and defaults to "0";
    ''' Convert.ToInt32 throws a FormatException on non-numeric text.
    ''' </summary>
    Public Shared Function GetSurveyID() As Integer
        Dim vReturn As String = "0"
        Dim myContext As HttpContext = HttpContext.Current
        Dim myRequest As HttpRequest = myContext.Request
        If myRequest("SurveyID") <> "" Then
            vReturn = myRequest("SurveyID")
        ElseIf myRequest.Cookies("SurveyID") IsNot Nothing Then
            vReturn = myRequest.Cookies("SurveyID").Value
        End If

        Return Convert.ToInt32(vReturn)
    End Function

    ''' <summary>
    ''' Trims whitespace and removes one leading "/": "//a" becomes "/a", and "/" becomes "".
    ''' Nothing comes back as Nothing, because VB treats Nothing &lt;&gt; "" as False.
    ''' </summary>
    Public Shared Function RemoveFirstSlash(path As String) As String

        If Not String.IsNullOrEmpty(path) Then path = path.Trim
        If path <> "" Then
            If Left(path, 1) = "/" Then
                path = Mid(path, 2)
            End If
        End If
        Return path
    End Function

    ''' <summary>
    ''' Trims whitespace and removes one trailing "/"; a lone "/" becomes "" (unlike RemoveEndSlash,
    ''' which keeps it).
    ''' </summary>
    Public Shared Function RemoveLastSlash(path As String) As String
        If Not String.IsNullOrEmpty(path) Then path = path.Trim
        If path <> "" Then
            If Right(path, 1) = "/" Then
                path = Left(path, Len(path) - 1)
            End If
        End If
        Return path
    End Function

    ''' <summary>
    ''' Example: " a/b " becomes "/a/b", while "\share" is left unchanged.
    ''' </summary>
    Public Shared Function AddFirstSlash(path As String) As String
        If Not String.IsNullOrEmpty(path) Then path = path.Trim
        If path <> "" Then
            ' A path that starts with a backslash (a file system path) has its first slash already.
            If Left(path, 1) <> "/" AndAlso Left(path, 1) <> "\" Then
                path = "/" & path
            End If
        End If
        Return path
    End Function

    ''' <summary>
    ''' Only "/" counts as a final slash, so "a\" becomes "a\/"; empty input is returned unchanged.
    ''' </summary>
    Public Shared Function AddLastSlash(path As String) As String
        If Not String.IsNullOrEmpty(path) Then path = path.Trim
        If path <> "" Then
            If Right(path, 1) <> "/" Then
                path = path & "/"
            End If
        End If
        Return path
    End Function


    ''' <summary>
    ''' HTML-encodes text while keeping existing markup and entities: &lt;, &gt; and &amp; are
    ''' swapped for placeholders before HtmlUtility.HtmlEncode and restored afterwards, and
    ''' &amp;quot; is turned back into a plain quote. Characters such as é still become numeric
    ''' references, e.g. "&lt;b&gt;é&lt;/b&gt;" becomes "&lt;b&gt;&amp;#233;&lt;/b&gt;". Text that
    ''' already contains a placeholder word is rewritten too.
    ''' </summary>
    Public Shared Function EncodeToHtml(ByVal html As String) As String
        If html <> "" Then
            html = html.Replace(">", "--ga--")
            html = html.Replace("<", "--ka--")
            html = html.Replace("&", "--and--")
            ' The placeholders contain only letters and hyphens, which HtmlEncode leaves alone, so
            ' they come back out unchanged.
            html = System.Web.HttpUtility.HtmlEncode(html)
            html = html.Replace("--ga--", ">")
            html = html.Replace("--ka--", "<")
            html = html.Replace("--and--", "&")
            html = html.Replace("&quot;", Chr(34))
        End If
        Return html
    End Function

    ''' <summary>
    ''' Decodes only &amp;lt;, &amp;gt;, &amp;apos; and &amp;quot;; the keys contain no regex
    ''' metacharacters, so each Regex acts as a plain text replacement. &amp;amp; and numeric
    ''' references stay as they are.
    ''' </summary>
    Public Overloads Shared Function userDataDecode(ByVal str As String) As String
        Dim patterns As New Dictionary(Of String, String)
        patterns.Add("&lt;", "<")
        patterns.Add("&gt;", ">")
        patterns.Add("&apos;", "'")
        patterns.Add("&quot;", Chr(34))
        Dim re As Regex
        For Each item As KeyValuePair(Of String, String) In patterns
            re = New Regex(item.Key)
            str = re.Replace(str, item.Value)
        Next
        Return str
    End Function

    ''' <summary>
    ''' Returns length characters drawn from 0-9 and a-z using the cryptographic generator, one
    ''' fresh 4-byte value per character; a length of 0 or less gives "".
    ''' </summary>
    Public Shared Function GenerateRandomID(length As Integer) As String
        Dim numbers() As String = New String() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "a", "b", "c", _
                                                "d", "e", "f", "g", "h", "i", "j", "k", "l", "m", "n", "o", "p", _
                                                "q", "r", "s", "t", "u", "v", "w", "x", "y", "z"}
        Dim vReturn As String = ""
        Using ran As System.Security.Cryptography.RandomNumberGenerator = System.Security.Cryptography.RandomNumberGenerator.Create()
            If length > 0 Then
                Dim buffer(3) As Byte
                For i As Integer = 1 To length
                    ran.GetBytes(buffer)
                    ' The unsigned 32-bit value modulo 36 gives an index from 0 to 35 into the
                    ' character list.
                    vReturn &= numbers(CInt(BitConverter.ToUInt32(buffer, 0) Mod CUInt(numbers.Length)))
                Next
            End If
        End Using

        Return vReturn
    End Function


    ''' <summary>
    ''' UTF-8 bytes to Base64; Nothing or "" gives "".
    ''' </summary>
    Public Shared Function Base64Encode(ByVal data As String) As String
        Dim encode_byte() As Byte
        Dim encoded_string As String = ""
        If data IsNot Nothing AndAlso data <> "" Then
            Try
                ReDim encode_byte(data.Length)
                ' GetBytes returns a new array, which replaces the one from ReDim.
                encode_byte = System.Text.Encoding.UTF8.GetBytes(data)
                encoded_string = Convert.ToBase64String(encode_byte)
            Catch ae As ArgumentNullException
                WriteApplicationLog(ae.Message)
            End Try

        End If
        Return encoded_string
    End Function

    ''' <summary>
    ''' Decodes Base64 into UTF-8 text. Nothing raises an ArgumentNullException, which is logged and
    ''' turned into "". Malformed Base64 raises a FormatException, which is not caught. "" decodes
    ''' to "".
    ''' </summary>
    Public Shared Function Base64Decode(ByVal data As String) As String
        Dim decodedString As String = ""
        Try
            Dim utf8encode As New System.Text.UTF8Encoding()
            Dim decode As System.Text.Decoder = utf8encode.GetDecoder()
            Dim todecode_byte() As Byte
            todecode_byte = Convert.FromBase64String(data)
            Dim charcount As Integer = decode.GetCharCount(todecode_byte, 0, todecode_byte.Length)
            ' The upper bound is charcount - 1, so zero characters give an empty array and an
            ' empty string.
            Dim decoded_char(charcount - 1) As Char
            decode.GetChars(todecode_byte, 0, todecode_byte.Length, decoded_char, 0)
            decodedString = New [String](decoded_char)
        Catch ae As ArgumentNullException
            WriteApplicationLog(ae.Message)
        End Try
        Return decodedString
    End Function

    ' old method
    Public Shared Function Base64Decode2(ByVal data As String) As String
        ' Empty or whitespace-only input returns "" before decoding; otherwise the result matches
        ' Base64Decode, and a FormatException still reaches the caller.
        Dim decodedString As String = ""
        If String.IsNullOrEmpty(data) OrElse data.Trim = "" Then Return ""
        Try
            Dim todecode_byte() As Byte
            todecode_byte = Convert.FromBase64String(data)
            decodedString = Text.Encoding.UTF8.GetString(todecode_byte)
        Catch ae As ArgumentNullException
            WriteApplicationLog(ae.Message)
        End Try
        Return decodedString
    End Function

    ''' <summary>
    ''' Runs raw SQL on its own connection with a 720-second timeout. Every exception is swallowed
    ''' and Nothing is returned, so an error looks the same as an empty result; the connection is
    ''' closed in all cases.
    ''' </summary>
    Friend Shared Function executeScalarSQL(ByVal sqlString As String) As Object
        Dim conn As SqlClient.SqlConnection = Nothing
        Dim result As Object = Nothing
        Try
            conn = New SqlClient.SqlConnection(ConnString)
            Dim command = New SqlClient.SqlCommand(sqlString, conn)
            command.CommandTimeout = 720
            conn.Open()
            result = command.ExecuteScalar
        Catch ex As Exception
        Finally
            If Not conn Is Nothing Then
                conn.Close()
            End If
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns an open reader whose connection closes when the reader is closed
    ''' (CommandBehavior.CloseConnection), so the caller must close it. On any error, whatever was
    ''' opened is closed and Nothing is returned; ParentClassObjectId checks for that.
    ''' </summary>
    Friend Shared Function getReader(ByVal sqlString As String) As SqlClient.SqlDataReader
        Dim conn As SqlClient.SqlConnection = Nothing
        Dim reader As SqlClient.SqlDataReader = Nothing
        Try
            conn = New SqlClient.SqlConnection(ConnString)

            If conn.State <> ConnectionState.Open Then
                conn.Open()
            End If

            ' Uses the same 720-second timeout as executeScalarSQL.
            Dim cmd = CreateSqlCommand(conn, sqlString, 720)
            reader = cmd.ExecuteReader(CommandBehavior.CloseConnection)
        Catch ex As Exception
            If Not reader Is Nothing Then
                reader.Close()
            End If
            If Not conn Is Nothing Then
                conn.Close()
            End If
        End Try
        Return reader
    End Function

    Friend Shared Function getReader(ByVal sqlString As String, CmdType As CommandType, params() As SqlClient.SqlParameter) As SqlClient.SqlDataReader
        ' The parameterized variant hands connection handling to SqlHelper; that reader also owns
        ' its connection.
        Return SqlHelper.ExecuteReader(ConnString, CmdType, sqlString, params)
    End Function

    ''' <summary>
    ''' Turns a ";"-separated search expression into OR-joined conditions on Field, which is
    ''' inserted verbatim. Parts containing "-" after their first character become BETWEEN; DataType
    ''' 3 uses number literals, 2 uses a prefix LIKE, and anything else exact N'' strings. Example:
    ''' Field "Price", "10-20;35", type 3 gives "  (Price BETWEEN 10 AND 20) OR (Price = 35)".
    ''' </summary>
    Public Shared Function SplitStringWhere(ByVal Field As String, ByVal Expression As String, ByVal DataType As Integer) As String
        Dim vReturn As String = ""
        Dim Search As String = ""
        Dim i As Integer = 1
        Dim r As Integer = 1

        ' "1" is only a non-empty seed so that the loop body runs at least once.
        Dim Searchpart As String = "1"

        While Searchpart <> ""
            ' SplitString returns "" past the last part, which ends the loop; an empty middle part
            ' ("a;;b") ends it too, so "b" is never reached.
            Search = SplitString(Expression, ";", i)
            Searchpart = ""
            If Expression <> "" Then
                Searchpart = Search
            End If
            If Searchpart <> "" Then
                Dim Where As String = "OR"
                If i = 1 Then
                    ' The first condition gets no leading OR, which leaves two spaces before its
                    ' opening parenthesis.
                    Where = ""
                End If

                ' Searching from index 1 means a leading minus is not read as a range, so "-5" is
                ' an equality test. Only the first two pieces around "-" are used, so "a-b-c"
                ' becomes BETWEEN a AND b.
                r = Search.IndexOf("-", 1) 'To
                If DataType = 3 Then 'Just Equal for integers
                    If r <> -1 Then
                        vReturn = vReturn & " " & Where & " (" & Field & " BETWEEN " & ToSqlNumberLiteral(SplitString(Search, "-", 1)) & " AND " & ToSqlNumberLiteral(SplitString(Search, "-", 2)) & ")"
                    Else
                        vReturn = vReturn & " " & Where & " (" & Field & " = " & ToSqlNumberLiteral(Search) & ")"
                    End If
                Else
                    If r <> -1 Then
                        ' Quotes are doubled inside the N'' literals so that text values stay
                        ' within one string.
                        vReturn = vReturn & " " & Where & " (" & Field & " BETWEEN N'" & SplitString(Search, "-", 1).Replace("'", "''") & "' AND N'" & SplitString(Search, "-", 2).Replace("'", "''") & "')"
                    Else
                        If DataType = 2 Then 'Like
                            ' "*" becomes "%" and a "%" is always appended, so matches are prefix
                            ' matches: "ab*c" gives LIKE N'ab%c%'.
                            vReturn = vReturn & " " & Where & " (" & Field & " LIKE N'" & Search.Replace("*", "%").Replace("'", "''") & "%')"
                        Else
                            vReturn = vReturn & " " & Where & " (" & Field & " = N'" & Search.Replace("'", "''") & "')"
                        End If
                    End If
                End If
            End If
            i += 1
        End While
        Return vReturn
    End Function

    ''' <summary>
    ''' Accepts only invariant-culture decimals with an optional sign, a decimal point and
    ''' surrounding spaces; no thousands separators and no exponents. A valid value is re-emitted
    ''' from Decimal, so " -3.50 " becomes -3.50. Anything else becomes a quoted Unicode literal,
    ''' e.g. "1,5" becomes N'1,5'.
    ''' </summary>
    Private Shared Function ToSqlNumberLiteral(ByVal value As String) As String
        Dim number As Decimal
        Dim styles As NumberStyles = NumberStyles.AllowLeadingWhite Or NumberStyles.AllowTrailingWhite Or NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint
        If value IsNot Nothing AndAlso Decimal.TryParse(value, styles, CultureInfo.InvariantCulture, number) Then
            Return number.ToString(CultureInfo.InvariantCulture)
        End If
        Return "N'" & If(value, "").Replace("'", "''") & "'"
    End Function

    ''' <summary>
    ''' Returns the 1-based Position-th piece of the split, or "" when there are fewer pieces;
    ''' Position must be 1 or more, because 0 indexes Parts(-1) and throws.
    ''' </summary>
    Public Shared Function SplitString(ByVal CharacterExpression As String, ByVal Delimiter As String, ByVal Position As Integer) As String
        Dim Parts() As String
        Dim Result As String = ""

        Parts = Split(CharacterExpression, Delimiter)

        If UBound(Parts) >= Position - 1 Then
            Result = Parts(Position - 1)
        End If

        Return Result
    End Function


    Public Shared Function GetDatabase() As String
        ' Reads the catalog by hand: a segment counts only when it begins with "initial catalog"
        ' (any letter case) with no leading space. The value is the text between the first and the
        ' second "=", so spaces around "=" are kept. Without a match the result is "".
        Dim ary() As String = Split(ConnString, ";")
        Dim imax As Integer = ary.Length
        For i As Integer = 0 To imax - 1
            If ary(i).ToLower.StartsWith("initial catalog") Then
                Dim vDBcat() = Split(ary(i), "=")
                Return vDBcat(1)
            End If
        Next
        Return ""
    End Function


    ''' <summary>
    ''' Makes URL- or file-friendly text: optional lowercasing, German umlauts to two letters,
    ''' listed accented letters to plain ones, listed punctuation removed, spaces to hyphens.
    ''' Example with tolower: "Über Uns!" gives "ueber-uns". Letters not listed (ß, ñ) and "." pass
    ''' through unchanged.
    ''' </summary>
    Public Shared Function ReplaceCharacter(ByVal Value As String, ByVal tolower As Boolean) As String
        If tolower = True Then
            Value = Value.ToLower
        End If
        'Replace Umlaut & Special characters
        'Lowercase
        Value = Value.Replace("ü", "ue") : Value = Value.Replace("ö", "oe") : Value = Value.Replace("ä", "ae") : Value = Value.Replace("è", "e") : Value = Value.Replace("é", "e") : Value = Value.Replace("à", "a")
        Value = Value.Replace("ç", "c") : Value = Value.Replace("û", "u") : Value = Value.Replace("ê", "e") : Value = Value.Replace("â", "a") : Value = Value.Replace("ô", "o") : Value = Value.Replace("ã", "a")
        ' With tolower, ToLower has already turned "Ï" into "ï", so the "I" mapping applies only
        ' when case is preserved.
        Value = Value.Replace("Ï", "I") : Value = Value.Replace("ï", "i")
        ' Uppercase
        Value = Value.Replace("Ü", "ue") : Value = Value.Replace("Ö", "oe") : Value = Value.Replace("Ä", "ae") : Value = Value.Replace("È", "e") : Value = Value.Replace("É", "e") : Value = Value.Replace("À", "a")
        Value = Value.Replace("Û", "u") : Value = Value.Replace("Ê", "e") : Value = Value.Replace("Â", "a") : Value = Value.Replace("Ô", "o") : Value = Value.Replace("Ã", "a")
        'Remove Special characters
        Value = Value.Replace("!", "") : Value = Value.Replace("?", "") : Value = Value.Replace("'", "")
        Value = Value.Replace("""", "") : Value = Value.Replace("/", "") : Value = Value.Replace("\", "") : Value = Value.Replace("&", "") : Value = Value.Replace("%", "")
        Value = Value.Replace("*", "") : Value = Value.Replace("#", "") : Value = Value.Replace("<", "") : Value = Value.Replace(">", "") : Value = Value.Replace(":", "")
        Value = Value.Replace(";", "") : Value = Value.Replace("(", "") : Value = Value.Replace(")", "") : Value = Value.Replace("[", "") : Value = Value.Replace("]", "")
        Value = Value.Replace("{", "") : Value = Value.Replace("}", "") : Value = Value.Replace("+", "")
        ' Each space becomes its own hyphen, so "a  b" gives "a--b".
        Value = Value.Replace("=", "") : Value = Value.Replace(" ", "-")
        Return Value
    End Function

    Public Shared Function ReplaceCharacter(ByVal Value As String) As String
        ' The single-argument form always lowercases first.
        Return ReplaceCharacter(Value, True)
    End Function

    ''' <summary>
    ''' remove characters \\/:*?"<>|
    ''' </summary>
    ''' <param name="directoryName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function RemoveInvalidCharsForDirectoryName(directoryName As String) As String
        ' Removes only these nine characters, one pass each, so the result can be empty ("??"
        ' becomes ""); Nothing throws a NullReferenceException.
        directoryName = directoryName.Replace("\", "")
        directoryName = directoryName.Replace("/", "")
        directoryName = directoryName.Replace(":", "")
        directoryName = directoryName.Replace("*", "")
        directoryName = directoryName.Replace("?", "")
        directoryName = directoryName.Replace(Chr(34), "")
        directoryName = directoryName.Replace("<", "")
        directoryName = directoryName.Replace(">", "")
        directoryName = directoryName.Replace("|", "")
        Return directoryName
    End Function

    Public Overloads Shared Function UserID(ByVal request As HttpRequest) As Integer
        ' Returns the current identity's contact id; the request argument plays no part.
        Return Identity.ContactId
    End Function

#Region "Html Helper"

    ''' <summary>
    ''' Handles whitespace only: with the flag set, each run of 2 to 100 whitespace characters is
    ''' deleted, which joins words ("a  b" becomes "ab"), while single spaces stay. A 101-character
    ''' run leaves one character behind.
    ''' </summary>
    Public Shared Function RemoveTags(str As String, isRemoveWhitespaces As Boolean) As String
        Dim rg As New Regex("\s{2,100}")
        If isRemoveWhitespaces Then
            str = rg.Replace(str, "")
        End If
        Return str
    End Function

    ''' <summary>
    ''' remove all Html tags
    ''' </summary>
    ''' <param name="val"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function RemoveAllHtmlTags(val As String) As String
        ' Removes every span from "<" to the next ">", including comments; text after an unclosed
        ' "<" stays, and entities are left alone.
        If String.IsNullOrEmpty(val) Then Return val
        Dim rg As New Regex("\<[^\>]*\>")
        Return rg.Replace(val, "")
    End Function

    Public Shared Function DecodeSpecialCharacters(value As String) As String
        ' Decodes only the six German umlaut entities; Nothing throws.
        value = value.Replace("&uuml;", "ü")
        value = value.Replace("&Uuml;", "Ü")
        value = value.Replace("&ouml;", "ö")
        value = value.Replace("&Ouml;", "Ö")
        value = value.Replace("&auml;", "ä")
        value = value.Replace("&Auml;", "Ä")
        Return value
    End Function

    ''' <summary>
    ''' Prepares text for a table cell. Entities are first turned back into characters. In WYSIWYG
    ''' mode tags and stray angle brackets are removed, quotes become &amp;quot;, and the text is
    ''' cut to len. Otherwise it is cut first and HTML-encoded afterwards, so the result can be
    ''' longer than len: with len 5, "a&lt;b&gt;cd" gives "a&amp;lt;b&amp;gt;c". [HTMLins] markers
    ''' are removed last.
    ''' </summary>
    Public Shared Function TableCellSafe(str As String, len As Integer, isWysiwyg As Boolean) As String
        str = EditorReplaceUmlaut(str, True)
        If isWysiwyg Then
            ' Reverse decoding turns "&lt;" into the dictionary key "< "; collapsing it lets the
            ' tag pattern below see a normal "<tag>".
            str = str.Replace("< ", "<")
            Dim re As New Regex("<[/]?[^>]+>")
            str = re.Replace(str, "")
            str = str.Replace("<", "").Replace(">", "")
            str = str.Replace("""", "&quot;")
            str = Left(str, len)
        Else
            str = Left(str, len)
            str = System.Web.HttpUtility.HtmlEncode(str)
            str = str.Replace("""", "&quot;")
        End If

        str = RemoveHtmlInsTag(str)
        Return str
    End Function

    ''' <summary>
    ''' Removes [HTMLins] and [/HTMLins] markers in any letter case. The quick check looks only for
    ''' the opening marker, so text that holds only closing markers comes back unchanged.
    ''' </summary>
    Public Shared Function RemoveHtmlInsTag(str As String) As String
        Dim result = str
        If Not (String.IsNullOrEmpty(str)) Then
            If str.IndexOf("[HTMLins]", StringComparison.OrdinalIgnoreCase) >= 0 Then
                ' The unescaped "]" is a literal outside a character class, so the pattern matches
                ' the markers exactly.
                Dim re As New Regex("\[/?HTMLins]", RegexOptions.IgnoreCase)
                result = re.Replace(str, "")
            End If
        End If

        Return result
    End Function

    Public Shared Function EditorClean(str As String) As String
        ' Trims whitespace at both ends, drops trailing <br/> runs (then trims again), removes
        ' empty element pairs and removes every h1-h9 tag while keeping its text. The class
        ' [a-zA-Z0-9-[p]] is .NET class subtraction: tag names may not contain "p", so "<b> </b>"
        ' is removed but "<p></p>" and "<span></span>" are kept.
        Dim patterns = {"\s+$", "^\s+", "(<br ?/>)*$", "\s+$", "<[a-zA-Z0-9-[p]]+>\s*<\/[a-zA-Z0-9-[p]]+>", "</?[hH]{1}[0-9]{1}>"}
        Dim re As Regex
        For Each item In patterns
            re = New Regex(item)
            str = re.Replace(str, "")
        Next

        ' Lowercases simple tags first, then encodes special characters as entities through
        ' DictUmlaut.
        str = EditorLowerTags(str)
        str = EditorReplaceUmlaut(str)

        Return str
    End Function

    Public Shared Function EditorLowerTags(str As String) As String
        ' The instance exists only so that the instance method ToLowerTags can be used as the
        ' MatchEvaluator.
        Dim utilityInstance As New Utility
        Dim d As New MatchEvaluator(AddressOf utilityInstance.ToLowerTags)
        ' Only tags made of letters, digits and spaces match, so "<P>" becomes "<p>" and "</DIV>"
        ' becomes "</div>", while "<A HREF=x>" is untouched because "=" is not allowed.
        Dim re As New Regex("<(?<closetag>/)?(?<tagname>[a-zA-Z0-9 ]*)>")
        str = re.Replace(str, d)
        Return str
    End Function

    Public Function ToLowerTags(m As Match) As String
        ' The tagname group can match an empty string, so "<>" and "</>" are rebuilt unchanged.
        Dim iscloseTag As Boolean = m.Groups("closetag").Success
        Dim istagname As Boolean = m.Groups("tagname").Success
        Dim result As String
        If m.Groups("tagname").Success AndAlso m.Groups("closetag").Success Then
            result = "</" & m.Groups("tagname").Value.ToLower & ">"
        ElseIf (m.Groups("tagname").Success) Then
            result = "<" & m.Groups("tagname").Value.ToLower & ">"
        Else
            result = m.Value
        End If
        Return result
    End Function

    Public Shared Function EditorReplaceUmlaut(str As String) As String
        ' The default direction is forward: characters become entities.
        Return EditorReplaceUmlaut(str, False)
    End Function

    ''' <summary>
    ''' Normalizes a hyphen-like character first, then runs one whole-text replacement per
    ''' dictionary entry: forward replaces each character with its entity, reverse each entity with
    ''' its character. "&amp;" itself is never encoded, so existing entities pass through forward
    ''' mode unchanged. Nothing comes back as "", because a StringBuilder built from Nothing is
    ''' empty.
    ''' </summary>
    Public Shared Function EditorReplaceUmlaut(str As String, isReverse As Boolean) As String
        str = ReplaceUnknownCharacter(str)
        Dim sb As New StringBuilder(str)
        If isReverse Then
            For Each entry As KeyValuePair(Of String, String) In DictUmlaut
                sb.Replace(entry.Value, entry.Key)
            Next
        Else
            For Each entry As KeyValuePair(Of String, String) In DictUmlaut
                sb.Replace(entry.Key, entry.Value)
            Next
        End If

        str = sb.ToString()
        Return str
    End Function

    ''' <summary>
    ''' replace unknown character with known alternative
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function ReplaceUnknownCharacter(value As String) As String
        ' The character being replaced only looks like the ASCII "-"; it is a different code
        ' point.
        If Not String.IsNullOrEmpty(value) Then
            value = value.Replace("‐", "-")
        End If

        Return value
    End Function

    ''' <summary>
    ''' Only in attributes written as href=\"...\" (backslash-escaped quotes, as in markup embedded
    ''' in a string), each entity from the table is turned back into its character. Example:
    ''' href=\"/k&amp;uuml;che\" becomes href=\"/küche\". Entity values are inserted into the
    ''' pattern unescaped; they contain no regex metacharacters.
    ''' </summary>
    Public Shared Function ReverseUmlautForHrefAttr(str As String) As String
        Dim pattern = "href=\\""[^\\""]*({0})[^\\""]*\\"""
        For Each entry As KeyValuePair(Of String, String) In DictUmlaut
            ' The greedy prefix makes the group capture the last occurrence in the attribute, but
            ' the evaluator's string Replace then converts every occurrence of that entity inside
            ' the match.
            str = Regex.Replace(str, String.Format(pattern, entry.Value), New MatchEvaluator(AddressOf ReverseUmlautForHrefAttr_MatchEvaluator))
        Next
        Return str
    End Function

    Private Shared Function ReverseUmlautForHrefAttr_MatchEvaluator(m As Match) As String
        Dim replaceValue = String.Empty
        ' Finds the character for the captured entity; if two characters shared an entity, the
        ' first entry found would be used.
        For Each item As KeyValuePair(Of String, String) In DictUmlaut
            If item.Value = m.Groups(1).Value Then
                replaceValue = item.Key
                Exit For
            End If
        Next
        Return m.ToString().Replace(m.Groups(1).Value, replaceValue)
    End Function


    ''' <summary>
    ''' HTML-decodes each href=\"...\" attribute as a whole, e.g. "&amp;amp;" inside it becomes
    ''' "&amp;"; text outside such attributes is not touched.
    ''' </summary>
    Public Shared Function DecodeHTMLForHrefAttr(str As String) As String
        Dim pattern As String = "href=\\""[^\\""]*\\"""
        Dim rg As New Regex(pattern)
        str = rg.Replace(str, New MatchEvaluator(AddressOf DecodeHTMLForHrefAttr_MatchEvaluator))

        Return str
    End Function

    Private Shared Function DecodeHTMLForHrefAttr_MatchEvaluator(m As Match) As String
        Return System.Web.HttpUtility.HtmlDecode(m.ToString())
    End Function

    ''' <summary>
    ''' used for Editor (wysiwyg)
    ''' </summary>
    ''' <param name="str"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function EditorFirefoxCompat(str As String) As String
        ' Rewrites <u>, <strong> and <em> as <u>, <b> and <i> carrying a _moz_dirty attribute. The
        ' tempered pattern stops at the first matching closing tag, so consecutive pairs are
        ' converted separately. "." does not match a newline, so a pair spanning lines is left
        ' alone, and opening tags with attributes do not match.
        Dim patterns As New Dictionary(Of String, String)
        patterns.Add("<u>(((?!</u>).)*)</u>", "<u _moz_dirty="""">$1</u>")
        patterns.Add("<strong>(((?!</strong>).)*)</strong>", "<b _moz_dirty="""">$1</b>")
        patterns.Add("<em>(((?!</em>).)*)</em>", "<i _moz_dirty="""">$1</i>")
        Dim re As Regex
        For Each item As KeyValuePair(Of String, String) In patterns
            re = New Regex(item.Key)
            str = re.Replace(str, item.Value)
        Next
        Return str
    End Function

    Public Shared Function NewlineToBreak(ByVal Value As String) As String
        ' Only CR LF pairs are replaced; a lone LF stays as it is.
        Dim vPattern As String = "\r\n"
        Dim rg As New Regex(vPattern)

        If Value <> "" Then
            Value = rg.Replace(Value, "<br/>")
        End If

        Return Value
    End Function

    Public Shared Function NewlineToHtmlBreak(ByVal Value As String) As String
        ' vbCrLf contains no regex metacharacters, so it is matched literally; the line break is
        ' kept and <br/> is added after it.
        Dim vPattern As String = vbCrLf
        Dim rg As New Regex(vPattern)

        If Value <> "" Then
            Value = rg.Replace(Value, vbCrLf & "<br/>")
        End If

        Return Value
    End Function

    Public Shared Function RemoveAllNewLines(ByVal Value As String) As String
        ' Removes only CR characters, so "a" CR LF "b" becomes "a" LF "b".
        Dim vPattern As String = vbCr
        Dim rg As New Regex(vPattern)

        If Value <> "" Then
            Value = rg.Replace(Value, "")
        End If

        Return Value
    End Function

    Public Shared Function IsPlainText(ByVal Value As String) As Boolean
        ' A string counts as markup when it contains "<", at least one character and then ">" on
        ' the same line; "a < b > c" therefore counts as markup. Nothing throws an
        ' ArgumentNullException from IsMatch.
        Dim vPattern As String = "<.+[/]?>"

        Dim rg As New Regex(vPattern)

        If rg.IsMatch(Value) Then
            Return False
        Else
            Return True
        End If
    End Function

#End Region


#Region "Import Data"
    ''' <summary>
    ''' is exist container content contain the value of PrimaryField
    ''' </summary>
    ''' <param name="containerSetId"></param>
    ''' <param name="primaryFieldName"></param>
    ''' <param name="primaryFieldValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsImportedData(containerSetId As Integer, primaryFieldName As String, primaryFieldValue As String) As Boolean
        ' Counts field-1 values equal to primaryFieldValue among the objects named
        ' primaryFieldName below the container set; at least one means the row is already
        ' imported. ExecScalar returns Nothing on any error, which gives False here, so a failing
        ' check lets the row be imported.
        Dim query As New Text.StringBuilder

        query.AppendLine("SELECT COUNT(1)")
        query.AppendLine("FROM OBJ_PROP_VALUE")
        query.AppendLine("WHERE obj_id IN (SELECT obj_id FROM dbo.GetChildObjects(0,@containerSetId) WHERE ObjName = @primaryFieldName)")
        query.AppendLine("AND obj_prop_field_id =  1 AND [Value] = @primaryFieldValue")
        Dim params(2) As SqlClient.SqlParameter
        params(0) = New SqlClient.SqlParameter("@containerSetId", containerSetId)
        params(1) = New SqlClient.SqlParameter("@primaryFieldName", If(primaryFieldName, ""))
        params(2) = New SqlClient.SqlParameter("@primaryFieldValue", If(primaryFieldValue, ""))
        Dim re As Object = ExecScalar(CommandType.Text, query.ToString(), params, 720)
        If re IsNot Nothing AndAlso Not Convert.IsDBNull(re) Then
            Dim count As Integer = 0
            Integer.TryParse(re.ToString(), count)
            Return count > 0
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Runs the stored procedure of the given child container set of pageObject and adds one entry
    ''' per new row. Returns 0 when data was imported, 1 when no procedure is set, 2 on
    ''' SqlException, 3 when no new rows came back, 4 when the set has no languages, and -1 when
    ''' automatic loading skipped it. With several languages, the code of the last pass is returned;
    ''' "Load ReturnMessage" receives the matching label.
    ''' </summary>
    Public Overloads Shared Function ImportData(pageObject As Obj, _
                                                containerSetID As Integer, _
                                                languageCode As Integer, _
                                                ByVal loadAutomatically As Boolean _
                                                ) As Integer

        'Get ContainerSet
        Dim sqlString As String = ""
        Dim ContainerSet As Obj = Nothing
        Dim ContainerSetList As Objects = pageObject.GetChildObjects
        Dim LoadDataSettings As Integer = 0
        Dim Languageloop As Integer = 1
        Dim returnValue As Integer = -1
        ' If the identity cannot supply a UI language, 0 is used for the labels.
        Dim uiLanguageId As Integer = 0

        Try
            uiLanguageId = Renmenex.ContentUpdate.Identity.UILanguageId
        Catch
        End Try

        Dim labelSet As New Renmenex.Labelling.Labelling(uiLanguageId)
        ' The child collection is 1-based. The Storeprocedure property's LangType decides the
        ' language loop below.
        For i As Integer = 1 To ContainerSetList.Count
            If ContainerSetList(i).ClassId = CUClass.ObjectSet Then 'ContainerSet
                If ContainerSetList(i).Id = containerSetID Then
                    ContainerSet = ContainerSetList(i)
                    LoadDataSettings = ContainerSet.Properties("Storeprocedure").LangType
                    Exit For
                End If
            End If
        Next

        If ContainerSet.Languages.Count = 0 Then
            returnValue = 4
            Return returnValue
        End If

        ' LangType 0 runs once with the given languageCode. LangType 1 or 2 with loadAutomatically
        ' runs once per set language, starting with Languages(1); manual loads run once. Example:
        ' three languages, LangType 1, automatic load gives passes for the ids of Languages(1),
        ' (2) and (3).
        If LoadDataSettings = 0 Then
            Languageloop = 1
        ElseIf LoadDataSettings = 1 Or LoadDataSettings = 2 Then
            If loadAutomatically Then
                languageCode = ContainerSet.Languages(1).Id
                Languageloop = ContainerSet.Languages.Count
            Else
                Languageloop = 1
            End If
        End If
        If ContainerSet IsNot Nothing Then
            For r As Integer = 1 To Languageloop
                returnValue = -1
                ' Pass 1 keeps the language chosen above; later passes switch to the r-th
                ' language.
                If Languageloop > 1 And r > 1 Then
                    languageCode = ContainerSet.Languages(r).Id
                End If
                ' Setting LanguageCode before reading properties makes the reads below return that
                ' language's values.
                ContainerSet.LanguageCode = languageCode
                ' During automatic loads a set whose "Automatically Load" is not exactly "true"
                ' (case-sensitive) is skipped with an empty message, and its pass leaves -1.
                If ContainerSet.Properties("Automatically Load").Value <> "true" And loadAutomatically = True Then
                    ContainerSet.Properties("Load ReturnMessage").Value = ""
                    Continue For
                End If

                If ContainerSet.Properties("Storeprocedure").Value.Trim = "" Then
                    ContainerSet.Properties("Load ReturnMessage").Value = labelSet.getString("LoadDataMessage1")
                    returnValue = 1
                Else
                    'Get Parameter
                    sqlString = ""
                    ' Arguments are positional: each Property-Control (5) or Value-Control (14)
                    ' child whose name starts with PARAM, in any letter case, adds its Value as an
                    ' N'' literal with quotes doubled, in collection order. Example: values a and
                    ' O'Neil give "exec proc N'a', N'O''Neil'".
                    For i As Integer = 1 To ContainerSetList.Count

                        ' Every child is switched to the current language so that
                        ' Properties("Value") returns that language's parameter text.
                        ContainerSetList(i).LanguageCode = languageCode
                        If ContainerSetList(i).ClassId = 5 Or ContainerSetList(i).ClassId = 14 Then 'Property-Control Or Value-Control
                            If ContainerSetList(i).ObjName.ToUpper.StartsWith("PARAM") Then
                                sqlString += "N'" & Replace(ContainerSetList(i).Properties("Value").Value, "'", "''") & "', "
                            End If

                        End If
                    Next
                    If sqlString <> "" Then
                        ' Removes the ", " left after the last argument.
                        sqlString = sqlString.Substring(0, sqlString.Length - 2)
                    End If
                    sqlString = "exec " & ContainerSet.Properties("Storeprocedure").Value & " " & sqlString
                    DevLog.Write("Storeprocedure", sqlString)
                    'Get Datas
                    Dim _arrayReserved As New ArrayList
                    Dim _arrayExtend As New ArrayList
                    Dim entries As ArrayList = New ArrayList
                    Dim _IsDataFound As Boolean = False
                    Dim reader As SqlClient.SqlDataReader = Nothing
                    Try
                        ' The SqlHelper reader owns its connection and is closed in both branches
                        ' after the loop.
                        reader = SqlHelper.ExecuteReader(ConnString, CommandType.Text, sqlString)
                        ' Success is logged as soon as the procedure returns a reader; this
                        ' logging call sits inside the Try, so a SqlException while writing the
                        ' log is also reported as a failed load (code 2).
                        InsertCUListLoadLog(containerSetID, sqlString, String.Empty)
                        Dim _Fields As New Dictionary(Of Integer, String)
                        For i = 0 To reader.FieldCount - 1
                            _Fields.Add(i, reader.GetName(i))
                        Next

                        Dim FieldNameInLabel As String = ""
                        Dim fieldLanguageId As Integer = 0
                        Dim primaryFieldInEntry As String = ContainerSet.Properties("PrimaryFieldInEntry").Value
                        ' The duplicate-check column is resolved once per pass. When it is not
                        ' configured or not in the result, the value stays "" and IsImportedData
                        ' still runs with that empty value.
                        Dim isExistedPrimaryFieldInEntry = Not String.IsNullOrEmpty(primaryFieldInEntry) AndAlso UtilCommon.IsExistedColumn(reader, primaryFieldInEntry)

                        While reader.Read

                            Dim primaryFieldInEntryValue As String = String.Empty
                            If isExistedPrimaryFieldInEntry Then
                                primaryFieldInEntryValue = reader.GetSqlValue(reader.GetOrdinal(primaryFieldInEntry)).ToString
                            End If

                            ' Rows already imported are skipped, so running the load again only
                            ' adds new rows; every row costs one extra database round trip.
                            If IsImportedData(containerSetID, primaryFieldInEntry, primaryFieldInEntryValue) Then
                                ' stop import this data this entry
                                Continue While
                            End If

                            _IsDataFound = True
                            Dim newEntry As Container = ContainerSet.AddEntry()

                            For i = 0 To reader.FieldCount - 1
                                ' A column name may carry "(ln=N)" to write a specific language:
                                ' "Title (ln=2)" targets field Title in language 2.
                                ImportData_getNameAndLanguage(_Fields(i), FieldNameInLabel, fieldLanguageId)
                                Dim fieldObj As Obj = newEntry.Objects(FieldNameInLabel)
                                ' A ClassId of 0 is treated as "no field with that name", so
                                ' result columns without a matching field are ignored.
                                If fieldObj.ClassId <> 0 Then
                                    If fieldLanguageId <> 0 Then
                                        fieldObj.LanguageCode = fieldLanguageId
                                    End If
                                    ' Every value is stored as text with [HTMLins] markers
                                    ' removed.
                                    fieldObj.Properties("Value").Value = RemoveHtmlInsTag(reader.GetValue(i).ToString())
                                    ' File fields also store the raw column value as their file
                                    ' name.
                                    If fieldObj.ClassId = CUClass.File Then
                                        fieldObj.Properties("filename").Value = reader.GetValue(i).ToString
                                    End If
                                End If
                            Next

                            ' change Status of container, property, value object from import data
                            ChangeAllStatus(newEntry)
                        End While

                    Catch ex As SqlClient.SqlException
                        ' Logs the failure with its message, sets code 2 and moves on to the next
                        ' language; the close calls below are not reached on this path.
                        InsertCUListLoadLog(containerSetID, sqlString, ex.Message)
                        ContainerSet.Properties("Load ReturnMessage").Value = labelSet.getString("LoadDataMessage2")
                        returnValue = 2
                        Continue For
                    End Try

                    ' _IsDataFound is True only when at least one row got past the duplicate
                    ' check.
                    If Not _IsDataFound Then
                        'Close DB Connection, before the eventlog write causes an error
                        reader.Close()
                        ContainerSet.Properties("Load ReturnMessage").Value = labelSet.getString("LoadDataMessage3")
                        returnValue = 3
                    Else
                        returnValue = 0
                        ContainerSet.Properties("Load ReturnMessage").Value = labelSet.getString("LoadDataMessage0")

                        'Close Reader
                        reader.Close()
                    End If
                End If
            Next
        End If
        Return returnValue

    End Function

    ''' <summary>
    ''' import data for CuList
    ''' </summary>
    ''' <param name="containerSetID"></param>
    ''' <param name="languageCode"></param>
    ''' <param name="loadAutomatically"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function ImportContentListData( _
                                                containerSetID As Integer, _
                                                languageCode As Integer, _
                                                ByVal loadAutomatically As Boolean _
                                                ) As Integer

        'Get ContainerSet
        Dim sqlString As String = ""
        ' CU-list variant of ImportData, working on the set loaded by id. No PARAM arguments are
        ' collected; instead placeholders in the procedure text are replaced. Fields are matched
        ' through their ContentFieldName property, values are HTML-decoded and re-encoded, and the
        ' entry's "Link" field points to the first column. Return codes match ImportData.
        Dim ContainerSet As Obj = New Obj(containerSetID)
        Dim LoadDataSettings As Integer = 0
        Dim Languageloop As Integer = 1
        Dim returnValue As Integer = -1
        Dim uiLanguageId As Integer = 0

        Try
            uiLanguageId = Renmenex.ContentUpdate.Identity.UILanguageId
        Catch
        End Try

        Dim labelSet As New Renmenex.Labelling.Labelling(uiLanguageId)

        ' LangType is read before the language check below, in the same order as ImportData.
        LoadDataSettings = ContainerSet.Properties("Storeprocedure").LangType
        ' prevents an error in ContainerSet.AddEntry() if the CU List's data is empty
        If ContainerSet.Languages.Count = 0 Then
            returnValue = 4
            Return returnValue
        End If

        If LoadDataSettings = 0 Then
            Languageloop = 1
        ElseIf LoadDataSettings = 1 Or LoadDataSettings = 2 Then
            If loadAutomatically Then
                languageCode = ContainerSet.Languages(1).Id
                Languageloop = ContainerSet.Languages.Count
            Else
                Languageloop = 1
            End If
        End If
        If ContainerSet IsNot Nothing Then
            For r As Integer = 1 To Languageloop
                returnValue = -1
                If Languageloop > 1 And r > 1 Then
                    languageCode = ContainerSet.Languages(r).Id
                End If
                ' Fixes the set's language before its properties are read in this pass.
                ContainerSet.LanguageCode = languageCode
                If ContainerSet.Properties("Automatically Load").Value <> "true" And loadAutomatically = True Then
                    ContainerSet.Properties("Load ReturnMessage").Value = ""
                    Continue For
                End If

                If ContainerSet.Properties("Storeprocedure").Value.Trim = "" Then
                    ContainerSet.Properties("Load ReturnMessage").Value = labelSet.getString("LoadDataMessage1")
                    returnValue = 1
                Else
                    'Get Parameter
                    sqlString = ""

                    If sqlString <> "" Then
                        sqlString = sqlString.Substring(0, sqlString.Length - 2)
                    End If


                    ' The client id is looked up on every language pass; it becomes 0 if the
                    ' lookup fails.
                    Dim clientId As Integer = GetClientIdFromCuSetting()
                    sqlString = "exec " & ContainerSet.Properties("Storeprocedure").Value & " " & sqlString
                    ' Each Replace first lowercases the whole command, so placeholders match in
                    ' any letter case, but the procedure name and every literal in the configured
                    ' text reach SQL Server in lowercase. Example: "exec dbo.LoadList [Client_ID],
                    ' [LANGUAGE-ID]" with client 7 and language 2 gives "exec dbo.loadlist 7, 2".
                    ' The class placeholder always becomes 3.
                    sqlString = sqlString.ToLower.Replace("[client_id]", clientId.ToString)
                    sqlString = sqlString.ToLower.Replace("[client-id]", clientId.ToString)
                    sqlString = sqlString.ToLower.Replace("[obj_id]", containerSetID.ToString)
                    sqlString = sqlString.ToLower.Replace("[obj-id]", containerSetID.ToString)
                    sqlString = sqlString.ToLower.Replace("[class_id]", "3")
                    sqlString = sqlString.ToLower.Replace("[class-id]", "3")
                    sqlString = sqlString.ToLower.Replace("[language_id]", languageCode.ToString)
                    sqlString = sqlString.ToLower.Replace("[language-id]", languageCode.ToString)

                    'Get Datas
                    Dim _IsDataFound As Boolean = False
                    Dim reader As SqlClient.SqlDataReader = Nothing
                    Try
                        reader = SqlHelper.ExecuteReader(ConnString, CommandType.Text, sqlString)
                        InsertCUListLoadLog(containerSetID, sqlString, String.Empty)
                        Dim _Fields As New Dictionary(Of Integer, String)
                        For i = 0 To reader.FieldCount - 1
                            _Fields.Add(i, reader.GetName(i))
                        Next

                        Dim FieldNameInLabel As String = ""
                        Dim fieldLanguageId As Integer = 0
                        Dim primaryFieldInEntry As String = ContainerSet.Properties("PrimaryFieldInEntry").Value
                        ' Duplicate detection works the same way as in ImportData, with the column
                        ' resolved once per pass.
                        Dim isExistedPrimaryFieldInEntry = Not String.IsNullOrEmpty(primaryFieldInEntry) AndAlso UtilCommon.IsExistedColumn(reader, primaryFieldInEntry)

                        While reader.Read

                            Dim primaryFieldInEntryValue As String = String.Empty
                            If isExistedPrimaryFieldInEntry Then
                                primaryFieldInEntryValue = reader.GetSqlValue(reader.GetOrdinal(primaryFieldInEntry)).ToString
                            End If

                            If IsImportedData(containerSetID, primaryFieldInEntry, primaryFieldInEntryValue) Then
                                ' stop import this data this entry
                                Continue While
                            End If

                            _IsDataFound = True
                            Dim newEntry As Container = ContainerSet.AddEntry()

                            For i = 0 To reader.FieldCount - 1
                                'modified the access to CU LIST's content
                                ImportData_getNameAndLanguage(_Fields(i), FieldNameInLabel, fieldLanguageId)

                                ' Defaults to a new Obj, whose ClassId of 0 marks "no field
                                ' found"; the linear search picks the first entry object whose
                                ' ContentFieldName equals the column's field name.
                                Dim objInContentList = New Obj
                                For Each objInEntry As Obj In newEntry.Objects
                                    Dim objName = objInEntry.Properties("ContentFieldName").Value

                                    If objName = FieldNameInLabel Then
                                        objInContentList = objInEntry
                                        Exit For
                                    End If

                                Next

                                If objInContentList.ClassId <> 0 Then
                                    If fieldLanguageId <> 0 Then
                                        objInContentList.LanguageCode = fieldLanguageId
                                    End If
                                    Dim sContent = reader.GetValue(i).ToString

                                    ' Decoding first means any existing entities become
                                    ' characters, which the table then re-encodes: "&amp;" ends as
                                    ' "&", while "ü" and "&uuml;" both end as "&uuml;".
                                    sContent = EditorReplaceUmlaut(System.Web.HttpUtility.HtmlDecode(sContent))

                                    objInContentList.Properties("Value").Value = RemoveHtmlInsTag(sContent)

                                    If objInContentList.ClassId = CUClass.File Then
                                        ' The file name is taken from the raw column value, before
                                        ' decoding and re-encoding.
                                        objInContentList.Properties("filename").Value = reader.GetValue(i).ToString
                                    End If


                                End If
                            Next

                            'add Property Link for the CUList's Link to the Container Obj
                            For Each objInEntry As Obj In newEntry.Objects

                                ' The first object named "Link" is marked internal and given the
                                ' first column's value, overwriting whatever the column loop wrote
                                ' into it.
                                Dim nameFieldInEntry = objInEntry.Properties("ContentFieldName").Value

                                If nameFieldInEntry = "Link" Then
                                    objInEntry.Properties("Intern").Value = "True"
                                    objInEntry.Properties("Value").Value = reader.GetValue(0).ToString
                                    Exit For
                                End If

                            Next

                            ' change Status of container, property, value object from import data
                            ChangeAllStatus(newEntry)
                        End While

                    Catch ex As SqlClient.SqlException
                        ' Same failure handling as ImportData: logged, code 2, next language.
                        InsertCUListLoadLog(containerSetID, sqlString, ex.Message)
                        ContainerSet.Properties("Load ReturnMessage").Value = labelSet.getString("LoadDataMessage2")
                        returnValue = 2
                        Continue For
                    End Try

                    If Not _IsDataFound Then
                        'Close DB Connection, before the eventlog write causes an error
                        reader.Close()
                        ContainerSet.Properties("Load ReturnMessage").Value = labelSet.getString("LoadDataMessage3")
                        ' Code 3 when every row was a duplicate or the procedure returned no rows.
                        returnValue = 3
                    Else
                        returnValue = 0
                        ContainerSet.Properties("Load ReturnMessage").Value = labelSet.getString("LoadDataMessage0")

                        'Close Reader
                        reader.Close()
                    End If
                End If
            Next
        End If
        Return returnValue

    End Function

    ''' <summary>
    ''' separate the column name into objectname and languageid from CU List
    ''' </summary>
    ''' <param name="tlbColumnName"></param>
    ''' <param name="objName"></param>
    ''' <param name="languageID"></param>
    ''' <remarks></remarks>
    Public Shared Sub ImportData_getNameAndLanguage(tlbColumnName As String, ByRef objName As String, ByRef languageID As Integer)
        ' Reset for every column, so a column without a suffix does not inherit the previous
        ' column's language.
        languageID = 0
        Dim rg As New Regex("\(ln=[0-9]*\)")
        If rg.IsMatch(tlbColumnName) Then
            ' is the unique name of a CU List
            Integer.TryParse(rg.Match(tlbColumnName).Value.Replace("(ln=", String.Empty).Replace(")", String.Empty), languageID)
            ' Every such suffix is removed and the rest trimmed, e.g. "Text (ln=3)" gives "Text"
            ' and 3.
            objName = rg.Replace(tlbColumnName, String.Empty).Trim()
        Else
            objName = tlbColumnName
        End If
    End Sub

    Public Shared Sub ChangeAllStatus(obj As Obj)
        ' Sets each relation held directly by obj to Published; child objects are not visited.
        If obj Is Nothing Then Throw New ArgumentNullException("obj")
        For Each r As Relation In obj.Relations
            r.Status = RelationStatus.Published
        Next
    End Sub

#End Region

    ''' <summary>
    ''' check if template contains a DummyPlaceHolder
    ''' </summary>
    ''' <param name="page"></param>
    ''' <returns></returns>
    ''' <remarks>Detailpage from CU List shows a white page in SingleView</remarks>
    Public Shared Function IsContainPlaceHolderControl(page As Obj, placeHolderId As Integer, templateFullPath As String) As Boolean
        ' True when the template file has a CU:CUPlaceHolder tag whose id attribute equals the
        ' placeholder object's name, single- or double-quoted, in any letter case. Self-closing
        ' tags are searched first, then paired ones. A missing path or file gives False.
        Dim result As Boolean = False
        If Not String.IsNullOrEmpty(templateFullPath) Then
            If IO.File.Exists(templateFullPath) Then
                ' read template file
                Dim sr = New IO.StreamReader(templateFullPath)
                Dim sTemplate As String = sr.ReadToEnd()
                ' The template is read fully and closed before any regex work, so the file is not
                ' held open.
                sr.Close()

                ' find all namePlace holder controller
                Dim objPlaceHolder = New Obj(placeHolderId)
                Dim placeHolderName As String = objPlaceHolder.ObjName

                ' find Single PlaceHolder templates
                ' <CU:CUPlaceHolder id="PlaceHolder1" runat="server" minheight="300"/>
                Dim pattern As String = "<CU:CUPlaceHolder[ ]*[a-z0-9 _=""';#\:\-\.]*/>"
                ' Matching ignores case, so any spelling of the tag name matches. Attribute text
                ' may contain only letters, digits, space, _, =, quotes, ;, #, :, - and "."; a tag
                ' with other characters in its attributes is not found.
                Dim ro As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Singleline Or RegexOptions.IgnorePatternWhitespace
                Dim rg As New Regex(pattern, ro)

                ' get all of matched Placeholder control
                Dim matches As System.Text.RegularExpressions.MatchCollection = rg.Matches(sTemplate)
                Dim s As String
                Dim idDoubleQuoted, idSingleQuoted As String
                For Each m As System.Text.RegularExpressions.Match In matches
                    If (m.Success) Then
                        s = m.Value
                        idDoubleQuoted = String.Format("id=""{0}""", placeHolderName)
                        idSingleQuoted = String.Format("id='{0}'", placeHolderName)
                        ' The id text can never start at index 0, because each match begins with
                        ' "<CU", so "> 0" accepts every real hit. The closing quote in the search
                        ' text keeps "PlaceHolder1" from matching id="PlaceHolder10".
                        If s.IndexOf(idDoubleQuoted, StringComparison.OrdinalIgnoreCase) > 0 Or s.IndexOf(idSingleQuoted, StringComparison.OrdinalIgnoreCase) > 0 Then
                            result = True
                            Exit For
                        End If
                    End If
                Next

                If Not result Then
                    ' find double PlaceHolder templates
                    '<CU:CUPlaceHolder id="PlaceHolder1" runat="server" minheight="300">
                    '    <RenmenexContentUpdate:Text name="Contact" class="primary"/>
                    '</CU:CUPlaceHolder>
                    pattern = "<CU:CUPlaceHolder[ ]*[a-z0-9 _=""';#\:\-\.]*>(.*?)</CU:CUPlaceHolder>"
                    ' The lazy group with Singleline spans lines and stops at the first closing
                    ' tag; the id is searched anywhere in that match, including attributes of the
                    ' controls nested inside.
                    rg = New Regex(pattern, ro)
                    matches = rg.Matches(sTemplate)
                    For Each m As System.Text.RegularExpressions.Match In matches
                        If (m.Success) Then
                            s = m.Value
                            idDoubleQuoted = String.Format("id=""{0}""", placeHolderName)
                            idSingleQuoted = String.Format("id='{0}'", placeHolderName)
                            If s.IndexOf(idDoubleQuoted, StringComparison.OrdinalIgnoreCase) > 0 Or s.IndexOf(idSingleQuoted, StringComparison.OrdinalIgnoreCase) > 0 Then
                                result = True
                                Exit For
                            End If
                        End If
                    Next
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Errors are logged to DevLog and swallowed; the connection is closed in every case.
    ''' </summary>
    Public Shared Sub ExecNonQuery(cmdText As String, timeout As Integer)
        Dim conn As New SqlClient.SqlConnection(ConnString)
        Try
            conn.Open()
            Dim cmd = New SqlClient.SqlCommand
            cmd.CommandText = cmdText
            cmd.CommandTimeout = timeout
            cmd.CommandType = CommandType.Text
            cmd.Connection = conn
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            DevLog.Write("Utility", "Utility.vb", "", ex.Message)
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the overload above, exceptions reach the caller; params must not be Nothing, because
    ''' AddRange throws on it.
    ''' </summary>
    Public Shared Sub ExecNonQuery(cmdType As CommandType, cmdText As String, params() As SqlClient.SqlParameter, timeout As Integer)
        Dim conn As New SqlClient.SqlConnection(ConnString)
        Try
            conn.Open()
            Dim cmd = New SqlClient.SqlCommand
            cmd.CommandText = cmdText
            cmd.CommandType = cmdType
            cmd.CommandTimeout = timeout
            cmd.Connection = conn
            cmd.Parameters.AddRange(params)
            cmd.ExecuteNonQuery()
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Any exception becomes Nothing, so callers such as IsImportedData and
    ''' GetObjectByParentAndName cannot tell a failure from an empty result. The Finally still runs
    ''' after the Return inside Try.
    ''' </summary>
    Public Shared Function ExecScalar(cmdType As CommandType, cmdText As String, params() As SqlClient.SqlParameter, timeout As Integer) As Object
        Dim conn As New SqlClient.SqlConnection(ConnString)
        Try
            conn.Open()
            Dim cmd = New SqlClient.SqlCommand
            cmd.CommandText = cmdText
            cmd.CommandType = cmdType
            cmd.CommandTimeout = timeout
            cmd.Connection = conn
            cmd.Parameters.AddRange(params)
            Return cmd.ExecuteScalar
        Catch ex As Exception
            Return Nothing
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Stored-procedure command with a default 120-second timeout; the caller opens and closes the
    ''' connection.
    ''' </summary>
    Public Overloads Shared Function CreateCommand(conn As SqlClient.SqlConnection, storeProcedureName As String) As SqlClient.SqlCommand
        Return CreateCommand(conn, storeProcedureName, 120)
    End Function

    Public Overloads Shared Function CreateCommand(conn As SqlClient.SqlConnection, storeProcedureName As String, timeout As Integer) As SqlClient.SqlCommand
        Dim cmd = New SqlClient.SqlCommand
        cmd.CommandText = storeProcedureName
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandTimeout = timeout
        cmd.Connection = conn

        Return cmd
    End Function

    Public Overloads Shared Function CreateSqlCommand(conn As SqlClient.SqlConnection, cmdText As String) As SqlClient.SqlCommand
        ' Text command with a default 120-second timeout; the caller owns the connection.
        Return CreateSqlCommand(conn, cmdText, 120)
    End Function

    Public Overloads Shared Function CreateSqlCommand(conn As SqlClient.SqlConnection, cmdText As String, timeout As Integer) As SqlClient.SqlCommand
        Dim cmd = New SqlClient.SqlCommand(cmdText, conn)
        cmd.CommandText = cmdText
        cmd.CommandType = CommandType.Text
        cmd.CommandTimeout = timeout
        cmd.Connection = conn

        Return cmd
    End Function

    Public Shared Sub AddInputParameter(cmd As SqlClient.SqlCommand, parameterName As String, value As Object)
        Dim p As New SqlClient.SqlParameter
        p.ParameterName = parameterName
        ' Nothing becomes DBNull so that SQL receives NULL; otherwise SqlParameter infers the type
        ' from the value.
        If value Is Nothing Then
            p.Value = Convert.DBNull
        Else
            p.Value = value
        End If
        cmd.Parameters.Add(p)
    End Sub

    Public Shared Sub AddInputParameter(cmd As SqlClient.SqlCommand, parameterName As String, value As Object, dbType As SqlDbType, size As Integer)
        ' Explicit type and size, for when inference from the value would pick the wrong column
        ' type.
        Dim p As New SqlClient.SqlParameter(parameterName, dbType, size)
        If value Is Nothing Then
            p.Value = Convert.DBNull
        Else
            p.Value = value
        End If
        cmd.Parameters.Add(p)
    End Sub

    Public Shared Sub AddInputDateParameter(cmd As SqlClient.SqlCommand, parameterName As String, value As Object)
        Dim p As New SqlClient.SqlParameter
        p.ParameterName = parameterName
        ' Forces a DateTime type even when the value is Nothing or a string.
        p.DbType = DbType.DateTime
        If value Is Nothing Then
            p.Value = Convert.DBNull
        Else
            p.Value = value
        End If
        cmd.Parameters.Add(p)
    End Sub

    Public Shared Sub AddInputStringParameter(cmd As SqlClient.SqlCommand, parameterName As String, value As String)
        Dim p As New SqlClient.SqlParameter
        p.ParameterName = parameterName
        ' DbType.String maps to nvarchar.
        p.DbType = DbType.String
        If value Is Nothing Then
            p.Value = Convert.DBNull
        Else
            p.Value = value
        End If
        cmd.Parameters.Add(p)
    End Sub

    Public Shared Sub AddOutputParameter(cmd As SqlClient.SqlCommand, parameterName As String, value As Object)
        Dim p As New SqlClient.SqlParameter
        p.ParameterName = parameterName
        ' The value set here is only an initial one; callers read p.Value after the command has
        ' run.
        p.Value = value
        p.Direction = ParameterDirection.Output
        cmd.Parameters.Add(p)
    End Sub

    Public Shared Function CheckPermission(page_id As Integer) As Boolean
        Dim retVal As Boolean = False
        ' Ids of 0 or less are refused without loading anything; otherwise the page is writable
        ' exactly when the loaded object is not read-only.
        If page_id > 0 Then
            Dim svr As Obj = New Obj
            svr.Load(page_id)
            If svr.IsReadOnly = False Then
                retVal = True
            End If
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Unlike RemoveFirstSlash, only strings longer than one character change, so a lone "/" is
    ''' kept.
    ''' </summary>
    Public Shared Function RemoveBeginSlash(path As String) As String
        If Not String.IsNullOrEmpty(path) Then
            path = path.Trim()
            If path.Length > 1 Then
                If path(0) = "/"c Then
                    path = path.Substring(1)
                End If
            End If
        End If
        Return path
    End Function

    ''' <summary>
    ''' Counterpart of RemoveBeginSlash: removes one trailing "/" but keeps a lone "/".
    ''' </summary>
    Public Shared Function RemoveEndSlash(path As String) As String
        If Not String.IsNullOrEmpty(path) Then
            path = path.Trim()
            If path.Length > 1 Then
                If path(path.Length - 1) = "/"c Then
                    path = path.Substring(0, path.Length - 1)
                End If
            End If
        End If
        Return path
    End Function

    ''' <summary>
    ''' Normalizes time text to "HH:mm". Short input is split at ":" or "." or read as hhmm digits
    ''' ("930" becomes 09:30, "7" becomes 00:07); input of 8 or more characters is parsed as a date.
    ''' Unparsable parts give 0, out-of-range values reset to 0 ("25:70" becomes 00:00), and Nothing
    ''' throws inside the Try and also gives 00:00.
    ''' </summary>
    Public Shared Function ToHourMinute(value As String) As String
        Dim result As String = ""
        Dim hour As Integer = 0
        Dim minu As Integer = 0
        Try
            If value.Length < 8 Then
                value = value.Replace(" ", "")
                ' A separator at index 0 is not counted, so ":30" takes the digit branch: padded
                ' to "0:30", "0:" fails to parse and "30" succeeds, giving 00:30.
                If (value.IndexOf(":") > 0) Or (value.IndexOf(".") > 0) Then
                    Dim arrValue = value.Split(":.".ToCharArray())
                    ' Only exactly two parts are read; "1:2:3" leaves both values at 0.
                    If (arrValue.Length = 2) Then
                        Integer.TryParse(arrValue(0), hour)
                        Integer.TryParse(arrValue(1), minu)
                    End If
                Else
                    value = value.PadLeft(4, "0"c)
                    Integer.TryParse(value.Remove(value.Length - 2), hour)
                    Integer.TryParse(value.Substring(value.Length - 2), minu)
                End If
            Else
                Dim myDate As String = ToYearMonDayDate(value)
                ' The "u" format ends in Z; removing it before reparsing stops TryParse from
                ' treating the time as UTC and shifting it to local time, so the clock time stays
                ' as written.
                If (myDate.EndsWith("z", StringComparison.OrdinalIgnoreCase)) Then myDate = myDate.TrimEnd("zZ".ToCharArray())
                Dim dDate As DateTime
                If DateTime.TryParse(myDate, dDate) Then
                    hour = dDate.Hour
                    minu = dDate.Minute
                End If
            End If
        Catch ex As Exception
        End Try
        If hour >= 24 Then hour = 0
        If minu >= 60 Then minu = 0

        result = String.Format("{0}:{1}", hour.ToString().PadLeft(2, "0"c), minu.ToString().PadLeft(2, "0"c))
        Return result
    End Function

    ''' <summary>
    ''' Parses with the current culture after removing trailing Z characters and formats the result
    ''' as "yyyy-MM-dd HH:mm:ssZ" without converting the time zone; unparsable or empty input gives
    ''' "". Nothing throws on EndsWith.
    ''' </summary>
    Public Shared Function ToYearMonDayDate(value As String) As String
        Dim result As String = ""
        If (value.EndsWith("z", StringComparison.OrdinalIgnoreCase)) Then value = value.TrimEnd("zZ".ToCharArray())
        Dim myDate As DateTime
        If (Not String.IsNullOrEmpty(value) AndAlso DateTime.TryParse(value, myDate)) Then
            result = myDate.ToString("u")
        End If
        Return result
    End Function

    Public Shared Function ToYearMonDayDate(value As String, format As String) As String
        Dim result As String = ""
        Dim myDate As DateTime
        ' Parsing uses ParseDate's culture rules; failure gives "".
        If ParseDate(value, format, myDate) Then result = myDate.ToString("u")
        Return result
    End Function

    ''' <summary>
    ''' Reads dates with the de-CH culture (day.month.year with dots) unless the text has no "." and
    ''' format is "3" or "4", in which case en-US is used and slashed dates are read month first.
    ''' Trailing Z characters are removed first; on failure result holds DateTime.MinValue.
    ''' </summary>
    Public Shared Function ParseDate(value As String, format As String, ByRef result As DateTime) As Boolean
        Dim culture As String = "de-CH"
        If (value.EndsWith("z", StringComparison.OrdinalIgnoreCase)) Then value = value.TrimEnd("zZ".ToCharArray())
        If (value.IndexOf(".") < 0) AndAlso (format = "3" OrElse format = "4") Then culture = "en-US"
        Dim provider As New CultureInfo(culture, False)
        Return DateTime.TryParse(value, provider.DateTimeFormat, DateTimeStyles.None, result)
    End Function

    Public Shared Function TableReplaceUmlaut(tableName As System.Data.DataTable, columnName As String, isReverse As Boolean) As System.Data.DataTable
        For Each dr As System.Data.DataRow In tableName.Rows
            ' RemoveTags with False changes nothing, so only entity conversion applies; DBNull
            ' cells are written back as strings. The same table instance is changed and returned.
            dr(columnName) = EditorReplaceUmlaut(RemoveTags(dr(columnName).ToString, False), isReverse)
        Next
        Return tableName
    End Function

    Public Shared Function getLanguageName(langid As String) As String
        Dim result As String = ""

        Try
            Dim r As SqlClient.SqlDataReader

            ' Loads every language name for the current UI language and picks the row whose id
            ' text equals langid; "" when not found or on any error.
            r = SqlHelper.ExecuteReader(ConnString, CommandType.Text, "SELECT fk_CUB_Languages_Id, name FROM [_CUB_LANGUAGES_NAME] WHERE fk_Language_Id=" & Identity.UILanguageId.ToString)

            Do While r.Read
                If r.Item("fk_CUB_Languages_Id").ToString = langid Then
                    result = r.Item("name").ToString
                    Exit Do
                End If
            Loop

            r.Close()
        Catch ex As Exception

        End Try

        Return result
    End Function

    ''' <summary>
    ''' Records one load attempt per call, with an empty errorMessage for success; exceptions reach
    ''' the caller.
    ''' </summary>
    Public Shared Sub InsertCUListLoadLog(culistId As Integer, sqlScript As String, errorMessage As String)
        Dim sqlParams(2) As SqlClient.SqlParameter
        sqlParams(0) = New SqlClient.SqlParameter("@culistId", culistId)
        sqlParams(1) = New SqlClient.SqlParameter("@sqlScript", sqlScript)
        sqlParams(2) = New SqlClient.SqlParameter("@errorMessage", errorMessage)
        Dim sqlInsertCommand As String = "INSERT INTO _CUB_log_CUListLoad([fk_obj_id_CUList],[SQLScript],[errorMessage]) VALUES (@culistId, @sqlScript, @errorMessage)"
        SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, sqlInsertCommand.ToString(), sqlParams)
    End Sub

    Public Shared Sub LogDev(_aArea As String, _aClass As String, _aFile As String, _aAttributes As String, _aValue As String)
        ' Writes only when the UsingDevLog setting is true, and swallows every error so that
        ' logging never breaks the caller.
        If Not UtilCommon.IsSettingTrue("UsingDevLog") Then
            Return
        End If
        Try
            Dim sqlParams(4) As SqlClient.SqlParameter
            sqlParams(0) = New SqlClient.SqlParameter("@aArea", SqlDbType.NVarChar)
            sqlParams(0).Value = _aArea
            sqlParams(1) = New SqlClient.SqlParameter("@aClass", SqlDbType.NVarChar)
            sqlParams(1).Value = _aClass
            sqlParams(2) = New SqlClient.SqlParameter("@aFile", SqlDbType.NVarChar)
            sqlParams(2).Value = _aFile
            sqlParams(3) = New SqlClient.SqlParameter("@aAttributes", SqlDbType.NVarChar)
            sqlParams(3).Value = _aAttributes
            ' The value goes out as a text-type parameter, so long payloads are not limited by
            ' nvarchar sizing.
            sqlParams(4) = New SqlClient.SqlParameter("@aValue", SqlDbType.Text)
            sqlParams(4).Value = _aValue

            Dim sqlInsertCommand As String = " INSERT INTO [devLog] ([Area], [Class], [File], [Attributes], [Value]) VALUES (@aArea, @aClass, @aFile, @aAttributes, @aValue)"

            SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, sqlInsertCommand, sqlParams)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Filters WYSIWYG HTML against the "ParseTagWhiteList" setting. b and i become strong and em,
    ''' a regex pre-pass drops tags that are plainly not allowed, and a scanning loop keeps
    ''' whitelisted tags and removes the others together with their first matching closing tag,
    ''' keeping the text between. Removals are logged through CULog.
    ''' </summary>
    Public Shared Function ParseTagWhiteList(_aValue As String, _aAttributes As String, _aObjectId As Integer, _aPageId As Integer, _aPagUrl As String, _aUserId As Integer) As String


        Dim strValueResult As String = String.Empty
        Dim strTagNameUpper As String = String.Empty
        Dim strValueParsed As String = _aValue
        Dim strValueParsedRegEx As String = String.Empty
        Dim strWhitelist As String = String.Empty
        Dim strTagName As String = String.Empty
        Dim strTagDeleted As String = String.Empty
        Dim strTagNametmp As String = String.Empty

        Dim intTagStart, intTagEnd, intSpace, intTagBreak, intClosingTagStart, intClosingTagEnd As Integer
        Dim blnInvalid As Boolean = False

        'change "b" and "i" tags to HTML5 
        strValueParsed = strValueParsed.Replace("<b>", "<strong>")
        strValueParsed = strValueParsed.Replace("</b>", "</strong>")
        strValueParsed = strValueParsed.Replace("<B>", "<strong>")
        strValueParsed = strValueParsed.Replace("</B>", "</strong>")
        strValueParsed = strValueParsed.Replace("<i>", "<em>")
        strValueParsed = strValueParsed.Replace("</i>", "</em>")
        strValueParsed = strValueParsed.Replace("<I>", "<em>")
        strValueParsed = strValueParsed.Replace("</I>", "</em>")

        Try

            strValueParsedRegEx = ParseTagWhiteListRegEx(strValueParsed)

            ' When the pre-pass leaves no tags, the mapped input is returned as it is; a
            ' difference from the pre-pass result is only logged.
            If strValueParsedRegEx.Contains("<") = False Then
                If strValueParsedRegEx.Equals(strValueParsed) Then
                    Return strValueParsed
                Else
                    CULog.__Save_CUB_LoggingInfo("WYSIWYG", _
                                                "Parse", _
                                                "ContentUpdate.Utility", "ParseTagWhiteList", "Regex", "Utility.vb", _
                                                _aAttributes, "Parsed Regex", _
                                                _aValue, strValueParsedRegEx, _
                                                "", "", "", _
                                                _aObjectId, _
                                                _aPageId, _
                                                _aPagUrl, _
                                                _aUserId)
                    Return strValueParsed
                End If
            End If

            strValueParsed = strValueParsedRegEx

            ' Read again here; GetSettingValue serves it from the Application cache in web
            ' requests.
            strWhitelist = GetSettingValue("ParseTagWhiteList")

            While strValueParsed.Contains("<")
                'get tag
                intTagStart = strValueParsed.IndexOf("<")
                ' An unclosed "<" makes IndexOf return -1, so the Substring below throws and the
                ' Catch returns the text still in strValueParsed.
                intTagEnd = strValueParsed.IndexOf(">", intTagStart)
                intSpace = strValueParsed.IndexOf(" ", intTagStart)
                intTagBreak = intTagEnd
                If intSpace.Equals(-1) = False Then
                    If intSpace < intTagEnd Then
                        intTagBreak = intSpace
                        ' A tag with attributes is reduced to its name plus "*", e.g. "<a href=x>"
                        ' becomes "<a*", so the whitelist can allow a tag with attributes
                        ' separately from the bare tag.
                        strTagName = strValueParsed.Substring(intTagStart, intTagBreak - intTagStart) & "*"
                    Else
                        strTagName = strValueParsed.Substring(intTagStart, intTagBreak - intTagStart)
                    End If
                Else
                    strTagName = strValueParsed.Substring(intTagStart, intTagBreak - intTagStart)
                End If
                strTagName = strTagName.ToLower

                ' This is a plain substring test on the whitelist text, so "<s" from "<s>" matches
                ' a list containing "<strong>". Closing tags are checked the same way, so "</p>"
                ' survives only when the list text contains "</p".
                If strWhitelist.Contains(strTagName) Then
                    'tag on whitelist
                    intTagEnd = intTagEnd + 1
                    ' The whitelisted tag and everything before it move to the result, and
                    ' scanning continues after the tag.
                    strValueResult &= strValueParsed.Substring(0, intTagEnd)
                    If strValueParsed.Length - intTagEnd > 0 Then
                        strValueParsed = strValueParsed.Substring(intTagEnd, strValueParsed.Length - intTagEnd)
                    Else
                        strValueParsed = ""
                    End If
                Else
                    'tag not on whitelist
                    blnInvalid = True

                    intTagEnd = intTagEnd + 1
                    strTagNametmp = strValueParsed.Substring(intTagStart, intTagEnd - intTagStart)
                    strValueParsed = strValueParsed.Substring(intTagEnd, strValueParsed.Length - intTagEnd)
                    ' The closing tag to look for is built from the name: "<span*" gives "</span".
                    intClosingTagStart = strValueParsed.IndexOf(strTagName.Replace("<", "</").Replace("*", ""))
                    strTagDeleted &= strTagNametmp
                    If intClosingTagStart > -1 Then
                        intClosingTagEnd = strValueParsed.IndexOf(">", intClosingTagStart) + 1
                        ' The closing tag found is recorded in strTagDeleted; the text before it
                        ' is moved to the result and the closing tag itself is dropped.
                        strTagName = strValueParsed.Substring(intClosingTagStart, intClosingTagEnd - intClosingTagStart)
                        strValueResult &= strValueParsed.Substring(0, intClosingTagStart)
                        If intClosingTagStart > 0 Then strValueParsed = strValueParsed.Replace(strValueParsed.Substring(0, intClosingTagStart), "")
                        strValueParsed = strValueParsed.Substring(strTagName.Length, strValueParsed.Length - strTagName.Length)
                        strTagDeleted &= strTagName

                    End If
                End If
            End While

            ' The text after the last tag is appended unchanged.
            strValueResult &= strValueParsed

            ' A log entry is written only when at least one tag was removed.
            If blnInvalid Then
                CULog.__Save_CUB_LoggingInfo("WYSIWYG", _
                    "Parse", _
                    "ContentUpdate.Utility", "ParseTagWhiteList", "Regex", "Utility.vb", _
                    _aAttributes, "Parsed", _
                    _aValue, strValueResult, _
                    "", "", "", _
                    _aObjectId, _
                    _aPageId, _
                    _aPagUrl, _
                    _aUserId)
            Else
                'no invalid tags found
            End If

            Return strValueResult

        Catch ex As Exception
            LogDev("Utility", "ParseTagWhiteList Error", "Utility.vb", "EX.: " & ex.Message, _aValue)
            ' Any failure is logged with the original value, and the text not yet processed is
            ' returned.
            Return strValueParsed
        End Try

    End Function

    Public Shared Function ParseTagWhiteList(_aValue As String) As String
        ' Short form with "." as the attributes text and zero ids for logging.
        Return ParseTagWhiteList(_aValue, ".", 0, 0, "", 0)
    End Function

    Public Shared Function ParseTagWhiteList(_aValue As String, _Attributes As String) As String
        ' Adds only the attributes text used in the log entry.
        Return ParseTagWhiteList(_aValue, _Attributes, 0, 0, "", 0)
    End Function

    ''' <summary>
    ''' Pre-pass over every tag match, across lines. The name is lowercased with attributes reduced
    ''' to "*". Tags that start with "&lt;p" (including &lt;pre&gt;, &lt;param&gt;) or contain "/"
    ''' anywhere (closing tags, self-closing tags, attributes holding paths) are kept for the main
    ''' loop. Any other non-whitelisted tag is removed everywhere along with its closing form in
    ''' lower and upper case. Example: "&lt;font color=red&gt;x&lt;/font&gt;" gives "x".
    ''' </summary>
    Private Shared Function ParseTagWhiteListRegEx(_aValue As String) As String
        Dim strValue As String = _aValue
        Dim strTag As String = String.Empty
        Dim strInvalidTagReplace As String = "NoTagReplaced"
        Dim strWhitelist As String = GetSettingValue("ParseTagWhiteList")
        Dim pattern As String = "\x3C(.|\n)*?\x3E"
        Dim ro As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Multiline Or RegexOptions.Singleline Or RegexOptions.IgnorePatternWhitespace
        Dim rg As New System.Text.RegularExpressions.Regex(pattern, ro)
        Dim lstMatches As System.Text.RegularExpressions.MatchCollection = rg.Matches(_aValue)

        For Each tagMatch As System.Text.RegularExpressions.Match In lstMatches
            ' Removing ">" before the name is taken means a tag without attributes keeps its full
            ' lowercase text, e.g. "<u".
            strTag = tagMatch.Value.ToLower.Replace(">", "")
            If strTag.Contains(" ") Then
                strTag = strTag.Substring(0, strTag.IndexOf(" ")) & "*"
            End If
            If Not strTag.StartsWith("<p") AndAlso Not tagMatch.Value.Contains("/") AndAlso Not strWhitelist.Contains(strTag) Then
                strValue = strValue.Replace(tagMatch.Value, "")
                If strTag.Contains("*") Then
                    strTag = strTag.Replace("<", "</").Replace("*", ">")
                Else
                    ' For a tag without attributes, the closing form is built from the original
                    ' text, so "<U>" gives "</U>" and the upper-case pass also covers "</u>" only
                    ' when the source was lowercase.
                    strTag = tagMatch.Value.Replace("<", "</")
                End If
                strValue = strValue.Replace(strTag, "")
                strValue = strValue.Replace(strTag.ToUpper, "")
            End If
        Next

        Return strValue

    End Function

    ''' <summary>
    ''' Adds to webs the id of every class-1 object whose related parent has class 0, in ascending
    ''' id order. Errors are swallowed, so a failure leaves webs partly filled or unchanged; an id
    ''' with several such relations is added more than once.
    ''' </summary>
    Public Shared Sub GetWebs(ByVal webs As Webs)

        Dim sqlConnection As SqlClient.SqlConnection = Nothing
        Dim reader As SqlClient.SqlDataReader = Nothing


        Try
            sqlConnection = New SqlClient.SqlConnection(ConnString)
            Dim cmd As String = "SELECT obj.obj_id " & vbCrLf & _
"FROM   OBJ " & vbCrLf & _
"       INNER JOIN OBJ_RELATIONS " & vbCrLf & _
"            ON  obj.obj_id = obj_relations.child_obj_id " & vbCrLf & _
"       INNER JOIN obj obj_parent " & vbCrLf & _
"            ON  OBJ_RELATIONS.parent_obj_id = obj_parent.obj_id " & vbCrLf & _
"WHERE  OBJ.obj_class_id = 1 " & vbCrLf & _
"       AND obj_parent.obj_class_id = 0 " & vbCrLf & _
"ORDER BY " & vbCrLf & _
"       obj.obj_id ASC"

            Dim sqlCmd As New SqlClient.SqlCommand(cmd, sqlConnection)
            sqlConnection.Open()

            reader = sqlCmd.ExecuteReader()

            While reader.Read()
                Dim webObjId As Integer = reader.GetInt32(0)
                webs.Add(webObjId)
            End While

        Catch
        Finally
            If Not reader Is Nothing Then
                reader.Close()
            End If
            If Not sqlConnection Is Nothing Then
                sqlConnection.Close()
            End If
        End Try

    End Sub

    Public Shared Function HtmlTidy(str As String) As String
        Return str
    End Function

    Public Overloads Shared Sub UpdateFileStatus(tempPath As String, fileName As String, objFile As Obj, request As HttpRequest)
        Dim dbfile = New CubFile
        ' Only files with a database record (FileID > 0) are updated.
        dbfile.LoadByFilePath(tempPath, fileName)
        If dbfile.FileID > 0 Then
            ' Disable marks the file in use and disabled, Enable marks it in use and enabled, and
            ' any other status marks it unused; every update also unhides the file and records the
            ' current user.
            Dim fileStatus As Status = objFile.CheckFileStatus(tempPath, fileName)
            If fileStatus = Status.Disable Then
                dbfile.Inused = True
                dbfile.Disabled = True
            ElseIf fileStatus = Status.Enable Then
                dbfile.Inused = True
                dbfile.Disabled = False
            Else
                dbfile.Inused = False
                dbfile.Disabled = False
            End If
            dbfile.Hide = False
            dbfile.LastUser = UserID(request)
            dbfile.Update()
        End If
    End Sub

    Public Overloads Shared Sub UpdateFileStatus(tempPath As String, fileName As String, objFile As Obj, request As HttpRequest, fileStore As ContentUpdate.FileStoreStatus)
        Dim dbfile = New CubFile
        ' Same update as the overload above, with the record looked up within the given file
        ' store.
        dbfile.LoadByFilePath(tempPath, fileName, fileStore)
        If dbfile.FileID > 0 Then
            Dim fileStatus As Status = objFile.CheckFileStatus(tempPath, fileName)
            If fileStatus = Status.Disable Then
                dbfile.Inused = True
                dbfile.Disabled = True
            ElseIf fileStatus = Status.Enable Then
                dbfile.Inused = True
                dbfile.Disabled = False
            Else
                dbfile.Inused = False
                dbfile.Disabled = False
            End If
            dbfile.Hide = False
            dbfile.LastUser = UserID(request)
            dbfile.Update()
        End If
    End Sub

    Public Overloads Shared Function ParentClassObject(parentClassId As Integer, childObj As Obj) As Obj
        ' Delegates by id; see ParentClassObjectId for the values returned when nothing is found.
        Return ParentClassObject(parentClassId, childObj.Id)
    End Function

    Public Overloads Shared Function ParentClassObject(parentClassId As Integer, childObjId As Integer) As Obj
        Dim objId As Integer = ParentClassObjectId(parentClassId, childObjId)
        ' An Obj is constructed even when the id lookup returned -1.
        Return New Obj(objId)
    End Function

    Public Shared Function ParentClassObjectId(parentClassId As Integer, childObjId As Integer) As Integer
        Dim reader As SqlClient.SqlDataReader
        Dim res As Integer = -1

        Dim cmd As New System.Text.StringBuilder
        ' The ids are formatted into the function call as integers.
        cmd.AppendFormat(" select * from GetDirectParentObjects({0},{1}) ", parentClassId, childObjId)

        ' getReader returns Nothing on failure, which gives -1 below.
        reader = getReader(cmd.ToString)

        If reader Is Nothing Then
            Return res
        End If

        Try
            ' With no row, Read returns False and the indexer then throws; the empty Catch leaves
            ' res at -1. A NULL id also ends at -1, because CInt of DBNull throws.
            reader.Read()
            If reader("obj_id") Is Nothing Then Return 0
            res = CInt(reader("obj_id"))
            Return res
        Catch
        Finally
            If reader IsNot Nothing Then
                reader.Close()
                reader.Dispose()
            End If
        End Try
        Return res
    End Function

    ''' <summary>
    ''' check if page is parent page of pageObject
    ''' </summary>
    ''' <param name="childObjId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsNomalParentPage(childObjId As Integer) As Integer
        ' Same lookup as ParentClassObjectId with parent class 3; it returns the parent's id, not
        ' a Boolean, and -1 when none is found.
        Dim reader As SqlClient.SqlDataReader
        Dim res As Integer = -1
        Dim cmd As New System.Text.StringBuilder
        cmd.AppendFormat(" select * from GetDirectParentObjects({0},{1}) ", 3, childObjId)

        reader = getReader(cmd.ToString)

        If reader Is Nothing Then
            Return res
        End If

        Try
            reader.Read()
            If reader("obj_id") Is Nothing Then Return 0
            res = CInt(reader("obj_id"))
            Return res
        Catch
        Finally
            reader.Close()
            reader.Dispose()
        End Try
        Return res

    End Function

    Public Overloads Shared Sub ChangeAllStatusToModified(obj As Obj)
        ' Marks relations Changed on obj, on its parent pages, on its parent containers (only when
        ' obj itself is a CU entry) and on its parent RSS feeds. Relations already Changed or
        ' Deleted keep their status, so a deletion is never turned back into a change.
        If obj Is Nothing Then Throw New ArgumentNullException("obj")
        For Each r As Relation In obj.Relations
            If r.Status <> RelationStatus.Changed And r.Status <> RelationStatus.Deleted Then
                r.Status = RelationStatus.Changed
            End If
        Next
        For Each p As Obj In obj.GetParentObjects(CUClass.Page)
            For Each r As Relation In p.Relations
                If r.Status <> RelationStatus.Changed And r.Status <> RelationStatus.Deleted Then
                    r.Status = RelationStatus.Changed
                End If
            Next
        Next

        For Each p As Obj In obj.GetParentObjects(CUClass.Container)
            ' The check is on obj, not on p, so either every parent container is marked or none
            ' is.
            If UtilCommon.IsCUEntry(obj) Then
                For Each r As Relation In p.Relations
                    If r.Status <> RelationStatus.Changed And r.Status <> RelationStatus.Deleted Then
                        r.Status = RelationStatus.Changed
                    End If
                Next

            End If

        Next

        For Each p As Obj In obj.GetParentObjects(CUClass.RSSFeed)
            For Each r As Relation In p.Relations
                If r.Status <> RelationStatus.Changed And r.Status <> RelationStatus.Deleted Then
                    r.Status = RelationStatus.Changed
                End If
            Next
        Next
    End Sub

    Public Shared Sub DeleteShadowTask(parentListId As Integer, shadowContainerId As Integer)
        Dim params = New SqlClient.SqlParameter(1) {}

        Dim shadowEntry = New Obj(shadowContainerId)
        ' The Archive value is lowercased and its leading "archive<digits>from" is stripped:
        ' "Archive12from345" leaves "345", which is then used as the parent list id.
        Dim archive As String = shadowEntry.Properties("Archive").Value.ToLower()
        Dim rg As New Regex("archive[0-9]+from")
        Dim refObjId As String = rg.Replace(archive, "")

        ' The remainder is used only when "from" occurs after the first character and something is
        ' left; otherwise the given parentListId is sent, as a string.
        If archive.IndexOf("from") > 0 AndAlso Not refObjId = "" Then
            params(0) = New SqlClient.SqlParameter("@parentListId", refObjId)
        Else
            params(0) = New SqlClient.SqlParameter("@parentListId", parentListId.ToString())
        End If


        params(1) = New SqlClient.SqlParameter("@shadowContainerId", shadowContainerId)

        SqlHelper.ExecuteNonQuery(ConnString, CommandType.StoredProcedure, "udsp_DeleteShadowTask", params)
    End Sub

    Public Shared Function AllowEditFieldOnShadowObject(fieldObject As Obj) As Boolean
        'get shadow reference
        Dim archive As String = fieldObject.Properties("ShadowCopyReference").Value
        ' The reference "CUEntry." prefix is dropped; a reference that is empty afterwards means
        ' no shadow copy, so the field can be edited.
        If archive.StartsWith("CUEntry.", StringComparison.OrdinalIgnoreCase) Then archive = archive.Remove(0, 8)
        If archive.Length = 0 Then Return True

        ' A field whose parent container inherits through a ShadowCopy relation with a positive
        ' parent id is read-only.
        If fieldObject.Parent.ClassId = CUClass.Container Then
            For Each r As Relation In fieldObject.Parent.InheritingRelations
                If r.Mode = RelationMode.ShadowCopy Then
                    If r.ParentId > 0 Then
                        Return False
                    End If
                End If
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Runs the procedure with a 600-second timeout; errors are swallowed, so an empty or partly
    ''' loaded table can mean a failure.
    ''' </summary>
    Public Shared Function GetShadowObjectsToDelete(pageId As Integer, includeCentralizePage As Boolean) As System.Data.DataTable
        Dim table As New System.Data.DataTable
        Dim params = New SqlClient.SqlParameter(1) {}
        params(0) = New SqlClient.SqlParameter("@PublishedPage", pageId)
        params(1) = New SqlClient.SqlParameter("@WithCentralizePage", includeCentralizePage)

        Dim sqlConnection = New SqlClient.SqlConnection(ConnString)
        Dim reader As IDataReader = Nothing
        Dim sqlCmd As SqlClient.SqlCommand
        Try
            sqlConnection.Open()

            sqlCmd = CreateCommand(sqlConnection, "udsp_Get_ShadowObject_ToDelete", 600)
            sqlCmd.Parameters.AddRange(params)
            reader = sqlCmd.ExecuteReader()
            table.Load(reader)

        Catch
        Finally
            If reader IsNot Nothing Then reader.Close()
            If sqlConnection IsNot Nothing Then sqlConnection.Close()
        End Try
        Return table
    End Function

    ''' <summary>
    ''' get list of direct children PageId by parent page id
    ''' </summary>
    ''' <param name="parentId"></param>
    ''' <param name="removeIsInclude"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetDirectChildrenPages(parentId As Integer, removeIsInclude As Boolean, languageId As Integer, includeThisParent As Boolean) As List(Of Obj)
        ' The parent, when requested, comes first; child ids follow in the procedure's row order.
        ' Int32.Parse throws on a non-integer id.
        Dim ds = New DataSet()
        Dim list = New List(Of Obj)
        If (includeThisParent) Then
            Dim objParent = New Obj(parentId)
            list.Add(objParent)
        End If

        Dim params(2) As SqlClient.SqlParameter
        params(0) = New SqlClient.SqlParameter("@parent_obj_id", parentId)
        params(1) = New SqlClient.SqlParameter("@RemoveIsInclude", removeIsInclude)
        params(2) = New SqlClient.SqlParameter("@LanguageId", languageId)
        ds = SqlHelper.ExecuteDataset(ConnString, CommandType.StoredProcedure, "udsp_CU_LoadAllDirectChildrenPageId", params)
        If (ds.Tables.Count > 0) Then
            For Each r As DataRow In ds.Tables(0).Rows
                Dim vChildId = Int32.Parse(r("child_obj_id").ToString)
                Dim p = New Obj(vChildId)
                ' Contains uses Obj's equality, so whether a repeated id is skipped depends on how
                ' Obj compares two instances built from the same id.
                If (Not list.Contains(p)) Then
                    list.Add(p)
                End If
            Next
        End If

        Return list
    End Function

    Public Overloads Shared Function GetParentDetailPages(containerId As Integer) As List(Of Obj)
        ' Defaults: keep included pages and pass language 0.
        Return GetParentDetailPages(containerId, False, 0)
    End Function

    Public Overloads Shared Function GetParentDetailPages(containerId As Integer, removeIsInclude As Boolean, languageId As Integer) As List(Of Obj)
        Dim ds = New DataSet()
        Dim list = New List(Of Obj)

        Dim params(2) As SqlClient.SqlParameter
        params(0) = New SqlClient.SqlParameter("@child_obj_id", containerId)
        params(1) = New SqlClient.SqlParameter("@RemoveIsInclude", removeIsInclude)
        params(2) = New SqlClient.SqlParameter("@LanguageId", languageId)
        ' The procedure's rows are turned into Obj instances in row order.
        ds = SqlHelper.ExecuteDataset(ConnString, CommandType.StoredProcedure, "udsp_CU_LoadAllParentDetailPageId", params)
        If (ds.Tables.Count > 0) Then

            For Each r As DataRow In ds.Tables(0).Rows
                Dim vParentId = Int32.Parse(r("parent_obj_id").ToString)
                Dim p = New Obj(vParentId)
                If (Not list.Contains(p)) Then
                    list.Add(p)
                End If
            Next
        End If

        Return list

    End Function

    Public Shared Function GetNearestParent(childId As Integer, classId As CUClass) As Obj
        Dim objId As Integer = GetDirectParentId(childId, classId)
        ' The id comes from GetDirectParentId, which throws when the database function returns
        ' NULL.
        Return New Obj(objId)
    End Function

    Public Overloads Shared Function GetParentDetailPages(container As Container) As List(Of Obj)
        ' Delegates by the container's id with the default options.
        Return GetParentDetailPages(container.Id)
    End Function

    ''' <summary>
    ''' Returns those parent pages (class 3) of the container that are themselves children of
    ''' another class-3 page; each id appears once, in row order.
    ''' </summary>
    Public Shared Function GetParentDetailPagesIds(containerId As Integer) As List(Of Integer)

        Dim ds = New DataSet()
        Dim list = New List(Of Integer)
        Dim params(0) As SqlClient.SqlParameter
        params(0) = New SqlClient.SqlParameter("@child_obj_id", containerId)

        Dim commandString As New Text.StringBuilder
        commandString.AppendLine("SELECT r.child_obj_id AS page_id ")
        commandString.AppendLine("FROM   OBJ_RELATIONS r ")
        commandString.AppendLine("       INNER JOIN OBJ o ")
        commandString.AppendLine("            ON  o.obj_id = r.parent_obj_id ")
        commandString.AppendLine("WHERE  r.child_obj_id IN (SELECT o.obj_id ")
        commandString.AppendLine("                          FROM   OBJ_RELATIONS r ")
        commandString.AppendLine("                                 INNER JOIN OBJ o ")
        commandString.AppendLine("                                      ON  o.obj_id = r.parent_obj_id ")
        commandString.AppendLine("                          WHERE  r.child_obj_id = @child_obj_id ")
        commandString.AppendLine("                                 AND o.obj_class_id = 3) -- get parent pages ")
        commandString.AppendLine("       AND o.obj_class_id = 3 -- parent page is child page with mode FromDetailPage ")

        ds = SqlHelper.ExecuteDataset(ConnString, CommandType.Text, commandString.ToString, params)
        If (ds.Tables.Count > 0) Then
            Dim iparentId As Integer = 0
            For Each r As DataRow In ds.Tables(0).Rows
                If (Integer.TryParse(r("page_id").ToString, iparentId)) Then
                    If (Not list.Contains(iparentId)) Then
                        list.Add(iparentId)
                    End If
                End If
            Next
        End If

        Return list
    End Function

#Region "CU Monitoring : Renmenex.ContentUpdate"

    Public Shared Function GetContainersHaveScheduleToActive(parentListId As Integer) As DataTable
        Dim ds = New DataSet()
        Dim table As New DataTable

        Dim params(0) As SqlClient.SqlParameter
        params(0) = New SqlClient.SqlParameter("@ParentList", parentListId)

        ' An empty table is returned when the procedure produces no result set.
        ds = SqlHelper.ExecuteDataset(ConnString, CommandType.StoredProcedure, "udsp_Get_ContainersHaveScheduleToActive", params)
        If (ds.Tables.Count > 0) Then
            table = ds.Tables(0)
        End If
        Return table
    End Function

    ''' <summary>
    ''' Collects the first column of each row; errors are swallowed, so a failure gives an empty or
    ''' partial list.
    ''' </summary>
    Public Shared Function GetInactiveDetailPages(parentPageId As Integer) As List(Of Integer)
        Dim listDetailPageIds As New List(Of Integer)
        Dim params(0) As SqlClient.SqlParameter
        params(0) = New SqlClient.SqlParameter("@pageId", parentPageId)

        Dim sqlConnection = New SqlClient.SqlConnection(ConnString)
        Dim reader As IDataReader = Nothing
        Dim sqlCmd As SqlClient.SqlCommand
        Try
            sqlConnection.Open()

            sqlCmd = CreateCommand(sqlConnection, "udsp_GetInactiveDetailPages", 600)
            sqlCmd.Parameters.AddRange(params)
            reader = sqlCmd.ExecuteReader()
            While reader.Read
                listDetailPageIds.Add(reader.GetInt32(0))
            End While
        Catch
        Finally
            If reader IsNot Nothing Then reader.Close()
            If sqlConnection IsNot Nothing Then sqlConnection.Close()
        End Try
        Return listDetailPageIds
    End Function

    ''' <summary>
    ''' Returns a new collection of the active entries, each id once, in input order. Each item's
    ''' nullable IsActiveEntry flag serves as a cache: only items with no flag yet are checked in
    ''' the database, and every item's flag is written back. An exception stops the loop and returns
    ''' what was collected so far.
    ''' </summary>
    Public Overloads Shared Function RemoveInActiveEntry(containers As Containers) As Containers
        Dim result As New Containers()

        Try
            If (containers IsNot Nothing) Then
                Dim listDetailEntry As List(Of Integer) = New List(Of Integer)
                For Each item As Container In containers
                    Dim isAlreadyActive = ((Not item.IsActiveEntry Is Nothing) AndAlso (item.IsActiveEntry = True))
                    ' The database check runs only when the flag is still Nothing, which keeps
                    ' repeated calls over the same items cheap.
                    Dim isActive = ((item.IsActiveEntry Is Nothing) AndAlso (IsActiveEntry(item.Id)))

                    If isAlreadyActive OrElse isActive Then
                        If (Not listDetailEntry.Contains(item.Id)) Then
                            listDetailEntry.Add(item.Id)
                            result.AddObj(item.ObjName, item)
                        End If

                        item.IsActiveEntry = True
                    Else
                        item.IsActiveEntry = False
                    End If
                Next
            End If
        Catch ex As Exception
        End Try

        Return result
    End Function

    Public Overloads Shared Function RemoveInActiveEntry(objectSet As ObjectSet) As Containers
        If (objectSet IsNot Nothing) Then
            ' A missing object set gives an empty collection instead of Nothing.
            Return RemoveInActiveEntry(objectSet.Containers)
        Else
            Return New Containers()
        End If
    End Function

    Public Shared Function IsActiveEntry(containerId As Integer) As Boolean
        ' An entry counts as active when the schedule procedure returns no rows for it; any row
        ' means an activation is still pending. Errors give False.
        Try
            Dim tblContainerHasScheduleToActive As System.Data.DataTable = GetContainersHaveScheduleToActive(containerId)
            If tblContainerHasScheduleToActive.Rows.Count() = 0 Then
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try

        Return False
    End Function

    Public Shared Function IsDetailPageOfMasterEntry(pageId As Integer) As Boolean
        ' get all detail page that relative with this page
        ' get all entry relative with detail pages parent
        Dim commandString As String = _
        ";WITH child AS (" & _
        "                    SELECT child_obj_id" & _
        "                    FROM   OBJ_RELATIONS" & _
        "                    WHERE  parent_obj_id = @pageId )" & _
        " SELECT count(obj_relations_id)" & _
        " FROM   OBJ_RELATIONS" & _
        "        INNER JOIN child" & _
        "             ON  child.child_obj_id = OBJ_RELATIONS.child_obj_id" & _
        " WHERE  mode = 0 AND TYPE = 2" & vbTab & "-- Master entry "

        Dim params(0) As SqlClient.SqlParameter
        params(0) = New SqlClient.SqlParameter("@pageId", pageId)

        ' Counts relations of type 2 and mode 0 that point at any direct child of the page; at
        ' least one gives True, and Convert.ToInt32 turns a Nothing result into 0.
        Dim rel As Object = SqlHelper.ExecuteScalar(ConnString, CommandType.Text, commandString, params)

        Return (Convert.ToInt32(rel) > 0)
    End Function

#End Region

    Public Shared Function GetFk_Document_id(objFile As Obj, fileName As String) As Integer
        Dim documentFile = New DBFile()
        ' The record is searched by the file object's "templatepath" property and the given file
        ' name; ID is whatever DBFile reports after the search.
        documentFile.Path = objFile.Properties("templatepath").Value
        documentFile.Filename = fileName
        documentFile.Search()
        Return documentFile.ID
    End Function

    Public Shared Function isPublishSingleEntry(entryId As Integer) As Boolean
        ' The short form skips the CU setting check.
        Return isPublishSingleEntry(entryId, False)
    End Function

    Public Shared Function isPublishSingleEntry(entryId As Integer, isIncludeCUSetting As Boolean) As Boolean
        Dim strQuery As New Text.StringBuilder
        strQuery.Append(" SELECT obj.obj_class_id, obj_relations.obj_relations_id FROM obj_relations ")
        strQuery.Append(" JOIN obj ON obj.obj_id = obj_relations.parent_obj_id ")
        ' The id is formatted into the SQL as an integer.
        strQuery.AppendFormat(" WHERE child_obj_id = {0}", entryId)
        Dim ds = SqlHelper.ExecuteDataset(ConnString, CommandType.Text, strQuery.ToString())
        If (ds.Tables.Count = 0) Then Return False
        Dim tbl As DataTable = ds.Tables(0)
        ' Fewer than three parent relations can never include all three required classes.
        If (tbl.Rows.Count < 3) Then Return False
        Dim listClassIds = New List(Of String)()
        For Each r As DataRow In tbl.Rows
            listClassIds.Add(r("obj_class_id").ToString())
        Next

        ' The entry must have parents of class 3, 4 and 7.
        If (Not (listClassIds.Contains("3") AndAlso listClassIds.Contains("4"))) OrElse (Not listClassIds.Contains("7")) Then Return False

        If (isIncludeCUSetting) Then
            ' With the setting check on, "Publish4CUListDetailEntry" must be exactly "1" after
            ' trimming.
            If (Not GetSettingValue("Publish4CUListDetailEntry").Trim().Equals("1")) Then Return False
        End If

        For Each r As Relation In New Obj(entryId).ParentRelations
            ' Any Master parent relation rules the entry out.
            If (r.RelationType = RelationType.Master) Then Return False
        Next

        Return True
    End Function

    Public Shared Function GetDetailPageID(entryID As Integer) As Integer
        Dim pageId As Integer = 0
        Dim sql As New Text.StringBuilder
        sql.Append(";WITH tmp AS (" & vbTab)
        sql.Append("                 SELECT obj_relations.parent_obj_id, obj_relations.Position, obj_relations.obj_relations_id," & vbTab)
        sql.Append("                        (" & vbTab)
        sql.Append("                            CASE dbo.getPropertyByName(obj_relations.parent_obj_id, 'IsInclude', 0)" & vbTab)
        sql.Append("                                 WHEN '1' THEN 1" & vbTab)
        sql.Append("                                 WHEN 'true' THEN 1" & vbTab)
        sql.Append("                                 ELSE 0" & vbTab)
        sql.Append("                            END" & vbTab)
        sql.Append("                        ) AS Sort" & vbTab)
        sql.Append("                 FROM   obj_relations" & vbTab)
        sql.Append("                        INNER JOIN obj ON  obj.obj_id = obj_relations.parent_obj_id" & vbTab)
        ' Picks one class-3 parent of the entry: parents whose IsInclude property is not "1" or
        ' "true" sort first, then by Position, then by relation id. With no row, ExecuteScalar
        ' returns Nothing and the result stays 0.
        sql.AppendFormat("          WHERE  child_obj_id = {0}" & vbTab, entryID)
        sql.Append("                        AND obj.obj_class_id = 3" & vbTab)
        sql.Append("             )" & vbTab)
        sql.Append("SELECT TOP 1 parent_obj_id FROM  tmp ORDER BY Sort, Position, obj_relations_id" & vbTab)

        Dim rel As Object = SqlHelper.ExecuteScalar(ConnString, CommandType.Text, sql.ToString())
        If (rel IsNot Nothing) Then
            pageId = CInt(rel)
        End If
        Return pageId
    End Function

    Public Shared Function GetDetailPageIdList(entryId As Integer) As List(Of Integer)
        Dim result As New List(Of Integer)
        Dim datar As SqlClient.SqlDataReader = Nothing
        Try
            Dim sql As New Text.StringBuilder
            sql.Append(" SELECT obj_relations.parent_obj_id FROM obj_relations ")
            sql.Append(" JOIN obj ON obj.obj_id = obj_relations.parent_obj_id ")
            ' Every class-3 parent of the entry, each id once; errors are swallowed, leaving a
            ' partial or empty list.
            sql.AppendFormat(" WHERE child_obj_id = {0} AND obj.obj_class_id = 3", entryId)

            datar = SqlHelper.ExecuteReader(ConnString, CommandType.Text, sql.ToString())
            While datar.Read
                Dim pageId As Integer = datar.GetInt32(datar.GetOrdinal("parent_obj_id"))
                If (Not result.Contains(pageId)) Then
                    result.Add(pageId)
                End If
            End While
        Catch
        Finally
            If datar IsNot Nothing Then datar.Close()
        End Try
        Return result
    End Function

    ''' <summary>
    ''' check if exist active detail page
    ''' </summary>
    ''' <param name="pageID"></param>
    ''' <returns></returns>
    ''' <remarks>Error page if detail page is not published</remarks>
    Public Shared Function IsDetailPageActive(pageID As Integer) As Boolean
        ' True only when the procedure returns 0; any other value, or no row, gives False.
        Dim params(0) As SqlClient.SqlParameter
        params(0) = New SqlClient.SqlParameter("@detail_page_id", pageID)
        Dim result As Object = SqlHelper.ExecuteScalar(ConnString, CommandType.StoredProcedure, "udsp_Is_DetailPage_Active", params)
        If result IsNot Nothing And CInt(result) = 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    Public Shared Function ConvertStringToNullableInt32(s As String) As Integer
        Dim i As Integer
        ' The function returns Integer, so Nothing converts to 0: "12" gives 12, and "abc" gives
        ' 0.
        Return If(Integer.TryParse(s, i), i, Nothing)
    End Function

    ''' <summary>
    ''' get a msg from table WorkflowInfoDetail (with workflowId)
    ''' </summary>
    ''' <param name="workflowInfoId"></param>
    ''' <param name="info"></param>
    ''' <param name="debugInfo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetWorkflowInfoDetail(workflowInfoId As Integer, ByRef info As String, ByRef debugInfo As String) As Boolean
        ' Concatenates the info rows into two texts by their infoType bit (true goes to the debug
        ' text) in procedure order, and returns whether any row exists. Errors are swallowed, and
        ' info and debugInfo are assigned only after all rows have been read.
        Dim sqlConnection As SqlClient.SqlConnection = Nothing
        Dim reader As SqlClient.SqlDataReader = Nothing
        Dim sb As New Text.StringBuilder()
        Dim sbDebugInfo As New Text.StringBuilder()
        Dim result As Boolean = False

        Try
            sqlConnection = New SqlClient.SqlConnection(ConnString)
            sqlConnection.Open()
            Dim sqlcmd = CreateCommand(sqlConnection, "udsp_Get_WorkflowInfo_Detail")
            AddInputParameter(sqlcmd, "@WorkflowInfoId", workflowInfoId)
            reader = sqlcmd.ExecuteReader()
            result = reader.HasRows
            While reader.Read()
                If (reader.GetBoolean(reader.GetOrdinal("infoType"))) Then
                    sbDebugInfo.Append(reader.GetString(reader.GetOrdinal("info")))
                Else
                    sb.Append(reader.GetString(reader.GetOrdinal("info")))
                End If
            End While

            info = sb.ToString()
            debugInfo = sbDebugInfo.ToString()
        Catch
        Finally
            If Not reader Is Nothing Then reader.Close()
            If Not sqlConnection Is Nothing Then sqlConnection.Close()
        End Try

        Return result
    End Function

    Public Shared Sub UpdateWorkflowInfoFromWorkflowInfoDetail(workflowInfoId As Integer)
        Dim info As String = String.Empty
        Dim debugInfo As String = String.Empty
        Try
            ' The workflow info record is updated only when detail rows exist; otherwise nothing
            ' is written.
            Dim result As Boolean = GetWorkflowInfoDetail(workflowInfoId, info, debugInfo)
            If (result) Then
                Dim params(2) As SqlClient.SqlParameter
                params(0) = New SqlClient.SqlParameter("@WorkflowInfoId", SqlDbType.Int)
                params(0).Value = workflowInfoId
                params(1) = New SqlClient.SqlParameter("@info", SqlDbType.Text)
                params(1).Value = info
                params(2) = New SqlClient.SqlParameter("@debugInfo", SqlDbType.Text)
                params(2).Value = debugInfo
                SqlHelper.ExecuteNonQuery(ConnString, CommandType.StoredProcedure, "udsp_Update_WorkflowInfo", params)
            End If
        Catch ex As Exception
            ' Any failure, in reading or in the update, is logged and swallowed.
            DevLog.Write("Renmenex.ContentUpdate.Utility.UpdateWorkflowInfoFromWorkflowInfoDetail", "", "", ex.Message)
        End Try
    End Sub

    Public Shared Function GetDirectParentId(childObjId As Integer, classId As CUClass) As Integer
        ' Both ids are formatted into the call as integers; a NULL result makes Convert.ToInt32
        ' throw, because DBNull cannot be converted.
        Dim commandString As String = String.Format("SELECT dbo.udfn_GetDirectParentId({0}, {1})", childObjId, CInt(classId))
        Dim rel As Object = SqlHelper.ExecuteScalar(ConnString, CommandType.Text, commandString)
        Return Convert.ToInt32(rel)
    End Function

    Public Shared Function GetObjectByParentAndName(parentId As Integer, objName As String, classId As Integer) As Obj
        Dim foundObj As Obj = Nothing
        ' Returns Nothing when any input is invalid or no object matches; only relations with type
        ' below 3 and status below 9 count.
        If parentId > 0 And classId > 0 And Not String.IsNullOrEmpty(objName) Then
            Dim commandString As New Text.StringBuilder
            commandString.Append("SELECT DISTINCT OBJ.obj_id ")
            commandString.AppendLine("FROM  OBJ INNER JOIN OBJ_RELATIONS ON OBJ.obj_id = OBJ_RELATIONS.child_obj_id ")
            commandString.AppendLine("WHERE  obj_relations.[type] < 3 AND OBJ_RELATIONS.[status] < 9 ")
            commandString.AppendLine("AND OBJ_RELATIONS.parent_obj_id = @parentId AND OBJ.obj_class_id = @classId AND OBJ.objname = @objName ")

            Dim params(2) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@parentId", parentId)
            params(1) = New SqlClient.SqlParameter("@classId", classId)
            params(2) = New SqlClient.SqlParameter("@objName", objName)

            ' With several matching rows, ExecScalar returns the first one.
            Dim re As Object = ExecScalar(CommandType.Text, commandString.ToString(), params, 150)
            If re IsNot Nothing AndAlso Not Convert.IsDBNull(re) Then
                foundObj = New Obj(Convert.ToInt32(re))
            End If
        End If
        Return foundObj
    End Function

    Public Shared Function GetObjectIdByParentAndName(parentId As Integer, childObjName As String, childClassId As Integer) As Integer
        Dim objId As Integer = 0
        ' Same search through the GetChildObjects table function; 0 means no match or invalid
        ' input.
        If parentId > 0 AndAlso childClassId > 0 AndAlso Not String.IsNullOrEmpty(childObjName) Then
            Dim commandString As String = "SELECT obj_id FROM dbo.GetChildObjects(0,@parentId) WHERE ObjName = @objName AND obj_class_id = @classId"
            Dim params(2) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@parentId", parentId)
            params(1) = New SqlClient.SqlParameter("@classId", childClassId)
            params(2) = New SqlClient.SqlParameter("@objName", childObjName)

            Dim re As Object = ExecScalar(CommandType.Text, commandString.ToString(), params, 150)
            If re IsNot Nothing AndAlso Not Convert.IsDBNull(re) Then
                objId = Convert.ToInt32(re)
            End If
        End If
        Return objId
    End Function


    ''' <summary>
    ''' take the last containing only pages-Path or path if no page
    ''' </summary>
    ''' <param name="strPath">path like D~E-5514,2451-F,G</param>
    ''' <returns>list of pagePaths like D, E, 5514, 2451, F, G</returns>
    Public Shared Function CleanupPath(strPath As String) As String()
        ' Only the part after the last comma is split at "-": "A-B,C-D" gives C and D. A comma at
        ' index 0 is ignored, so ",A-B" splits the whole text.
        If strPath.IndexOf(","c) > 0 Then Return strPath.Substring(strPath.LastIndexOf(","c) + 1).Split("-"c)
        Return strPath.Split("-"c)
    End Function

    ''' <summary>
    ''' remove the duplicate FolderIds from the patharray
    ''' </summary>
    ''' <param name="pathArray"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function RemoveDuplicate(pathArray As String()) As String()
        ' Keeps the first occurrence of each item in input order; the comparison is
        ' case-sensitive.
        Dim result As New List(Of String)
        For Each vItem As String In pathArray
            If Not result.Contains(vItem) Then result.Add(vItem)
        Next
        Return result.ToArray()
    End Function

    Public Shared Function RemoveDuplicate(strPath As String) As String
        If Not String.IsNullOrEmpty(strPath) Then
            ' Example: "1-2-1-3" gives "1-2-3"; empty or Nothing input is returned unchanged.
            Return String.Join("-", RemoveDuplicate(strPath.Split("-".ToCharArray)))
        End If
        Return strPath
    End Function

    Public Shared Sub DeletePageCaptions(objId As Integer, defaultLanguageId As Integer)
        Dim sb As New System.Text.StringBuilder
        ' Field-0 values in other languages are deleted only when a default-language value exists,
        ' so an object never loses its caption completely.
        sb.Append("IF(EXISTS (SELECT 1 FROM OBJ_PROP_VALUE WHERE obj_id = @objId AND obj_prop_field_id = 0 AND language_id = @DefaultLanguage)) ")
        sb.Append("BEGIN  ")
        sb.AppendFormat("DELETE FROM OBJ_PROP_VALUE WHERE obj_id = @objId AND obj_prop_field_id = 0 AND language_id <> @DefaultLanguage ")
        sb.Append("END  ")

        Dim params(1) As SqlClient.SqlParameter
        params(0) = New SqlClient.SqlParameter("@objId", SqlDbType.Int)
        params(0).Value = objId
        params(1) = New SqlClient.SqlParameter("@DefaultLanguage", SqlDbType.Int)
        params(1).Value = defaultLanguageId

        SqlHelper.ExecuteNonQuery(ConnString, CommandType.Text, sb.ToString(), params)
    End Sub

    Public Shared Sub CopyCategoriesForPageContainer(pcObj As Obj)
        ' Copies categories one level down at a time: from pcObj to each child container and page,
        ' then recursively from each child to its own children; for a container, also to the
        ' entries of its child container sets.
        If pcObj Is Nothing Then Return
        ' copy topic for container
        For Each ccObj As Container In pcObj.Containers
            ObjAdmin.CopyCategoriesWithoutDeletingExisting(pcObj.Id, ccObj.Id)
            CopyCategoriesForPageContainer(ccObj)
        Next

        For Each cpObj As Obj In pcObj.Pages
            ObjAdmin.CopyCategoriesWithoutDeletingExisting(pcObj.Id, cpObj.Id)
            CopyCategoriesForPageContainer(cpObj)
        Next

        If (pcObj.ClassId = CUClass.Container) Then
            Dim containerSetIdChildren = GetChildContainerIds(pcObj.Id, CUClass.ObjectSet)
            If (containerSetIdChildren IsNot Nothing AndAlso containerSetIdChildren.Count > 0) Then
                For Each containerSetId In containerSetIdChildren
                    Dim containerIdChildren = GetChildContainerIds(containerSetId, CUClass.Container)
                    If (containerIdChildren IsNot Nothing AndAlso containerIdChildren.Count > 0) Then
                        For Each containerId In containerIdChildren
                            Dim containerObj = New Obj(containerId)
                            ObjAdmin.CopyCategoriesWithoutDeletingExisting(pcObj.Id, containerObj.Id)
                            CopyCategoriesForPageContainer(containerObj)
                        Next
                    End If
                Next
            End If
        End If
    End Sub

    Public Shared Function GetChildContainerIds(containerId As Integer, class_id As Integer) As IList(Of Integer)
        Dim ids As IList(Of Integer) = New List(Of Integer)
        Dim objId As Integer

        ' Both ids are formatted into the query as integers; read errors are swallowed and the
        ' reader is always closed.
        Dim queryString As String = String.Format("select obj_id from dbo.GetChildObjects(0, {0}) where obj_class_id = {1}", containerId, class_id)
        Dim rdr As SqlClient.SqlDataReader = SqlHelper.ExecuteReader(ConnString, CommandType.Text, queryString)
        Try
            While rdr.Read()
                objId = rdr.GetInt32(0)
                ids.Add(objId)
            End While
        Catch
        Finally
            If rdr IsNot Nothing Then
                rdr.Close()
            End If
        End Try


        Return ids
    End Function

    Public Shared Function GetBeginIndex(tag As String, context As String) As Integer
        Dim intVal As Integer = -1
        ' The search uses the current culture and ignores case; a match at index 0 is treated as
        ' not found, so a tag at the very start returns -1.
        If context.IndexOf(tag, StringComparison.CurrentCultureIgnoreCase) > 0 Then
            intVal = context.IndexOf(tag, StringComparison.CurrentCultureIgnoreCase)
        End If
        Return intVal
    End Function

    Public Shared Function GetEndIndex(tag As String, context As String) As Integer
        Dim intVal As Integer = -1
        ' Returns the index just past the tag, with the same rule that a match at index 0 gives
        ' -1.
        If context.IndexOf(tag, StringComparison.CurrentCultureIgnoreCase) > 0 Then
            Dim intLen As Integer = tag.Length
            intVal = context.IndexOf(tag, StringComparison.CurrentCultureIgnoreCase) + intLen
        End If
        Return intVal
    End Function

    Public Shared Function GetCatTopicIdsByObjRule(objId As String) As String
        Dim strReturn As String = String.Empty
        Dim para(0) As SqlClient.SqlParameter
        para(0) = New SqlClient.SqlParameter("@ObjId", SqlDbType.Int)
        ' The id string is converted to int when the command runs; a non-numeric id fails, is
        ' logged, and gives "".
        para(0).Value = objId
        Try
            Dim objReturn As Object = SqlHelper.ExecuteScalar(ConnString, System.Data.CommandType.StoredProcedure, "udsp_OBJ_GetCatTopicIdsByObjRule", para)
            If objReturn IsNot Nothing Then
                strReturn = objReturn.ToString()
                ' Results longer than one character lose their last character.
                If (strReturn.Length > 1) Then
                    strReturn = strReturn.Substring(0, strReturn.Length - 1)
                End If
            End If
        Catch ex As Exception
            DevLog.Write("Utility.GetCatTopicIdsByObjRule", ex.Message)
        End Try

        Return strReturn
    End Function

    Public Shared Function GetSalutations(languageId As Integer) As DataTable
        Dim dt As New DataTable
        Dim para(0) As SqlClient.SqlParameter
        para(0) = New SqlClient.SqlParameter("@LanguageId", SqlDbType.Int)
        para(0).Value = languageId
        Try
            ' Errors are swallowed, so the table can be empty or partly loaded.
            Dim reader As SqlClient.SqlDataReader = SqlHelper.ExecuteReader(ConnString, System.Data.CommandType.StoredProcedure, "udsp_NL_GetSalutations", para)
            dt.Load(reader)
            reader.Close()
        Catch
        End Try

        Return dt
    End Function

    ''' <summary>
    ''' get Web live path with the last "/"
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetLivePath(obj As Obj) As String
        Dim livePath As String = ""
        livePath = obj.Web.Properties("LivePath").Value
        ' Produces a leading "/" and no trailing "/": "site/" becomes "/site", and "a//b" becomes
        ' "/a/b".
        livePath = ("/" & livePath.TrimEnd("/".ToCharArray)).Replace("//", "/")
        ' A root value ("" or "/") becomes "", so callers can prefix paths without getting a
        ' double slash.
        If livePath.Equals("/", StringComparison.OrdinalIgnoreCase) Then livePath = ""
        Return livePath
    End Function

    Public Shared Sub UpdateSearchIndexPage(pageIds As String, contactId As Integer)
        Try
            Dim params(1) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@PageIds", SqlDbType.[NVarChar])
            params(0).Value = pageIds
            params(1) = New SqlClient.SqlParameter("@UserId", SqlDbType.Int)
            params(1).Value = contactId
            ' Page ids are passed through as the caller formatted them; errors are swallowed.
            SqlHelper.ExecuteNonQuery(ConnString, CommandType.StoredProcedure, "udsp_UNDA_Save_Data_UpdateSearchIndexPage", params)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' get client_id in table CU_SETTINGS
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetClientIdFromCuSetting() As Integer
        Dim clientId As Integer = 0
        Dim obj As Object
        Try
            ' Returns 0 when the procedure gives no value, non-numeric text, or an error.
            obj = SqlHelper.ExecuteScalar(ConnString, CommandType.StoredProcedure, "udsp_CU_SETTINGS_GetClientId")
            If Not obj Is Nothing Then
                Integer.TryParse(obj.ToString(), clientId)
            End If
        Catch ex As Exception
            clientId = 0
        End Try

        Return clientId
    End Function

    ''' <summary>
    ''' get webIds of publishing pages
    ''' </summary>
    ''' <param name="container"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetWebIds(container As Obj, Optional languageId As Integer = -1) As List(Of Integer)
        ' Collects distinct positive web ids from the publishing function, then adds the
        ' container's own web. A failed query is only logged, so step 2 still runs; languageId
        ' defaults to -1 and is passed on unchanged.
        Dim webIds As New List(Of Integer)
        If (container IsNot Nothing) Then
            '1. get Web from Container
            Try
                Using sqlConnection As New SqlClient.SqlConnection(ConnString)
                    sqlConnection.Open()
                    ' The container id and language are formatted into the query as integers.
                    Dim strQuery As String = String.Format("select WebId from dbo.udfn_CU_Get_PublishWebObjects({0}, {1})", container.Id, languageId)

                    Dim sqlCmd As SqlClient.SqlCommand = CreateSqlCommand(sqlConnection, strQuery)
                    Dim vWebId As Integer
                    Using reader As SqlClient.SqlDataReader = sqlCmd.ExecuteReader()
                        While (reader.Read)
                            vWebId = reader.GetInt32(0)
                            If (vWebId > 0 AndAlso Not webIds.Contains(vWebId)) Then
                                webIds.Add(vWebId)
                            End If
                        End While
                    End Using
                End Using
            Catch ex As Exception
                DevLog.Write("[Utility.vb].GetWebIds", ex.Message)
            End Try

            '2. get Web from container - relateWeb
            Dim vContainerwebId As Integer = container.WebId
            ' When WebId is not set, the id of the container's Web object is used instead.
            If vContainerwebId <= 0 AndAlso container.Web IsNot Nothing AndAlso container.Web.Id > 0 Then
                vContainerwebId = container.Web.Id
            End If
            If vContainerwebId > 0 AndAlso Not webIds.Contains(vContainerwebId) Then
                webIds.Add(vContainerwebId)
            End If
        End If

        Return webIds
    End Function
End Class
