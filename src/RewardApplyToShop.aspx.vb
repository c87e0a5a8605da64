' Lets a back-office user choose which product levels take part in a reward setting, storing each
' chosen level's id as ShopID in rewardpointshoplink. Page_Load sets the language column, reads
' the reward id and opens objCnn, the connection shared by every query and closed in the Unload
' handler. ShowShopData draws one checkbox per active product level, ticked when GetShopApply
' finds a link. btnUpdate_Click hands the ticked ids to ApplyShopData, which rewrites the links
' and stamps RewardPointSetting.UpdateDate, and then redraws the grid.
Imports System.Text
Partial Public Class RewardApplyToShop
    Inherits System.Web.UI.Page
    Private objDB As New POSMySQL.POSControl.CDBUtil
    Private objCnn As New MySql.Data.MySqlClient.MySqlConnection
    Private _rewardId As Integer = 0
    Private dtLangData As DataTable
    ''' <summary>
    ''' Language page id. On this page the header cells use rows 4 and 5 and the success message
    ''' uses row 3, an order that differs from the member-group page.
    ''' </summary>
    Private pageID As Integer = 5003
    Private strLangColumnName As String = "Lang2"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Session("LangID") Is Nothing Then
            ' A session LangID of 2 gives "Lang2", the same column used when no LangID is set.
            strLangColumnName = "Lang" & Session("LangID")
        End If
        ' Loaded before the Try, so an error here is not caught by it.
        dtLangData = POSBackOfficeReport.BackOfficeReport.GetLanguageDataTable( _
         Request.PhysicalApplicationPath, "RewardPrepaidLang.xml", pageID, -1)

        Try
            SetTextInLabel()
            objCnn = objDB.EstablishConnection
            ' Page_Load runs before btnUpdate_Click on a postback, so the id and connection are
            ' set for the save. A non-numeric value makes CInt throw into the Catch, and a missing
            ' one leaves the id at 0.
            If Not (Request.QueryString("rewardid") Is Nothing) Then
                _rewardId = CInt(Request.QueryString("rewardid"))
            End If

            ' On a postback the grid is not rebuilt here, and btnUpdate_Click redraws it after the
            ' save instead.
            If Not Page.IsPostBack Then
                ShowShopData()

            End If
        Catch ex As Exception
            lbResponseText.Text = System.Web.HttpUtility.HtmlEncode(ex.Message)
        End Try


    End Sub

    Private Sub SetTextInLabel()
        Me.lblHeader.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 0, strLangColumnName, "กำหนดสาขาเข้าร่วม")
        Me.btnUpdate.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 1, strLangColumnName, "บันทึก")
        Me.btnBackToList.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 2, strLangColumnName, "เสร็จสิ้น")

    End Sub

    ''' <summary>
    ''' All boxes are named selList, so the ticked values arrive as one comma-joined form field,
    ''' e.g. "4,12".
    ''' </summary>
    Sub ShowShopData()
        Dim dt As New DataTable
        Dim dtApply As New DataTable
        Dim strColumn As String
        Dim objRow() As DataRow
        Dim strChecked As String
        Dim sbHTML As New System.Text.StringBuilder()
        strChecked = ""
        strColumn = ""

        dt = GetShopData()
        dtApply = GetShopApply(_rewardId)

        sbHTML.Append("<table class=""blue"" style=""width:50%;"">")
        Dim strcheck As String = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 4, strLangColumnName, "เลือก")
        Dim strShop As String = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 5, strLangColumnName, "ชื่อร้าน")

        sbHTML.Append("<tr><th style=""width:10%;"">" & strcheck & "</th><th>" & strShop & "</th></tr>")

        If (dt.Rows.Count > 0) Then
            For i As Integer = 0 To dt.Rows.Count - 1
                ' Looks up the level among the applied rows, e.g. "productlevelid=12". Any match
                ' ticks the box, and an empty array, with upper bound -1, leaves it clear.
                strColumn = "productlevelid=" & dt.Rows(i).Item("productlevelid")
                objRow = dtApply.Select(strColumn)
                If (objRow.GetUpperBound(0) >= 0) Then
                    strChecked = "checked"
                Else
                    strChecked = ""
                End If

                sbHTML.Append("<tr>")
                sbHTML.Append("<td style=""text-align:center;""><input type=""checkbox"" name=""selList"" value=""" & dt.Rows(i).Item("productlevelid") & """" & strChecked & "></td>")
                ' ProductLevelName reaches the alias built in GetShopData because DataTable column
                ' lookup ignores case, so each row shows "code : name", HTML-encoded.
                sbHTML.Append("<td>&nbsp;" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(dt.Rows(i).Item("ProductLevelName"))) & "</td>")
                sbHTML.Append("</tr>")
            Next
        End If

        sbHTML.Append("</table>")
        lbResultText.Text = sbHTML.ToString

    End Sub

    Function GetShopData() As DataTable
        Dim strSQL As String = ""
        ' CONCAT joins code and name, so code A01 with name Central gives "A01 : Central". If
        ' either is NULL, MySQL returns NULL, and Convert.ToString turns that into an empty
        ' string.
        strSQL = "SELECT productlevelid,CONCAT(productlevelcode,' : ',productlevelname)AS productlevelname " & _
        " FROM productlevel WHERE deleted=0"
        Return objDB.List(strSQL, objCnn)
    End Function

    ''' <summary>
    ''' Returns active product levels with no link to the given reward. The reward test sits in the
    ''' join condition, so unlinked levels keep a NULL ShopID and pass the IS NULL filter.
    ''' </summary>
    Function GetShopNotApply(ByVal rewardId As Integer) As DataTable
        Dim strSQL As String = ""
        strSQL = "SELECT pl.productlevelid,CONCAT(pl.productlevelcode,' : ',pl.productlevelname)AS productlevelname," & _
                 "rw.ShopID FROM productlevel pl LEFT JOIN rewardpointshoplink rw ON pl.ProductLevelID=rw.ShopID " & _
                 "AND rw.RewardSettingID=" & rewardId & _
                 " WHERE pl.deleted=0 AND rw.ShopID IS NULL"
        Return objDB.List(strSQL, objCnn)
    End Function

    Public Function GetShopApply(ByVal rewardId As Integer) As DataTable
        Dim strSQL As String = ""
        ' Here the reward test is in WHERE, so together with IS NOT NULL only levels linked to
        ' this reward remain, and the join acts as an inner join.
        strSQL = "SELECT pl.productlevelid,CONCAT(pl.productlevelcode,' : ',pl.productlevelname)AS productlevelname," & _
                 "rw.ShopID FROM productlevel pl LEFT JOIN rewardpointshoplink rw ON pl.ProductLevelID=rw.ShopID " & _
                 "WHERE pl.deleted=0 AND rw.ShopID IS NOT NULL " & _
                 "AND rw.RewardSettingID=" & rewardId
        Return objDB.List(strSQL, objCnn)
    End Function

    Public Function ApplyShopData(ByVal shopid As String, ByVal rewardid As Integer) As Boolean
        Dim strSQL As String = ""
        ' Keeps only integer entries in plain form, so " 4, ab,012" becomes "4,12". A Nothing
        ' input stays Nothing, and VB evaluates Nothing <> "" as False, so only the delete runs.
        If shopid IsNot Nothing Then
            Dim idList As New List(Of String)
            For Each strId As String In shopid.Split(","c)
                Dim intId As Integer
                If Integer.TryParse(strId.Trim(), intId) Then idList.Add(intId.ToString())
            Next
            shopid = String.Join(",", idList)
        End If
        ' Delete first, then insert, so the saved list is exactly the posted ids, none leaving no
        ' link. Ids not in productlevel are skipped by INSERT ... SELECT. Values follow the
        ' table's column order: reward id, then shop id.
        strSQL = "DELETE FROM rewardpointshoplink WHERE RewardSettingID=" & rewardid & ";"
        If shopid <> "" Then
            strSQL &= "INSERT INTO rewardpointshoplink SELECT " & rewardid & ",productlevelid " & _
                 "FROM productlevel WHERE productlevelid IN(" & shopid & ");"
        End If

        ' Delete and insert are sent together in one call, and its return value is ignored.
        objDB.sqlExecute(strSQL, objCnn)

        'Master Confirmation Process on BackOffice / Client เตรียมส่ง Flag Date Time message ไปที่ Prepaid Server.
        strSQL = "Update RewardPointSetting " & _
                 "Set UpdateDate = " & pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForMySQL(POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(objDB, objCnn)) & " " & _
                 "Where RewardSettingID = " & rewardid

        ' Only this update decides the result: it is True when sqlExecute returns non-zero for it.
        ' btnUpdate_Click does not read the value.
        Return objDB.sqlExecute(strSQL, objCnn) <> 0
    End Function

    Private Sub RewardApplyToShop_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' Closes the connection opened in Page_Load at the end of each request, postbacks
        ' included.
        objCnn.Close()
    End Sub

    Private Sub btnBackToList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBackToList.Click
        Response.Redirect("../Reward/RewardManagement.aspx")
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpdate.Click

        Dim strArr As String = ""
        Try
            strArr = Request.Form("selList")
            ' With nothing ticked the field is absent, and the stored links are all removed.
            ApplyShopData(strArr, _rewardId)
            ' Redrawing reads the stored links again, so the ticks match what was saved.
            ShowShopData()
            lbResponseText.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 3, strLangColumnName, "ปรับปรุงข้อมูลเรียบร้อยแล้ว")
        Catch ex As Exception
            lbResponseText.Text = System.Web.HttpUtility.HtmlEncode(ex.Message)
        End Try

    End Sub

End Class
