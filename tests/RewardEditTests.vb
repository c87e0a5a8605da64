Imports AngleSharp.Dom
Imports AngleSharp.Html.Dom
Imports Xunit

''' <summary>
''' Creating, editing and checking a reward setting through its edit page.
''' </summary>
Public Class RewardEditTests
    Inherits PageTest

    Public Sub New()
        ' Four pay types; Gift has 1 in its third column and is not offered among the ticks.
        Db.Exec("INSERT INTO paytype VALUES (1,'Cash',0,0),(2,'Card',0,0),(3,'Coupon',0,0),(4,'Gift',1,0)")
    End Sub

    ''' <summary>
    ''' Fills a valid new setting running from 5 January to 31 December 2027; bases other than 1
    ''' post back so the page redraws before the save.
    ''' </summary>
    Private Function OpenNewForm(name As String, baseOn As String) As IDocument
        Dim page = Browser.Open("Reward/RewardEdit.aspx")
        page.Fill("txtRewardName", name)
        page.FillDate("date_startdate", #2027-01-05#)
        page.FillDate("date_enddate", #2027-12-31#)
        page.Fill("txtPrice", "100")
        page.Fill("txtPoint", "2")
        page.Fill("txtStartCalculate", "50")
        If baseOn <> "1" Then
            page.Fill("ddlRewardPointBaseOn", baseOn)
            page = Browser.PostBack(page, "ddlRewardPointBaseOn")
        End If
        Return page
    End Function

    <Fact>
    Public Sub CreatesASettingWithTheValuesTyped()
        Dim page = OpenNewForm("Gold", "1")
        ' Sets rounding, service charge and activation to 0 and bonus products to 1, and the
        ' stored flags must match these choices.
        page.Fill("ddlRounding", "0")
        page.Fill("rdoServiceCharge", "0")
        page.Fill("rdoBonusProduct", "1")
        page.Fill("rdoActivate", "0")
        page.Fill("txtRemark", "Members only")
        page = Browser.Click(page, "btnSave")

        Assert.Contains("Gold", page.ListText())
        ' Single fails unless exactly one setting was saved.
        Dim row = Db.Rows("SELECT * FROM rewardpointsetting").Rows.Cast(Of DataRow).Single()
        Assert.Equal("Gold", CStr(row("RewardName")))
        Assert.Equal(#2027-01-05#, CDate(row("StartPointTime")))
        Assert.Equal(#2027-12-31#, CDate(row("EndPointTime")))
        ' Numeric columns are compared as Decimal: basis 1, price 100, 2 points and a starting
        ' amount of 50.
        Assert.Equal({1D, 100D, 2D, 50D}, {CDec(row("PointBaseOn")), CDec(row("CalculatePrice")), CDec(row("PerPoint")), CDec(row("StartPriceForCalculatePoint"))})
        Assert.Equal({0, 0, 1, 0}, {CInt(row("IsPointRoundingUp")), CInt(row("CalculateIncludeServiceCharge")), CInt(row("CalculateIncludeBonusProduct")), CInt(row("Activated"))})
        Assert.Equal("Members only", CStr(row("Description")))
    End Sub

    <Fact>
    Public Sub PaymentTypeBasisShowsItsRowAndSavesTheTickedPayTypes()
        ' Basis 3 (by payment type) shows row1, hides row2 and lists only the three pay types that
        ' are not marked.
        Dim page = OpenNewForm("Card points", "3")
        Assert.Equal("", page.GetElementById("row1").GetAttribute("style"))
        Assert.Equal("display:none;", page.GetElementById("row2").GetAttribute("style"))
        Assert.Equal({"Cash", "Card", "Coupon"}, page.QuerySelectorAll("#cbkPaytype label").Select(Function(l) l.TextContent))
        ' Each checkbox is named by its index and carries the pay type id, so ticking the first
        ' and third saves 1 and 3.
        page.Fill("cbkPaytype$0", "1")
        page.Fill("cbkPaytype$2", "3")
        Browser.Click(page, "btnSave")

        Assert.Equal(3, CInt(Db.Scalar("SELECT PointBaseOn FROM rewardpointsetting")))
        Assert.Equal("1,3", Db.Column("SELECT PayTypeID FROM rewardpointpaymentsetting ORDER BY PayTypeID"))
    End Sub

    <Fact>
    Public Sub EditLoadsASettingAndUpdateChangesItAndReplacesItsPayTypes()
        ' Setting 7 works by payment type, with pay types 1 and 2 and a start of 3 February 2027.
        Db.Exec("INSERT INTO rewardpointsetting(RewardSettingID,RewardName,StartPointTime,PointBaseOn,CalculatePrice,PerPoint,Activated,IsPointRoundingUp) VALUES (7,'Old','2027-02-03',3,1250,1,1,1)")
        Db.Exec("INSERT INTO rewardpointpaymentsetting VALUES (7,1),(7,2)")
        Dim page = Browser.Open("Reward/RewardEdit.aspx?op=1&rewardid=7")
        Assert.Equal("Old", page.QuerySelector(Of IHtmlInputElement)("#txtRewardName").Value)
        ' The price loads grouped with two decimals, the ticks match the saved pay types and only
        ' btnUpdate is offered.
        Assert.Equal("1,250.00", page.QuerySelector(Of IHtmlInputElement)("#txtPrice").Value)
        Assert.Equal({"1", "2"}, page.Ticked("cbkPaytype$0").Concat(page.Ticked("cbkPaytype$1")))
        Assert.Equal("3", page.QuerySelector(Of IHtmlSelectElement)("#date_startdate_Day").Value)
        Assert.Null(page.QuerySelector("[name='btnSave']"))

        page.Fill("txtRewardName", "New")
        page.Fill("txtPrice", "200")
        ' Unticking 1 and 2 and ticking 3 replaces the pay type rows instead of adding to them.
        page.Fill("cbkPaytype$0", "")
        page.Fill("cbkPaytype$1", "")
        page.Fill("cbkPaytype$2", "3")
        Browser.Click(page, "btnUpdate")

        Assert.Equal("New 200.00", Db.Column("SELECT CONCAT(RewardName,' ',CalculatePrice) FROM rewardpointsetting"))
        Assert.Equal("3", Db.Column("SELECT PayTypeID FROM rewardpointpaymentsetting WHERE RewardSettingID=7"))

        ' A price that the column cannot hold is not saved, and the page says so.
        page = Browser.Open("Reward/RewardEdit.aspx?op=1&rewardid=7")
        page.Fill("txtPrice", "100000000000000000000")
        Assert.Equal("The data could not be saved", Browser.Click(page, "btnUpdate").Text("ErrorMessage"))
        Assert.Equal("New 200.00", Db.Column("SELECT CONCAT(RewardName,' ',CalculatePrice) FROM rewardpointsetting"))

        ' A rewardid that is not an integer gives the NotAnInteger message.
        Assert.Equal(NotAnInteger("x"), Browser.Open("Reward/RewardEdit.aspx?op=1&rewardid=x").Text("ErrorMessage"))
    End Sub

    <Fact>
    Public Sub EachCheckWritesItsMessageAndSavesNothing()
        ' Each form is valid but for one field, and the message lands in that field's label.
        Dim page = OpenNewForm("Bad price", "1")
        page.Fill("txtPrice", "abc")
        page = Browser.Click(page, "btnSave")
        Assert.Equal("Check the price or number of items again", page.Text("lbRewardTypeValidate"))

        page = OpenNewForm("No start date", "1")
        page.FillDate("date_startdate", Nothing)
        page = Browser.Click(page, "btnSave")
        Assert.Equal("Check format date.", page.Text("validate_startdate"))

        ' Basis 3 with no pay type ticked fails.
        page = OpenNewForm("No pay type", "3")
        page = Browser.Click(page, "btnSave")
        Assert.Equal("Check the payment types chosen again", page.Text("lbForPaytypeValidate"))

        ' Day 31 of February 2027 is no real date.
        page = OpenNewForm("31 February", "1")
        page.Fill("date_startdate_Day", "31")
        page.Fill("date_startdate_Month", "2")
        Assert.Equal(NotADate, Browser.Click(page, "btnSave").Text("ErrorMessage"))

        page = OpenNewForm("Too dear", "1")
        page.Fill("txtPrice", "100000000000000000000")
        Assert.Equal("The data could not be saved", Browser.Click(page, "btnSave").Text("ErrorMessage"))

        ' None of the failed saves wrote a setting.
        Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM rewardpointsetting")))
    End Sub
End Class
