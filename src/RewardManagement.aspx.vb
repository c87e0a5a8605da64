Imports System
Imports System.Web
Imports System.Collections.Generic
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports pRoMiSeUtil.pRoMiSeUtil
Imports POSBackOfficeReport.BackOfficeReport
Imports POSDBSQLFront.POSUtilSQL

Partial Public Class RewardManagement
    Inherits System.Web.UI.Page
    Dim objDB As New CDBUtil()
    Dim objCnn As New MySqlConnection()
    Dim dtLangData As DataTable
    Dim pageID As Integer = 5001
    ''' <summary>
    ''' Names the column read from the language table; it defaults to Lang2 and becomes "Lang" plus
    ''' the session LangID when one is set, so LangID 1 selects Lang1.
    ''' </summary>
    Dim strLangColumnName As String = "Lang2"

    ''' <summary>
    ''' Runs once per request; the Unload handler closes the connection opened here, so every query
    ''' method must run between these two events.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' The connection is opened before any other step because the status change, the delete
            ' and the listing below all run their SQL on it.
            objCnn = objDB.EstablishConnection()
            If Session("LangID") Is Nothing = False Then
                strLangColumnName = "Lang" & Session("LangID")
            End If

            ' lang
            dtLangData = GetLanguageDataTable(Request.PhysicalApplicationPath, "RewardPrepaidLang.xml", pageID, -1)

            ' Labels, actions and the listing are built only on the first request for the page; a
            ' postback skips all of this block.
            If Not Page.IsPostBack Then
                SetTextInLabel()
                'op  1=แก้สถานะ
                'op  2=delete
                If Not Request.QueryString("op") Is Nothing Then
                    ' Each query value goes through CInt, so a non-numeric op, rewardid or status
                    ' throws, and the catch below shows that message instead of the table.
                    Dim op As Integer = CInt(Request.QueryString("op"))
                    Dim rewardid As Integer = CInt(Request.QueryString("rewardid"))
                    Dim status As Integer = CInt(Request.QueryString("status"))
                    ' An op of 1 sets Activated to the given status and an op of 2 marks the row
                    ' deleted. Any other op changes nothing. The Boolean results of both calls are
                    ' ignored here.
                    If op = 1 Then
                        'SetStatusRewardPointSetting 
                        SetStatusRewardPointSetting(rewardid, status)
                    ElseIf op = 2 Then
                        'DeleteRewardPointSetting 
                        DeleteRewardPointSetting(rewardid)
                    End If
                End If

                ' The listing runs after any action, so the rows it shows already include the
                ' change just made.
                ShowReport()
            End If
        Catch ex As Exception
            ' This writes to the same label that ShowReport fills, so a failure anywhere above
            ' leaves only the encoded message on the page.
            lbResultText.Text = HttpUtility.HtmlEncode(ex.Message)
        End Try
    End Sub

    Private Sub RewardManagement_Unload(sender As Object, e As EventArgs) Handles Me.Unload
        objCnn.Close()
    End Sub

    ''' <summary>
    ''' Each call passes a row index into the language table together with the text in the page's
    ''' default wording.
    ''' </summary>
    Private Sub SetTextInLabel()
        lblHeader.Text = GetLanguageText(dtLangData, 0, strLangColumnName, "Reward Point Setting")
        lblAddRewardPoint.Text = GetLanguageText(dtLangData, 1, strLangColumnName, "เพิ่มการตั้งค่าการให้แต้ม")
        lblRewardStatus.Text = GetLanguageText(dtLangData, 2, strLangColumnName, "สถานะ")
        lblActivate.Text = GetLanguageText(dtLangData, 3, strLangColumnName, "อนุญาตให้ใช้งาน")
        lblRewardName.Text = GetLanguageText(dtLangData, 4, strLangColumnName, "รายการสะสมแต้ม")
        lblSpecialSetting.Text = GetLanguageText(dtLangData, 5, strLangColumnName, "เงื่อนไขพิเศษ")
        lblMemberGroup.Text = GetLanguageText(dtLangData, 6, strLangColumnName, "กลุ่มสมาชิกเข้าร่วม")
        lblRewardProduct.Text = GetLanguageText(dtLangData, 7, strLangColumnName, "สินค้าเข้าร่วม")
        lblRewardBranch.Text = GetLanguageText(dtLangData, 8, strLangColumnName, "สาขาเข้าร่วม")
        lblEdit.Text = GetLanguageText(dtLangData, 9, strLangColumnName, "แก้ไข")
        lblDelete.Text = GetLanguageText(dtLangData, 10, strLangColumnName, "ลบ")
    End Sub

    ''' <summary>
    ''' Builds the table body as raw HTML, with one tr per non-deleted setting in ID order. Each row
    ''' carries links that send that setting's RewardSettingID back to this page or to its setup
    ''' pages.
    ''' </summary>
    Public Sub ShowReport()
        Dim strText As String
        Dim sb As New System.Text.StringBuilder
        Dim dt As New DataTable
        Dim bIsHaveDateRange As Boolean

        dt = GetRewardPointSetting()
        ' The special-day and member-group links appear only when the RewardPointSpecialDaySetting
        ' table exists. Otherwise both cells show a dash, so every row keeps the same number of
        ' columns.
        bIsHaveDateRange = IsTableExist(objDB, objCnn, "RewardPointSpecialDaySetting")

        If dt.Rows.Count > 0 Then
            For i As Integer = 0 To dt.Rows.Count - 1
                sb.Append("<tr>")
                ' The number is the row's 1-based position in the result, not its ID, so the third
                ' row shows "3." whatever its RewardSettingID is.
                sb.Append("<td style=""text-align:center;"">" & (i + 1) & ".</td>")
                sb.Append("<td style=""text-align:center;"">")
                ' Any Activated value other than 1 is shown and treated as inactive.
                If dt.Rows(i)("Activated") = 1 Then
                    sb.Append("<img src=""../Images/checkbl.gif"">")
                Else
                    sb.Append("<img src=""../Images/crossbl.gif"">")
                End If
                sb.Append("</td>")
                '<!--Edit Status-->
                If dt.Rows(i)("Activated") = 1 Then
                    strText = GetLanguageText(dtLangData, 11, strLangColumnName, "ปิดการใช้งาน")
                    ' The toggle link asks for the opposite state. An active row links with
                    ' status=0 and an inactive row with status=1, and Page_Load passes that value
                    ' to SetStatusRewardPointSetting.
                    sb.Append("<td style=""text-align:center;"">" & "<a href=""../Reward/RewardManagement.aspx?op=1&status=0&rewardid=" & dt.Rows(i)("RewardSettingID") & """>" & strText & "</a></td>")
                Else
                    strText = GetLanguageText(dtLangData, 12, strLangColumnName, "เปิดการใช้งาน")
                    sb.Append("<td style=""text-align:center;"">" & "<a href=""../Reward/RewardManagement.aspx?op=1&status=1&rewardid=" & dt.Rows(i)("RewardSettingID") & """>" & strText & "</a></td>")
                End If
                '<!--rewardName-->
                sb.Append("<td>" & HttpUtility.HtmlEncode(Convert.ToString(dt.Rows(i)("RewardName"))) & "</td>")
                If bIsHaveDateRange = True Then
                    '<!--specialSetting-->
                    strText = GetLanguageText(dtLangData, 13, strLangColumnName, "กำหนดสะสมแต้มพิเศษ")
                    sb.Append("<td style=""text-align:center;"">" & "<a title=""Reward Special""  href=""../Reward/RewardSpecial.aspx?op=0&rewardid=" & dt.Rows(i)("RewardSettingID") & "&baseon=" & dt.Rows(i)("PointBaseOn") & """>" & strText & "</a></td>")
                    '<!--member group-->
                    strText = GetLanguageText(dtLangData, 14, strLangColumnName, "กำหนดกลุ่มสมาชิก")
                    sb.Append("<td style=""text-align:center;"">" & "<a title=""ApplyMembers""  href=""../Reward/RewardApplyMember.aspx?op=0&rewardid=" & dt.Rows(i)("RewardSettingID") & """>" & strText & "</a></td>")
                Else
                    sb.Append("<td style=""text-align:center;"">" + "-" + "</td>")
                    sb.Append("<td style=""text-align:center;"">" + "-" + "</td>")
                End If

                '<!--product-->
                '20180626 Change Products
                Select Case dt.Rows(i)("PointBaseOn")
                    ' A PointBaseOn of 3 labels the product link with text row 17, the
                    ' excluded-products wording, and every other value uses row 15. Both cases use
                    ' the same target page and pass PointBaseOn along.
                    Case 3
                        strText = GetLanguageText(dtLangData, 17, strLangColumnName, "กำหนดสินค้ายกเว้น")
                    Case Else
                        strText = GetLanguageText(dtLangData, 15, strLangColumnName, "กำหนดสินค้า")
                End Select
                sb.Append("<td style=""text-align:center;"">" & "<a title=""ApplyProducts"" href=""../Reward/RewardAddProducts.aspx?rewardid=" & dt.Rows(i)("RewardSettingID") & "&PointBaseOn=" & dt.Rows(i)("PointBaseOn") & """>" & strText & "</a></td>")

                '<!--shop-->
                '20190107 | Change rewardid > RewardSettingID
                strText = GetLanguageText(dtLangData, 16, strLangColumnName, "กำหนดสาขา")
                sb.Append("<td style=""text-align:center;"">" & "<a title=""ApplyToShop""  href=""../Reward/RewardApplyToShop.aspx?op=0&rewardid=" & dt.Rows(i)("RewardSettingID") & """>" & strText & "</a></td>")

                '<!--Edit-->
                sb.Append("<td style=""text-align:center;"">" & "<a title=""Edit""  href=""../Reward/RewardEdit.aspx?op=1&rewardid=" & dt.Rows(i)("RewardSettingID") & """><img src=""../images/BackOffice/edit.png""></a></td>")
                ' The name is escaped for JavaScript first and then HTML-encoded, because it sits
                ' in a JS string inside an HTML attribute. Returning false from confirm cancels
                ' the link, so op=2 reaches Page_Load only when the user agrees.
                sb.Append("<td  style=""text-align:center;"">" & "<a title=""Delete"" onClick=""javascript:return confirm('คุณต้องการลบข้อมูลใช่หรือไม่  RewardName : " & HttpUtility.HtmlEncode(HttpUtility.JavaScriptStringEncode(Convert.ToString(dt.Rows(i)("RewardName")))) & "?')"" href=""../Reward/RewardManagement.aspx?op=2&rewardid=" & dt.Rows(i)("RewardSettingID") & """><img src=""../images/BackOffice/delete.png""></a></td>")
                sb.Append("</tr>")
            Next
        End If

        ' When there are no rows the builder stays empty and the label is left as it was.
        If sb.ToString <> "" Then
            lbResultText.Text = sb.ToString
        End If
    End Sub

    Public Function GetRewardPointSetting() As DataTable
        Dim strSQL As String = ""

        ' Only rows with deleted=0 are read, so settings removed through this page disappear from
        ' the list but remain in the table.
        strSQL = "SELECT RewardSettingID,RewardName,StartPointTime,EndPointTime,Activated," _
                & "CalculatePrice,PerPoint,PointBaseOn,StartPriceForCalculatePoint, IsPointRoundingUp, CalculateIncludeServiceCharge, CalculateIncludeBonusProduct, Description, UpdateBy, UpdateDate" _
                & " FROM RewardPointSetting WHERE deleted=0 Order By RewardSettingID "

        Return objDB.List(strSQL, objCnn)
    End Function

    Public Function DeleteRewardPointSetting(ByVal rewardID As Integer) As Boolean
        Dim strSQL As String
        ' The update time is taken from the database server through GetServerCurrentDateTime
        ' rather than the web server clock. It is then placed into the statement as formatted.
        Dim dateUpdate As String = pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForMySQL(GetServerCurrentDateTime(objDB, objCnn))

        ' This is a soft delete: the row gets Deleted=1, which the deleted=0 filter in
        ' GetRewardPointSetting then hides. Because rewardID is an Integer, only a number is
        ' placed into the statement.
        strSQL = "UPDATE rewardpointsetting SET Deleted=1, UpdateDate = " + dateUpdate + " WHERE RewardSettingID=" & rewardID

        ' Any exception from the execute call is swallowed, and the caller sees only False.
        Try
            'call SQLExecute
            objDB.sqlExecute(strSQL, objCnn)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function SetStatusRewardPointSetting(ByVal rewardID As Integer, ByVal activate As Integer) As Boolean
        Dim strSQL As String = ""
        Dim dateUpdate As String = pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForMySQL(GetServerCurrentDateTime(objDB, objCnn))

        ' The value of activate is written as given. For example, rewardid=4 with status=0
        ' produces Activated=0 with WHERE RewardSettingID=4.
        strSQL = "UPDATE rewardpointsetting SET Activated=" + CStr(activate) + ", UpdateDate = " + dateUpdate + " WHERE RewardSettingID=" & rewardID

        Try
            'call SQLExecute
            objDB.sqlExecute(strSQL, objCnn)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

End Class
