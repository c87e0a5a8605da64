Imports Xunit

' R6 and D3: the products of a reward or a redeem offer, saved through the group, department
' and product views of one shop.
Public MustInherit Class AddProductsTests
    Inherits PageTest

    ''' <summary>
    ''' Address of the page under test, carrying the setting's id 5 in its query string.
    ''' </summary>
    Protected MustOverride ReadOnly Property PagePath As String
    ''' <summary>
    ''' Query for the product ids saved for setting 5, in order; the tests compare them as one
    ''' comma-joined string such as 1001,1002,1004.
    ''' </summary>
    Protected MustOverride ReadOnly Property ProductsOfSetting As String

    ''' <summary>
    ''' xUnit builds a new instance for each test, so the shops and products are added again before
    ''' every test.
    ''' </summary>
    Public Sub New()
        AddShopsAndProducts()
    End Sub

    <Fact>
    Public Sub SavesTheProductsOfTheTickedGroupDepartmentOrProduct()
        ' Group view first: ticking group 21 saves every product under it, here 1001, 1002 and
        ' 1004, and the page comes back with 21 ticked.
        Dim page = Browser.Open(PagePath)
        Assert.Contains("Drinks", page.ListText())
        page.Fill("selList", "21")
        page = Browser.Click(page, "btnUpdate")
        Assert.Equal("1001,1002,1004", Db.Column(ProductsOfSetting))
        Assert.Equal({"21"}, page.Ticked("selList"))
        Assert.Equal("Data updated.", page.Text("lbResponseText"))

        ' The op=1 link shows departments; 31 and 32 both come ticked because the saved products
        ' fall under both, and ticking only 32 narrows the saved set to 1004.
        page = Browser.FollowLink(page, "op=1&")
        Assert.Equal({"31", "32"}, page.Ticked("selList"))
        page.Fill("selList", "32")
        page = Browser.Click(page, "btnUpdate")
        Assert.Equal("1004", Db.Column(ProductsOfSetting))

        ' The op=2 link lists single products and leaves Old out; after ticking 1002 the saved set
        ' is 1002 and 1004, though only 1002 shows ticked.
        page = Browser.FollowLink(page, "op=2&")
        Assert.DoesNotContain("Old", page.ListText())
        page.Fill("selList", "1002")
        page = Browser.Click(page, "btnUpdate")
        Assert.Equal("1002,1004", Db.Column(ProductsOfSetting))
        Assert.Equal({"1002"}, page.Ticked("selList"))

        ' Saving the group view again keeps the group that is only partly chosen as it is.
        page = Browser.Open(PagePath)
        Assert.Equal({"21"}, page.Ticked("selList"))
        Browser.Click(page, "btnUpdate")
        Assert.Equal("1002,1004", Db.Column(ProductsOfSetting))
    End Sub

    <Fact>
    Public Sub DeleteLinkRemovesOnlyTheTickedOnes()
        ' Saves group 21, then ticks department 31 and posts back the delete link: only the
        ' products under 31 go, which leaves 1004 from department 32.
        Dim page = Browser.Open(PagePath)
        page.Fill("selList", "21")
        page = Browser.FollowLink(Browser.Click(page, "btnUpdate"), "op=1&")
        page.Fill("selList", "31")
        page = Browser.PostBack(page, "LbtnDeleteProd")
        Assert.Equal("1004", Db.Column(ProductsOfSetting))
        Assert.Equal("Products deleted", page.Text("lbResponseText"))
    End Sub
End Class

Public Class RewardAddProductsTests
    Inherits AddProductsTests

    Protected Overrides ReadOnly Property PagePath As String = "Reward/RewardAddProducts.aspx?rewardid=5&PointBaseOn=1"
    Protected Overrides ReadOnly Property ProductsOfSetting As String = "SELECT ProductID FROM rewardpointproductsetting WHERE RewardSettingID=5 ORDER BY 1"

    <Fact>
    Public Sub PaymentTypeBasisSetsExcludedProducts()
        ' Basis 3 turns the same page into a list of excluded products, so its header and delete
        ' link read differently.
        Dim page = Browser.Open("Reward/RewardAddProducts.aspx?rewardid=5&PointBaseOn=3")
        Assert.Equal("Products excluded", page.Text("lblHeader"))
        Assert.Equal("Delete the selected excluded products", page.Text("LbtnDeleteProd"))
    End Sub
End Class

Public Class RedeemAddProductsTests
    Inherits AddProductsTests

    Protected Overrides ReadOnly Property PagePath As String = "Redeem/RedeemAddProducts.aspx?RedeemId=5"
    Protected Overrides ReadOnly Property ProductsOfSetting As String = "SELECT ProductID FROM redeempointproduct WHERE RedeemID=5 ORDER BY 1"
End Class
