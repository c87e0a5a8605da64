Imports System.Net
Imports System.Net.Http
Imports AngleSharp
Imports AngleSharp.Dom
Imports AngleSharp.Html.Dom
Imports MySqlConnector
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' A browser session: it keeps the cookies, follows redirects and posts forms as a browser does.
Public Class Browser
    Private ReadOnly client As HttpClient
    Private ReadOnly context As IBrowsingContext = BrowsingContext.[New](Configuration.Default)

    Public Sub New()
        client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {
            .BaseAddress = New Uri(If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8081/"))}
    End Sub

    Public Function Open(path As String) As IDocument
        Return Parse(client.GetAsync(path).Result)
    End Function

    ' Posts the page's form with the named button, as a click on it does.
    Public Function Click(page As IDocument, buttonName As String) As IDocument
        Dim button = page.QuerySelector($"[name='{buttonName}']")
        Assert.NotNull(button)
        Return Submit(page, CType(button, IHtmlElement))
    End Function

    ' Posts the form back for an AutoPostBack control or a link button, as __doPostBack does.
    Public Function PostBack(page As IDocument, target As String) As IDocument
        CType(page.QuerySelector("#__EVENTTARGET"), IHtmlInputElement).Value = target
        Return Submit(page, Nothing)
    End Function

    Public Function FollowLink(page As IDocument, hrefPart As String) As IDocument
        Dim link = page.FindLink(hrefPart)
        Assert.True(link IsNot Nothing, "no link to " & hrefPart)
        Return Open(CType(link, IHtmlAnchorElement).Href)
    End Function

    Private Function Submit(page As IDocument, submitter As IHtmlElement) As IDocument
        Dim request = CType(page.QuerySelector("form"), IHtmlFormElement).GetSubmission(submitter)
        Dim body As New StreamContent(request.Body)
        body.Headers.TryAddWithoutValidation("Content-Type", request.MimeType)
        Return Parse(client.PostAsync(request.Target.Href, body).Result)
    End Function

    Private Function Parse(response As HttpResponseMessage) As IDocument
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Dim html = response.Content.ReadAsStringAsync().Result
        Return context.OpenAsync(Sub(r) r.Content(html).Address(response.RequestMessage.RequestUri.ToString())).Result
    End Function
End Class

' Reads and sets the fields of a page.
Public Module PageFields
    <System.Runtime.CompilerServices.Extension>
    Public Function Text(page As IDocument, id As String) As String
        Dim element = page.GetElementById(id)
        Return If(element Is Nothing, Nothing, element.TextContent.Trim())
    End Function

    ' The text of the page's tables, where the lists' rows stand once a browser has read them.
    <System.Runtime.CompilerServices.Extension>
    Public Function ListText(page As IDocument) As String
        Return String.Join(" ", page.QuerySelectorAll("table").Select(Function(t) t.TextContent))
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function FindLink(page As IDocument, hrefPart As String) As IElement
        Return page.QuerySelectorAll("a").FirstOrDefault(Function(a) If(a.GetAttribute("href"), "").Contains(hrefPart))
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function HasLink(page As IDocument, hrefPart As String) As Boolean
        Return page.FindLink(hrefPart) IsNot Nothing
    End Function

    ' Sets a text box, a select, or ticks the boxes and radio buttons of that name with these values.
    <System.Runtime.CompilerServices.Extension>
    Public Sub Fill(page As IDocument, name As String, ParamArray values() As String)
        For Each element In page.GetElementsByName(name)
            If TypeOf element Is IHtmlSelectElement Then
                CType(element, IHtmlSelectElement).Value = values(0)
            ElseIf TypeOf element Is IHtmlTextAreaElement Then
                CType(element, IHtmlTextAreaElement).Value = values(0)
            Else
                Dim input = CType(element, IHtmlInputElement)
                If input.Type = "checkbox" OrElse input.Type = "radio" Then
                    input.IsChecked = values.Contains(input.Value)
                Else
                    input.Value = values(0)
                End If
            End If
        Next
    End Sub

    ' The values of the ticked boxes that the page offers under this name.
    <System.Runtime.CompilerServices.Extension>
    Public Function Ticked(page As IDocument, name As String) As String()
        Return page.GetElementsByName(name).Cast(Of IHtmlInputElement)().Where(Function(i) i.IsChecked).Select(Function(i) i.Value).ToArray()
    End Function

    ' Sets the three date selects that ShowDropDownListDate writes; Nothing leaves them empty.
    <System.Runtime.CompilerServices.Extension>
    Public Sub FillDate(page As IDocument, name As String, value As Date?)
        page.Fill(name & "_Day", If(value.HasValue, CStr(value.Value.Day), ""))
        page.Fill(name & "_Month", If(value.HasValue, CStr(value.Value.Month), ""))
        page.Fill(name & "_Year", If(value.HasValue, CStr(value.Value.Year), ""))
    End Sub
End Module

' The tests' own database, emptied of everything but the lookup tables before each test.
Public Class Db
    Private Shared ReadOnly ConnectionString As String = If(Environment.GetEnvironmentVariable("DB_CONNECTION"),
        "Server=127.0.0.1;Port=3307;Database=rewardpoint;Uid=rewardpoint;Pwd=rewardpoint")

    Public Shared Sub Reset()
        For Each table In {"rewardpointsetting", "rewardpointpaymentsetting", "rewardpointspecialdaysetting", "rewardpointmembergroupsetting",
                           "rewardpointshoplink", "rewardpointproductsetting", "redeempointsetting", "redeempointproduct", "redeempointshoplink",
                           "voucherdetail", "productprepaidsetting", "programpropertyvalue", "linkothersystemfeature", "membergroup", "paytype",
                           "productlevel", "productgroup", "productdept", "products"}
            Exec("DELETE FROM " & table)
        Next
    End Sub

    Public Shared Sub Exec(sql As String)
        Using cnn As New MySqlConnection(ConnectionString)
            cnn.Open()
            Using cmd As New MySqlCommand(sql, cnn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Shared Function Rows(sql As String) As DataTable
        Dim dt As New DataTable
        Using cnn As New MySqlConnection(ConnectionString)
            cnn.Open()
            Using cmd As New MySqlCommand(sql, cnn), reader = cmd.ExecuteReader()
                dt.Load(reader)
            End Using
        End Using
        Return dt
    End Function

    Public Shared Function Scalar(sql As String) As Object
        Dim dt = Rows(sql)
        Return If(dt.Rows.Count = 0, Nothing, dt.Rows(0)(0))
    End Function

    ' The values of one column, in order, joined with ",".
    Public Shared Function Column(sql As String) As String
        Return String.Join(",", Rows(sql).Rows.Cast(Of DataRow)().Select(Function(r) Convert.ToString(r(0), Globalization.CultureInfo.InvariantCulture)))
    End Function
End Class

' Each test starts on an emptied database with a new browser session.
Public MustInherit Class PageTest
    Protected ReadOnly Browser As New Browser()

    Protected Sub New()
        Db.Reset()
    End Sub

    ' Ticks boxes 1 and 2 and saves, then box 3, then none: the links that linksSql reads are
    ' replaced each time, the page shows the saved boxes ticked, and the setting's UpdateDate is stamped.
    Protected Sub TickSaveAndReplace(path As String, linksSql As String, updateDateSql As String)
        Dim page = Browser.Open(path)
        page.Fill("selList", "1", "2")
        page = Browser.Click(page, "btnUpdate")
        Assert.Equal("1,2", Db.Column(linksSql))
        Assert.Equal({"1", "2"}, page.Ticked("selList"))
        Assert.Equal("Data updated", page.Text("lbResponseText"))
        Assert.True(CDate(Db.Scalar(updateDateSql)).Year > 2020)

        page.Fill("selList", "3")
        Browser.Click(page, "btnUpdate")
        Assert.Equal("3", Db.Column(linksSql))
        page = Browser.Open(path)
        Assert.Equal({"3"}, page.Ticked("selList"))

        page.Fill("selList")
        Browser.Click(page, "btnUpdate")
        Assert.Equal("", Db.Column(linksSql))
    End Sub

    ' What a page shows for a date such as 31 February, and for a number that is not one.
    Protected Const NotADate = "Year, Month, and Day parameters describe an un-representable DateTime."

    Protected Shared Function NotAnInteger(text As String) As String
        Return $"Conversion from string ""{text}"" to type 'Integer' is not valid."
    End Function

    ' Two shops (11 and 12), each with a product group of two departments holding products;
    ' product 1003 is deleted. Shop 11: group 21 (depts 31, 32), products 1001-1003 in 31, 1004 in 32.
    ' Shop 12: group 22 (dept 33), product 1005.
    Protected Shared Sub AddShopsAndProducts()
        Db.Exec("INSERT INTO productlevel(ProductLevelID,ProductLevelCode,ProductLevelName,IsShop,MasterShop) VALUES (11,'S11','North',1,1),(12,'S12','South',1,1)")
        Db.Exec("INSERT INTO productgroup VALUES (21,'G21','Drinks',11,0),(22,'G22','Food',12,0)")
        Db.Exec("INSERT INTO productdept VALUES (31,'D31','Coffee',21,0),(32,'D32','Tea',21,0),(33,'D33','Rice',22,0)")
        Db.Exec("INSERT INTO products VALUES (1001,'P1001','Latte',31,0),(1002,'P1002','Mocha',31,0),(1003,'P1003','Old',31,1),(1004,'P1004','Green tea',32,0),(1005,'P1005','Fried rice',33,0)")
    End Sub
End Class
