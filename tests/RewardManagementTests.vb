Imports Xunit

''' <summary>
''' Seeds two active reward settings with 2020 dates and checks that the management page lists both
''' with an add link. It then follows the page's own switch and delete links and checks the database
''' and the redrawn list after each one.
''' </summary>
Public Class RewardManagementTests
    Inherits PageTest

    <Fact>
    Public Sub ListsSettingsThenSwitchesOneOffAndDeletesOne()
        Db.Exec("INSERT INTO rewardpointsetting(RewardSettingID,RewardName,PointBaseOn,Activated,UpdateDate) VALUES (1,'Gold',1,1,'2020-01-01'),(2,'Silver',3,1,'2020-01-01')")
        Dim page = Browser.Open("Reward/RewardManagement.aspx")
        Assert.Contains("Gold", page.ListText())
        Assert.Contains("Silver", page.ListText())
        Assert.NotNull(page.QuerySelector("a[href='RewardEdit.aspx'] #lblAddRewardPoint"))

        page = Browser.FollowLink(page, "op=1&status=0&rewardid=1")
        Assert.Equal(0, CInt(Db.Scalar("SELECT Activated FROM rewardpointsetting WHERE RewardSettingID=1")))
        Assert.True(page.HasLink("op=1&status=1&rewardid=1"))

        page = Browser.FollowLink(page, "op=2&rewardid=2")
        Assert.Equal(1, CInt(Db.Scalar("SELECT Deleted FROM rewardpointsetting WHERE RewardSettingID=2")))
        Assert.DoesNotContain("Silver", page.ListText())
        ' Both seeded rows were dated 2020, so no row left before 2021 shows that the switch and
        ' the delete each restamped UpdateDate. The deleted row is still there, only flagged.
        Assert.Equal(0, CInt(Db.Scalar("SELECT COUNT(*) FROM rewardpointsetting WHERE UpdateDate < '2021-01-01'")))
    End Sub
End Class
