Imports System.Net.Http
Imports AngleSharp.Html.Dom
Imports Xunit

' L1: the pages' texts come from RewardPrepaidLang.xml; the lists' links show images.
Public Class LanguageAndImagesTests
    Inherits PageTest

    <Fact>
    Public Sub PageWithoutLangIDShowsTheEnglishOfTheFile()
        ' With no langID the page takes the English texts of the language file, for labels and
        ' buttons alike.
        Dim page = Browser.Open("Reward/RewardEdit.aspx")
        Assert.Equal("Reward name", page.Text("lblRewardName"))
        Assert.Equal("Points based on", page.Text("lblRewardBaseOn"))
        Assert.Equal("Save", page.QuerySelector("[name=btnSave]").GetAttribute("value"))
        ' Every other field is valid, so only the starting amount x draws a message.
        page.FillDate("date_startdate", #2027-01-05#)
        page.Fill("txtPrice", "100")
        page.Fill("txtPoint", "1")
        page.Fill("txtStartCalculate", "x")
        Assert.Equal("Check the starting amount for the calculation again", Browser.Click(page, "btnSave").Text("lbForStartCalculateValidate"))
    End Sub

    <Fact>
    Public Sub ListLinksShowTheirImages()
        ' One active and one inactive reward, so the list holds rows in both states.
        Db.Exec("INSERT INTO rewardpointsetting(RewardSettingID,RewardName,Activated) VALUES (1,'Gold',1),(2,'Silver',0)")
        Dim page = Browser.Open("Reward/RewardManagement.aspx")
        Dim sources = page.QuerySelectorAll("img").Select(Function(i) CType(i, IHtmlImageElement).Source).Distinct().ToArray()
        ' Images are counted by distinct source: four are expected, and each source must answer
        ' with a success status and an image content type.
        Assert.Equal(4, sources.Length)
        Using client As New HttpClient()
            For Each source In sources
                Dim response = client.GetAsync(source).Result
                Assert.True(response.IsSuccessStatusCode, source)
                Assert.StartsWith("image/", response.Content.Headers.ContentType.MediaType)
            Next
        End Using
    End Sub
End Class
