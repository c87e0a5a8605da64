Imports AngleSharp.Dom
Imports AngleSharp.Html.Dom
Imports Xunit

' P1 and P2: the prepaid products' list and edit page.
Public Class PrepaidTests
    Inherits PageTest

    ''' <summary>
    ''' Shops and products, plus one programpropertyvalue row, are added before every test.
    ''' </summary>
    Public Sub New()
        AddShopsAndProducts()
        Db.Exec("INSERT INTO programpropertyvalue VALUES (1,120,1)")
    End Sub

    <Fact>
    Public Sub ListShowsEachSystemTypesProductsWithAmountAndExpiryThenDeletesOne()
        Db.Exec("INSERT INTO linkothersystemfeature VALUES (2,1)")
        ' Four settings: 1001 without expiry, 1002 with a fixed date, 1004 expiring 30 days after
        ' creation, and 1005 of system type 1; -1 in ExpireDateAfterCreate means no day count.
        Db.Exec("INSERT INTO productprepaidsetting(ProductPrepaidID,AddPrepaidAmount,ExpireDate,ExpireDateAfterCreate,ForSystemType) VALUES " &
                "(1001,500,NULL,-1,0),(1002,1000,'2027-05-31',-1,0),(1004,300,NULL,30,0),(1005,2000,NULL,-1,1)")
        Dim page = Browser.Open("Prepaid/PrepaidManagement.aspx")
        Assert.Equal("Prepaid product setting", page.Text("lblHeader"))
        Assert.Equal("Expiry date", page.Text("lblExpireDate"))
        ' Joins the second to fourth cells of each row with |; rows without td cells give an empty
        ' string and are dropped.
        Dim rows = page.QuerySelectorAll("tr").Select(Function(r) String.Join("|", r.QuerySelectorAll("td").Skip(1).Take(3).Select(Function(c) c.TextContent))).Where(Function(r) r <> "").ToArray()
        ' Amounts show two decimals with grouping, so 1000 reads 1,000.00; 1005 is missing because
        ' the first list shows system type 0 only.
        Assert.Equal({"P1001 - Latte|500.00|-", "P1002 - Mocha|1,000.00|31 May 2027", "P1004 - Green tea|300.00|after creation 30 days"}, rows)

        ' Choosing type 1 posts the list back: type 1's products replace type 0's, the expiry
        ' column goes and the add link carries the chosen type.
        page.Fill("cboPrepaidSystemType", "1")
        page = Browser.PostBack(page, "cboPrepaidSystemType")
        Assert.Contains("Fried rice", page.ListText())
        Assert.DoesNotContain("Latte", page.ListText())
        Assert.Null(page.GetElementById("thExpireDate"))
        Assert.Contains("PrepaidEdit.aspx?SystemType=1", page.GetElementById("aLink").GetAttribute("href"))

        ' Deleting 1005 through its link removes the row itself, so the table keeps only the other
        ' three.
        page = Browser.FollowLink(page, "op=2&ProductPrepaidID=1005")
        Assert.Equal("1001,1002,1004", Db.Column("SELECT ProductPrepaidID FROM productprepaidsetting ORDER BY 1"))

        ' The system type that has no products left shows no rows.
        page.Fill("cboPrepaidSystemType", "1")
        Assert.DoesNotContain("Latte", Browser.PostBack(page, "cboPrepaidSystemType").ListText())
    End Sub

    <Fact>
    Public Sub ListShowsANameWithQuoteAndMarkupAsWrittenAndInItsDeleteQuestion()
        ' The doubled quote stores a single one, and the name also holds markup.
        Db.Exec("INSERT INTO products VALUES (1006,'P1006','Kid''s cup <L>',31,0)")
        Db.Exec("INSERT INTO productprepaidsetting(ProductPrepaidID,AddPrepaidAmount) VALUES (1006,100)")
        Dim page = Browser.Open("Prepaid/PrepaidManagement.aspx")
        ' The list shows the name as text, not as markup.
        Assert.Contains("P1006 - Kid's cup <L>", page.ListText())
        Assert.Contains(": Kid\u0027s cup \u003cL\u003e?')", page.FindLink("op=2&ProductPrepaidID=1006").GetAttribute("onClick"))
    End Sub

    ''' <summary>
    ''' Opens an empty add form for system type 0 and fills the code, the amount and the Expire
    ''' radio choice; the caller fills any date or day count.
    ''' </summary>
    Private Function AddForm(code As String, amount As String, expire As String) As IDocument
        Dim page = Browser.Open("Prepaid/PrepaidEdit.aspx?SystemType=0")
        page.Fill("txtPrepaidProductCode", code)
        page.Fill("txtPrepaidAmount", amount)
        page.Fill("Expire", expire)
        Return page
    End Function

    <Fact>
    Public Sub AddsProductsWithEachKindOfExpiry()
        ' Three saves, one for each expiry choice; only the last page is kept, which shows the
        ' list again.
        Browser.Click(AddForm("P1001", "500", "optNoExpire"), "btnSave")
        Dim page = AddForm("P1002", "1000", "optExpireDate")
        page.FillDate("date_enddate", #2027-05-31#)
        Browser.Click(page, "btnSave")
        page = AddForm("P1004", "300", "optExpireAfter")
        page.Fill("txtExpireAfterDay", "30")
        page = Browser.Click(page, "btnSave")

        Assert.Contains("Green tea", page.ListText())
        ' Expected rows: 1001 with no date and -1 days, 1002 dated 2027-05-31, and 1004 with 30
        ' days, all of system type 0.
        Assert.Equal("1001 500.00 - -1 0,1002 1000.00 2027-05-31 -1 0,1004 300.00 - 30 0",
                     Db.Column("SELECT CONCAT_WS(' ',ProductPrepaidID,AddPrepaidAmount,IFNULL(ExpireDate,'-'),ExpireDateAfterCreate,ForSystemType) FROM productprepaidsetting WHERE UpdateDate IS NOT NULL ORDER BY 1"))
    End Sub

    <Fact>
    Public Sub EditLoadsOneAndUpdateChangesItsAmountAndExpiry()
        Db.Exec("INSERT INTO productprepaidsetting(ProductPrepaidID,AddPrepaidAmount,ExpireDate,ExpireDateAfterCreate) VALUES (1002,1000,'2027-05-31',-1)")
        ' op=1 loads 1002 with its code, its name and the fixed-date radio, and its date
        ' 2027-05-31 sets the day select to 31.
        Dim page = Browser.Open("Prepaid/PrepaidEdit.aspx?op=1&ProductPrepaidID=1002&SystemType=0")
        Assert.Equal("P1002", page.QuerySelector(Of IHtmlInputElement)("#txtPrepaidProductCode").Value)
        Assert.Equal("Mocha", page.QuerySelector(Of IHtmlInputElement)("#txtPrepaidProductName").Value)
        Assert.Equal({"optExpireDate"}, page.Ticked("Expire"))
        Assert.Equal("31", page.QuerySelector(Of IHtmlSelectElement)("#date_enddate_Day").Value)
        ' An amount typed with grouping and decimals is accepted; switching to a day count sets
        ' ExpireDate to NULL and stores 7.
        page.Fill("txtPrepaidAmount", "1,500.00")
        page.Fill("Expire", "optExpireAfter")
        page.Fill("txtExpireAfterDay", "7")
        Browser.Click(page, "btnUpdate")

        Assert.Equal("1500.00 - 7", Db.Column("SELECT CONCAT_WS(' ',AddPrepaidAmount,IFNULL(ExpireDate,'-'),ExpireDateAfterCreate) FROM productprepaidsetting"))

        ' An amount that the column cannot hold is not saved, and the page says so.
        page = Browser.Open("Prepaid/PrepaidEdit.aspx?op=1&ProductPrepaidID=1002&SystemType=0")
        page.Fill("txtPrepaidAmount", "100000000000000000000")
        Assert.Equal("The data could not be saved", Browser.Click(page, "btnUpdate").Text("ErrorMessage"))
        Assert.Equal("1500.00", Db.Column("SELECT AddPrepaidAmount FROM productprepaidsetting"))
    End Sub

    <Fact>
    Public Sub EachCheckWritesItsMessageAndSavesNothing()
        ' 1004 is already prepaid, so the duplicate check has something to find.
        Db.Exec("INSERT INTO productprepaidsetting(ProductPrepaidID,AddPrepaidAmount) VALUES (1004,300)")
        ' A code of spaces counts as empty; each later line fails one check while the rest of its
        ' form stays valid.
        Assert.Equal("Please enter the product code", Browser.Click(AddForm("  ", "500", "optNoExpire"), "btnSave").Text("lblPrepaidProductValidate"))
        Assert.Equal("No product has this code", Browser.Click(AddForm("P9999", "500", "optNoExpire"), "btnSave").Text("lblPrepaidProductValidate"))
        Assert.Equal("This product is already a prepaid product", Browser.Click(AddForm("P1004", "500", "optNoExpire"), "btnSave").Text("lblPrepaidProductValidate"))
        Assert.Equal("Please set the Prepaid Amount", Browser.Click(AddForm("P1001", "five", "optNoExpire"), "btnSave").Text("lblPrepaidAmountValidate"))
        Assert.Equal("Please set the number of days to expiry", Browser.Click(AddForm("P1001", "500", "optExpireAfter"), "btnSave").Text("lblExpireAfterDayValidate"))
        Assert.Equal("Please set the expiry date", Browser.Click(AddForm("P1001", "500", "optExpireDate"), "btnSave").Text("lblExpireDateValidate"))
        ' Day 31 of February 2027 passes the empty-date check but is no real date.
        Dim page = AddForm("P1001", "500", "optExpireDate")
        page.Fill("date_enddate_Day", "31")
        page.Fill("date_enddate_Month", "2")
        page.Fill("date_enddate_Year", "2027")
        Assert.Equal(NotADate, Browser.Click(page, "btnSave").Text("ErrorMessage"))
        Assert.Equal("The data could not be saved", Browser.Click(AddForm("P1001", "100000000000000000000", "optNoExpire"), "btnSave").Text("ErrorMessage"))
        ' Only the seeded 1004 remains, so none of the failed saves wrote a row.
        Assert.Equal("1004", Db.Column("SELECT ProductPrepaidID FROM productprepaidsetting"))
    End Sub
End Class
