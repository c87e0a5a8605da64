Imports Xunit

' R4 and R5: the member groups and the shops that a reward applies to.
Public Class RewardApplyTests
    Inherits PageTest

    Public Sub New()
        ' Reward 5 is stamped 2020, so a save that renews UpdateDate shows through Stamp.
        Db.Exec("INSERT INTO rewardpointsetting(RewardSettingID,RewardName,UpdateDate) VALUES (5,'Gold','2020-01-01')")
    End Sub

    Private Const Stamp = "SELECT UpdateDate FROM rewardpointsetting"

    <Fact>
    Public Sub SavesTheTickedMemberGroups()
        ' Group 4 has 1 in its last column and is left off the list, and group 3's markup shows as
        ' plain text.
        Db.Exec("INSERT INTO membergroup VALUES (1,'Silver',0),(2,'Gold',0),(3,'Staff <A>',0),(4,'Gone',1)")
        Assert.DoesNotContain("Gone", Browser.Open("Reward/RewardApplyMember.aspx?op=0&rewardid=5").ListText())
        Assert.Contains("Staff <A>", Browser.Open("Reward/RewardApplyMember.aspx?op=0&rewardid=5").ListText())
        TickSaveAndReplace("Reward/RewardApplyMember.aspx?op=0&rewardid=5", "SELECT MemberGroupID FROM rewardpointmembergroupsetting WHERE RewardSettingID=5 ORDER BY 1", Stamp)
    End Sub

    <Fact>
    Public Sub SavesTheTickedShops()
        Db.Exec("INSERT INTO productlevel(ProductLevelID,ProductLevelCode,ProductLevelName) VALUES (1,'S1','North'),(2,'S2','South'),(3,'S3','East')")
        ' Each shop appears as its code, a colon and its name.
        Assert.Contains("S2 : South", Browser.Open("Reward/RewardApplyToShop.aspx?op=0&rewardid=5").ListText())
        ' The shared helper gets the page, the query of saved shops for reward 5 and Stamp.
        TickSaveAndReplace("Reward/RewardApplyToShop.aspx?op=0&rewardid=5", "SELECT ShopID FROM rewardpointshoplink WHERE RewardSettingID=5 ORDER BY 1", Stamp)
    End Sub
End Class
