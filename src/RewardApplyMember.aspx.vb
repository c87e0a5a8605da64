' Lets a back-office user choose which member groups a reward setting applies to. Page_Load reads
' the reward id from the query string and opens objCnn, the connection that every query on the
' page uses and that the Unload handler closes. On first load ShowMemberGroupData draws one
' checkbox per active group, ticked when a link row exists for the reward. On save,
' btnUpdate_Click passes the ticked ids to ApplyMemberGroupData, which replaces the links and
' stamps the reward's update time, and then redraws the table.
Imports System.Text
Partial Public Class RewardApplyMember
    Inherits System.Web.UI.Page
    Private objDB As New POSMySQL.POSControl.CDBUtil
    Private objCnn As New MySql.Data.MySqlClient.MySqlConnection
    Private _rewardId As Integer = 0
    Private dtLangData As DataTable
    ''' <summary>
    ''' Passed with the file name to GetLanguageDataTable, and GetLanguageText indexes 0 to 5 below
    ''' look up rows in the table it returns.
    ''' </summary>
    Private pageID As Integer = 5005
    ''' <summary>
    ''' Column of the language table read for text: a session LangID of 1 makes it "Lang1", and with
    ''' no LangID it stays "Lang2".
    ''' </summary>
    Private strLangColumnName As String = "Lang2"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Session("LangID") Is Nothing Then
            strLangColumnName = "Lang" & Session("LangID")
        End If
        ' Loaded outside the Try, so a failure here does not reach lbResponseText.
        dtLangData = POSBackOfficeReport.BackOfficeReport.GetLanguageDataTable( _
         Request.PhysicalApplicationPath, "RewardPrepaidLang.xml", pageID, -1)

        Try
            SetTextInLabel()
            objCnn = objDB.EstablishConnection
            ' On a postback Page_Load runs before the click handler, so _rewardId and objCnn are
            ' ready when btnUpdate_Click saves. A non-numeric rewardid makes CInt throw, and its
            ' message is shown in lbResponseText. A missing one leaves the id at 0.
            If Not (Request.QueryString("rewardid") Is Nothing) Then
                _rewardId = CInt(Request.QueryString("rewardid"))
            End If

            ' On a postback the table is not rebuilt here, because btnUpdate_Click redraws it
            ' after saving.
            If Not Page.IsPostBack Then
                ShowMemberGroupData()

            End If
        Catch ex As Exception
            lbResponseText.Text = System.Web.HttpUtility.HtmlEncode(ex.Message)
        End Try


    End Sub
    Private Sub SetTextInLabel()
        Me.lblHeader.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 0, strLangColumnName, "กำหนดกลุ่มสมาชิก")
        Me.btnUpdate.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 1, strLangColumnName, "บันทึก")
        Me.btnBackToList.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 2, strLangColumnName, "เสร็จสิ้น")
    End Sub

    ''' <summary>
    ''' Every checkbox shares the name selList, so the browser posts the ticked values as one
    ''' comma-joined field, such as "3,7", which ApplyMemberGroupData parses.
    ''' </summary>
    Sub ShowMemberGroupData()
        Dim dt As New DataTable
        Dim dtApply As New DataTable
        Dim strColumn As String
        Dim objRow() As DataRow
        Dim strChecked As String
        Dim sbHTML As New System.Text.StringBuilder()
        strChecked = ""
        strColumn = ""

        dt = GetMemberGroupData()
        dtApply = GetMemberGroupApply(_rewardId)

        sbHTML.Append("<table class=""blue"" style=""width:50%;"">")
        Dim strcheck As String = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 3, strLangColumnName, "เลือก")
        Dim strMemberGroup As String = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 4, strLangColumnName, "กลุ่มสมาชิก")
        sbHTML.Append("<tr><th style=""width:10%;"">" & strcheck & "</th><th>" & strMemberGroup & "</th></tr>")
        If (dt.Rows.Count > 0) Then
            For i As Integer = 0 To dt.Rows.Count - 1
                strColumn = "membergroupid=" & dt.Rows(i).Item("membergroupid")
                ' Filters the applied groups by id, e.g. "membergroupid=7". An empty result array
                ' has upper bound -1, which leaves the box unticked.
                objRow = dtApply.Select(strColumn)
                If (objRow.GetUpperBound(0) >= 0) Then
                    strChecked = "checked"
                Else
                    strChecked = ""
                End If

                sbHTML.Append("<tr>")
                sbHTML.Append("<td style=""text-align:center;""><input type=""checkbox"" name=""selList"" value=""" & dt.Rows(i).Item("membergroupid") & """" & strChecked & "></td>")
                ' Group names are HTML-encoded before they go into the label, while the header
                ' texts above are inserted as the language table gives them.
                sbHTML.Append("<td>&nbsp;" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(dt.Rows(i).Item("membergroupname"))) & "</td>")
                sbHTML.Append("</tr>")
            Next
        End If

        sbHTML.Append("</table>")
        lbResultText.Text = sbHTML.ToString
    End Sub

    Function GetMemberGroupData()
        Dim strSQL As String = ""
        strSQL = "SELECT membergroupid,membergroupname FROM membergroup WHERE deleted=0"
        Return objDB.List(strSQL, objCnn)
    End Function

    Public Function GetMemberGroupApply(ByVal rewardId As Integer) As DataTable
        Dim strSQL As String = ""
        ' The IS NOT NULL test on the joined side makes the LEFT JOIN behave as an inner join, so
        ' only active groups with a link row for this reward come back.
        strSQL = "SELECT m.membergroupid,m.membergroupname " & _
                 " FROM membergroup m" & _
                 " LEFT JOIN rewardpointmembergroupsetting rw ON m.MemberGroupID=rw.MemberGroupID" & _
                 " WHERE m.Deleted=0 AND rw.MemberGroupID IS NOT NULL" & _
                 " AND rw.RewardSettingID=" & rewardId
        Return objDB.List(strSQL, objCnn)
    End Function

    Public Function ApplyMemberGroupData(ByVal groupIds As String, ByVal rewardid As Integer) As Boolean
        Dim strSQL As String = ""
        ' Keeps only entries that parse as integers and rewrites them in plain form, so " 3, x,07"
        ' becomes "3,7". A Nothing input is left as is, and VB treats Nothing <> "" as False, so
        ' no insert follows.
        If groupIds IsNot Nothing Then
            Dim idList As New List(Of String)
            For Each strId As String In groupIds.Split(","c)
                Dim intId As Integer
                If Integer.TryParse(strId.Trim(), intId) Then idList.Add(intId.ToString())
            Next
            groupIds = String.Join(",", idList)
        End If
        ' Delete runs first so the new list replaces the old one without duplicates; an empty list
        ' leaves no group. Ids with no membergroup row are skipped by INSERT ... SELECT. With no
        ' column list, the values follow the table's column order: reward id, then group id.
        strSQL = "DELETE FROM rewardpointmembergroupsetting WHERE RewardSettingID=" & rewardid & ";"
        If groupIds <> "" Then
            strSQL &= "INSERT INTO rewardpointmembergroupsetting SELECT " & rewardid & ",membergroupid " & _
                 "FROM membergroup WHERE membergroupid IN(" & groupIds & ");"
        End If
        ' Delete and insert go out as one batch in a single call, and its result is not used.
        objDB.sqlExecute(strSQL, objCnn)

        'Master Confirmation Process on BackOffice / Client เตรียมส่ง Flag Date Time message ไปที่ Prepaid Server.
        strSQL = "Update RewardPointSetting " & _
                 "Set UpdateDate = " & pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForMySQL(POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(objDB, objCnn)) & " " & _
                 "Where RewardSettingID = " & rewardid
        ' The method's result reflects only this update: it is True when sqlExecute returns
        ' non-zero for it.
        Return objDB.sqlExecute(strSQL, objCnn) <> 0
    End Function

    Private Sub RewardApplyMember_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' Runs at the end of every request and closes the connection opened in Page_Load.
        objCnn.Close()
    End Sub

    Private Sub btnBackToList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBackToList.Click
        Response.Redirect("../Reward/RewardManagement.aspx")
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpdate.Click

        Dim strArr As String = ""
        Try
            strArr = Request.Form("selList")
            ' With no box ticked the field is absent, and the stored list is emptied.
            ApplyMemberGroupData(strArr, _rewardId)
            ' The redraw reads the links back from the database, so the ticks show what was
            ' stored.
            ShowMemberGroupData()
            lbResponseText.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 5, strLangColumnName, "ปรับปรุงข้อมูลเรียบร้อยแล้ว")
        Catch ex As Exception
            lbResponseText.Text = System.Web.HttpUtility.HtmlEncode(ex.Message)
        End Try

    End Sub


End Class
