' Adds or edits one redeem-point setting in MySQL. Page_Load opens the connection in objCnn, loads
' label texts from a language XML and fills the redeem-type and coupon lists. When the query
' string has op and redeemid, it also loads that row into the form and swaps Save for Update. Both
' buttons call AddOrUpdateRedeemDetail, which reads the posted date parts, checks the input the
' redeem type needs, inserts or updates, then redirects to the management page. Redeem type 1, 2
' or 3 decides which of the coupon and payment-amount rows is shown, and the same switch is
' repeated on load, on save and on type change.
Imports MySql.Data.MySqlClient
Imports System.Data
Imports System.Web.UI.WebControls
Imports POSMySQL.POSControl
Imports CLRUtility

Partial Public Class RedeemEdit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Supplies the connection and runs the SELECT queries through List for every helper below.
    ''' </summary>
    Dim objDB As New POSMySQL.POSControl.CDBUtil
    ''' <summary>
    ''' Replaced by EstablishConnection in Page_Load on every request, so every query helper must
    ''' run after Page_Load; RedeemEdit_Unload closes it.
    ''' </summary>
    Dim objCnn As New MySql.Data.MySqlClient.MySqlConnection
    ''' <summary>
    ''' Written as UpdateBy on every insert and update; nothing in this page changes it from 1.
    ''' </summary>
    Dim staffId As Integer = 1
    ''' <summary>
    ''' Stays 0 until Page_Load reads the query string, and only on first load. Because ShowCoupon
    ''' runs before that assignment, the bound coupon list always holds only active, undeleted
    ''' vouchers.
    ''' </summary>
    Dim op As Integer = 0
    Dim dtLangData As DataTable
    ''' <summary>
    ''' Selects this page's block of texts inside the language XML.
    ''' </summary>
    Dim pageID As Integer = 5008 'current pageID in Xml
    ''' <summary>
    ''' Rebuilt in Page_Load as "Lang" plus the session language id, e.g. LangID 3 gives "Lang3"; it
    ''' names the column GetLanguageText reads.
    ''' </summary>
    Dim strLangColumnName As String = "Lang2"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim startFromYear As Integer
        Dim endYear As Integer


        ' Both year settings fall back to 5 when missing or not numeric; they are handed unchanged
        ' to every date dropdown.
        Dim strDisplayYear As String = System.Configuration.ConfigurationManager.AppSettings("DisplayStartYear")

        If IsNumeric(strDisplayYear) Then
            startFromYear = CInt(strDisplayYear)
        Else
            startFromYear = 5
        End If

        ''Set Display End Year from Config file
        strDisplayYear = System.Configuration.ConfigurationManager.AppSettings("DisplayEndYear")
        If IsNumeric(strDisplayYear) Then
            endYear = CInt(strDisplayYear)
        Else
            endYear = 5
        End If

        Try
            ' Opened on postbacks as well, because the button handlers query and write through the
            ' same connection.
            objCnn = objDB.EstablishConnection
            ' Language 2 is used when the session carries no LangID.
            Dim langID As Integer = 2

            If Session("LangID") IsNot Nothing Then
                langID = CInt(Session("LangID"))
            End If
            strLangColumnName = "Lang" & langID
            ' Loaded on every request, not just the first, because the validation messages in
            ' AddOrUpdateRedeemDetail read from it too.
            dtLangData = POSBackOfficeReport.BackOfficeReport.GetLanguageDataTable(Request.PhysicalApplicationPath, "RewardPrepaidLang.xml", pageID, -1)
            ' Lists, labels and defaults are built once; on postback view state keeps them and the
            ' dates are read back from Request.Form.
            If Not Page.IsPostBack Then

                SetTextInLabel()

                ' Start date defaults to today, while the end date gets -1 parts so it starts
                ' unselected and may stay empty.
                date_startdate.InnerHtml = CLRUtility.Utilitys.ShowDropDownListDate("date_startdate", "", langID, Date.Now.Day, Date.Now.Month, Date.Now.Year, startFromYear, endYear, True, True, True, True)
                date_enddate.InnerHtml = CLRUtility.Utilitys.ShowDropDownListDate("date_enddate", "", langID, -1, -1, -1, startFromYear, endYear, True, True, True, True)

                ShowRedeemType()
                ShowCoupon()

                ' Edit mode: a redeemid that is missing or not an integer makes CInt throw, and
                ' the Catch shows the message.
                If Request.QueryString("op") IsNot Nothing Then
                    Dim dtRedeemPoint As New DataTable
                    Dim dtVoucherDetail As New DataTable
                    Dim startDate As Date = Nothing
                    Dim endDate As Date = Nothing
                    op = CInt(Request.QueryString("op"))
                    Dim redeemId As Integer = CInt(Request.QueryString("redeemid"))
                    ' The query filters Deleted=0, so a deleted or unknown id returns no rows and
                    ' the form keeps its add defaults and the Save button.
                    dtRedeemPoint = GetRedeemPointSetting(redeemId)

                    ' The type is locked while editing; Updateredeempointsetting never writes
                    ' RedeemTypeID.
                    ddlRedeemType.Enabled = False

                    If dtRedeemPoint.Rows.Count > 0 Then
                        If Not IsDBNull(dtRedeemPoint.Rows(0).Item("RedeemName")) Then
                            txtRewardName.Text = CStr(dtRedeemPoint.Rows(0).Item("RedeemName"))
                        End If

                        If Not IsDBNull(dtRedeemPoint.Rows(0).Item("RedeemFromDate")) Then
                            startDate = CDate(dtRedeemPoint.Rows(0).Item("RedeemFromDate"))
                        End If

                        If Not IsDBNull(dtRedeemPoint.Rows(0).Item("RedeemToDate")) Then
                            endDate = CDate(dtRedeemPoint.Rows(0).Item("RedeemToDate"))
                        End If
                        ' RedeemTypeID, RedeemPoint and Activated are read without a DBNull check;
                        ' a null there throws and is reported by the Catch.
                        Dim redeemtypeId As Integer = CInt(dtRedeemPoint.Rows(0).Item("RedeemTypeID"))
                        ddlRedeemType.SelectedValue = CStr(redeemtypeId)
                        ' Shown with grouping and two decimals, e.g. 1500 becomes "1,500.00".
                        txtPoint.Text = Format(dtRedeemPoint.Rows(0).Item("RedeemPoint"), "#,##0.00")

                        rdoActivate.SelectedValue = CStr(dtRedeemPoint.Rows(0).Item("Activated"))

                        If Not IsDBNull(dtRedeemPoint.Rows(0).Item("Description")) Then
                            txtRemark.Text = CStr(dtRedeemPoint.Rows(0).Item("Description"))
                        End If

                        ' Type 1 hides both extra rows, type 2 shows the coupon row, type 3 shows
                        ' the payment-amount row.
                        Select Case redeemtypeId
                            Case 1
                                RowCoupon.Attributes.Add("style", "display:none;")
                                RowPaymentAmount.Attributes.Add("style", "display:none;")
                            Case 2
                                RowCoupon.Attributes.Add("style", "")
                                RowPaymentAmount.Attributes.Add("style", "display:none;")

                                Dim couponVoucherTypeId As Integer = CInt(dtRedeemPoint.Rows(0).Item("CouponVoucherTypeID"))
                                ' Here the real op is passed, so any op other than 0 drops the
                                ' active and undeleted filter and the stored voucher type is still
                                ' found.
                                dtVoucherDetail = GetVoucherDetail(couponVoucherTypeId, op)
                                If dtVoucherDetail.Rows.Count > 0 Then
                                    ' A voucher type deleted or switched off since is not in the list
                                    ' of active ones; it is added so that the rule keeps it.
                                    If ddlCouponVoucher.Items.FindByValue(CStr(dtVoucherDetail.Rows(0).Item("VoucherTypeId"))) Is Nothing Then
                                        ddlCouponVoucher.Items.Add(New ListItem(CStr(dtVoucherDetail.Rows(0).Item("VoucherTypeName")), CStr(dtVoucherDetail.Rows(0).Item("VoucherTypeId"))))
                                    End If
                                    ddlCouponVoucher.SelectedValue = CStr(dtVoucherDetail.Rows(0).Item("VoucherTypeId"))
                                End If

                            Case 3
                                RowCoupon.Attributes.Add("style", "display:none;")
                                RowPaymentAmount.Attributes.Add("style", "")
                                txtPrice.Text = Format(dtRedeemPoint.Rows(0).Item("PerPaymentAmount"), "#,##0.00")
                        End Select

                        ' The start dropdowns are redrawn with the stored date, replacing the
                        ' today default drawn above.
                        date_startdate.InnerHtml = CLRUtility.Utilitys.ShowDropDownListDate("date_startdate", "", langID, startDate.Day, startDate.Month, startDate.Year, startFromYear, endYear, True, True, True, True)

                        ' The end date is redrawn only when one is stored; otherwise the
                        ' unselected dropdowns from first load remain.
                        If endDate <> Nothing Then
                            date_enddate.InnerHtml = CLRUtility.Utilitys.ShowDropDownListDate("date_enddate", "", langID, endDate.Day, endDate.Month, endDate.Year, startFromYear, endYear, True, True, True, True)

                        End If

                        ' Saving in edit mode goes through btnUpdate_Click, which reads redeemid
                        ' again from the query string.
                        btnSave.Visible = False
                        btnUpdate.Visible = True
                    End If

                End If
            End If

        Catch ex As Exception
            ' Any load error is shown HTML-encoded in lbError instead of breaking the page.
            lbError.Text = System.Web.HttpUtility.HtmlEncode(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Each text is fetched by its index in this page's language block, with the Thai string passed
    ''' as the default. Indexes 0–15 are used here and 16–19 by the validation messages.
    ''' </summary>
    Private Sub SetTextInLabel()
        lblHeader.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 0, strLangColumnName, "ตั้งค่าการแลกแต้ม")
        lblRedeemName.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 1, strLangColumnName, "ชื่อการแลกแต้ม")
        lblStartDate.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 2, strLangColumnName, "วันที่เริ่มต้น")
        lblEndDate.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 3, strLangColumnName, "วันหมดอายุ")
        lblRedeemType.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 4, strLangColumnName, "ประเภทการแลกแต้ม")
        lblRedeemPoint.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 5, strLangColumnName, "แต้มที่ใช้สำหรับแลก")
        lblForPoint.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 6, strLangColumnName, "แต้ม")
        lblPaymentAmount.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 7, strLangColumnName, "มูลค่า")
        lblCouponVoucher.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 8, strLangColumnName, "คูปอง")
        lblRemark.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 9, strLangColumnName, "รายละเอียดเพิ่มเติม")
        lblActivate.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 10, strLangColumnName, "เปิดใช้งาน")
        ' Cleared first so the two items are not duplicated; values 1 and 0 are what ends up in
        ' the Activated column, with the first item selected by default.
        rdoActivate.Items.Clear()
        rdoActivate.Items.Add(New ListItem(POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 11, strLangColumnName, "ใช่"), 1))
        rdoActivate.Items.Add(New ListItem(POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 12, strLangColumnName, "ไม่ใช่"), 0))
        rdoActivate.SelectedIndex = 0
        btnSave.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 13, strLangColumnName, "บันทึก")
        btnUpdate.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 14, strLangColumnName, "บันทึกการปรับปรุง")
        btnCancel.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 15, strLangColumnName, "ยกเลิก")
    End Sub
    ''' <summary>
    ''' Binds the redeem types, showing Description and using RedeemTypeID as the value; an empty
    ''' table leaves the list unbound.
    ''' </summary>
    Public Sub ShowRedeemType()
        Dim dtRedeemType As New DataTable

        dtRedeemType = GetRedeemPointType()

        If dtRedeemType.Rows.Count > 0 Then
            ddlRedeemType.DataTextField = "Description"
            ddlRedeemType.DataValueField = "RedeemTypeID"
            ddlRedeemType.DataSource = dtRedeemType
            ddlRedeemType.DataBind()
        End If

    End Sub

    ''' <summary>
    ''' Binds every coupon voucher allowed under the current op; with op 0 that means only active,
    ''' undeleted ones.
    ''' </summary>
    Public Sub ShowCoupon()
        Dim dtVoucherDetail As New DataTable
        Dim strSQL As String = ""

        dtVoucherDetail = GetVoucherDetail(-1, op)

        If dtVoucherDetail.Rows.Count > 0 Then
            ddlCouponVoucher.DataTextField = "VoucherTypeName"
            ddlCouponVoucher.DataValueField = "VoucherTypeId"
            ddlCouponVoucher.DataSource = dtVoucherDetail
            ddlCouponVoucher.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Only voucher types with typeid 4 or 5 and ReuseCoupon=2 qualify. A couponId of -1 means all
    ''' of them. For example (7, 0) adds "AND VoucherTypeId=7 AND deleted=0 AND activated=1".
    ''' </summary>
    Public Function GetVoucherDetail(ByVal couponId As Integer, ByVal op As Integer) As DataTable
        Dim strSQL As String = ""

        strSQL = "SELECT VoucherTypeId,VoucherTypeName,VoucherHeader FROM voucherdetail WHERE typeid in(4,5) And ReuseCoupon=2"
        If couponId <> -1 Then
            strSQL = strSQL & " AND VoucherTypeId=" & couponId
        End If

        If op = 0 Then
            strSQL = strSQL & " AND deleted=0 AND activated=1"
        End If

        Return objDB.List(strSQL, objCnn)
    End Function

    Public Function GetRedeemPointType() As DataTable
        Dim strSQL As String = ""

        ' Every row of the type table is returned, unfiltered and in database order.
        strSQL = "SELECT RedeemTypeID,Description FROM redeempointtype"
        Return objDB.List(strSQL, objCnn)

    End Function

    ''' <summary>
    ''' Joins the type table to pick up the type description; a redeemId of -1 or less returns every
    ''' undeleted setting.
    ''' </summary>
    Public Function GetRedeemPointSetting(ByVal redeemId As Integer) As DataTable
        Dim strSQL As String = ""

        strSQL = "SELECT ps.RedeemId,ps.RedeemTypeID,pt.Description AS RedeemTypeName,ps.RedeemName,ps.RedeemFromDate,ps.RedeemToDate,ps.RedeemPoint, " & vbCrLf & _
                    "ps.PerPaymentAmount,ps.Activated,ps.Description,ps.Updatedate,ps.InsertDate,ps.CouponVoucherTypeID " & vbCrLf & _
                    "FROM redeempointsetting ps, redeempointtype pt WHERE ps.RedeemTypeID=pt.RedeemTypeID AND ps.Deleted=0"

        If redeemId > -1 Then
            strSQL = strSQL & " AND ps.RedeemId=" & redeemId
        End If

        Return objDB.List(strSQL, objCnn)

    End Function

    Public Function CreateRedeempointsetting(ByVal redeemName As String, ByVal startDate As String, _
                                                ByVal endDate As String, ByVal activate As Integer, _
                                                ByVal redeemPoint As Integer, ByVal perPaymentAmount As Decimal, ByVal couponId As Integer, _
                                                ByVal redeemTypeId As Integer, ByVal description As String, ByVal inputBy As Integer) As Integer
        Dim dtMaxId As New DataTable
        Dim redeemId As Integer
        Dim strSQL As String = ""

        ' The new id is MAX(redeemid)+1, and an empty table (no rows or a NULL max) gives 1; e.g.
        ' max 12 gives 13.
        redeemId = 1

        strSQL = "SELECT MAX(redeemid)AS maxId FROM redeempointsetting"
        dtMaxId = objDB.List(strSQL, objCnn)

        If dtMaxId.Rows.Count > 0 Then
            If Not IsDBNull(dtMaxId.Rows(0).Item("maxId")) Then
                redeemId = dtMaxId.Rows(0).Item("maxId") + 1
            Else
                redeemId = 1
            End If
        Else
            redeemId = 1
        End If

        ' startDate and endDate arrive as ready SQL literal text, and endDate may be the word
        ' NULL. Name, description and coupon go in as parameters, with single quotes stripped from
        ' the texts.
        strSQL = "INSERT INTO redeempointsetting(redeemid,redeemtypeid,redeemname,RedeemFromDate,RedeemToDate," & vbCrLf & _
               "redeempoint,PerPaymentAmount,activated,Description,UpdateBy,UpdateDate,CouponVoucherTypeID)" & _
               "VALUES(" & redeemId & "," & redeemTypeId & ",@RedeemName," & startDate & "," & endDate & "," & _
                     redeemPoint & "," & perPaymentAmount & "," & activate & ",@Description," & inputBy & "," & CLRUtility.Utilitys.FormatDateTime(Now) & ",@CouponId)"

        Dim cmdInsert As New MySqlCommand(strSQL, objCnn)
        cmdInsert.Parameters.AddWithValue("@RedeemName", redeemName.Replace("'", ""))
        cmdInsert.Parameters.AddWithValue("@Description", description.Replace("'", ""))
        cmdInsert.Parameters.AddWithValue("@CouponId", couponId)
        cmdInsert.ExecuteNonQuery()

        ' Returns the computed id, not the row count.
        Return redeemId
    End Function

    Public Function Updateredeempointsetting(ByVal redeemId As Integer, ByVal redeemName As String, ByVal startDate As String, _
                                                ByVal endDate As String, ByVal activate As Integer, _
                                                ByVal redeemPoint As Integer, ByVal perPaymentAmount As Decimal, ByVal couponId As Integer, _
                                                ByVal redeemTypeId As Integer, ByVal description As String, ByVal inputBy As Integer) As Integer

        Dim strSQL As String = ""

        ' Rewrites every editable column except the type, keyed by redeemid; the coupon id is
        ' built into the text rather than passed as a parameter.
        strSQL = "UPDATE redeempointsetting SET redeemname=@RedeemName,RedeemFromDate=" & startDate & ",RedeemToDate=" & endDate & _
                    ",Activated=" & activate & ",redeempoint=" & redeemPoint & ",PerPaymentAmount=" & perPaymentAmount & _
                    ",Description=@Description,UpdateBy=" & inputBy & ",UpdateDate=" & CLRUtility.Utilitys.FormatDateTime(Now) & ",Couponvouchertypeid=" & couponId & _
                    " WHERE redeemid=" & redeemId

        Dim cmdUpdate As New MySqlCommand(strSQL, objCnn)
        cmdUpdate.Parameters.AddWithValue("@RedeemName", redeemName.Replace("'", ""))
        cmdUpdate.Parameters.AddWithValue("@Description", description.Replace("'", ""))
        ' Returns the affected-row count, which AddOrUpdateRedeemDetail ignores.
        Return cmdUpdate.ExecuteNonQuery()

    End Function
    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click

        ' An id of 0 tells AddOrUpdateRedeemDetail to insert.
        AddOrUpdateRedeemDetail(0)

    End Sub

    Private Sub AddOrUpdateRedeemDetail(ByVal redeemID As Integer)
        Dim strError As String = ""
        Dim point As Decimal

        Dim startDate As Date = Nothing
        Dim strStartDate As String
        Dim endDate As Date = Nothing
        Dim strEndDate As String

        Try
            ' The date dropdowns post their parts as name_Day, name_Month and name_Year. A missing
            ' start part stops with a message, and an impossible date such as 31 April throws in
            ' New Date and reaches the Catch.
            If Request.Form("date_startdate_Day") <> "" And Request.Form("date_startdate_Month") <> "" And Request.Form("date_startdate_Year") <> "" And Request.Form("date_startdate_Day") <> "" Then
                startDate = New Date(CInt(Request.Form("date_startdate_Year")), CInt(Request.Form("date_startdate_Month")), CInt(Request.Form("date_startdate_Day")))
            Else
                validate_startdate.InnerHtml = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 19, strLangColumnName, "Check format date.")
                Exit Sub
            End If

            ' The end date is optional: any blank part leaves it at Nothing, which becomes the SQL
            ' literal NULL.
            If Request.Form("date_enddate_Day") <> "" And Request.Form("date_enddate_Month") <> "" And Request.Form("date_enddate_Year") <> "" And Request.Form("date_enddate_Day") <> "" Then
                endDate = New Date(CInt(Request.Form("date_enddate_Year")), CInt(Request.Form("date_enddate_Month")), CInt(Request.Form("date_enddate_Day")))
            End If

            strStartDate = CLRUtility.Utilitys.FormatDate(startDate)

            If endDate = Nothing Then
                strEndDate = "NULL"
            Else
                strEndDate = CLRUtility.Utilitys.FormatDate(endDate)
            End If


            ' Only numeric text is accepted; it is later turned into an Integer with
            ' Convert.ToInt32, so 10.6 is stored as 11.
            If IsNumeric(txtPoint.Text) Then
                point = txtPoint.Text
            Else
                lbPointValidate.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 16, strLangColumnName, "ตรวจสอบการกำหนดแต้มอีกครั้ง")
                Exit Sub
            End If

            Dim couponId As Integer = 0
            Dim price As Decimal = 0

            ' Each type checks only its own input, and the row styles are set again so the right
            ' rows show if validation stops and the page is redrawn. Type 1 keeps couponId and
            ' price at 0.
            Select Case ddlRedeemType.SelectedValue
                Case 1
                    RowCoupon.Attributes.Add("style", "display:none;")
                    RowPaymentAmount.Attributes.Add("style", "display:none;")

                Case 2
                    RowCoupon.Attributes.Add("style", "")
                    RowPaymentAmount.Attributes.Add("style", "display:none;")
                    ' -1 marks no coupon chosen and stops with a message.
                    If ddlCouponVoucher.SelectedValue <> -1 Then
                        couponId = ddlCouponVoucher.SelectedValue
                    Else
                        lbCouponValidate.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 17, strLangColumnName, "ตรวจสอบการเลือกคูปองอีกครั้ง")
                        Exit Sub
                    End If
                Case 3
                    RowCoupon.Attributes.Add("style", "display:none;")
                    RowPaymentAmount.Attributes.Add("style", "")

                    If IsNumeric(txtPrice.Text) Then
                        price = CDec(txtPrice.Text)
                    Else
                        lbforPrice.Text = POSBackOfficeReport.BackOfficeReport.GetLanguageText(dtLangData, 18, strLangColumnName, "ตรวจสอบการกำหนดราคาอีกครั้ง")
                        Exit Sub
                    End If
            End Select

            ' A new insert takes the id returned by the create call; any other id updates that
            ' row.
            If redeemID = 0 Then
                redeemID = CreateRedeempointsetting(txtRewardName.Text, strStartDate, strEndDate, CInt(rdoActivate.SelectedValue), Convert.ToInt32(point), price, couponId, _
                                                    CInt(ddlRedeemType.SelectedValue), txtRemark.Text, staffId)
            Else

                Updateredeempointsetting(redeemID, txtRewardName.Text, strStartDate, strEndDate, CInt(rdoActivate.SelectedValue), Convert.ToInt32(point), price, couponId, _
                                         CInt(ddlRedeemType.SelectedValue), txtRemark.Text, staffId)

            End If

        Catch ex As Exception
            lbError.Text = System.Web.HttpUtility.HtmlEncode(ex.Message)
            ' On failure the page stays put so the error is seen; the redirect below runs only on
            ' success.
            Exit Sub
        End Try

        ' Kept outside the Try because Response.Redirect ends the request by throwing
        ' ThreadAbortException, which Catch ex As Exception would otherwise show as an error.
        Response.Redirect("../Redeem/RedeemManagement.aspx")

    End Sub

    Protected Sub btnUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        ' The postback keeps the original URL, so the id of the row being edited is still in the
        ' query string.
        Dim redeemID As Integer = CInt(Request.QueryString("redeemid"))

        AddOrUpdateRedeemDetail(redeemID)

    End Sub

    Protected Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Leaves without writing anything.
        Response.Redirect("../Redeem/RedeemManagement.aspx")
    End Sub

    Private Sub RedeemEdit_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' Runs at the end of every request, including after a redirect, so the per-request
        ' connection is always closed.
        objCnn.Close()
    End Sub

    Private Sub ddlRedeemType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlRedeemType.SelectedIndexChanged
        ' Uses the same row visibility as Page_Load and AddOrUpdateRedeemDetail, so the three
        ' switches must be changed together.
        Select Case ddlRedeemType.SelectedValue
            Case 1
                RowCoupon.Attributes.Add("style", "display:none;")
                RowPaymentAmount.Attributes.Add("style", "display:none;")
            Case 2
                RowCoupon.Attributes.Add("style", "")
                RowPaymentAmount.Attributes.Add("style", "display:none;")
            Case 3
                RowCoupon.Attributes.Add("style", "display:none;")
                RowPaymentAmount.Attributes.Add("style", "")
        End Select
    End Sub
End Class
