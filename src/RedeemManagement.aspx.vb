Imports POSMySQL
Imports MySql.Data.MySqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports POSBackOfficeReport.BackOfficeReport
Imports pRoMiSeUtil
Imports POSDBSQLFront
''' <summary>
''' Lists redeem point settings as HTML table rows and applies the activate/deactivate or
''' soft-delete action that the rows' own links request through the query string. On a first
''' (non-postback) request Page_Load opens the shared connection, picks the language column and sets
''' the label texts. If "op" is present it runs the action, then calls ShowReport so the list
''' already reflects the change. ShowReport reads settings and voucher types into DataTables and
''' matches coupon types in memory. All queries share objCnn, which Unload closes.
''' </summary>
Public Class RedeemManagement
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Database helper that runs every query and update on this page through objCnn.
    ''' </summary>
    Private objDB As New POSMySQL.POSControl.CDBUtil
    ''' <summary>
    ''' Shared by all queries on the page; opened in Page_Load and closed in
    ''' RedeemManagement_Unload.
    ''' </summary>
    Private objCnn As New MySqlConnection
    ''' <summary>
    ''' Rows of translated texts; GetLanguageText picks a row by index and a column by
    ''' strLangColumnName.
    ''' </summary>
    Private dtLangData As DataTable '----language
    ''' <summary>
    ''' Passed as a string to GetLanguageDataTable to pick this page's entries from
    ''' RewardPrepaidLang.xml.
    ''' </summary>
    Dim pageID As Integer = 5007
    ''' <summary>
    ''' Replaced per request by "Lang" plus the session LangID, so LangID 1 gives "Lang1"; without a
    ''' LangID, "Lang2" is used.
    ''' </summary>
    Dim strLangColumnName As String = "Lang2"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Try
            ' Must come first, because the actions and ShowReport all run their SQL through
            ' objCnn.
            objCnn = objDB.EstablishConnection()
            If Session("LangID") IsNot Nothing Then
                strLangColumnName = "Lang" & Session("LangID")
            End If

            dtLangData = GetLanguageDataTable(Request.PhysicalApplicationPath, "RewardPrepaidLang.xml", CStr(pageID), -1)
            ' Postbacks skip the labels, the actions and the listing.
            If Not Page.IsPostBack Then
                SetTextInLabel()
                If Not Request.QueryString("op") Is Nothing Then
                    ' CInt turns a missing RedeemId or status into 0, while a non-numeric value
                    ' throws. The exception lands in the catch below, which also skips ShowReport.
                    Dim actionID As Integer = CInt(Request.QueryString("op"))
                    Dim redeemId As Integer = CInt(Request.QueryString("RedeemId"))
                    Dim activated As Integer = CInt(Request.QueryString("status"))
                    ' op=1 sets the activation state and op=2 soft-deletes; any other op does
                    ' neither. The Boolean results are not checked, so a failed update still shows
                    ' the list.
                    If actionID = 1 Then
                        Me.SetStatusRedeemPointSetting(redeemId, activated)
                    ElseIf actionID = 2 Then
                        Me.DeleteRedeempointsetting(redeemId)
                    End If
                End If
                ' Runs after the action so the rendered rows include its effect.
                Me.ShowReport()
            End If
        Catch ex As Exception
            ' The encoded error message replaces any table output.
            lbResultText.Text = System.Web.HttpUtility.HtmlEncode(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Each label uses the language row at the given index, with the Thai text as fallback. Indices
    ''' 9 to 13 are used by ShowReport instead.
    ''' </summary>
    Private Sub SetTextInLabel()
        lblHeader.Text = GetLanguageText(dtLangData, 0, strLangColumnName, "ตั้งค่าการแลกแต้ม")
        lblRedeemStatus.Text = GetLanguageText(dtLangData, 1, strLangColumnName, "สถานะ")
        lblActivate.Text = GetLanguageText(dtLangData, 2, strLangColumnName, "อนุญาตใช้งาน")
        lblRedeemName.Text = GetLanguageText(dtLangData, 3, strLangColumnName, "ชื่อการแลกแต้ม")
        lblRedeemType.Text = GetLanguageText(dtLangData, 4, strLangColumnName, "ประเภทการแลกแต้ม")
        lblRedeemDetail.Text = GetLanguageText(dtLangData, 5, strLangColumnName, "รายละเอียด")
        lblRedeemShop.Text = GetLanguageText(dtLangData, 6, strLangColumnName, "สาขาที่เข้าร่วม")
        lblEdit.Text = GetLanguageText(dtLangData, 7, strLangColumnName, "แก้ไข")
        lblDelete.Text = GetLanguageText(dtLangData, 8, strLangColumnName, "ลบ")
        lblAddRedeemPoint.Text = GetLanguageText(dtLangData, 14, strLangColumnName, "เพิ่มการตั้งค่าการแลกแต้ม")
    End Sub

    ''' <summary>
    ''' Emits one tr per setting with cells for number, status image, toggle link, name, type name
    ''' and a type-specific cell. Shop, edit and delete links follow. A RedeemTypeID other than 1, 2
    ''' or 3 gets no type-specific cell.
    ''' </summary>
    Public Sub ShowReport()
        Dim strOutput As New System.Text.StringBuilder
        Dim dtRedPointSetting As New DataTable
        Dim dtVoucherDetail As New DataTable
        Dim strFilterCondition As String = ""

        dtRedPointSetting = GetRedeemPointSetting()
        dtVoucherDetail = GetVoucherDetail()
        ' With no settings nothing is built, and the check further down leaves lbResultText
        ' unchanged.
        If dtRedPointSetting.Rows.Count > 0 Then
            Dim strText As String
            Dim i As Integer
            For i = 0 To dtRedPointSetting.Rows.Count - 1
                strOutput.Append("<tr>")
                strOutput.Append("<td style=" & Chr(34) & "text-align:center;" & Chr(34) & ">" & CStr(i + 1) & ".</td>")
                strOutput.Append("<td style=" & Chr(34) & "text-align:center;" & Chr(34) & ">")
                ' Only a value of 1 counts as active; anything else shows the cross image.
                If dtRedPointSetting.Rows(i)("Activated") = 1 Then
                    strOutput.Append("<img src=""../Images/checkbl.gif"">")
                Else
                    strOutput.Append("<img src=""../Images/crossbl.gif"">")
                End If
                strOutput.Append("</td>")

                ' The toggle link always requests the opposite state: active rows link with
                ' status=0, inactive rows with status=1.
                If dtRedPointSetting.Rows(i)("Activated") = 1 Then
                    strText = GetLanguageText(dtLangData, 9, strLangColumnName, "ปิดการใช้งาน")
                    strOutput.Append("<td style=" & Chr(34) & "text-align:center;" & Chr(34) & "><a href=" & Chr(34) & "../Redeem/RedeemManagement.aspx?op=1&status=0&RedeemId=" & dtRedPointSetting.Rows(i)("RedeemId") & Chr(34) & ">" & strText & "</a></td>")
                Else
                    strText = GetLanguageText(dtLangData, 10, strLangColumnName, "เปิดการใช้งาน")
                    strOutput.Append("<td style=" & Chr(34) & "text-align:center;" & Chr(34) & "><a href=" & Chr(34) & "../Redeem/RedeemManagement.aspx?op=1&status=1&RedeemId=" & dtRedPointSetting.Rows(i)("RedeemId") & Chr(34) & ">" & strText & "</a></td>")
                End If
                strOutput.Append("<td>" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(dtRedPointSetting.Rows(i)("RedeemName"))) & "</td>")
                strOutput.Append("<td>" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(dtRedPointSetting.Rows(i)("RedeemTypeName"))) & "</td>")
                Select Case dtRedPointSetting.Rows(i)("RedeemTypeID")
                    Case 1 'SELECT PRODUCT
                        strText = GetLanguageText(dtLangData, 11, strLangColumnName, "กำหนดสินค้า")
                        strOutput.Append("<td style=" & Chr(34) & "text-align:center;" & Chr(34) & "><a title=" & Chr(34) & "ApplyProducts" & Chr(34) & "  href=" & Chr(34) & "../Redeem/RedeemAddProducts.aspx?RedeemId=" & dtRedPointSetting.Rows(i)("RedeemId") & Chr(34) & ">" & strText & "</a></td>")
                    Case 2
                        ' Coupon settings look up their voucher type name in the preloaded
                        ' dtVoucherDetail. A CouponVoucherTypeID of 7 gives the filter
                        ' "VoucherTypeId=7".
                        strFilterCondition = "VoucherTypeId=" & dtRedPointSetting.Rows(i)("CouponVoucherTypeID")
                        Dim drVoucherDetail() As DataRow
                        Dim strCoupontypeName As String = ""
                        drVoucherDetail = dtVoucherDetail.Select(strFilterCondition)
                        ' No matching row, or a null name, leaves strCoupontypeName empty, so the
                        ' cell renders blank.
                        If drVoucherDetail.GetUpperBound(0) >= 0 Then
                            If Not IsDBNull(drVoucherDetail(0)("VoucherTypeName")) Then
                                strCoupontypeName = drVoucherDetail(0)("VoucherTypeName")
                            Else
                                strCoupontypeName = ""
                            End If
                        End If
                        strOutput.Append("<td style=" & Chr(34) & "text-align:center;" & Chr(34) & "> " & System.Web.HttpUtility.HtmlEncode(strCoupontypeName) & "</td>")
                    Case 3
                        ' Payment-based settings show the amount with grouping and two decimals,
                        ' so 1234.5 becomes "1,234.50".
                        strOutput.Append("<td style=" & Chr(34) & "text-align:center;" & Chr(34) & "> " & Format(dtRedPointSetting.Rows(i)("PerPaymentAmount"), "#,##0.00") & "</td>")

                End Select

                strText = GetLanguageText(dtLangData, 12, strLangColumnName, "กำหนดสาขา")
                strOutput.Append("<td style=" & Chr(34) & "text-align:center;" & Chr(34) & "><a title=" & Chr(34) & "ApplyToShop" & Chr(34) & "  href=" & Chr(34) & "../Redeem/RedeemApplyToShop.aspx?op=0&RedeemId=" & dtRedPointSetting.Rows(i)("RedeemId") & Chr(34) & ">" & strText & "</a></td>")
                strOutput.Append("<td style=" & Chr(34) & "text-align:center;" & Chr(34) & "><a title=" & Chr(34) & "Edit" & Chr(34) & "  href=" & Chr(34) & "../Redeem/RedeemEdit.aspx?op=1&RedeemId=" & dtRedPointSetting.Rows(i)("RedeemId") & Chr(34) & "><img src=""../images/BackOffice/edit.png""></a></td>")
                strText = GetLanguageText(dtLangData, 13, strLangColumnName, "คุณต้องการลบข้อมูลใช่หรือไม่")
                ' The name sits in a JavaScript string inside an HTML attribute, so it is
                ' JavaScript-encoded first, then HTML-encoded. If confirm returns false,
                ' navigation is cancelled, so the op=2 request is sent only after the user agrees.
                strOutput.Append("<td  style=" & Chr(34) & "text-align:center;" & Chr(34) & "><a title=" & Chr(34) & "Delete" & Chr(34) & " onClick=" & Chr(34) & "javascript:return confirm('" & strText & "  RedeemName : " & System.Web.HttpUtility.HtmlEncode(System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(dtRedPointSetting.Rows(i)("RedeemName")))) & "?')" & Chr(34) & " href=" & Chr(34) & "../Redeem/RedeemManagement.aspx?op=2&RedeemId=" & dtRedPointSetting.Rows(i)("RedeemId") & Chr(34) & "><img src=""../images/BackOffice/delete.png""></a></td>")
                strOutput.Append("</tr>")
            Next
        End If
        If strOutput.ToString <> "" Then
            lbResultText.Text = strOutput.ToString
        End If
    End Sub

    Public Function GetVoucherDetail() As DataTable
        Dim strqry As String = ""

        ' Only voucher types with typeid 4 or 5 are loaded, so coupon settings pointing at other
        ' types show an empty name.
        strqry = "SELECT VoucherTypeId,VoucherTypeName,VoucherHeader " & _
                 "FROM voucherdetail " & _
                 "WHERE typeid in(4,5)"
        Return objDB.List(strqry, objCnn)
    End Function

    Public Function GetRedeemPointSetting() As DataTable
        Dim strqry As String = ""
        ' Joins each setting to its type description and leaves out rows flagged Deleted, so
        ' soft-deleted settings disappear from the list.
        strqry = "SELECT ps.RedeemId,ps.RedeemTypeID,pt.Description AS RedeemTypeName,ps.RedeemName,ps.RedeemFromDate,ps.RedeemToDate,ps.RedeemPoint, " & vbCrLf & _
                 "ps.PerPaymentAmount,ps.Activated,ps.Description,ps.Updatedate,ps.InsertDate,ps.CouponVoucherTypeID " & vbCrLf & _
                 "FROM redeempointsetting ps, redeempointtype pt WHERE ps.RedeemTypeID=pt.RedeemTypeID AND ps.Deleted=0"
        Return objDB.List(strqry, objCnn)
    End Function

    ''' <summary>
    ''' Marks the row as deleted and stamps UpdateDate instead of removing it, returning False if
    ''' sqlExecute throws.
    ''' </summary>
    Public Function DeleteRedeempointsetting(ByVal redeemID As Integer) As Boolean
        Dim strqry As String = ""
        ' The timestamp comes from the database server over the same connection and is formatted
        ' for use in MySQL SQL.
        Dim strServerDate As String = FormatDateTimeForMySQL(GetServerCurrentDateTime(objDB, objCnn))
        strqry = "UPDATE RedeemPointSetting SET Deleted=1, UpdateDate = " & strServerDate & " WHERE RedeemId=" & redeemID
        Try
            objDB.sqlExecute(strqry, objCnn)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes activate exactly as given; from Page_Load it is the status query value, which the
    ''' page's own links set to 0 or 1.
    ''' </summary>
    Public Function SetStatusRedeemPointSetting(ByVal redeemID As Integer, ByVal activate As Integer) As Boolean
        Dim strqry As String = ""
        Dim strServerDate As String = FormatDateTimeForMySQL(GetServerCurrentDateTime(objDB, objCnn))
        strqry = "UPDATE redeempointsetting SET Activated=" & activate & ", UpdateDate = " & strServerDate & " WHERE RedeemId=" & redeemID

        Try
            objDB.sqlExecute(strqry, objCnn)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Closes the connection opened in Page_Load once the page has finished processing.
    ''' </summary>
    Private Sub RedeemManagement_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        objCnn.Close()
    End Sub

End Class
