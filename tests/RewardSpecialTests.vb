Imports AngleSharp.Dom
Imports AngleSharp.Html.Dom
Imports Xunit

Public Class RewardSpecialTests
    Inherits PageTest

    ''' <summary>
    ''' The base constructor empties the tables before this line runs. So each test starts with only
    ''' setting 5, dated 2020, and Stamped can tell whether a save has restamped it.
    ''' </summary>
    Public Sub New()
        Db.Exec("INSERT INTO rewardpointsetting(RewardSettingID,RewardName,UpdateDate) VALUES (5,'Gold','2020-01-01')")
    End Sub

    ''' <summary>
    ''' True once setting 5's UpdateDate has moved past 2020, the year it was seeded with.
    ''' </summary>
    Private Function Stamped() As Boolean
        Return CDate(Db.Scalar("SELECT UpdateDate FROM rewardpointsetting WHERE RewardSettingID=5")).Year > 2020
    End Function

    <Fact>
    Public Sub AddsASpecialDayRangeAndABirthdaySettingAndListsBoth()
        Dim page = Browser.Open("Reward/RewardSpecial.aspx?op=0&rewardid=5&baseon=1")
        page.FillDate("date_startdate", #2027-04-13#)
        page.FillDate("date_enddate", #2027-04-15#)
        page.Fill("txtPriceForSpecialDay", "100")
        page.Fill("txtPointForSpecialDay", "5")
        page = Browser.Click(page, "btnSave")
        Assert.True(Stamped())

        ' Ticking the radio alone changes nothing on the server, so the page is posted back as its
        ' AutoPostBack would do. The next two asserts read the enabled and disabled fields that
        ' the server sends back.
        page.Fill("SpecialDay", "rdoSpecialDay2")
        page = Browser.PostBack(page, "rdoSpecialDay2")
        Assert.False(page.QuerySelector(Of IHtmlInputElement)("#txtBefore").IsDisabled)
        Assert.True(page.QuerySelector(Of IHtmlInputElement)("#txtPriceForSpecialDay").IsDisabled)
        page.Fill("rdoIsInMonthOfBirthDay", "1")
        page.Fill("txtBefore", "3")
        page.Fill("txtAfter", "4")
        page.Fill("txtPrice", "50")
        page.Fill("txtPoint", "2")
        page = Browser.Click(page, "btnSave")

        ' CONCAT_WS joins each row into one comparable string, and IFNULL writes '-' for a missing
        ' date. The expected values show prices and points coming back with two decimals, for
        ' example 100 as 100.00.
        Const Columns = "SELECT CONCAT_WS(',',ForMemberBirthday,IFNULL(FromDate,'-'),IFNULL(ToDate,'-'),IsInMonthOfBirthDay,DayBeforeBirthDay,DayAfterBirthDay,CalculatePrice,PerPoint) FROM rewardpointspecialdaysetting WHERE SpecialSettingID="
        Assert.Equal("0,2027-04-13,2027-04-15,0,0,0,100.00,5.00", Db.Column(Columns & "1"))
        Assert.Equal("1,-,-,1,3,4,50.00,2.00", Db.Column(Columns & "2"))
        Assert.Contains("Special days/public holidays", page.ListText())
        Assert.Contains("Birthday period", page.ListText())
        Assert.Contains("In the month", page.ListText())
    End Sub

    <Fact>
    Public Sub EditLoadsOneAndUpdateChangesItThenDeleteRemovesOne()
        ' Row 2 has no dates, its month flag set and 3 days before, and it is the row opened for
        ' editing. So the form must show exactly those stored values.
        Db.Exec("INSERT INTO rewardpointspecialdaysetting VALUES (5,1,'2027-04-13','2027-04-15',0,0,0,0,100,5),(5,2,NULL,NULL,1,3,4,1,50,2)")
        Dim page = Browser.Open("Reward/RewardSpecial.aspx?op=1&rewardid=5&specialrewardid=2")
        Assert.Equal({"1"}, page.Ticked("rdoIsInMonthOfBirthDay"))
        Assert.Equal("3", page.QuerySelector(Of IHtmlInputElement)("#txtBefore").Value)
        page.Fill("rdoIsInMonthOfBirthDay", "0")
        page.Fill("txtAfter", "9")
        page = Browser.Click(page, "btnUpdate")

        Assert.Equal("0 9", Db.Column("SELECT CONCAT(IsInMonthOfBirthDay,' ',DayAfterBirthDay) FROM rewardpointspecialdaysetting WHERE SpecialSettingID=2"))
        Assert.True(Stamped())
        ' Deleting row 1 through the list's link must leave only row 2. Its 13 April date, in the
        ' list's own format, must drop from the table.
        page = Browser.FollowLink(page, "op=2&rewardid=5&specialrewardid=1")
        Assert.Equal("2", Db.Column("SELECT SpecialSettingID FROM rewardpointspecialdaysetting"))
        Assert.DoesNotContain("13 /04/ 2027", page.ListText())
    End Sub

    <Fact>
    Public Sub NonNumericPriceGivesItsMessageAndSavesNothing()
        Dim page = Browser.Open("Reward/RewardSpecial.aspx?op=0&rewardid=5")
        page.Fill("txtPriceForSpecialDay", "ten")
        page.Fill("txtPointForSpecialDay", "5")
        page = Browser.Click(page, "btnSave")
        ' The first save fails on the price text with the page's own message. Fixing the price
        ' then reaches the date check, where 31 February fails when the date is built.
        Assert.Equal("Check the price or number of items again", page.Text("lbRewardTypeValidateForSpecialDay"))

        page.Fill("txtPriceForSpecialDay", "10")
        page.Fill("date_startdate_Day", "31")
        page.Fill("date_startdate_Month", "2")
        Assert.Equal(NotADate, Browser.Click(page, "btnSave").Text("ErrorMessage"))
        ' Neither failed save may leave a row behind.
        Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM rewardpointspecialdaysetting")))
    End Sub
End Class
