Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports AngleSharp
Imports AngleSharp.Html.Dom
Imports Npgsql

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Plays the browser's part over HTTP: keeps the session cookie and posts the page's form back with its hidden fields.</summary>
Public Class PageClient
    Public Const Url As String = "http://127.0.0.1:8080/EMR_DischargeMaster.aspx"
    Public Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../.."))
    Private ReadOnly Http As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer})
    Public Property Source As String
    Public Property Page As IHtmlDocument

    Public Sub New()
        Load(Http.GetAsync(Url).Result)
    End Sub

    Private Sub Load(ByVal response As HttpResponseMessage)
        Source = response.EnsureSuccessStatusCode().Content.ReadAsStringAsync().Result
        Page = DirectCast(BrowsingContext.[New]().OpenAsync(Sub(r) r.Content(Source).Address(Url)).Result, IHtmlDocument)
        ' a browser does not send input buttons; AngleSharp's form data would
        For Each button As AngleSharp.Dom.IElement In Page.QuerySelectorAll("input[type=button]").ToList()
            button.Remove()
        Next
    End Sub

    ''' <summary>The field of that grid (or of the page) whose id in the markup is Id.</summary>
    Public Function Field(ByVal Grid As String, ByVal Id As String) As IHtmlElement
        Return Page.QuerySelector(If(Grid = "", $"[name='{Id}']", $"[name^='{Grid}$'][name$='${Id}']"))
    End Function

    Public Sub SetText(ByVal Grid As String, ByVal Id As String, ByVal Value As String)
        DirectCast(Field(Grid, Id), IHtmlInputElement).Value = Value
    End Sub

    ''' <summary>The grid's row that shows Text.</summary>
    Public Function Row(ByVal Grid As String, ByVal Text As String) As AngleSharp.Dom.IElement
        Return Page.QuerySelectorAll($"#{Grid} tr").FirstOrDefault(Function(r) r.TextContent.Contains(Text))
    End Function

    ''' <summary>The link or field of the grid's row in edit mode whose id in the markup is Id.</summary>
    Public Function InEditRow(ByVal Grid As String, ByVal Id As String) As AngleSharp.Dom.IElement
        Return Page.QuerySelector($"#{Grid} a[id*=lnkUpdate]").Closest("tr").QuerySelector($"[id*={Id}]")
    End Function

    ''' <summary>Clicks Edit on the grid's row that shows Text.</summary>
    Public Sub Edit(ByVal Grid As String, ByVal Text As String)
        Follow(Row(Grid, Text).QuerySelector("a[id*=lnkEdit]"))
    End Sub

    ''' <summary>Types Value into the text box of the grid's row in edit mode whose id in the markup is Id.</summary>
    Public Sub SetEditText(ByVal Grid As String, ByVal Id As String, ByVal Value As String)
        DirectCast(InEditRow(Grid, Id), IHtmlInputElement).Value = Value
    End Sub

    ''' <summary>Posts the form as __doPostBack(Target, Argument) does, or as a click on the submit button named Button.</summary>
    Public Sub Post(ByVal Target As String, Optional ByVal Argument As String = "", Optional ByVal Button As IHtmlElement = Nothing)
        DirectCast(Field("", "__EVENTTARGET"), IHtmlInputElement).Value = Target
        DirectCast(Field("", "__EVENTARGUMENT"), IHtmlInputElement).Value = Argument
        Dim body As String = New StreamReader(Page.Forms(0).GetSubmission(Button).Body).ReadToEnd()
        Load(Http.PostAsync(Url, New StringContent(body, System.Text.Encoding.UTF8, "application/x-www-form-urlencoded")).Result)
    End Sub

    Public Sub Click(ByVal Button As IHtmlElement)
        Post("", "", Button)
    End Sub

    ''' <summary>Follows a link's javascript:__doPostBack('target','argument').</summary>
    Public Sub Follow(ByVal Link As AngleSharp.Dom.IElement)
        Dim m As Match = Regex.Match(WebUtility.HtmlDecode(Link.GetAttribute("href")), "__doPostBack\('([^']*)','([^']*)'\)")
        Post(m.Groups(1).Value, m.Groups(2).Value)
    End Sub

    ''' <summary>Chooses a department and clicks BtnShow.</summary>
    Public Sub Show(ByVal DpCode As String)
        DirectCast(Field("", "CmbDept"), IHtmlSelectElement).Value = DpCode
        Post("BtnShow")
    End Sub

    Public Shared Function Scalar(ByVal Sql As String) As String
        Using con As New NpgsqlConnection("Host=localhost;Database=emr;Username=emr;Password=emr"), cmd As New NpgsqlCommand(Sql, con)
            con.Open()
            Return Convert.ToString(cmd.ExecuteScalar())
        End Using
    End Function
End Class
