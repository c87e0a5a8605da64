' Creates or edits the prepaid setting attached to an existing product: an amount and one of three
' expiry modes. On the first request, Page_Load fills the labels from the language file and builds
' the expiry date dropdown. When "op" is in the query string, it also loads the stored setting and
' shows Update instead of Save. Both buttons go through AddOrUpdateProductPrepaidSetting, which
' validates the form, encodes the expiry mode and calls the insert or update query, then redirects
' to the management page. Every query shares the connection opened in Page_Load, and Unload closes
' it.
Imports System.configuration.configurationManager
Imports pRoMiSeUtil.pRoMiSeUtil
Imports POSDBSQLFront.POSUtilSQL
Imports POSBackOfficeReport.BackOfficeReport
Imports POSMySQL.POSControl
Imports POSMySQL.POSModel
Imports MySql.Data.MySqlClient
Imports CLRUtility
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class PrepaidEdit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' objCnn is replaced by EstablishConnection on every request and closed in PrepaidEdit_Unload;
    ''' all queries in the class run on it.
    ''' </summary>
    Dim objDB As New CDBUtil
    Dim objCnn As New MySqlConnection
    Dim staffId As Integer = 1

    ''' <summary>
    ''' Taken from the SystemType query string on every request; 1 switches the header text and
    ''' hides the expiry date row, and the value is written on insert and passed back on redirect.
    ''' </summary>
    Dim forSystemType As Integer = 0

    Dim dtLangData As DataTable
    ''' <summary>
    ''' Selects this page's entries when the language file is loaded.
    ''' </summary>
    Dim pageID As Integer = 5012
    ''' <summary>
    ''' Overwritten on every load as "Lang" plus the session language id, so the default only shows
    ''' the naming pattern.
    ''' </summary>
    Dim strLangColumnName As String = "Lang2"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim dateEndYear, dateStartYear, langID As Integer
        Dim strYear As String
        ' A missing or non-numeric setting makes both year bounds fall back to 5 before they are
        ' passed to the date dropdown builder.
        strYear = AppSettings("DisplayStartYear")
        If IsNumeric(strYear) Then
            dateStartYear = CInt(strYear)
        Else
            dateStartYear = 5
        End If
        strYear = AppSettings("DisplayEndYear")
        If IsNumeric(strYear) Then
            dateEndYear = CInt(strYear)
        Else
            dateEndYear = 5
        End If
        langID = 2
        ' Without a session value the page uses language 2, so strLangColumnName becomes "Lang2";
        ' LangID 1 would give "Lang1".
        If Not (Session("LangID") Is Nothing) Then langID = CInt(Session("LangID"))
        strLangColumnName = "Lang" & CStr(langID)

        ' A missing SystemType means 0, the ordinary prepaid mode.
        If Request.QueryString("SystemType") Is Nothing Then
            forSystemType = 0
        Else
            forSystemType = CInt(Request.QueryString("SystemType"))
        End If

        dtLangData = GetLanguageDataTable(Request.PhysicalApplicationPath, "RewardPrepaidLang.xml", CStr(pageID), -1)

        Try
            ' Opened on postbacks too, because the button handlers run after Load and need this
            ' connection.
            objCnn = objDB.EstablishConnection
            ' Controls are filled only on the first request, so a postback keeps what the user
            ' entered.
            If Not (Page.IsPostBack) Then
                SetTextInLabel()
                ErrorMessage.InnerHtml = ""
                ' Renders the dropdown as HTML with -1 for day, month and year; its posted fields
                ' are read back as date_enddate_Day, _Month and _Year.
                date_enddate.InnerHtml = Utilitys.ShowDropDownListDate("date_enddate", "", langID, -1, -1, -1, dateStartYear, dateEndYear, True, True, True, True)

                optNoExpire.Checked = True
                optExpireAfter.Checked = False
                optExpireDate.Checked = False
                txtPrepaidProductName.ReadOnly = True

                ' In system type 1 the fixed-date row is hidden, but the radio buttons keep their
                ' values.
                If forSystemType = 1 Then
                    trExpireDate.Visible = False
                Else
                    trExpireDate.Visible = True
                End If

                ' Only the presence of "op" is checked; its value is never read, and the record
                ' comes from ProductPrepaidID.
                If (Not Request.QueryString("op") Is Nothing) Then
                    Dim dtProductPrepaidSetting As DataTable
                    Dim expireDate As Date = Nothing
                    Dim prepaidProductID As Integer = CInt(Request.QueryString("ProductPrepaidID"))

                    dtProductPrepaidSetting = GetPrepaidProductSetting(prepaidProductID)
                    ' With no matching row the fields stay at their defaults, yet the Update
                    ' button is still shown below.
                    If dtProductPrepaidSetting.Rows.Count > 0 Then
                        txtPrepaidProductCode.ReadOnly = True
                        txtPrepaidProductCode.Text = CStr(dtProductPrepaidSetting.Rows(0)("ProductCode"))
                        If Not (IsDBNull(dtProductPrepaidSetting.Rows(0)("ProductName"))) Then
                            txtPrepaidProductName.Text = CStr(dtProductPrepaidSetting.Rows(0)("ProductName"))
                        End If
                        If Not (IsDBNull(dtProductPrepaidSetting.Rows(0)("ExpireDate"))) Then
                            expireDate = CDate(dtProductPrepaidSetting.Rows(0)("ExpireDate"))
                        Else
                            expireDate = Nothing
                        End If
                        ' Shown with thousands separators and two decimals, for example 1500
                        ' becomes "1,500.00".
                        txtPrepaidAmount.Text = Format(dtProductPrepaidSetting.Rows(0)("AddPrepaidAmount"), "#,##0.00")

                        ' Decodes the stored pair written by AddOrUpdateProductPrepaidSetting. A
                        ' NULL date with -1 days means no expiry. Any stored date means a fixed
                        ' date, even if the days column holds a value. Otherwise it is days after
                        ' creation, for example NULL and 30 fills the textbox with 30. "Nothing"
                        ' for a Date compares as Date.MinValue.
                        If expireDate = Nothing And dtProductPrepaidSetting.Rows(0)("ExpireDateAfterCreate") = -1 Then
                            optNoExpire.Checked = True
                            optExpireDate.Checked = False
                            optExpireAfter.Checked = False
                        ElseIf expireDate <> Nothing Then
                            optNoExpire.Checked = False
                            optExpireDate.Checked = True
                            optExpireAfter.Checked = False

                            date_enddate.InnerHtml = Utilitys.ShowDropDownListDate("date_enddate", "", langID, expireDate.Day, expireDate.Month, expireDate.Year, dateStartYear, dateEndYear, True, True, True, True)
                        Else
                            optNoExpire.Checked = False
                            optExpireDate.Checked = False
                            optExpireAfter.Checked = True
                            txtExpireAfterDay.Text = CStr(dtProductPrepaidSetting.Rows(0)("ExpireDateAfterCreate"))
                        End If
                    End If

                    ' In edit mode the click goes to btnUpdate_Click, which reads the id from the
                    ' query string again.
                    btnSave.Visible = False
                    btnUpdate.Visible = True
                Else
                    btnSave.Visible = True
                    btnUpdate.Visible = False

                    txtPrepaidProductCode.Focus()
                End If
            End If
        Catch ex As Exception
            ' Any load failure is shown HTML-encoded in place of the form.
            ErrorMessage.InnerHtml = System.Web.HttpUtility.HtmlEncode(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Each caption comes from the language table by numeric id, with the text written in the code
    ''' passed as the last argument; the header uses id 18 for system type 1 and 10 otherwise.
    ''' </summary>
    Private Sub SetTextInLabel()
        Select Case forSystemType
            Case 1
                lblHeader.Text = GetLanguageText(dtLangData, 18, strLangColumnName, "กำหนดสินค้า Value Design Cash Card")
            Case Else
                lblHeader.Text = GetLanguageText(dtLangData, 10, strLangColumnName, "กำหนดสินค้า Prepaid")
        End Select
        lblPrepaidProductCode.Text = GetLanguageText(dtLangData, 14, strLangColumnName, "รหัสสินค้า")
        lblPrepaidProductName.Text = GetLanguageText(dtLangData, 0, strLangColumnName, "ชื่อสินค้า")
        lblPrepaidAmount.Text = GetLanguageText(dtLangData, 1, strLangColumnName, "Prepaid Amount")
        lblExpireDate.Text = GetLanguageText(dtLangData, 2, strLangColumnName, "วันหมดอายุ Prepaid")
        optNoExpire.Text = GetLanguageText(dtLangData, 3, strLangColumnName, "ไม่มีวันหมดอายุ")
        optExpireDate.Text = GetLanguageText(dtLangData, 4, strLangColumnName, "กำหนดวันหมดอายุ")
        optExpireAfter.Text = GetLanguageText(dtLangData, 5, strLangColumnName, "หมดอายุหลังจากสร้าง")
        lblExpireAfterDay.Text = GetLanguageText(dtLangData, 6, strLangColumnName, "วัน")
        btnSave.Text = GetLanguageText(dtLangData, 7, strLangColumnName, "บันทึก")
        btnUpdate.Text = GetLanguageText(dtLangData, 8, strLangColumnName, "บันทีกการแก้ไข")
        btnCancel.Text = GetLanguageText(dtLangData, 9, strLangColumnName, "ยกเลิก")
    End Sub

    Public Sub PrepaidEdit_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        objCnn.Close()
    End Sub

    ''' <summary>
    ''' Joins the setting to its product on ProductPrepaidID = ProductID, so the row carries the
    ''' product's code and name along with the stored amount and expiry columns; it is empty when no
    ''' setting exists.
    ''' </summary>
    Public Function GetPrepaidProductSetting(ByVal productID As Integer) As DataTable
        Dim strSQL As String = ""

        strSQL = "SELECT pp.*, " & _
                        "p.ProductCode, " & _
                        "p.ProductName  " & _
                    "FROM ProductPrepaidSetting pp, " & _
                        "Products p " & _
                    "WHERE pp.ProductPrepaidID = p.ProductID " & _
                        "AND pp.ProductPrepaidID = " & productID

        Return objDB.List(strSQL, objCnn)
    End Function

    ''' <summary>
    ''' Returns True only when the code is non-blank, matches a non-deleted product, and that
    ''' product has no prepaid setting yet. productID then holds the product's id and errorMessage
    ''' is empty. On each failure productID is -1 and errorMessage holds the text for id 17, 15 or
    ''' 16.
    ''' </summary>
    Public Function CheckPrepaidProductCode(ByVal productCode As String, ByRef productID As Integer, ByRef errorMessage As String) As Boolean
        Dim strSQL As String
        Dim dtProduct As DataTable

        If productCode = "" Then
            productID = -1
            errorMessage = GetLanguageText(dtLangData, 17, strLangColumnName, "กรุณาใส่รหัสสินค้า")
            Return False
        End If

        ' The code is passed through ReplaceSuitableStringForSQL before being placed inside
        ' quotes; if several products share it, only the first row is used.
        strSQL = "SELECT ProductID  " & _
                    "FROM Products " & _
                    "WHERE ProductCode = '" & ReplaceSuitableStringForSQL(productCode) & "' " & _
                        "AND Deleted = 0 "

        dtProduct = objDB.List(strSQL, objCnn)

        If dtProduct.Rows.Count = 0 Then
            productID = -1
            errorMessage = GetLanguageText(dtLangData, 15, strLangColumnName, "ไม่พบสินค้าที่ใช้รหัสนี้")
            Return False
        Else
            productID = CInt(dtProduct.Rows(0)("ProductID"))

            strSQL = "Select * " & _
                        "From ProductPrepaidSetting " & _
                        "Where ProductPrepaidID = " & productID

            dtProduct = objDB.List(strSQL, objCnn)

            If dtProduct.Rows.Count <> 0 Then
                productID = -1
                errorMessage = GetLanguageText(dtLangData, 16, strLangColumnName, "สินค้านี้ถูกนำไปเป็นสินค้า Prepaid แล้ว")
                Return False
            End If
        End If

        errorMessage = ""
        Return True
    End Function

    ''' <summary>
    ''' expireDate and updateDate arrive as ready SQL literal text, either "NULL" or a formatted
    ''' date, and are inserted as given. ForSystemType is added only when the table has that column,
    ''' so the same insert works on either schema. A failed execute returns False and the exception
    ''' is discarded.
    ''' </summary>
    Public Function AddProductPrepaidSetting(ByVal productID As Integer, ByVal forSystemType As Integer, ByVal prepaidAmount As Decimal, ByVal expireDate As String, ByVal expireAfterDay As Integer, ByVal updateDate As String) As Boolean
        Dim strSQL, strField, strValue As String

        If IsFieldNameExist(objDB, objCnn, "ProductPrepaidSetting", "ForSystemType") Then
            strField = ", ForSystemType"
            strValue = ", " & CStr(forSystemType)
        Else
            strField = ""
            strValue = ""
        End If

        ' For product 25, amount 100, no expiry and the column present with system type 1, the
        ' values read 25, 100, NULL, -1, the timestamp, 1.
        strSQL = "INSERT INTO ProductPrepaidSetting(" & _
                        "ProductPrepaidID, " & _
                        "AddPrepaidAmount, " & _
                        "ExpireDate, " & _
                        "ExpireDateAfterCreate, " & _
                        "UpdateDate" & strField & _
                    ") VALUES(" & _
                        productID & ", " & _
                        prepaidAmount & ", " & _
                        expireDate & ", " & _
                        expireAfterDay & "," & _
                        updateDate & strValue & _
                    ") "

        Try
            objDB.sqlExecute(strSQL, objCnn)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Changes only the amount, expiry pair and timestamp; ForSystemType keeps the value set at
    ''' insert.
    ''' </summary>
    Public Function UpdateProductPrepaidSetting(ByVal productID As Integer, ByVal prepaidAmount As Decimal, ByVal expireDate As String, ByVal expireAfterDay As Integer, ByVal updateDate As String) As Boolean
        Dim strSQL As String

        strSQL = "Update ProductPrepaidSetting " & _
                    "Set AddPrepaidAmount = " & prepaidAmount & ", " & _
                        "ExpireDate = " & expireDate & ", " & _
                        "ExpireDateAfterCreate = " & expireAfterDay & ", " & _
                        "UpdateDate = " & updateDate & " " & _
                    "Where ProductPrepaidID = " & productID

        Try
            objDB.sqlExecute(strSQL, objCnn)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' Zero tells AddOrUpdateProductPrepaidSetting to validate the typed product code and
        ' insert.
        AddOrUpdateProductPrepaidSetting(0)
    End Sub

    ''' <summary>
    ''' Runs its checks in a fixed order: the product code for new records only, then expiry, amount
    ''' and server time. Each failure writes to its own validation label and exits without
    ''' redirecting, so the redirect is reached only after a successful write.
    ''' </summary>
    Private Sub AddOrUpdateProductPrepaidSetting(ByVal productID As Integer)
        Dim validateMessage As String
        Dim newProductID As Integer = 0
        Dim selectExpireDate As String
        Dim expireDate As Date
        Dim expireAfterDay As Integer
        Dim prepaidAmount As Decimal

        Try
            If productID = 0 Then
                validateMessage = ""
                If Not (CheckPrepaidProductCode(Trim(txtPrepaidProductCode.Text), newProductID, validateMessage)) Then
                    lblPrepaidProductValidate.Text = validateMessage
                    Exit Sub
                End If
            End If

            ' Encodes the expiry mode as a pair: no expiry is NULL and -1, a fixed date is the
            ' formatted date and -1, and after N days is NULL and N. The Page_Load branch at 91
            ' decodes this same pair.
            If optNoExpire.Checked Then
                selectExpireDate = "NULL"
                expireAfterDay = -1
            ElseIf optExpireDate.Checked Then
                ' All three dropdown parts must be non-empty before a date is built.
                If Request.Form("date_enddate_Day") <> "" And Request.Form("date_enddate_Month") <> "" And Request.Form("date_enddate_Year") <> "" And Request.Form("date_enddate_Day") <> "" Then
                    ' An impossible date such as day 31 in February throws here. The outer Catch
                    ' shows the exception's message instead of redirecting.
                    expireDate = New Date(CInt(Request.Form("date_enddate_Year")), CInt(Request.Form("date_enddate_Month")), CInt(Request.Form("date_enddate_Day")))
                Else
                    lblExpireDateValidate.Text = GetLanguageText(dtLangData, 11, strLangColumnName, "กรุณากำหนดวันหมดอายุ")
                    Exit Sub
                End If
                selectExpireDate = FormatDateForMySQL(expireDate)
                expireAfterDay = -1
            Else
                ' IsNumeric accepts decimals, so "7.6" passes and CInt stores 8 days.
                If IsNumeric(txtExpireAfterDay.Text) Then
                    expireAfterDay = CInt(txtExpireAfterDay.Text)
                Else
                    lblExpireAfterDayValidate.Text = GetLanguageText(dtLangData, 12, strLangColumnName, "กรุณากำหนดจำนวนวันหมดอายุ")
                    Exit Sub
                End If
                selectExpireDate = "NULL"
            End If

            If IsNumeric(txtPrepaidAmount.Text) Then
                prepaidAmount = CDec(txtPrepaidAmount.Text)
            Else
                lblPrepaidAmountValidate.Text = GetLanguageText(dtLangData, 13, strLangColumnName, "กรุณากำหนด Prepaid Amount")
                Exit Sub
            End If

            ' The timestamp comes from the database server through the shared connection, not from
            ' the web server's clock.
            Dim updatedDate As String = FormatDateTimeForMySQL(GetServerCurrentDateTime(objDB, objCnn))

            If productID = 0 Then
                'ADD
                If newProductID <> 0 Then
                    ' Inserts under the product id found by CheckPrepaidProductCode, not under the
                    ' zero passed in.
                    If Not AddProductPrepaidSetting(newProductID, forSystemType, prepaidAmount, selectExpireDate, expireAfterDay, updatedDate) Then
                        ErrorMessage.InnerHtml = GetLanguageText(dtLangData, 19, strLangColumnName, "บันทึกข้อมูลไม่สำเร็จ")
                        Exit Sub
                    End If
                End If
                productID = newProductID
            Else
                'UPDATE
                If Not UpdateProductPrepaidSetting(productID, prepaidAmount, selectExpireDate, expireAfterDay, updatedDate) Then
                    ErrorMessage.InnerHtml = GetLanguageText(dtLangData, 19, strLangColumnName, "บันทึกข้อมูลไม่สำเร็จ")
                    Exit Sub
                End If
            End If
        Catch ex As Exception
            ' Conversion failures such as an impossible date end here with the message shown and
            ' no redirect.
            ErrorMessage.InnerHtml = System.Web.HttpUtility.HtmlEncode(ex.Message)
            Exit Sub
        End Try

        ' Carries SystemType back so the management page opens in the same mode.
        Response.Redirect("../Prepaid/PrepaidManagement.aspx?SystemType=" & CStr(forSystemType))
    End Sub

    Protected Sub btnUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        ' A missing ProductPrepaidID converts to 0, which AddOrUpdateProductPrepaidSetting treats
        ' as the add path.
        Dim prepaidProductID As Integer = CInt(Request.QueryString("ProductPrepaidID"))
        AddOrUpdateProductPrepaidSetting(prepaidProductID)
    End Sub

    Protected Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Leaves without saving; forSystemType was already set from the query string by Page_Load
        ' on this postback.
        Response.Redirect("../Prepaid/PrepaidManagement.aspx?SystemType=" & CStr(forSystemType))
    End Sub
End Class
