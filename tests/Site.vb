Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports System.Web
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

'A user's browser on the started site: it keeps the sign-in cookie and posts the page's form back as a browser does.
Public Class Browser
    ''' <summary>
    ''' The site is served on this local address. Every path a test opens is resolved against it.
    ''' </summary>
    Public Const Root As String = "http://127.0.0.1:8080/"
    Public Const PageUrl As String = "src/AddReduceStock_New.aspx?LangID=1&StaffID=1&StaffRoleID=1&InvenID=1"
    ''' <summary>
    ''' Each Browser has its own cookie container, so sign-ins never mix. Auto-redirect is off, so
    ''' tests can read each Location before following it.
    ''' </summary>
    Private ReadOnly client As HttpClient
    Public Url As String
    Public Html As String
    ''' <summary>
    ''' Location holds the redirect target of the last response, or Nothing when there was no
    ''' redirect.
    ''' </summary>
    Public Location As String

    Public Sub New(Optional ByVal signIn As Boolean = True)
        client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer, .AllowAutoRedirect = False})
        client.DefaultRequestHeaders.Add("User-Agent", "Mozilla/5.0 (X11; Linux x86_64) Chrome/120.0 Safari/537.36")
        If signIn Then
            ' Post drops submit inputs, so the sign-in button's name and value are added by hand.
            ' The empty target means no control posts back.
            Open("stubs/Login.aspx").Post("", "txtStaffID", "1", "btnSignIn", "Sign in")
        End If
    End Sub

    Public Function Open(ByVal path As String) As Browser
        ' Paths like src/... are taken relative to Root, while a path starting with a slash
        ' replaces the whole path.
        Url = New Uri(New Uri(Root), path).ToString
        Return Send(client.GetAsync(Url).Result)
    End Function

    Public Function Follow() As Browser
        ' Follow is only valid after a redirect. A relative Location is resolved against the URL
        ' that produced it.
        Assert.NotNull(Location)
        Return Open(New Uri(New Uri(Url), Location).ToString)
    End Function

    'posts the form with the given name/value pairs changed; target is the control that posts back
    Public Function Post(ByVal target As String, ByVal ParamArray changes() As String) As Browser
        ' The target must render a postback call in either quoting form, with or without
        ' backslashes. A test then fails when the control is missing instead of posting nothing
        ' useful.
        If target <> "" Then Assert.Matches("(__doPostBack|WebForm_DoPostback)\(\\?(&#39;|&quot;)" & target & "\\?(&#39;|&quot;)", Html)
        Dim form As New Dictionary(Of String, String)
        ' Group 3 holds the inner content of select and textarea tags, which is needed for their
        ' values.
        For Each m As Match In Regex.Matches(Html, "<(input|select|textarea)\b([^>]*)>(?:(.*?)</\1>)?", RegexOptions.Singleline)
            Dim attrs As String = m.Groups(2).Value
            Dim name As String = Attr(attrs, "name")
            Dim type As String = If(Attr(attrs, "type"), "text")
            ' Like a browser, this skips fields that are unnamed, disabled, unchecked boxes or
            ' submit buttons.
            If name Is Nothing Or attrs.Contains("disabled=") Or ((type = "checkbox" Or type = "radio") And Not attrs.Contains("checked")) Or type = "submit" Then Continue For
            If m.Groups(1).Value = "select" Then
                ' Uses the option marked selected, else the first option, the same default a
                ' browser submits. A select with no options gives an empty value.
                Dim selected As Match = Regex.Match(m.Groups(3).Value, "<option selected=""selected"" value=""([^""]*)""")
                If Not selected.Success Then selected = Regex.Match(m.Groups(3).Value, "<option[^>]* value=""([^""]*)""")
                form(name) = HttpUtility.HtmlDecode(selected.Groups(1).Value)
            ElseIf m.Groups(1).Value = "textarea" Then
                form(name) = HttpUtility.HtmlDecode(m.Groups(3).Value)
            Else
                form(name) = HttpUtility.HtmlDecode(If(Attr(attrs, "value"), ""))
            End If
        Next
        ' __EVENTTARGET tells the page which control's postback to run.
        form("__EVENTTARGET") = target
        For i As Integer = 0 To changes.Length - 1 Step 2
            ' Changes are applied after the form is scraped, so they override page values and may
            ' add fields the page lacks. They must come in name, value pairs.
            form(changes(i)) = changes(i + 1)
        Next
        Return Send(client.PostAsync(Url, New FormUrlEncodedContent(form)).Result)
    End Function

    Private Shared Function Attr(ByVal attrs As String, ByVal name As String) As String
        Dim m As Match = Regex.Match(attrs, "\b" & name & "=""([^""]*)""")
        Return If(m.Success, m.Groups(1).Value, Nothing)
    End Function

    Private Function Send(ByVal response As HttpResponseMessage) As Browser
        ' Only non-redirect responses must succeed, and the body becomes the failure message.
        Html = response.Content.ReadAsStringAsync.Result
        Location = If(response.Headers.Location Is Nothing, Nothing, response.Headers.Location.OriginalString)
        If Location Is Nothing Then Assert.True(response.IsSuccessStatusCode, Html)
        Return Me
    End Function

    'a document as the user makes it from the plain page: Add or Reduce, Create, then Save with a note; the browser is then at Action=2
    Public Shared Function SavedDocument(ByVal addStock As Boolean) As Browser
        ' Closing working documents first makes sure the page offers Create. Without addStock the
        ' page's default reducing type (64) is used.
        CloseWorkingDocuments()
        Dim b As Browser = New Browser().Open(PageUrl)
        If addStock Then b.Post("ddlAddReduce", "ddlAddReduce", "1")
        ' The chain is Create, then the Action=1 draft, then Save with a note, then Action=2.
        Return b.Post("btnCreateDocument").Follow().Post("btnSave", "txtNote", "test note").Follow()
    End Function

    'types the code, then saves the line with that amount and unit
    Public Function AddLine(ByVal code As String, ByVal amount As String, ByVal unitID As String) As Browser
        ' Typing the code first lets the page fill the name and unit list before the save posts
        ' the amount and unit.
        Return Post("txtCode", "txtCode", code).Post("btnSaveMaterial", "txtAmount", amount, "ddlUnit", unitID)
    End Function

    Public ReadOnly Property RedirectPath As String
        Get
            Return New Uri(New Uri(Url), Location).PathAndQuery
        End Get
    End Property

    'the options of a list, as value=text
    Public Function Options(ByVal id As String) As String()
        ' Finds the select by id, then pairs each option value with its decoded text.
        Dim list As String = Regex.Match(Html, "<select[^>]* id=""" & id & """[^>]*>(.*?)</select>", RegexOptions.Singleline).Groups(1).Value
        Return (From m As Match In Regex.Matches(list, "value=""([^""]*)"">([^<]*)<") Select m.Groups(1).Value & "=" & HttpUtility.HtmlDecode(m.Groups(2).Value)).ToArray
    End Function

    Public Function Text(ByVal id As String) As String
        ' Reads from the element's tag up to the next closing tag, so nested markup cuts the text
        ' short.
        Return HttpUtility.HtmlDecode(Regex.Match(Html, "id=""" & id & """[^>]*>(.*?)</", RegexOptions.Singleline).Groups(1).Value)
    End Function

    Public Function QueryValue(ByVal name As String) As Integer
        ' Reads from the pending redirect if there is one, otherwise from the current URL. A
        ' missing name gives 0, because CInt(Nothing) is 0.
        Return CInt(HttpUtility.ParseQueryString(New Uri(New Uri(Url), If(Location, Url)).Query)(name))
    End Function
End Class

'The database the site runs on.
Public Module Db
    Public Function Connect() As MySqlConnection
        Dim cnn As New MySqlConnection("Server=127.0.0.1;Database=posinventory;Uid=posuser;Pwd=pospass;CharSet=utf8mb4;SslMode=None")
        cnn.Open()
        Return cnn
    End Function

    Public Function Value(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Using cnn As MySqlConnection = Connect()
            ' Each call opens its own connection. It gives the first cell of the first row, or
            ' Nothing when there are no rows.
            Dim dt As DataTable = New CDBUtil().List(sql, cnn, values)
            Return If(dt.Rows.Count = 0, Nothing, dt.Rows(0)(0))
        End Using
    End Function

    'no staff has a working document left: the plain page then offers Create
    Public Sub CloseWorkingDocuments()
        ' Cancels every draft (0) and saved (1) document of every staff, marking them 99.
        Value("UPDATE document SET DocumentStatus = 99 WHERE DocumentStatus IN (0, 1)")
    End Sub

    Public Function Stock(ByVal invID As Integer, ByVal materialID As Integer) As Decimal
        Using cnn As MySqlConnection = Connect()
            ' The current stock of one material in one inventory, with today as both dates. It
            ' gives 0 when there is no row.
            Dim dt As DataTable = ClsWebInventory.Documents.CreateDummyCurrentStockByMaterial(New CDBUtil, cnn, Today, Today, invID, materialID)
            Return If(dt.Rows.Count = 0, 0D, CDec(dt.Rows(0)("qty")))
        End Using
    End Function
End Module
