' Creates a new reward-point setting, or loads and updates an existing one chosen by the rewardid
' query string. Page_Load opens a MySQL connection on every request, and the Unload handler closes
' it. On first load it fills the labels, date pickers, base-on list and pay-type checkboxes, then
' copies a stored record into them. Both Save and Update go through AddOrUpdateRewardPointSetting,
' which validates the posted values and calls CreateRewardPointSetting or
' UpdateRewardPointSetting. Those two read the pay-type checkboxes themselves. A base-on value of
' 3 switches the form to the pay-type list and writes one RewardPointPaymentSetting row per ticked
' type.
Imports POSMySQL.POSControl
Imports MySql.Data.MySqlClient
Imports System.Data
Imports POSBackOfficeReport
Imports CLRUtility
Imports System.configuration


Partial Public Class RewardEdit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Every query on this page goes through objDB's List and sqlExecute helpers, using the
    ''' connection it hands out in Page_Load.
    ''' </summary>
    Private objDB As CDBUtil = New CDBUtil()
    ''' <summary>
    ''' Starts as an unopened connection, so RewardEdit_Unload still has an object to close if
    ''' EstablishConnection throws.
    ''' </summary>
    Private objCnn As New MySqlConnection()
    ''' <summary>
    ''' Written as UpdateBy on every insert and update; nothing on this page changes it from 1.
    ''' </summary>
    Private staffId As Integer = 1

    ''' <summary>
    ''' Holds the text rows for page 5002 from RewardPrepaidLang.xml, reloaded on every request
    ''' because the validation messages on postback read it too.
    ''' </summary>
    Dim dtLangData As DataTable
    Dim pageID As Integer = 5002
    ''' <summary>
    ''' Picks which column GetLanguageText reads; Page_Load rebuilds it from the session, so Lang2
    ''' only stands when LangID is absent.
    ''' </summary>
    Dim strLangColumnName As String = "Lang2"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        '------------แก้ไขตรงส่วนนี้-------------------
        Dim setEndYear As Integer
        Dim setStartYear As Integer
        ' Missing or non-numeric settings fall back to 5 for both year values, which are passed as
        ' the year range of every date picker on the page.
        Dim setStringYear As String = ConfigurationManager.AppSettings("DisplayStartYear")
        If IsNumeric(setStringYear) Then
            setStartYear = CInt(setStringYear)
        Else
            setStartYear = 5
        End If
        setStringYear = ConfigurationManager.AppSettings("DisplayEndYear")
        If IsNumeric(setStringYear) Then
            setEndYear = CInt(setStringYear)
        Else
            setEndYear = 5
        End If
        '---------------------------------------------

        Dim curLanguage As Integer = 2
        ' A session LangID of 1, for example, gives the column name "Lang1".
        If (Session("LangID") IsNot Nothing) Then
            curLanguage = CInt(Session("LangID"))
        End If
        strLangColumnName = "Lang" & curLanguage

        ' The -1 passed here is handed on as is; the table is indexed by row number in
        ' SetTextInLabel and the validation messages.
        dtLangData = BackOfficeReport.GetLanguageDataTable(Request.PhysicalApplicationPath, "RewardPrepaidLang.xml", CStr(pageID), -1)

        Try
            ' Opened before the postback check so the button handlers that run later in the same
            ' request can use it.
            objCnn = objDB.EstablishConnection
            ' Controls keep their values through view state on postbacks, so refilling them here
            ' would overwrite what the user chose.
            If Me.Page.IsPostBack = False Then
                SetTextInLabel()
                ErrorMessage.InnerHtml = ""
                ' The start picker defaults to today; the end picker gets -1 for day, month and
                ' year instead of a date.
                date_startdate.InnerHtml = Utilitys.ShowDropDownListDate("date_startdate", "", curLanguage, Now.Day, Now.Month, Now.Year, setStartYear, setEndYear, True, True, True, True)
                date_enddate.InnerHtml = Utilitys.ShowDropDownListDate("date_enddate", "", curLanguage, -1, -1, -1, setStartYear, setEndYear, True, True, True, True)
                ShowRewardType()
                ShowPayType()

                ' The presence of op is what selects edit mode; rewardid names the record. If no
                ' row is found, the form stays in create mode with Save shown.
                If (Request.QueryString("op") IsNot Nothing) Then
                    Dim tblData As New DataTable
                    Dim tblPayment As New DataTable
                    Dim dtStartPointTime As Date = Date.MinValue
                    Dim dtEndPointTime As Date = Date.MinValue
                    Dim op As Integer = CInt(Request.QueryString("op"))
                    Dim rewardId As Integer = CInt(Request.QueryString("rewardid"))
                    tblData = GetRewardPointPointSetting(rewardId)
                    If (tblData.Rows.Count > 0) Then
                        If Not IsDBNull(tblData.Rows(0)("RewardName")) Then txtRewardName.Text = CStr(tblData.Rows(0)("RewardName"))
                        ' Date.MinValue stays as a marker when the column is NULL. Only the end
                        ' date checks it before rebuilding its picker, so a NULL start date is
                        ' shown as day 1, month 1, year 1.
                        If Not IsDBNull(tblData.Rows(0)("StartPointTime")) Then dtStartPointTime = CDate(tblData.Rows(0)("StartPointTime"))
                        If Not IsDBNull(tblData.Rows(0)("EndPointTime")) Then dtEndPointTime = CDate(tblData.Rows(0)("EndPointTime"))
                        Dim pointBaseOn As Integer = CInt(tblData.Rows(0)("PointBaseOn"))
                        ' The value must be one of the BaseOnID values bound by ShowRewardType,
                        ' which is why ShowRewardType runs first.
                        ddlRewardPointBaseOn.SelectedValue = pointBaseOn
                        ' Shows two decimals with grouping, for example 1234.5 becomes "1,234.50".
                        txtPrice.Text = Format(tblData.Rows(0)("CalculatePrice"), "#,##0.00")
                        txtPoint.Text = Format(tblData.Rows(0)("PerPoint"), "#,##0.00")

                        txtStartCalculate.Text = Format(tblData.Rows(0)("StartPriceForCalculatePoint"), "#,##0.00")
                        ' The stored 1 or 0 selects one of the two items SetTextInLabel added,
                        ' whose values are also 1 and 0.
                        ddlRounding.SelectedValue = CStr(tblData.Rows(0)("IsPointRoundingUp"))
                        rdoActivate.SelectedValue = CStr(tblData.Rows(0)("Activated"))
                        rdoServiceCharge.SelectedValue = CStr(tblData.Rows(0)("CalculateIncludeServiceCharge"))
                        rdoBonusProduct.SelectedValue = CStr(tblData.Rows(0)("CalculateIncludeBonusProduct"))
                        If Not IsDBNull(tblData.Rows(0)("Description")) Then txtRemark.Text = CStr(tblData.Rows(0)("Description"))

                        ' Ticks the boxes for the stored pay types; ShowPayType must already have
                        ' bound the checkboxes or nothing can match.
                        If (pointBaseOn = 3) Then 'Get Data Payment Type
                            Dim payId As Integer = 0
                            tblPayment = GetRewardPointPaymentSetting(rewardId)
                            If (tblPayment.Rows.Count > 0) Then
                                For i As Integer = 0 To tblPayment.Rows.Count - 1
                                    payId = CInt(tblPayment.Rows(i)("PayTypeId"))
                                    For index = 0 To cbkPaytype.Items.Count - 1
                                        ' Compares as numbers. Exit For stops at the first
                                        ' matching box, so each stored row ticks at most one box.
                                        If CDbl(cbkPaytype.Items(index).Value) = payId Then
                                            cbkPaytype.Items(index).Selected = True
                                            Exit For
                                        End If
                                    Next
                                Next
                            End If
                        End If
                        ' Replaces the today default from the first fill with the stored start
                        ' date.
                        date_startdate.InnerHtml = Utilitys.ShowDropDownListDate("date_startdate", "", curLanguage, dtStartPointTime.Day, dtStartPointTime.Month, dtStartPointTime.Year, setStartYear, setEndYear, True, True, True, True)
                        If dtEndPointTime <> Date.MinValue Then
                            date_enddate.InnerHtml = Utilitys.ShowDropDownListDate("date_enddate", "", curLanguage, dtEndPointTime.Day, dtEndPointTime.Month, dtEndPointTime.Year, setStartYear, setEndYear, True, True, True, True)
                        End If

                        ' Same visibility rule as ddlRewardPointBaseOn_SelectedIndexChanged; the
                        ' two must be changed together.
                        If (pointBaseOn = 3) Then
                            row1.Attributes.Add("style", "") ' Payment type row
                            row2.Attributes.Add("style", "display:none;") ' Service charge row
                            row3.Attributes.Add("style", "display:none;") 'Bonus product row
                        Else
                            row1.Attributes.Add("style", "display:none;") ' Payment type row
                            row2.Attributes.Add("style", "") ' Service charge row
                            row3.Attributes.Add("style", "") 'Bonus product row
                        End If

                        ' With Save hidden, a postback can only come through btnUpdate_Click,
                        ' which reads rewardid from the query string again.
                        btnSave.Visible = False
                        btnUpdate.Visible = True
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure while loading, including the connection, is shown HTML-encoded in the
            ' page instead of as an error page.
            ErrorMessage.InnerHtml = System.Web.HttpUtility.HtmlEncode(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Each label takes the row with the given index from dtLangData for the current language
    ''' column, with the literal passed as the last argument.
    ''' </summary>
    Private Sub SetTextInLabel()
        lblHeader.Text = BackOfficeReport.GetLanguageText(dtLangData, 0, strLangColumnName, "Reward Point Setting")
        lblRewardName.Text = BackOfficeReport.GetLanguageText(dtLangData, 1, strLangColumnName, "ชื่อการให้แต้ม")
        lblStartDate.Text = BackOfficeReport.GetLanguageText(dtLangData, 2, strLangColumnName, "วันที่เริ่มต้น")
        lblEndDate.Text = BackOfficeReport.GetLanguageText(dtLangData, 3, strLangColumnName, "วันที่สิินสุด")
        lblRewardBaseOn.Text = BackOfficeReport.GetLanguageText(dtLangData, 4, strLangColumnName, "คิดแต้มสะสมตาม")
        lblPerPoint.Text = BackOfficeReport.GetLanguageText(dtLangData, 5, strLangColumnName, "แต้ม")
        lblStartCalculate.Text = BackOfficeReport.GetLanguageText(dtLangData, 6, strLangColumnName, "เติ่มต้นคำนวณที่")
        lblPointRounding.Text = BackOfficeReport.GetLanguageText(dtLangData, 7, strLangColumnName, "การปัดเศษ")

        ' Clearing first keeps the items from being added twice; 1 and 0 are the values stored in
        ' IsPointRoundingUp and selected back in Page_Load.
        ddlRounding.Items.Clear()
        ddlRounding.Items.Add(New ListItem(BackOfficeReport.GetLanguageText(dtLangData, 8, strLangColumnName, "ปัดทศนิยมขึ้น"), 1))
        ddlRounding.Items.Add(New ListItem(BackOfficeReport.GetLanguageText(dtLangData, 9, strLangColumnName, "ปัดทศนิยมลง"), 0))
        ddlRounding.SelectedIndex = 0

        lblPayType.Text = BackOfficeReport.GetLanguageText(dtLangData, 10, strLangColumnName, "ประเภทการชำระเงิน")
        lblRemark.Text = BackOfficeReport.GetLanguageText(dtLangData, 11, strLangColumnName, "หมายเหตุ")
        lblCalculateServiceCharge.Text = BackOfficeReport.GetLanguageText(dtLangData, 12, strLangColumnName, "รวมค่า Service Charge ในการคำนวณใช่หรือไม่")

        rdoServiceCharge.Items.Clear()
        ' Text rows 15 and 16 are shared by all three yes/no lists, which all use 1 for the first
        ' item and 0 for the second.
        rdoServiceCharge.Items.Add(New ListItem(BackOfficeReport.GetLanguageText(dtLangData, 15, strLangColumnName, "ใช่"), 1))
        rdoServiceCharge.Items.Add(New ListItem(BackOfficeReport.GetLanguageText(dtLangData, 16, strLangColumnName, "ไม่ใช่"), 0))
        rdoServiceCharge.SelectedIndex = 0


        lblIncludeBonusProduct.Text = BackOfficeReport.GetLanguageText(dtLangData, 13, strLangColumnName, "รวมสินค้าแลก/แถมในการคำนวณใช่หรือไม่")

        rdoBonusProduct.Items.Clear()
        rdoBonusProduct.Items.Add(New ListItem(BackOfficeReport.GetLanguageText(dtLangData, 15, strLangColumnName, "ใช่"), 1))
        rdoBonusProduct.Items.Add(New ListItem(BackOfficeReport.GetLanguageText(dtLangData, 16, strLangColumnName, "ไม่ใช่"), 0))
        rdoBonusProduct.SelectedIndex = 0

        lblActivate.Text = BackOfficeReport.GetLanguageText(dtLangData, 14, strLangColumnName, "เปิดใช้งาน")
        rdoActivate.Items.Clear()
        rdoActivate.Items.Add(New ListItem(BackOfficeReport.GetLanguageText(dtLangData, 15, strLangColumnName, "ใช่"), 1))
        rdoActivate.Items.Add(New ListItem(BackOfficeReport.GetLanguageText(dtLangData, 16, strLangColumnName, "ไม่ใช่"), 0))
        rdoActivate.SelectedIndex = 0

        btnSave.Text = BackOfficeReport.GetLanguageText(dtLangData, 17, strLangColumnName, "บันทึก")
        btnUpdate.Text = BackOfficeReport.GetLanguageText(dtLangData, 18, strLangColumnName, "บันทีกการแก้ไข")
        btnCancel.Text = BackOfficeReport.GetLanguageText(dtLangData, 19, strLangColumnName, "ยกเลิก")
    End Sub

    ''' <summary>
    ''' Runs at the end of every request, closing the connection Page_Load opened.
    ''' </summary>
    Public Sub RewardEdit_Unload(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Unload
        objCnn.Close()
    End Sub

#Region "----------------Show Data -----------------"

    ''' <summary>
    ''' If the base-on table is empty, the list is left unbound.
    ''' </summary>
    Public Sub ShowRewardType()

        Dim tblRewardType As New DataTable
        tblRewardType = GetRewardPointBaseOn()
        If (tblRewardType.Rows.Count > 0) Then
            ddlRewardPointBaseOn.DataTextField = "Description"
            ddlRewardPointBaseOn.DataValueField = "BaseOnID"
            ddlRewardPointBaseOn.DataSource = tblRewardType
            ddlRewardPointBaseOn.DataBind()
        End If
    End Sub

    Public Sub ShowPayType()

        Dim tblPaytype As New DataTable
        Dim sql As String = ""

        ' Deleted pay types and other-receipt pay types get no checkbox, so a stored pay type in
        ' that set is never ticked in Page_Load.
        sql = "SELECT typeid,paytype FROM paytype WHERE deleted=0 AND IsOtherReceipt=0"
        tblPaytype = objDB.List(sql, objCnn)
        If (tblPaytype.Rows.Count > 0) Then
            cbkPaytype.DataTextField = "paytype"
            cbkPaytype.DataValueField = "typeid"
            cbkPaytype.DataSource = tblPaytype
            cbkPaytype.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' rewardId is an Integer, so the concatenation can only add digits to the query.
    ''' </summary>
    Public Function GetRewardPointPointSetting(ByVal rewardId As Integer) As DataTable

        Dim strSql As String = ""
        strSql = "SELECT RewardSettingID,RewardName,StartPointTime,EndPointTime,Activated,CalculatePrice,PerPoint,PointBaseOn,StartPriceForCalculatePoint, IsPointRoundingUp, CalculateIncludeServiceCharge, CalculateIncludeBonusProduct, Description, UpdateBy, UpdateDate FROM rewardpointsetting WHERE RewardSettingID=" & rewardId
        Return objDB.List(strSql, objCnn)
    End Function
    Public Function GetRewardPointPaymentSetting(ByVal rewardId As Integer) As DataTable

        Dim strSql As String = ""
        strSql = "SELECT * FROM RewardPointPaymentSetting WHERE RewardSettingID=" & rewardId
        Return objDB.List(strSql, objCnn)
    End Function

    ''' <summary>
    ''' Declared without a return type, so it returns Object, and ShowRewardType assigns that to a
    ''' DataTable.
    ''' </summary>
    Public Function GetRewardPointBaseOn()

        Dim strSql As String = ""
        strSql = "SELECT BaseOnID,Description FROM rewardpointbaseon"
        Return objDB.List(strSql, objCnn)
    End Function

    ''' <summary>
    ''' Returns the new id, or 0 if the writes fail. The id is not generated by the database but
    ''' taken as MAX plus one, read just before the insert.
    ''' </summary>
    Public Function CreateRewardPointSetting(ByVal rewardName As String, ByVal startDate As String, ByVal endDate As String, ByVal activate As Integer, ByVal calculatePrice As Decimal, ByVal perPoint As Decimal, ByVal pointBaseOn As Integer, ByVal startPriceForCalculate As Decimal, ByVal isPointRoundUp As Integer, ByVal calculateIncludeServiceCharge As Integer, ByVal calculateIncludeBonusProduct As Integer, ByVal description As String, ByVal inputBy As Integer) As Integer

        Dim tblMaxId As New DataTable
        Dim strSql As String = ""
        Dim maxId As Integer = 1

        ' With a highest id of 7 the new row gets 8; on an empty table MAX returns NULL and the id
        ' is 1.
        strSql = "SELECT MAX(RewardSettingID)AS maxId FROM rewardpointsetting"
        tblMaxId = objDB.List(strSql, objCnn)
        If (tblMaxId.Rows.Count > 0) Then
            If Not IsDBNull(tblMaxId.Rows(0)("maxId")) Then
                maxId = tblMaxId.Rows(0)("maxId") + 1
            Else
                maxId = 1
            End If
        Else
            maxId = 1
        End If

        ' Apostrophes are removed before the values are bound as parameters, so "Chef's Pick" is
        ' stored as "Chefs Pick"; the update does the same.
        Dim cleanRewardName As String = rewardName.Replace("'", "")
        Dim cleanDescription As String = description.Replace("'", "")
        strSql = "INSERT INTO rewardpointsetting(RewardSettingID,RewardName,StartPointTime,EndPointTime,Activated,CalculatePrice,PerPoint,PointBaseOn,StartPriceForCalculatePoint, IsPointRoundingUp,CalculateIncludeServiceCharge,CalculateIncludeBonusProduct,Description,UpdateBy,UpdateDate)"
        ' startDate and endDate are spliced in as given, so callers pass either a value from
        ' Utilitys.FormatDate or the word NULL.
        strSql &= "VALUES(" & maxId & ",@RewardName," & startDate & "," & endDate & "," & activate & "," & calculatePrice & "," & perPoint & "," & pointBaseOn & "," & startPriceForCalculate & "," & isPointRoundUp & "," & calculateIncludeServiceCharge & "," & calculateIncludeBonusProduct & ",@Description," & inputBy & "," & Utilitys.FormatDateTime(Now) & ")"

        Dim sqlPayment As String = ""
        ' One insert per ticked box, all in one batch that uses the same new id as the setting
        ' row.
        If (pointBaseOn = 3) Then
            For i As Integer = 0 To cbkPaytype.Items.Count - 1
                If (cbkPaytype.Items(i).Selected = True) Then
                    sqlPayment &= "INSERT INTO RewardPointPaymentSetting(RewardSettingID,paytypeid)VALUES(" & maxId & "," & cbkPaytype.Items(i).Value & ");" & vbCrLf
                End If
            Next
        End If

        ' The setting row and its payment rows are written in one transaction, so a failing
        ' payment batch leaves no setting row behind.
        Dim trnSetting As MySqlTransaction = objCnn.BeginTransaction()
        Try
            Dim cmdSetting As New MySqlCommand(strSql, objCnn, trnSetting)
            cmdSetting.Parameters.AddWithValue("@RewardName", cleanRewardName)
            cmdSetting.Parameters.AddWithValue("@Description", cleanDescription)
            cmdSetting.ExecuteNonQuery()
            If (sqlPayment <> "") Then objDB.sqlExecute(sqlPayment, objCnn)
            trnSetting.Commit()
            CreateRewardPointSetting = maxId
        Catch ex As Exception
            ' Any exception rolls the transaction back and returns 0, which the caller reports as
            ' a failed save.
            trnSetting.Rollback()
            CreateRewardPointSetting = 0
        End Try
    End Function

    ''' <summary>
    ''' Reports failure by returning False rather than throwing; the caller shows the same
    ''' save-failed message as for a failed create.
    ''' </summary>
    Public Function UpdateRewardPointSetting(ByVal rewardId As Integer, ByVal rewardName As String, ByVal startDate As String, ByVal endDate As String, ByVal activate As Integer, ByVal calculatePrice As Decimal, ByVal perPoint As Decimal, ByVal pointBaseOn As Integer, ByVal startPriceForCalculate As Decimal, ByVal isPointRoundUp As Integer, ByVal calculateIncludeServiceCharge As Integer, ByVal calculateIncludeBonusProduct As Integer, ByVal description As String, ByVal inputBy As Integer) As Boolean

        Dim strSql As String = ""

        Dim cleanRewardName As String = rewardName.Replace("'", "")
        Dim cleanDescription As String = description.Replace("'", "")
        strSql = "UPDATE rewardpointsetting SET RewardName=@RewardName,StartPointTime=" & startDate & ",EndPointTime=" & endDate & ",Activated=" & activate & ",CalculatePrice=" & calculatePrice & ",PerPoint=" & perPoint & ",PointBaseOn=" & pointBaseOn & ",StartPriceForCalculatePoint=" & startPriceForCalculate & ",IsPointRoundingUp=" & isPointRoundUp & ",CalculateIncludeServiceCharge=" & calculateIncludeServiceCharge & ",CalculateIncludeBonusProduct=" & calculateIncludeBonusProduct & ",Description=@Description,UpdateBy=" & inputBy & ",UpdateDate=" & Utilitys.FormatDateTime(Now) & " WHERE RewardSettingID=" & rewardId

        Dim sqlPayment As String = ""
        If (pointBaseOn = 3) Then
            For i As Integer = 0 To cbkPaytype.Items.Count - 1
                If (cbkPaytype.Items(i).Selected = True) Then
                    sqlPayment &= "INSERT INTO RewardPointPaymentSetting(RewardSettingID,paytypeid)VALUES(" & rewardId & "," & cbkPaytype.Items(i).Value & ");" & vbCrLf
                End If
            Next
            ' The DELETE is prepended only when at least one box is ticked, so the stored pay
            ' types are replaced rather than added to. With boxes 2 and 5 ticked, the old rows for
            ' the reward are deleted, then two rows are inserted.
            If (sqlPayment <> "") Then sqlPayment = "DELETE FROM RewardPointPaymentSetting WHERE RewardSettingID=" & rewardId & ";" & vbCrLf & sqlPayment
        End If

        Try
            Dim cmdSetting As New MySqlCommand(strSql, objCnn)
            cmdSetting.Parameters.AddWithValue("@RewardName", cleanRewardName)
            cmdSetting.Parameters.AddWithValue("@Description", cleanDescription)
            cmdSetting.ExecuteNonQuery()
            If (sqlPayment <> "") Then objDB.sqlExecute(sqlPayment, objCnn)
            UpdateRewardPointSetting = True

        Catch ex As Exception
            UpdateRewardPointSetting = False
        End Try
    End Function

#End Region

    ''' <summary>
    ''' An id of 0 tells the shared routine to insert rather than update.
    ''' </summary>
    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
        AddOrUpdateRewardPointSetting(0)
    End Sub

    ''' <summary>
    ''' An id of 0 creates a new reward, and any other id updates that reward. The checks run in
    ''' order: start date, price, points, start amount, payment types. The first failure writes its
    ''' message to its label and returns without saving or redirecting; so does a failed save.
    ''' </summary>
    Private Sub AddOrUpdateRewardPointSetting(ByVal rewardPointID As Integer)

        Dim dtStartDate As Date = Date.MinValue
        Dim pricePerMoneyCalculate As Decimal
        Dim pointPerPrice As Decimal
        Dim startPointForCalculate As Decimal
        Dim sStartDate As String
        Dim sEndDate As String
        Dim dtEndDate As Date = Date.MinValue
        Dim payTypeIds As String = ""

        'Case check date
        Try
            ' The dates are read from Request.Form rather than from controls because the pickers
            ' are HTML written into InnerHtml; the field names add _Day, _Month and _Year to the
            ' prefix passed to ShowDropDownListDate.
            If (Request.Form("date_startdate_Day") <> "" And Request.Form("date_startdate_Month") <> "" And Request.Form("date_startdate_Year") <> "" And Request.Form("date_startdate_Day") <> "") Then
                ' New Date throws for an impossible date such as 31 in month 2; the outer Catch
                ' shows that message.
                dtStartDate = New Date(CInt(Request.Form("date_startdate_Year")), CInt(Request.Form("date_startdate_Month")), CInt(Request.Form("date_startdate_Day")))
            Else
                validate_startdate.InnerHtml = "Check format date."
                Return
            End If

            ' The end date is optional; if any of its parts is empty, dtEndDate stays
            ' Date.MinValue and is saved as NULL.
            If (Request.Form("date_enddate_Day") <> "" And Request.Form("date_enddate_Month") <> "" And Request.Form("date_enddate_Year") <> "" And Request.Form("date_enddate_Day") <> "") Then
                dtEndDate = New Date(CInt(Request.Form("date_enddate_Year")), CInt(Request.Form("date_enddate_Month")), CInt(Request.Form("date_enddate_Day")))
            End If

            sStartDate = Utilitys.FormatDate(dtStartDate)
            If dtEndDate = Date.MinValue Then
                sEndDate = "NULL"
            Else
                sEndDate = Utilitys.FormatDate(dtEndDate)
            End If


            'Case Check input price
            If IsNumeric(txtPrice.Text) Then
                ' Price and points report to the same label, lbRewardTypeValidate, with the same
                ' message.
                pricePerMoneyCalculate = CDec(txtPrice.Text)
            Else
                lbRewardTypeValidate.Text = BackOfficeReport.GetLanguageText(dtLangData, 20, strLangColumnName, "ตรวจสอบการกำหนดราคา หรือ จำนวนชิ้น อีกครั้ง")
                Return
            End If

            'Case input point
            If IsNumeric(txtPoint.Text) Then
                pointPerPrice = CDec(txtPoint.Text)
            Else
                lbRewardTypeValidate.Text = BackOfficeReport.GetLanguageText(dtLangData, 20, strLangColumnName, "ตรวจสอบการกำหนดราคา หรือ จำนวนชิ้น อีกครั้ง")
                Return
            End If

            If IsNumeric(txtStartCalculate.Text) Then
                startPointForCalculate = CDec(txtStartCalculate.Text)
            Else
                lbForStartCalculateValidate.Text = BackOfficeReport.GetLanguageText(dtLangData, 21, strLangColumnName, "ตรวจสอบการกำหนดจำนวนเริ่มต้นที่ใช้งานการคำนวณอีกครั้ง")
                Return
            End If


            'check payment type
            If CDbl(ddlRewardPointBaseOn.SelectedValue) = 3 Then
                For i As Integer = 0 To cbkPaytype.Items.Count - 1
                    If (cbkPaytype.Items(i).Selected = True) Then
                        payTypeIds &= "," & cbkPaytype.Items(i).Value
                    End If
                Next
                If (payTypeIds = "") Then
                    lbForPaytypeValidate.Text = BackOfficeReport.GetLanguageText(dtLangData, 22, strLangColumnName, "ตรวจสอบการเลือกประเภทการชำระเงินอีกครั้ง")
                    Return
                End If
            End If


            If rewardPointID = 0 Then
                ' A returned 0 means the create failed, because real ids start at 1.
                rewardPointID = CreateRewardPointSetting(txtRewardName.Text, sStartDate, sEndDate, CInt(rdoActivate.SelectedValue), pricePerMoneyCalculate, pointPerPrice, CInt(ddlRewardPointBaseOn.SelectedValue), startPointForCalculate, CInt(ddlRounding.SelectedValue), CInt(rdoServiceCharge.SelectedValue), CInt(rdoBonusProduct.SelectedValue), txtRemark.Text, staffId)
                If rewardPointID = 0 Then
                    ErrorMessage.InnerHtml = BackOfficeReport.GetLanguageText(dtLangData, 23, strLangColumnName, "บันทึกข้อมูลไม่สำเร็จ")
                    Return
                End If
            Else
                If Not UpdateRewardPointSetting(rewardPointID, txtRewardName.Text, sStartDate, sEndDate, CInt(rdoActivate.SelectedValue), pricePerMoneyCalculate, pointPerPrice, CInt(ddlRewardPointBaseOn.SelectedValue), startPointForCalculate, CInt(ddlRounding.SelectedValue), CInt(rdoServiceCharge.SelectedValue), CInt(rdoBonusProduct.SelectedValue), txtRemark.Text, staffId) Then
                    ErrorMessage.InnerHtml = BackOfficeReport.GetLanguageText(dtLangData, 23, strLangColumnName, "บันทึกข้อมูลไม่สำเร็จ")
                    Return
                End If
            End If

        Catch ex As Exception
            ErrorMessage.InnerHtml = System.Web.HttpUtility.HtmlEncode(ex.Message)
            Return
        End Try

        ' Reached only when every check and the save succeeded. It sits after the Try so the way
        ' Redirect ends the response is not caught and shown as an error.
        Response.Redirect("../Reward/RewardManagement.aspx")
    End Sub

    Protected Sub btnUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnUpdate.Click
        ' rewardid is still there on postback because the form posts back to the same URL, query
        ' string included.
        Dim rewardId As Integer = CInt(Request.QueryString("rewardid"))
        AddOrUpdateRewardPointSetting(rewardId)
    End Sub

    ''' <summary>
    ''' Runs on a postback after the base-on choice changes and applies the same row rule as
    ''' Page_Load.
    ''' </summary>
    Private Sub ddlRewardPointBaseOn_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddlRewardPointBaseOn.SelectedIndexChanged
        If CDbl(ddlRewardPointBaseOn.SelectedValue) = 3 Then
            row1.Attributes.Add("style", "") ' Payment type row
            row2.Attributes.Add("style", "display:none;") ' Service charge row
            row3.Attributes.Add("style", "display:none;") 'Bonus product row
        Else
            row1.Attributes.Add("style", "display:none;") ' Payment type row
            row2.Attributes.Add("style", "") ' Service charge row
            row3.Attributes.Add("style", "") 'Bonus product row
        End If
    End Sub

    ''' <summary>
    ''' Leaves the page without validating or saving anything.
    ''' </summary>
    Protected Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Response.Redirect("../Reward/RewardManagement.aspx")
    End Sub
End Class
