' Lets a back-office user choose which shops (productlevel rows) take part in one redeem offer,
' whose id comes from the query string. On first load the page sets its captions and draws a
' checkbox table in which a shop is ticked when a redeempointshoplink row joins it to the offer.
' On Save, the ticked ids come back as one comma-separated form value and replace the offer's
' links. The offer's UpdateDate is then stamped and the table is redrawn. One MySQL connection is
' opened on each request, shared by every query, and closed when the page unloads.
Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient


Partial Class RedeemApplyToShop
    Inherits System.Web.UI.Page

    Dim objDB As New CDBUtil
    Dim objCnn As New MySqlConnection
    Dim _RedeemId As Integer = 0
    Dim dtLangData As DataTable

    ''' <summary>
    ''' Page id that selects this page's rows in the language XML file.
    ''' </summary>
    Dim pageID As Integer = 5010
    Dim strLangColumnName As String = "Lang2"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not Session("LangID") Is Nothing Then
            ' The session language picks the caption column, e.g. LangID 1 gives "Lang1"; with no
            ' session value "Lang2" is kept.
            strLangColumnName = "Lang" & Session("LangID")
        End If
        dtLangData = POSBackOfficeReport.BackOfficeReport.GetLanguageDataTable(Request.PhysicalApplicationPath, "RewardPrepaidLang.xml", CStr(pageID), -1)

        Try

            ' Opened on every request, postbacks included, because the Save handler queries
            ' through it too.
            objCnn = objDB.EstablishConnection()


            If Not Request.QueryString("RedeemId") Is Nothing Then
                ' A missing id leaves 0; a non-numeric one makes CInt throw, and the message is
                ' shown in the response label.
                _RedeemId = CInt(Request.QueryString("RedeemId"))
            End If

            ' On postback the Save handler redraws the table itself.
            If Not Page.IsPostBack Then
                SetTextInLabel()
                ShowShopData()
            End If
        Catch ex As Exception
            lbResponseText.Text = System.Web.HttpUtility.HtmlEncode(ex.Message)
        End Try

    End Sub

    Private Sub SetTextInLabel()
        ' Each caption is looked up by row index; the Thai literal is the fallback text.
        lblHeader.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 0, strLangColumnName, "กำหนดสาขาเข้าร่วม")
        btnUpdate.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 1, strLangColumnName, "บันทึก")
        btnBackToList.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 2, strLangColumnName, "เสร็จสิ้น")
    End Sub

    Public Sub ShowShopData()
        Dim dt As New DataTable, dtApply As New DataTable
        Dim htmlData As New Text.StringBuilder
        Dim checkStatus As String = ""
        Dim filterCon As String = ""

        dt = GetShopData()
        dtApply = GetShopApply(_RedeemId)

        htmlData.Append("<table class=""blue"" style=""width:50%;"">")
        Dim Lang_chk As String = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 3, strLangColumnName, "เลือก")
        Dim Lang_shopname As String = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 4, strLangColumnName, "ชื่อร้าน")
        htmlData.Append("<tr><th style=""width:10%;"">" & Lang_chk & "</th><th>" & Lang_shopname & "</th></tr>")
        If dt.Rows.Count > 0 Then
            For i As Integer = 0 To dt.Rows.Count - 1
                ' Matches this shop against the linked rows, e.g. "productlevelid=7".
                filterCon = "productlevelid=" & dt.Rows(i).Item("productlevelid")
                Dim result() As DataRow = dtApply.Select(filterCon)

                ' An empty Select result has upper bound -1, so the box is ticked only when at
                ' least one link exists.
                If result.GetUpperBound(0) >= 0 Then
                    checkStatus = "checked"
                Else
                    checkStatus = ""
                End If
                htmlData.Append("<tr>")
                ' Every box shares the name selList, so the browser posts the ticked values joined
                ' by commas, e.g. "3,7".
                htmlData.Append("<td style=""text-align:center;"">" & "<input type=""checkbox"" name=""selList"" value=""" & dt.Rows(i).Item("productlevelid") & """" & checkStatus & ">" & "</td>")
                htmlData.Append("<td>&nbsp;" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(dt.Rows(i).Item("ProductLevelName"))) & "</td>")
                htmlData.Append("</tr>")
            Next
        End If
        htmlData.Append("</table>")
        lbResultText.Text = htmlData.ToString
    End Sub

    Public Function GetShopData() As DataTable
        Dim strsql As String = ""

        ' All shops not marked deleted, labelled "code : name".
        strsql = "SELECT productlevelid,CONCAT(productlevelcode,' : ',productlevelname)AS productlevelname  " & _
                 "FROM productlevel WHERE deleted=0"

        Return objDB.List(strsql, objCnn)
    End Function

    Public Function GetShopNotApply(ByVal redeemId As Integer) As DataTable
        Dim strsql As String = ""

        strsql = "SELECT pl.productlevelid,CONCAT(pl.productlevelcode,' : ',pl.productlevelname)AS productlevelname,rw.ShopID " & _
                 "FROM productlevel pl LEFT JOIN redeempointshoplink rw ON pl.ProductLevelID=rw.ShopID AND rw.RedeemId=" & redeemId & _
                 " WHERE pl.deleted=0 AND rw.ShopID IS NULL"

        Return objDB.List(strsql, objCnn)
    End Function

    Public Function GetShopApply(ByVal redeemId As Integer) As DataTable
        Dim strsql As String = ""

        strsql = "SELECT pl.productlevelid,CONCAT(pl.productlevelcode,' : ',pl.productlevelname)AS productlevelname,rw.ShopID " & _
                 "FROM productlevel pl LEFT JOIN redeempointshoplink rw ON pl.ProductLevelID=rw.ShopID " & _
                 "WHERE pl.deleted=0 AND rw.ShopID IS NOT NULL AND rw.RedeemId=" & redeemId

        Return objDB.List(strsql, objCnn)
    End Function

    Public Function ApplyShopData(ByVal shopid As String, ByVal redeemID As Integer) As Boolean
        Dim strsql As String = ""

        If shopid IsNot Nothing Then
            Dim safeIds As New List(Of String)
            ' Only whole numbers are kept before being placed in the SQL, e.g. " 3, x,7" becomes
            ' "3,7".
            For Each idText As String In shopid.Split(","c)
                Dim idValue As Integer
                If Integer.TryParse(idText.Trim(), idValue) Then
                    safeIds.Add(idValue.ToString())
                End If
            Next
            shopid = String.Join(",", safeIds)
        End If

        ' Deleting and then inserting in one batch replaces the offer's whole shop set; with no id
        ' the offer keeps no shop. An id with no productlevel row adds no link.
        strsql = "DELETE FROM redeempointshoplink WHERE RedeemId=" & redeemID & ";"
        ' A Nothing or emptied list compares equal to "" in VB, so no INSERT is added.
        If shopid <> "" Then
            strsql &= "INSERT INTO redeempointshoplink SELECT " & redeemID & ",productlevelid FROM productlevel " _
                 & "WHERE productlevelid IN(" & shopid & ");"
        End If

        ' The delete/insert result is not checked; the return value comes from the timestamp
        ' update alone.
        objDB.sqlExecute(strsql, objCnn)

        ' Uses the database server's current time rather than the web server's.
        strsql = "Update RedeemPointSetting Set UpdateDate = " & pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForMySQL(POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(objDB, objCnn)) & _
                       " Where RedeemID = " & redeemID
        Return objDB.sqlExecute(strsql, objCnn)
    End Function

    Private Sub btnBackToList_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBackToList.Click
        Response.Redirect("../Redeem/RedeemManagement.aspx")
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Dim shopID As String = ""

        Try
            shopID = Request.Form("selList")
            ' When no box is ticked, the offer's existing links are removed.
            ApplyShopData(shopID, _RedeemId)

            ' Redraws from the database, so the boxes show what was actually stored.
            ShowShopData()
            lbResponseText.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 5, strLangColumnName, "ปรับปรุงข้อมูลเรียบร้อยแล้ว")


        Catch ex As Exception
            lbResponseText.Text = System.Web.HttpUtility.HtmlEncode(ex.Message)
        End Try
    End Sub

    Private Sub RedeemApplyToShop_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Unload
        ' Releases the connection opened in Page_Load at the end of every request.
        objCnn.Close()
    End Sub

End Class
