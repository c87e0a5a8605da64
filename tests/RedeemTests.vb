Imports AngleSharp.Dom
Imports AngleSharp.Html.Dom
Imports Xunit

' D1, D2 and D4: the redeem offers' list, edit page and shops.
Public Class RedeemTests
    Inherits PageTest

    Public Sub New()
        ' Two voucher types; 9 has 1 in its last column, and the form for a new coupon offer does
        ' not list it.
        Db.Exec("INSERT INTO voucherdetail VALUES (8,'Free coffee','FC',4,2,1,0),(9,'Old voucher','OV',4,2,1,1)")
    End Sub

    <Fact>
    Public Sub ListShowsTheOffersWithTheirDetailThenSwitchesOneOffAndDeletesOne()
        ' Offers of types 1, 2 and 3 plus a deleted one, all stamped 2020 so that later updates
        ' show in UpdateDate.
        Db.Exec("INSERT INTO redeempointsetting(RedeemID,RedeemTypeID,RedeemName,RedeemPoint,PerPaymentAmount,CouponVoucherTypeID,Deleted,UpdateDate) VALUES " &
                "(1,1,'Mug',100,0,0,0,'2020-01-01'),(2,2,'Coffee',50,0,8,0,'2020-01-01'),(3,3,'Cash back',80,1250,0,0,'2020-01-01'),(4,1,'Gone',1,0,0,1,'2020-01-01')")
        Dim page = Browser.Open("Redeem/RedeemManagement.aspx")
        ' The list names type 2 Coupon with its voucher, shows 1250 as 1,250.00, hides the deleted
        ' offer and links each offer to its products page.
        Dim list = page.ListText()
        Assert.Contains("Mug", list)
        Assert.Contains("Coupon", list)
        Assert.Contains("Free coffee", list)
        Assert.Contains("1,250.00", list)
        Assert.DoesNotContain("Gone", list)
        Assert.True(page.HasLink("RedeemAddProducts.aspx?RedeemId=1"))

        ' status=0 switches offer 1 off, after which its link carries status=1 to switch it back
        ' on.
        page = Browser.FollowLink(page, "op=1&status=0&RedeemId=1")
        Assert.True(page.HasLink("op=1&status=1&RedeemId=1"))
        ' Deleting offer 3 only marks its row.
        page = Browser.FollowLink(page, "op=2&RedeemId=3")
        Assert.DoesNotContain("Cash back", page.ListText())
        ' Activated then Deleted, for each offer: 1 switched off, 2 untouched, 3 deleted while
        ' still active, 4 deleted from the start.
        Assert.Equal("00,10,11,11", Db.Column("SELECT CONCAT(Activated,Deleted) FROM redeempointsetting ORDER BY RedeemID"))
        ' Only the two offers that were changed get a new stamp.
        Assert.Equal("1,3", Db.Column("SELECT RedeemID FROM redeempointsetting WHERE UpdateDate > '2021-01-01' ORDER BY 1"))

        ' A RedeemId that is not an integer gives the NotAnInteger message and changes nothing.
        Assert.Equal(NotAnInteger("x"), Browser.Open("Redeem/RedeemManagement.aspx?op=2&RedeemId=x").Text("lbResultText"))
    End Sub

    ''' <summary>
    ''' Type 1 needs no postback; other types post back first, so the form redraws its rows before
    ''' the name, start date and points are filled.
    ''' </summary>
    Private Function OpenNewForm(name As String, type As String) As IDocument
        Dim page = Browser.Open("Redeem/RedeemEdit.aspx")
        If type <> "1" Then
            page.Fill("ddlRedeemType", type)
            page = Browser.PostBack(page, "ddlRedeemType")
        End If
        page.Fill("txtRewardName", name)
        page.FillDate("date_startdate", #2027-03-01#)
        page.Fill("txtPoint", "100")
        Return page
    End Function

    <Fact>
    Public Sub CreatesAnOfferOfEachType()
        Dim page = OpenNewForm("Mug", "1")
        page.FillDate("date_enddate", #2027-06-30#)
        Browser.Click(page, "btnSave")

        page = OpenNewForm("Coffee", "2")
        ' Type 2 shows the coupon row, which offers an empty choice and then Free coffee only.
        Assert.Equal("", page.GetElementById("RowCoupon").GetAttribute("style"))
        Assert.Equal({"", "Free coffee"}, page.QuerySelectorAll("#ddlCouponVoucher option").Select(Function(o) o.TextContent))
        page.Fill("ddlCouponVoucher", "8")
        Browser.Click(page, "btnSave")

        page = OpenNewForm("Cash back", "3")
        ' Type 3 hides the coupon row and takes an amount instead.
        Assert.Equal("display:none;", page.GetElementById("RowCoupon").GetAttribute("style"))
        page.Fill("txtPrice", "250")
        page = Browser.Click(page, "btnSave")

        ' Expected rows: the mug keeps its end date and the others have none; the amount stays
        ' 0.00 and the voucher 0 where the type does not use them.
        Assert.Equal("1 Mug 2027-03-01 2027-06-30 100 0.00 0,2 Coffee 2027-03-01 - 100 0.00 8,3 Cash back 2027-03-01 - 100 250.00 0",
                     Db.Column("SELECT CONCAT_WS(' ',RedeemTypeID,RedeemName,RedeemFromDate,IFNULL(RedeemToDate,'-'),RedeemPoint,PerPaymentAmount,CouponVoucherTypeID) FROM redeempointsetting ORDER BY RedeemID"))
        Assert.Contains("Free coffee", page.ListText())
        ' Reopening the coupon offer selects voucher 8 again.
        Assert.Equal("8", Browser.Open("Redeem/RedeemEdit.aspx?op=1&RedeemId=2").QuerySelector(Of IHtmlSelectElement)("#ddlCouponVoucher").Value)
    End Sub

    <Fact>
    Public Sub EditLoadsAnOfferAndUpdateChangesIt()
        Db.Exec("INSERT INTO redeempointsetting(RedeemID,RedeemTypeID,RedeemName,RedeemFromDate,RedeemToDate,RedeemPoint,PerPaymentAmount) VALUES (4,3,'Cash back','2027-03-01','2027-04-30',80,1250)")
        Dim page = Browser.Open("Redeem/RedeemEdit.aspx?op=1&RedeemId=4")
        ' 1250 loads as 1,250.00, and the end date 2027-04-30 sets the day select to 30.
        Assert.Equal("1,250.00", page.QuerySelector(Of IHtmlInputElement)("#txtPrice").Value)
        Assert.Equal("30", page.QuerySelector(Of IHtmlSelectElement)("#date_enddate_Day").Value)
        page.Fill("txtRewardName", "Cash back 2")
        page.Fill("txtPoint", "90")
        page.Fill("txtPrice", "300")
        ' Clearing the end date stores NULL, which the query shows as -.
        page.FillDate("date_enddate", Nothing)
        Browser.Click(page, "btnUpdate")

        Assert.Equal("3 Cash back 2 - 90 300.00", Db.Column("SELECT CONCAT_WS(' ',RedeemTypeID,RedeemName,IFNULL(RedeemToDate,'-'),RedeemPoint,PerPaymentAmount) FROM redeempointsetting"))

        ' A coupon offer whose voucher type was deleted since still opens for an update that keeps it.
        Db.Exec("INSERT INTO redeempointsetting(RedeemID,RedeemTypeID,RedeemName,RedeemFromDate,CouponVoucherTypeID) VALUES (6,2,'Old coffee','2027-03-01',9)")
        page = Browser.Open("Redeem/RedeemEdit.aspx?op=1&RedeemId=6")
        ' Voucher 9 is selected although the form for a new offer leaves it out.
        Assert.Equal("9", page.QuerySelector(Of IHtmlSelectElement)("#ddlCouponVoucher").Value)
        Browser.Click(page, "btnUpdate")
        Assert.Equal("9", Db.Column("SELECT CouponVoucherTypeID FROM redeempointsetting WHERE RedeemID=6"))
    End Sub

    <Fact>
    Public Sub EachCheckWritesItsMessageAndSavesNothing()
        ' Each form is valid but for one field, and each failing save writes to its own message
        ' label.
        Dim page = OpenNewForm("No start", "1")
        page.FillDate("date_startdate", Nothing)
        Assert.Equal("Check the date format.", Browser.Click(page, "btnSave").Text("validate_startdate"))

        page = OpenNewForm("Bad point", "1")
        page.Fill("txtPoint", "many")
        Assert.Equal("Check the points again", Browser.Click(page, "btnSave").Text("lbPointValidate"))

        page = OpenNewForm("Bad amount", "3")
        page.Fill("txtPrice", "lots")
        Assert.Equal("Check the price again", Browser.Click(page, "btnSave").Text("lbforPrice"))

        page = OpenNewForm("No coupon", "2")
        ' A coupon offer saved with the empty choice fails the coupon check.
        Assert.Equal("Check the coupon chosen again", Browser.Click(page, "btnSave").Text("lbCouponValidate"))

        ' None of the failed saves left a row.
        Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM redeempointsetting")))
    End Sub

    <Fact>
    Public Sub ApplyToShopSavesTheTickedShops()
        Db.Exec("INSERT INTO redeempointsetting(RedeemID,RedeemTypeID,RedeemName,UpdateDate) VALUES (5,1,'Mug','2020-01-01')")
        Db.Exec("INSERT INTO productlevel(ProductLevelID,ProductLevelCode,ProductLevelName) VALUES (1,'S1','North'),(2,'S2','South'),(3,'S3','East')")
        ' The shops page for offer 5 shows its header and the Save and Done buttons, in that
        ' order.
        Dim page = Browser.Open("Redeem/RedeemApplyToShop.aspx?op=0&RedeemId=5")
        Assert.Equal("Shops taking part", page.Text("lblHeader"))
        Assert.Equal({"Save", "Done"}, page.QuerySelectorAll("input[type=submit]").Select(Function(b) b.GetAttribute("value")))
        Assert.Equal(NotAnInteger("x"), Browser.Open("Redeem/RedeemApplyToShop.aspx?op=0&RedeemId=x").Text("lbResponseText"))
        ' The shared helper gets the page, the query of saved shops for offer 5 and the query of
        ' the offer's stamp.
        TickSaveAndReplace("Redeem/RedeemApplyToShop.aspx?op=0&RedeemId=5", "SELECT ShopID FROM redeempointshoplink WHERE RedeemID=5 ORDER BY 1",
                           "SELECT UpdateDate FROM redeempointsetting")
    End Sub
End Class
