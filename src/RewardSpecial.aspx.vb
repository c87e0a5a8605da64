Imports POSMySQL.POSControl.CDBUtil
Imports System.Text
Imports System.Web.UI.WebControls
Imports MySql.Data.MySqlClient
Imports POSBackOfficeReport.BackOfficeReport

Public Class RewardSpecial
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The page has two parallel input groups: the special-day group (txtPriceForSpecialDay,
    ''' txtPointForSpecialDay, the date drop-downs) and the birthday group (rdoIsInMonthOfBirthDay,
    ''' txtBefore, txtAfter, txtPrice, txtPoint). Page_Load in edit mode and the two CheckedChanged
    ''' handlers enable one group and disable the other.
    ''' </summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents lblHeader As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblSpecialFor As Global.System.Web.UI.WebControls.Label
    Protected WithEvents rdoSpecialDay2 As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents lblSpecialFor2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents rdoSpecialDay1 As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents lblBirthdayCondition As Global.System.Web.UI.WebControls.Label
    Protected WithEvents rdoIsInMonthOfBirthDay As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents lblStartDate As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' date_startdate and date_enddate are plain containers whose InnerHtml is replaced with
    ''' generated drop-down markup. The chosen values come back through Request.Form keys such as
    ''' date_startdate_Day, _Month and _Year, not through a server control property.
    ''' </summary>
    Protected WithEvents date_startdate As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents validate_startdate As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblBeforeBirthday As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtBefore As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblBeforeBirthdayDay As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblEndDate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents date_enddate As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblAfterBirthDay As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtAfter As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblAfterBirthDayDay As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblSpecialDayCondition As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtPriceForSpecialDay As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lbforPriceForSpecialDay As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtPointForSpecialDay As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblForPointForSpecialDay As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbRewardTypeValidateForSpecialDay As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblBirhdayCondition As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtPrice As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lbforPrice As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtPoint As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblForPoint As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbRewardTypeValidate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnSave As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnUpdate As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnCancelUpdate As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents ErrorMessage As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblRewardUseFor As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblRewardStartDate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblRewardEndDate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblRewardCondition As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblRewardCalculateBeforeBirthday As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblRewardCalculateAfterBirthday As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblRewardCalculateCondition As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblRewardEdit As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblRewardDelete As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' lbResultText receives the raw HTML table rows built by ShowReport, one row per saved setting
    ''' of the current reward.
    ''' </summary>
    Protected WithEvents lbResultText As Global.System.Web.UI.WebControls.Label

    ''' <summary>
    ''' objCnn starts as an unopened connection and is replaced in Page_Load by the one from
    ''' EstablishConnection. Every query method here uses it, so they depend on Page_Load having run
    ''' first. Button handlers run after Load, so they get the opened connection.
    ''' </summary>
    Dim objDB As New POSMySQL.POSControl.CDBUtil
    Dim objCnn As New MySqlConnection
    Dim staffId As Integer = 1
    ''' <summary>
    ''' _rewardId, _specialRewardId and op are read again from the query string on every request,
    ''' postbacks included, so the button handlers see the same ids as the first load. Each stays 0
    ''' when its parameter is absent, and 0 for _specialRewardId means a new row will be inserted.
    ''' </summary>
    Dim _rewardId As Integer
    Dim _specialRewardId As Integer
    ''' <summary>
    ''' op 1 loads one row into the form for editing, op 2 deletes a row and then lists, and any
    ''' other value only lists the rows.
    ''' </summary>
    Dim op As Integer
    Dim dtLangData As DataTable
    Dim pageID As Integer = 5006
    ''' <summary>
    ''' strLangColumnName is rebuilt in Page_Load from the session's LangID. For example, LangID 1
    ''' gives "Lang1", and without a session value it stays "Lang2".
    ''' </summary>
    Dim strLangColumnName As String = "Lang2"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' startYear and numYear are passed unchanged to ShowDropDownListDate with the current day,
        ' month and year to build both date pickers.
        Dim startYear As Integer = 10
        Dim numYear As Integer = 5
        Dim langId As Integer = 2
        If Not Session.Item("LangID") Is Nothing Then langId = CInt(Session.Item("LangID"))
        strLangColumnName = "Lang" & langId.ToString()

        ' The language table is loaded on every request because ShowReport and the save validation
        ' also look up texts, not only SetTextInLabel.
        dtLangData = GetLanguageDataTable(Request.PhysicalApplicationPath, "RewardPrepaidLang.xml", pageID, -1)

        ' This is cleared first so that only an error raised during this request is shown.
        ErrorMessage.InnerHtml = ""
        Try
            ' Labels and the radio list items are filled only on the first load. On postbacks they
            ' are expected to come back from view state, so the items are not added twice.
            If Not Page.IsPostBack Then SetTextInLabel()
            ' CInt throws on a non-numeric query value, and the Catch below shows that message in
            ' ErrorMessage.
            If Request.QueryString("rewardid") IsNot Nothing Then
                _rewardId = CInt(Request.QueryString("rewardid"))
            End If

            If Request.QueryString("specialRewardid") IsNot Nothing Then
                _specialRewardId = CInt(Request.QueryString("specialRewardid"))
            End If

            If Request.QueryString("op") IsNot Nothing Then
                op = CInt(Request.QueryString("op"))
            End If

            objCnn = objDB.EstablishConnection
            If Not Page.IsPostBack Then

                ' The pickers default to today. In edit mode they are rebuilt below with the
                ' stored dates.
                date_startdate.InnerHtml = CLRUtility.Utilitys.ShowDropDownListDate("date_startdate", "", langId, Now.Day, Now.Month, Now.Year, startYear, numYear, True, True, True, True)
                date_enddate.InnerHtml = CLRUtility.Utilitys.ShowDropDownListDate("date_enddate", "", langId, Now.Day, Now.Month, Now.Year, startYear, numYear, True, True, True, True)

                If op = 1 Then
                    Dim dt As New System.Data.DataTable
                    Dim fromDate As New DateTime
                    Dim toDate As New DateTime

                    ' With a positive specialRewardId the query returns at most one row. With 0 it
                    ' returns every row of the reward, and only row 0 is used.
                    dt = Me.GetRewardPointSpecial(_rewardId, _specialRewardId)

                    If dt.Rows.Count > 0 Then

                        ' A NULL date in the database falls back to Now, so the picker shows today
                        ' instead of an empty value.
                        If Not IsDBNull(dt.Rows(0).Item("FromDate")) Then
                            fromDate = CType(dt.Rows(0).Item("FromDate"), DateTime)
                        Else
                            fromDate = Now
                        End If

                        If Not IsDBNull(dt.Rows(0).Item("ToDate")) Then
                            toDate = CType(dt.Rows(0).Item("ToDate"), DateTime)
                        Else
                            toDate = Now
                        End If

                        ' ForMemberBirthday 0 marks a special-day or holiday row. The special-day
                        ' group is enabled and the birthday group disabled, the same state
                        ' rdoSpecialDay1_CheckedChanged sets.
                        If dt.Rows(0).Item("ForMemberBirthday") = 0 Then
                            rdoSpecialDay1.Checked = True

                            date_startdate.InnerHtml = CLRUtility.Utilitys.ShowDropDownListDate("date_startdate", "", langId, fromDate.Day, fromDate.Month, fromDate.Year, startYear, numYear, True, True, True, True)

                            If toDate <> Date.MinValue Then
                                date_enddate.InnerHtml = CLRUtility.Utilitys.ShowDropDownListDate("date_enddate", "", langId, toDate.Day, toDate.Month, toDate.Year, startYear, numYear, True, True, True, True)
                            End If

                            ' The "#,##0.00" format puts thousand separators into the box, for
                            ' example 1234.5 becomes "1,234.50". The save path accepts this
                            ' because IsNumeric and CDec parse separators.
                            txtPriceForSpecialDay.Text = Format(dt.Rows(0).Item("CalculatePrice"), "#,##0.00")
                            txtPointForSpecialDay.Text = Format(dt.Rows(0).Item("PerPoint"), "#,##0.00")

                            rdoIsInMonthOfBirthDay.Enabled = False
                            txtBefore.Enabled = False
                            txtAfter.Enabled = False
                            txtPoint.Enabled = False
                            txtPrice.Enabled = False

                            txtPriceForSpecialDay.Enabled = True
                            txtPointForSpecialDay.Enabled = True

                        Else
                            ' Any non-zero ForMemberBirthday is treated as a birthday row. Its
                            ' stored condition and day counts go into the birthday group.
                            rdoSpecialDay2.Checked = True
                            date_startdate.InnerHtml = CLRUtility.Utilitys.ShowDropDownListDate("date_startdate", "", langId, fromDate.Day, fromDate.Month, fromDate.Year, startYear, numYear, True, True, True, True)
                            If toDate <> Date.MinValue Then
                                date_enddate.InnerHtml = CLRUtility.Utilitys.ShowDropDownListDate("date_enddate", "", langId, toDate.Day, toDate.Month, toDate.Year, startYear, numYear, True, True, True, True)
                            End If
                            ' SelectedValue must match the value of one of the items added in
                            ' SetTextInLabel. Otherwise the ListControl setter throws, and the
                            ' Catch reports it.
                            rdoIsInMonthOfBirthDay.SelectedValue = dt.Rows(0).Item("IsInMonthOfBirthDay")
                            txtBefore.Text = dt.Rows(0).Item("DayBeforeBirthDay")
                            txtAfter.Text = dt.Rows(0).Item("DayAfterBirthDay")
                            txtPrice.Text = Format(dt.Rows(0).Item("CalculatePrice"), "#,##0.00")
                            txtPoint.Text = Format(dt.Rows(0).Item("PerPoint"), "#,##0.00")

                            txtPriceForSpecialDay.Enabled = False
                            txtPointForSpecialDay.Enabled = False

                            txtBefore.Enabled = True
                            txtAfter.Enabled = True
                            txtPoint.Enabled = True
                            txtPrice.Enabled = True

                        End If

                        ' Save and Update both call AddOrUpdateRewardSpecialSetting. Whether a row
                        ' is updated or inserted depends on _specialRewardId, not on which button
                        ' was pressed.
                        btnSave.Visible = False
                        btnCancel.Visible = False
                        btnUpdate.Visible = True
                        btnCancelUpdate.Visible = True

                    End If

                ElseIf op = 2 Then
                    ' The delete runs on the GET request from the delete link, after the browser
                    ' confirm in ShowReport. The listing at the next step then shows only the
                    ' remaining rows.
                    objDB.sqlExecute("DELETE FROM rewardpointspecialdaysetting WHERE RewardSettingID=" & _rewardId & " AND SpecialSettingID=" & _specialRewardId, objCnn)
                End If
                ' The list always shows every row of the reward (specialRewardId 0), whatever op
                ' was.
                ShowReport(_rewardId, 0)
            End If


        Catch ex As Exception
            ' The exception text is HTML-encoded because it is written into InnerHtml.
            ErrorMessage.InnerHtml = System.Web.HttpUtility.HtmlEncode(ex.Message)
        End Try

    End Sub

    Public Sub RewardSpecial_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        ' This closes the connection opened in Page_Load at the end of every request. Closing an
        ' already closed ADO.NET connection does not raise an error.
        objCnn.Close()
    End Sub

    ''' <summary>
    ''' Each GetLanguageText call reads the given index of dtLangData in the current language
    ''' column. Indexes 1, 11, 12 and 13 are deliberately reused for pairs of labels that show the
    ''' same text.
    ''' </summary>
    Private Sub SetTextInLabel()
        Me.lblHeader.Text = GetLanguageText(dtLangData, 0, strLangColumnName, "ตั้งค่าการสะสมแต้มพิเศษ")
        Me.lblSpecialFor.Text = GetLanguageText(dtLangData, 1, strLangColumnName, "ใช้สำหรับ")
        Me.lblSpecialFor2.Text = GetLanguageText(dtLangData, 1, strLangColumnName, "ใช้สำหรับ")
        Me.rdoSpecialDay2.Text = GetLanguageText(dtLangData, 2, strLangColumnName, "วันเกิด")

        Me.rdoSpecialDay1.Text = GetLanguageText(dtLangData, 3, strLangColumnName, "ช่วงวันพิเศษ/วันหยุดนักขัตฤกษ์")
        Me.lblBirthdayCondition.Text = GetLanguageText(dtLangData, 4, strLangColumnName, "เงื่อนไข")

        Me.rdoIsInMonthOfBirthDay.Items.Clear()
        ' The item values are enumIsInMonthOfBirthDay members converted to strings.
        ' CInt(SelectedValue) turns them back into the stored IsInMonthOfBirthDay. ShowReport
        ' labels a stored 0 with text 29 and any other value with text 30, so that mapping must
        ' agree with these values.
        Me.rdoIsInMonthOfBirthDay.Items.Add(New ListItem(GetLanguageText(dtLangData, 5, strLangColumnName, "ตรงกับวัน"), CStr(enumIsInMonthOfBirthDay.IsDay)))
        Me.rdoIsInMonthOfBirthDay.Items.Add(New ListItem(GetLanguageText(dtLangData, 6, strLangColumnName, "ตรงกับดือน"), CStr(enumIsInMonthOfBirthDay.IsMonth)))
        ' Selecting the first item means SelectedValue always has a value when saving. This
        ' matters because the special-day branch also passes it to the database.
        Me.rdoIsInMonthOfBirthDay.SelectedIndex = 0

        Me.lblStartDate.Text = GetLanguageText(dtLangData, 7, strLangColumnName, "วันที่เริ่มต้น")
        Me.lblEndDate.Text = GetLanguageText(dtLangData, 8, strLangColumnName, "ถึงวันที่")
        Me.lblBeforeBirthday.Text = GetLanguageText(dtLangData, 9, strLangColumnName, "ให้คำนวนแต้มก่อนหน้าวันเกิดกี่วัน")
        Me.lblBeforeBirthdayDay.Text = GetLanguageText(dtLangData, 11, strLangColumnName, "วัน")
        Me.lblAfterBirthDay.Text = GetLanguageText(dtLangData, 10, strLangColumnName, "ให้คำนวณแต้มหลังวันเกิดกี่วัน")
        Me.lblAfterBirthDayDay.Text = GetLanguageText(dtLangData, 11, strLangColumnName, "วัน")

        Me.lblSpecialDayCondition.Text = GetLanguageText(dtLangData, 12, strLangColumnName, "เงื่อนไขการสะสมแต้ม")
        Me.lblBirhdayCondition.Text = GetLanguageText(dtLangData, 12, strLangColumnName, "เงื่อนไขการสะสมแต้ม")

        Me.lblForPointForSpecialDay.Text = GetLanguageText(dtLangData, 13, strLangColumnName, "แต้ม")
        Me.lblForPoint.Text = GetLanguageText(dtLangData, 13, strLangColumnName, "แต้ม")
        Me.btnSave.Text = GetLanguageText(dtLangData, 14, strLangColumnName, "บันทึก")
        Me.btnUpdate.Text = GetLanguageText(dtLangData, 15, strLangColumnName, "บันทึกการปรับปรุ่ง")
        Me.btnCancelUpdate.Text = GetLanguageText(dtLangData, 16, strLangColumnName, "ยกเลิก")
        Me.btnCancel.Text = GetLanguageText(dtLangData, 17, strLangColumnName, "เสร็จสิ้น")

        Me.lblRewardUseFor.Text = GetLanguageText(dtLangData, 18, strLangColumnName, "ใช้สำหรับ")
        Me.lblRewardStartDate.Text = GetLanguageText(dtLangData, 19, strLangColumnName, "วันที่เริ่มต้น")
        Me.lblRewardEndDate.Text = GetLanguageText(dtLangData, 20, strLangColumnName, "วันที่สิ้นสุด")
        Me.lblRewardCondition.Text = GetLanguageText(dtLangData, 21, strLangColumnName, "เงื่อนไข")
        Me.lblRewardCalculateBeforeBirthday.Text = GetLanguageText(dtLangData, 22, strLangColumnName, "ให้คำนวนแต้มก่อนหน้าวันเกิดกี่วัน")
        Me.lblRewardCalculateAfterBirthday.Text = GetLanguageText(dtLangData, 23, strLangColumnName, "ให้คำนวณแต้มหลังวันเกิดกี่วัน")
        Me.lblRewardCalculateCondition.Text = GetLanguageText(dtLangData, 24, strLangColumnName, "เงื่อนไขการสะสมแต้ม")
        Me.lblRewardEdit.Text = GetLanguageText(dtLangData, 25, strLangColumnName, "แก้ไข")
        Me.lblRewardDelete.Text = GetLanguageText(dtLangData, 26, strLangColumnName, "ลบ")

    End Sub

    ''' <summary>
    ''' This inserts a new special setting under rewardId and returns its SpecialSettingID, or 0 on
    ''' failure. Callers treat 0 as failure, which is possible because ids start at 1. The startDate
    ''' and endDate arguments must already be SQL literals or the word NULL.
    ''' </summary>
    Public Function CreateRewardPointSpecialSetting(ByVal rewardId As Integer, ByVal startDate As String, ByVal endDate As String, ByVal calculatePrice As Decimal, ByVal perPoint As Decimal, ByVal isInMonthOfBirthDay As Integer, ByVal DayBeforeBirthday As Integer, ByVal DayAfterBirthday As Integer, ByVal ForMemberBirthDay As Integer) As Integer
        Dim dt As New System.Data.DataTable
        Dim sql As String = ""
        Dim maxSpecialSettingID As Integer = 1
        ' The next id is the per-reward maximum plus one. For example, existing ids 1, 2 and 5
        ' give 6. With no rows, MAX returns NULL and the id becomes 1. This query runs outside the
        ' Try, so its errors reach the caller's Catch.
        sql = "SELECT MAX(SpecialSettingID)AS maxId FROM rewardpointspecialdaysetting WHERE RewardSettingID=" & rewardId
        dt = objDB.List(sql, objCnn)

        If dt.Rows.Count > 0 Then
            If Not IsDBNull(dt.Rows(0).Item("maxId")) Then
                maxSpecialSettingID = dt.Rows(0).Item("maxId") + 1
            Else
                maxSpecialSettingID = 1
            End If
        Else
            maxSpecialSettingID = 1
        End If
        sql = "INSERT INTO rewardpointspecialdaysetting(RewardSettingID,SpecialSettingID,FromDate,ToDate,ForMemberBirthday,DayBeforeBirthDay,DayAfterBirthDay,IsInMonthOfBirthDay,CalculatePrice,PerPoint)"
        ' The date arguments are appended without quotes because FormatDate output or "NULL" is
        ' inserted as-is. The numbers are appended through Visual Basic's implicit string
        ' conversion.
        sql &= "VALUES(" & rewardId & "," & maxSpecialSettingID & "," & startDate & "," & endDate & "," & ForMemberBirthDay & "," & DayBeforeBirthday & "," & DayAfterBirthday & "," & isInMonthOfBirthDay & "," & calculatePrice & "," & perPoint & ")"

        Try
            objDB.sqlExecute(sql, objCnn)

            ' After the insert, the parent RewardPointSetting row's UpdateDate is set to the
            ' database server's current time, so a change to a special setting also marks its
            ' parent as updated.
            sql = "Update RewardPointSetting Set UpdateDate = " & pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForMySQL(POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(objDB, objCnn)) & " Where RewardSettingID = " & rewardId
            objDB.sqlExecute(sql, objCnn)
            Return maxSpecialSettingID
        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' This updates one row identified by the pair rewardId and specialRewardId. It returns the
    ''' result of the second sqlExecute, the parent UpdateDate statement, not of the row update. It
    ''' returns 0 if either statement throws, and the caller treats 0 as failure.
    ''' </summary>
    Public Function UpdateRewardPointSpecialSetting(ByVal rewardId As Integer, ByVal specialRewardId As Integer, ByVal startDate As String, ByVal endDate As String, ByVal calculatePrice As Decimal, ByVal perPoint As Decimal, ByVal isInMonthOfBirthDay As Integer, ByVal DayBeforeBirthday As Integer, ByVal DayAfterBirthday As Integer, ByVal ForMemberBirthDay As Integer) As Integer
        Dim dt As New System.Data.DataTable
        Dim sql As String = ""
        sql = "UPDATE rewardpointspecialdaysetting SET FromDate=" & startDate & ",ToDate=" & endDate & ",ForMemberBirthday=" & ForMemberBirthDay & ",DayBeforeBirthDay=" & DayBeforeBirthday & ",DayAfterBirthDay=" & DayAfterBirthday & ",IsInMonthOfBirthDay=" & isInMonthOfBirthDay & ",CalculatePrice=" & calculatePrice & ",PerPoint=" & perPoint
        sql &= " WHERE RewardSettingID=" & rewardId & " AND SpecialSettingID=" & specialRewardId

        Try
            objDB.sqlExecute(sql, objCnn)

            sql = "Update RewardPointSetting Set UpdateDate = " & pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForMySQL(POSDBSQLFront.POSUtilSQL.GetServerCurrentDateTime(objDB, objCnn)) & " Where RewardSettingID = " & rewardId
            Return objDB.sqlExecute(sql, objCnn)

        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' A specialRewardId of 0 or less drops the SpecialSettingID filter, so every special row of
    ''' the reward is returned.
    ''' </summary>
    Public Function GetRewardPointSpecial(ByVal rewardId As Integer, ByVal specialRewardId As Integer) As System.Data.DataTable
        Dim sql As String = ""
        sql = "SELECT RewardSettingID,SpecialSettingID,FromDate,ToDate,ForMemberBirthday,DayBeforeBirthDay,DayAfterBirthDay,IsInMonthOfBirthDay,CalculatePrice,PerPoint FROM rewardpointspecialdaysetting WHERE RewardSettingID=" & rewardId

        If specialRewardId > 0 Then
            sql &= " And SpecialSettingID =" & specialRewardId
        End If

        Return objDB.List(sql, objCnn)
    End Function

    ''' <summary>
    ''' This builds one table row per setting with these cells: sequence number, type, from date, to
    ''' date, match condition, days before, days after, price and point, edit link, and delete link.
    ''' The sequence number is index + 1, not SpecialSettingID. For example, after deleting id 2 of
    ''' ids 1, 2 and 3, the rows show "1." and "2.".
    ''' </summary>
    Public Sub ShowReport(ByVal rewardId As Integer, ByVal specialRewardId As Integer)
        Dim content As New StringBuilder
        Dim dt As New System.Data.DataTable
        Dim fromDate As New DateTime
        Dim toDate As New DateTime

        fromDate = Date.MinValue
        toDate = Date.MinValue

        dt = Me.GetRewardPointSpecial(rewardId, specialRewardId)

        If dt.Rows.Count > 0 Then
            For index As Integer = 0 To dt.Rows.Count - 1
                content.Append("<tr>")

                content.Append("<td style=""text-align:center;"">" & index + 1 & ".</td>")

                ' fromDate and toDate are reassigned for every row, so a NULL column prints "-"
                ' instead of the previous row's date.
                If Not IsDBNull(dt.Rows(index).Item("FromDate")) Then
                    fromDate = CType(dt.Rows(index).Item("FromDate"), DateTime)
                Else
                    fromDate = Date.MinValue
                End If

                If Not IsDBNull(dt.Rows(index).Item("ToDate")) Then
                    toDate = CType(dt.Rows(index).Item("ToDate"), DateTime)
                Else
                    toDate = Date.MinValue
                End If

                Dim strText As String
                content.Append("<td style=""text-align:center;"">")
                ' The type label uses 1 as the birthday test, while Page_Load uses 0 as the
                ' special-day test. Both give the same result for the values 0 and 1 that the save
                ' path writes.
                If dt.Rows(index).Item("ForMemberBirthday") = 1 Then
                    strText = GetLanguageText(dtLangData, 27, strLangColumnName, "ช่วงวันเกิด")
                Else
                    strText = GetLanguageText(dtLangData, 28, strLangColumnName, "ช่วงวันพิเศษ/วันหยุดนักขัตฤกษ์")
                End If
                content.Append(strText)
                content.Append("</td>")
                If fromDate = Date.MinValue Then
                    content.Append("<td style=""text-align:center;"">-</td>")
                Else
                    ' The format "dd /MM/ yyyy" puts a space before the first slash and after the
                    ' second one.
                    content.Append("<td style=""text-align:center;"">" & fromDate.ToString("dd /MM/ yyyy") & "</td>")
                End If
                If toDate = Date.MinValue Then
                    content.Append("<td style=""text-align:center;"">-</td>")
                Else
                    content.Append("<td style=""text-align:center;"">" & toDate.ToString("dd /MM/ yyyy") & "</td>")
                End If
                content.Append("<td style=""text-align:center;"">")
                If dt.Rows(index).Item("IsInMonthOfBirthDay") = 0 Then
                    strText = GetLanguageText(dtLangData, 29, strLangColumnName, "ตรงวัน")
                Else
                    strText = GetLanguageText(dtLangData, 30, strLangColumnName, "ตรงเดือน")
                End If
                content.Append(strText)
                content.Append("</td>")
                ' The day counts are also shown for special-day rows, where the save path stores
                ' 0.
                content.Append("<td style=""text-align:center;"">" & Format(dt.Rows(index).Item("DayBeforeBirthDay"), "#,##0") & "</td>")
                content.Append("<td style=""text-align:center;"">" & Format(dt.Rows(index).Item("DayAfterBirthDay"), "#,##0") & "</td>")
                ' Price and point are shown without decimals here, for example 1234.4 shows as
                ' "1,234", while the edit boxes show two decimals.
                content.Append("<td style=""text-align:center;"">" & Format(dt.Rows(index).Item("CalculatePrice"), "#,##0") & " / " & Format(dt.Rows(index).Item("PerPoint"), "#,##0") & " Point</td>")
                ' The edit link reloads this page with op=1 and the row's ids, which leads to the
                ' edit branch in Page_Load.
                content.Append("<td style=""text-align:center;"">" & "<a title=""Edit""  href=""../Reward/RewardSpecial.aspx?op=1&rewardid=" & dt.Rows(index).Item("RewardSettingID") & "&specialrewardid=" & dt.Rows(index).Item("SpecialSettingID") & """><img src=""../images/BackOffice/edit.png""></a></td>")
                strText = GetLanguageText(dtLangData, 31, strLangColumnName, "คุณต้องการลบข้อมูลใช่หรือไม่")
                ' The confirm text from the language table is placed inside single quotes in the
                ' inline script. Returning false from confirm cancels the navigation, so the op=2
                ' delete request is never sent.
                content.Append("<td  style=""text-align:center;""><a title=""Delete"" onClick=""javascript:return confirm('" & strText & "')"" href=""../Reward/RewardSpecial.aspx?op=2&rewardid=" & dt.Rows(index).Item("RewardSettingID") & "&specialrewardid=" & dt.Rows(index).Item("SpecialSettingID") & """><img src=""../images/BackOffice/delete.png""></a></td>")
                content.Append("</tr>")

            Next
        End If

        ' When the reward has no rows, the label is left as it was instead of being cleared.
        If content.ToString() <> "" Then
            lbResultText.Text = content.ToString()
        End If

    End Sub

    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Me.AddOrUpdateRewardSpecialSetting()
    End Sub

    ''' <summary>
    ''' This validates the active input group and turns the dates into SQL literals or "NULL". It
    ''' then updates when the query string carried a specialrewardid and inserts otherwise.
    ''' Validation failures write a message into that group's validation label and return without
    ''' saving.
    ''' </summary>
    Private Sub AddOrUpdateRewardSpecialSetting()
        Dim errorText As String = ""
        Try
            Dim forMemberBirthDay As Integer
            Dim dayBeforeBirthDay As Integer
            Dim dayAfterBirthDay As Integer
            Dim FromDate As New DateTime
            Dim Perprice As Decimal
            Dim PerPoint As Decimal
            Dim toDate As New DateTime
            Dim cFromDate As String
            Dim cToDate As String

            ' Date.MinValue marks a missing end date and is later stored as NULL.
            toDate = Date.MinValue

            If Me.rdoSpecialDay1.Checked Then

                ' The start date is required. New DateTime converts the posted strings implicitly,
                ' and an impossible combination such as day 31 in a 30-day month throws, which the
                ' Catch reports.
                If Request.Form("date_startdate_Day") <> "" And Request.Form("date_startdate_Month") <> "" And Request.Form("date_startdate_Year") <> "" And Request.Form("date_startdate_Day") <> "" Then
                    FromDate = New DateTime(Request.Form("date_startdate_Year"), Request.Form("date_startdate_Month"), Request.Form("date_startdate_Day"))
                Else
                    validate_startdate.InnerHtml = "Check format date."
                    Return
                End If

                ' The end date is optional. If any of its parts is empty, toDate stays MinValue.
                If Request.Form("date_enddate_Day") <> "" And Request.Form("date_enddate_Month") <> "" And Request.Form("date_enddate_Year") <> "" And Request.Form("date_enddate_Day") <> "" Then
                    toDate = New DateTime(Request.Form("date_enddate_Year"), Request.Form("date_enddate_Month"), Request.Form("date_enddate_Day"))
                End If

                forMemberBirthDay = 0
                cFromDate = CLRUtility.Utilitys.FormatDate(FromDate)

                If toDate = Date.MinValue Then
                    cToDate = "NULL"
                Else
                    cToDate = CLRUtility.Utilitys.FormatDate(toDate)
                End If
                ' Special-day rows always store 0 for the before and after day counts.
                dayBeforeBirthDay = 0
                dayAfterBirthDay = 0

                If IsNumeric(txtPriceForSpecialDay.Text) Then
                    Perprice = CDec(txtPriceForSpecialDay.Text)
                Else
                    lbRewardTypeValidateForSpecialDay.Text = GetLanguageText(dtLangData, 32, strLangColumnName, "ตรวจสอบการกำหนดราคา หรือ จำนวนชิ้น อีกครั้ง")
                    Return
                End If

                If IsNumeric(txtPointForSpecialDay.Text) Then
                    PerPoint = CDec(txtPointForSpecialDay.Text)
                Else
                    lbRewardTypeValidateForSpecialDay.Text = GetLanguageText(dtLangData, 32, strLangColumnName, "ตรวจสอบการกำหนดราคา หรือ จำนวนชิ้น อีกครั้ง")
                    Return
                End If

            ElseIf Me.rdoSpecialDay2.Checked Then
                ' Birthday rows store NULL for both dates and rely on the day counts and the match
                ' condition instead.
                forMemberBirthDay = 1
                cFromDate = "NULL"
                cToDate = "NULL"

                ' The before and after counts are optional and stay 0 when the text is not
                ' numeric. CInt rounds, so "2.5" becomes 2 under banker's rounding.
                If IsNumeric(txtBefore.Text) Then
                    dayBeforeBirthDay = CInt(txtBefore.Text)
                End If

                If IsNumeric(txtAfter.Text) Then
                    dayAfterBirthDay = CInt(txtAfter.Text)
                End If

                If IsNumeric(txtPrice.Text) Then
                    Perprice = CDec(txtPrice.Text)
                Else
                    lbRewardTypeValidate.Text = GetLanguageText(dtLangData, 32, strLangColumnName, "ตรวจสอบการกำหนดราคา หรือ จำนวนชิ้น อีกครั้ง")
                    Return
                End If

                If IsNumeric(txtPoint.Text) Then
                    PerPoint = CDec(txtPoint.Text)
                Else
                    lbRewardTypeValidate.Text = GetLanguageText(dtLangData, 32, strLangColumnName, "ตรวจสอบการกำหนดราคา หรือ จำนวนชิ้น อีกครั้ง")
                    Return
                End If
            Else
                ' If neither radio button is checked, both dates become NULL, price, point and the
                ' type flag stay 0, and the row is still saved.
                cFromDate = "NULL"
                cToDate = "NULL"
            End If

            ' _specialRewardId comes from the query string, so it is positive only when the page
            ' was opened through an edit link.
            If _specialRewardId > 0 Then
                If Me.UpdateRewardPointSpecialSetting(_rewardId, _specialRewardId, cFromDate, cToDate, Perprice, PerPoint, CInt(rdoIsInMonthOfBirthDay.SelectedValue), dayBeforeBirthDay, dayAfterBirthDay, forMemberBirthDay) = 0 Then
                    ErrorMessage.InnerHtml = GetLanguageText(dtLangData, 33, strLangColumnName, "บันทึกข้อมูลไม่สำเร็จ")
                    Return
                End If
                ' After a successful update, the redirect returns to list mode without
                ' specialrewardid, so a later Save inserts a new row instead of overwriting the
                ' edited one.
                Response.Redirect("../Reward/RewardSpecial.aspx?op=0&rewardid=" & _rewardId)
            Else
                If Me.CreateRewardPointSpecialSetting(_rewardId, cFromDate, cToDate, Perprice, PerPoint, CInt(rdoIsInMonthOfBirthDay.SelectedValue), dayBeforeBirthDay, dayAfterBirthDay, forMemberBirthDay) = 0 Then
                    ErrorMessage.InnerHtml = GetLanguageText(dtLangData, 33, strLangColumnName, "บันทึกข้อมูลไม่สำเร็จ")
                    Return
                End If
                ' After an insert, the page stays in place and refreshes the list, and the form
                ' keeps the entered values.
                ShowReport(_rewardId, 0)
            End If

        Catch ex As Exception
            ErrorMessage.InnerHtml = System.Web.HttpUtility.HtmlEncode(ex.Message)
            Return
        End Try

    End Sub
    Protected Sub btnUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Me.AddOrUpdateRewardSpecialSetting()
    End Sub

    Protected Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' This leaves the page for the reward management list without saving.
        Response.Redirect("../Reward/RewardManagement.aspx")
    End Sub

    Protected Sub btnCancelUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancelUpdate.Click
        ' This drops edit mode by reloading the list for the same reward without specialrewardid.
        Response.Redirect("../Reward/RewardSpecial.aspx?op=0&rewardid=" & _rewardId)
    End Sub

    ''' <summary>
    ''' When the checked state changes on a postback, these handlers give the same enabled state
    ''' that Page_Load sets for a loaded special-day row.
    ''' </summary>
    Private Sub rdoSpecialDay1_CheckedChanged(sender As Object, e As EventArgs) Handles rdoSpecialDay1.CheckedChanged
        txtPriceForSpecialDay.Enabled = True
        txtPointForSpecialDay.Enabled = True

        rdoIsInMonthOfBirthDay.Enabled = False
        txtBefore.Enabled = False
        txtAfter.Enabled = False
        txtPoint.Enabled = False
        txtPrice.Enabled = False

    End Sub

    ''' <summary>
    ''' This is the birthday counterpart of the handler above. It matches the enabled state
    ''' Page_Load sets when it loads a birthday row.
    ''' </summary>
    Private Sub rdoSpecialDay2_CheckedChanged(sender As Object, e As EventArgs) Handles rdoSpecialDay2.CheckedChanged
        txtPriceForSpecialDay.Enabled = False
        txtPointForSpecialDay.Enabled = False

        rdoIsInMonthOfBirthDay.Enabled = True
        txtBefore.Enabled = True
        txtAfter.Enabled = True
        txtPoint.Enabled = True
        txtPrice.Enabled = True

    End Sub
End Class
