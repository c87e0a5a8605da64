' Lets a user choose which products belong to a redeem-points offer by browsing from shop to
' product group to department to product, and writes the choice to redeempointproduct. Page_Load
' reads RedeemId and the drill-down level (op) from the query string. It fills the shop, group and
' department drop-downs and draws one HTML table of checkboxes. Each Show method records its level
' in hdViewPage: 1 for groups, 2 for departments, 3 for products. On postback, btnUpdate_Click and
' LbtnDeleteProd_Click read the ticked ids, limit their SQL to the selected shop plus that level
' and the drop-downs, stamp RedeemPointSetting.UpdateDate and redraw the same table. Every query
' runs on the connection opened in Page_Load, which ASP.NET runs before any control event handler.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text

Imports pRoMiSeUtil.pRoMiSeUtil
Imports POSBackOfficeReport.BackOfficeReport

Imports POSMySQL.POSControl
Imports POSDBSQLFront.POSUtilSQL

Imports MySql.Data.MySqlClient

Partial Public Class RedeemAddProducts
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Database helper; each query of the page goes through its List, which returns a DataTable, or
    ''' its sqlExecute, always with objCnn.
    ''' </summary>
    Dim objDB As New POSMySQL.POSControl.CDBUtil()
    ''' <summary>
    ''' Replaced on every request by the connection from EstablishConnection in Page_Load, before
    ''' any query runs.
    ''' </summary>
    Dim objCnn As New MySql.Data.MySqlClient.MySqlConnection
    Dim staffId As Integer = 1
    ''' <summary>
    ''' Drill-down level from the query string: 1 shows the departments of a group, 2 the products
    ''' of a department, and no value means the group list; it is read only on first load.
    ''' </summary>
    Dim op As Integer
    ''' <summary>
    ''' Offer id from the query string; it stays 0 when the parameter is missing and is concatenated
    ''' into every statement of the page.
    ''' </summary>
    Dim RedeemId As Integer = 0
    ''' <summary>
    ''' HTML of the link back to the group list, rebuilt on every request from the current drop-down
    ''' values.
    ''' </summary>
    Dim urlLink As String = ""

#Region "Language Session"

    ''' <summary>
    ''' Rows of RewardPrepaidLang.xml for this page; GetLanguageText reads label and message text
    ''' from it by index.
    ''' </summary>
    Dim dtLangData As DataTable
    ''' <summary>
    ''' Page id handed to GetLanguageDataTable to pick this page's rows.
    ''' </summary>
    Dim pageID As Integer = 5009
    ''' <summary>
    ''' Column of dtLangData that text is read from; it stays "Lang2" unless the session holds a
    ''' LangID, so LangID 1 gives "Lang1".
    ''' </summary>
    Dim strLangColumnName As String = "Lang2"

#End Region

    ''' <summary>
    ''' Runs on every request, postbacks included, so the connection and RedeemId are set before any
    ''' click or selection handler uses them.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'Language Session
        If Session("LangID") IsNot Nothing Then strLangColumnName = "Lang" & Session("LangID")
        ' Loaded on every request because the handlers also take their success messages from this
        ' table.
        dtLangData = GetLanguageDataTable(Request.PhysicalApplicationPath, "RewardPrepaidLang.xml", pageID, -1)

        'Language Session

        Try
            ' A new connection per request; every query method and handler below shares objCnn.
            objCnn = objDB.EstablishConnection()

            If Request.QueryString("RedeemId") IsNot Nothing Then
                ' Assigned to an Integer field, so a non-numeric value fails the conversion and
                ' the catch block shows the error.
                RedeemId = Request.QueryString("RedeemId")
            End If
            ' Cleared each request so a message from an earlier postback does not stay on screen.
            lbResponseText.Text = ""

            ' Drop-downs and the table are built only on first load; on postback the handlers
            ' redraw the table themselves.
            If Not Me.Page.IsPostBack Then

                SetTextInLabel()
                ' Shops must be bound before the query string's shopid can be selected, and before
                ' the Else branch reads the selected shop.
                ShowShopInfo()
                If Request.QueryString("shopid") IsNot Nothing Then
                    ddlShopInfo.SelectedValue = Request.QueryString("shopid")
                End If

                Dim prdDeptId As Integer
                Dim groupId As Integer
                Dim shopId As Integer

                ' An op value means the user followed a link from a group or department row, so
                ' the matching drop-downs are filled and the deeper table is drawn.
                If Request.QueryString("op") IsNot Nothing Then
                    op = Request.QueryString("op")
                    ddlProductGroup.Visible = True
                    shopId = CInt(Request.QueryString("shopid"))
                    groupId = CInt(Request.QueryString("groupid"))
                    ' Fills the group drop-down for the shop and the department drop-down for the
                    ' group, each with a -1 placeholder first.
                    ShowProductGroupInfo(shopId)
                    ShowProductDepInfo(groupId)
                    ' Example: ?op=2&shopid=3&groupid=8&deptid=21 draws the products of department
                    ' 21 and makes the department drop-down visible, while op 1 draws the
                    ' departments of group 8.
                    Select Case op
                        Case 1
                            ShowProductDept(groupId, RedeemId)
                        Case 2
                            prdDeptId = CInt(Request.QueryString("deptid"))
                            ShowProduct(prdDeptId, RedeemId)
                            ddlProductDept.Visible = True
                    End Select
                    ddlShopInfo.SelectedValue = shopId
                    ddlProductGroup.SelectedValue = groupId
                    ddlProductDept.SelectedValue = prdDeptId

                Else
                    ' Without op the page opens on the group list for the selected shop (the first
                    ' one unless shopid was given), and both lower drop-downs are hidden.
                    ShowProductGroup(CInt(ddlShopInfo.SelectedValue), CInt(Request.QueryString("RedeemId")))
                    ddlProductGroup.Visible = False
                    ddlProductDept.Visible = False
                End If
                If Request.QueryString("groupid") IsNot Nothing Then
                    ddlProductGroup.SelectedValue = Request.QueryString("groupid")
                End If
                If Request.QueryString("deptid") IsNot Nothing Then
                    ddlProductDept.SelectedValue = Request.QueryString("deptid")
                End If

            End If

            ' The link leaves out op, so following it returns to the group list while shop, group
            ' and department stay in the query string.
            urlLink = "<a href=""../Redeem/RedeemAddProducts.aspx?RedeemId=" &
               Request.QueryString("RedeemId") & "&shopid=" & ddlShopInfo.SelectedValue _
               & "&groupid=" & ddlProductGroup.SelectedValue & "&deptid=" & ddlProductDept.SelectedValue _
               & """>กลุ่มสินค้า</a>"
            lbLink.InnerHtml = urlLink

        Catch ex As Exception
            ' Any failure while loading, including a non-numeric query-string value, shows only
            ' the HTML-encoded message.
            lbResponseText.Text = System.Web.HttpUtility.HtmlEncode(ex.Message)
        End Try



    End Sub

    ''' <summary>
    ''' Takes the header and button text from entries 0 to 3 of the language table, passing the Thai
    ''' text as the default.
    ''' </summary>
    Private Sub SetTextInLabel()

        lblHeader.Text = GetLanguageText(dtLangData, 0, strLangColumnName, "กำหนดสินค้าเข้าร่วม")
        LbtnDeleteProd.Text = GetLanguageText(dtLangData, 1, strLangColumnName, "ลบสินค้าเข้าร่วมตามที่เลือก")
        btnUpdate.Text = GetLanguageText(dtLangData, 2, strLangColumnName, "บันทึก")
        btnBackToList.Text = GetLanguageText(dtLangData, 3, strLangColumnName, "เสร็จสิ้น")

    End Sub

    ''' <summary>
    ''' Fills the group drop-down for one shop, then puts a placeholder with value -1 at index 0;
    ''' the save handler and GetProductDept read -1 as "no group chosen".
    ''' </summary>
    Public Sub ShowProductGroupInfo(ByVal shopId As Integer)
        Dim dt As New DataTable
        dt = GetProductGroup(shopId)
        ddlProductGroup.Items.Clear()
        If dt.Rows.Count > 0 Then
            ddlProductGroup.DataTextField = "ProductGroupName"
            ddlProductGroup.DataValueField = "ProductGroupID"
            ddlProductGroup.DataSource = dt
            ddlProductGroup.DataBind()
        End If
        ddlProductGroup.Items.Insert(0, GetLanguageText(dtLangData, 4, strLangColumnName, "-- เลือกกลุ่มสินค้า --"))
        ' The placeholder is inserted after DataBind, so it is present even when the shop has no
        ' groups.
        ddlProductGroup.Items(0).Value = -1
    End Sub
    ''' <summary>
    ''' Works like ShowProductGroupInfo for the departments of one group; a groupId of -1 or 0 lists
    ''' the departments of every group.
    ''' </summary>
    Public Sub ShowProductDepInfo(ByVal groupId As Integer)
        Dim dt As New DataTable
        dt = GetProductDept(groupId)
        ddlProductDept.Items.Clear()
        If dt.Rows.Count > 0 Then
            ddlProductDept.DataTextField = "ProductDeptName"
            ddlProductDept.DataValueField = "ProductDeptID"
            ddlProductDept.DataSource = dt
            ddlProductDept.DataBind()
        End If
        ddlProductDept.Items.Insert(0, GetLanguageText(dtLangData, 5, strLangColumnName, "-- เลือกหมวดสินค้า --"))
        ddlProductDept.Items(0).Value = -1
    End Sub
    ''' <summary>
    ''' No placeholder is added here, so after binding the first shop is selected and becomes the
    ''' default shop for the group list.
    ''' </summary>
    Public Sub ShowShopInfo()
        Dim dt As New DataTable
        dt = GetShopInfo()

        If dt.Rows.Count > 0 Then
            ddlShopInfo.DataTextField = "ProductlevelName"
            ddlShopInfo.DataValueField = "productlevelid"
            ddlShopInfo.DataSource = dt
            ddlShopInfo.DataBind()
        End If
    End Sub
    ''' <summary>
    ''' Draws the group table for the shop with one row per non-deleted group; a checkbox is ticked
    ''' when its group holds at least one of the offer's non-deleted products. It sets hdViewPage to
    ''' 1 so a later save or delete treats the ticked values as group ids.
    ''' </summary>
    Public Sub ShowProductGroup(ByVal shopId As Integer, ByVal RedeemId As Integer)
        Dim dt As New DataTable
        Dim dtSel As New DataTable
        Dim key As String = ""
        Dim selrows() As DataRow
        Dim chk As String
        Dim sb As New StringBuilder
        chk = ""
        key = ""

        dt = GetProductGroup(shopId)
        ' Ticked groups come from a separate query, and each group row is matched against it by id
        ' with DataTable.Select.
        dtSel = CheckSelectProductGroup(RedeemId)

        hdViewPage.Value = 1

        sb.Append("<table class=""blue"" style=""width:50%;"">")

        Dim tb_tr_select As String = GetLanguageText(dtLangData, 6, strLangColumnName, "เลือก")
        Dim tb_tr_productgroupcode As String = GetLanguageText(dtLangData, 7, strLangColumnName, "รหัสกลุ่มสินค้า")
        Dim tb_tr_productgroupname As String = GetLanguageText(dtLangData, 8, strLangColumnName, "ชื่อกลุ่มสินค้า")

        sb.Append("<tr><th style=""width:10%;"">" & tb_tr_select & "</th><th style=""width:15%;"">" & tb_tr_productgroupcode & "</th><th>" & tb_tr_productgroupname & "</th></tr>")

        If dt.Rows.Count > 0 Then
            For i As Integer = 0 To dt.Rows.Count - 1
                key = "ProductGroupID=" & dt.Rows(i)("ProductGroupID")
                ' For example, key "ProductGroupID=12" returns the matching rows; an upper bound
                ' of -1 means no match, so the box is left unticked.
                selrows = dtSel.Select(key)
                If selrows.GetUpperBound(0) >= 0 Then
                    chk = "checked"
                Else
                    chk = ""
                End If
                sb.Append("<tr>")
                ' All checkboxes share the name selList, so the browser posts the ticked values as
                ' one comma-separated form field, which GetIdList parses.
                sb.Append("<td style=""text-align:center;""><input type=""checkbox"" name=""selList"" value=""" & dt.Rows(i)("ProductGroupID") & """" & chk & "></td>")
                sb.Append("<td>&nbsp;" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(dt.Rows(i)("ProductGroupCode"))) & "</td>")

                ' The group name links to this page with op=1 and the group id, which drills down
                ' to that group's departments.
                sb.Append("<td>&nbsp;" _
                         & "<a href=""../Redeem/RedeemAddProducts.aspx?op=1&shopid=" _
                         & ddlShopInfo.SelectedValue & "&RedeemId=" _
                         & RedeemId & "&groupid=" _
                         & dt.Rows(i)("ProductGroupID") & """>" _
                         & System.Web.HttpUtility.HtmlEncode(Convert.ToString(dt.Rows(i)("ProductGroupName"))) & "</a></td>")

                sb.Append("</tr>")
            Next
        End If
        sb.Append("</table>")
        ' The table replaces lbResultText's content, so only one level is shown at a time.
        lbResultText.Text = sb.ToString
    End Sub
    ''' <summary>
    ''' Follows the pattern of ShowProductGroup for the departments of one group, or of all groups
    ''' when groupId is -1. A department is ticked when it holds any of the offer's products, and
    ''' hdViewPage is set to 2.
    ''' </summary>
    Public Sub ShowProductDept(ByVal groupId As Integer, ByVal RedeemId As Integer)
        Dim dt As New DataTable
        Dim dtSel As New DataTable
        Dim key As String = ""
        Dim selrows() As DataRow
        Dim chk As String
        Dim sb As New StringBuilder

        chk = ""
        key = ""
        dt = GetProductDept(groupId)
        dtSel = CheckSelectProductDept(groupId, RedeemId)
        hdViewPage.Value = 2

        sb.Append("<table class=""blue"" style=""width:50%;"">")

        Dim tb_tr_select As String = GetLanguageText(dtLangData, 6, strLangColumnName, "เลือก")
        Dim tb_tr_productdeptcode As String = GetLanguageText(dtLangData, 9, strLangColumnName, "รหัสหมวดสินค้า")
        Dim tb_tr_productdeptname As String = GetLanguageText(dtLangData, 10, strLangColumnName, "ชื่อหมวดสินค้า")

        sb.Append("<tr><th style=""width:10%;"">" & tb_tr_select & "</th><th style=""width:15%;"">" & tb_tr_productdeptcode & "</th><th>" & tb_tr_productdeptname & "</th></tr>")

        If dt.Rows.Count > 0 Then
            For i As Integer = 0 To dt.Rows.Count - 1
                key = "ProductDeptID=" & dt.Rows(i)("ProductDeptID")
                selrows = dtSel.Select(key)
                If selrows.GetUpperBound(0) >= 0 Then
                    chk = "checked"
                Else
                    chk = ""
                End If
                sb.Append("<tr>")
                sb.Append("<td style=""text-align:center;""><input type=""checkbox"" name=""selList"" value=""" & dt.Rows(i)("ProductDeptID") & """" & chk & "></td>")
                sb.Append("<td>&nbsp;" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(dt.Rows(i)("ProductDeptCode"))) & "</td>")

                ' Links carry op=2 with the group and department ids to drill down to products;
                ' shopid is copied from the query string, not from the drop-down.
                sb.Append("<td>&nbsp;" _
                         & "<a href=""../Redeem/RedeemAddProducts.aspx?op=2&shopid=" _
                         & Request.QueryString("shopid") & "&RedeemId=" _
                         & RedeemId & "&groupid=" _
                         & groupId & "&deptid=" _
                         & dt.Rows(i)("ProductDeptID") & """>" _
                         & System.Web.HttpUtility.HtmlEncode(Convert.ToString(dt.Rows(i)("ProductDeptName"))) & "</a></td>")

                sb.Append("</tr>")
            Next
        End If
        sb.Append("</table>")
        lbResultText.Text = sb.ToString
    End Sub
    ''' <summary>
    ''' Product table for one department, or for every product when deptId is -1 or 0. A box is
    ''' ticked only when that product is in the offer; this sets hdViewPage to 3, and the rows have
    ''' no further link.
    ''' </summary>
    Public Sub ShowProduct(ByVal deptId As Integer, ByVal RedeemId As Integer)
        Dim dt As New DataTable
        Dim dtSel As New DataTable
        Dim key As String = ""
        Dim selrows() As DataRow
        Dim chk As String
        Dim sb As New StringBuilder
        chk = ""
        key = ""
        dt = GetProduct(deptId)
        dtSel = CheckSelectProduct(deptId, RedeemId)
        hdViewPage.Value = 3

        sb.Append("<table class=""blue"" style=""width:50%;"">")

        Dim tb_tr_select As String = GetLanguageText(dtLangData, 6, strLangColumnName, "เลือก")
        Dim tb_tr_productcode As String = GetLanguageText(dtLangData, 11, strLangColumnName, "รหัสสินค้า")
        Dim tb_tr_productname As String = GetLanguageText(dtLangData, 12, strLangColumnName, "ชื่อสินค้า")

        sb.Append("<tr><th style=""width:10%;"">" & tb_tr_select & "</th><th style=""width:15%;"">" & tb_tr_productcode & "</th><th>" & tb_tr_productname & "</th></tr>")

        If dt.Rows.Count > 0 Then
            For i As Integer = 0 To dt.Rows.Count - 1
                key = "ProductID=" & dt.Rows(i)("ProductID")
                selrows = dtSel.Select(key)
                If selrows.GetUpperBound(0) >= 0 Then
                    chk = "checked"
                Else
                    chk = ""
                End If
                sb.Append("<tr>")
                sb.Append("<td style=""text-align:center;""><input type=""checkbox"" name=""selList"" value=""" & dt.Rows(i)("ProductID") & """" & chk & "></td>")
                sb.Append("<td>&nbsp;" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(dt.Rows(i)("ProductCode"))) & "</td>")
                sb.Append("<td>&nbsp;" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(dt.Rows(i)("ProductName"))) & "</td>")
                sb.Append("</tr>")
            Next
        End If
        sb.Append("</table>")
        lbResultText.Text = sb.ToString

    End Sub

    ''' <summary>
    ''' Groups that hold at least one non-deleted product of the offer, one row each because of
    ''' GROUP BY; there is no shop filter because callers only match ids against it.
    ''' </summary>
    Function CheckSelectProductGroup(ByVal RedeemId As Integer) As DataTable
        Dim strSql As String = ""
        strSql = "SELECT g.ProductGroupID, g.ProductGroupCode,g.ProductGroupName FROM productgroup g " & _
                  " INNER JOIN productdept d ON g.ProductGroupID=d.ProductGroupID" & _
                  " INNER JOIN products p ON d.ProductDeptID=p.ProductDeptID" & _
                  " INNER JOIN redeempointproduct rw ON p.productid=rw.ProductID" & _
                  " WHERE p.Deleted = 0 And RedeemId=" & RedeemId & _
                  " GROUP BY g.ProductGroupID, g.ProductGroupCode,g.ProductGroupName"
        Return objDB.List(strSql, objCnn)
    End Function
    ''' <summary>
    ''' Departments that hold offer products, narrowed to one group when groupId is positive; the -1
    ''' placeholder keeps all groups.
    ''' </summary>
    Function CheckSelectProductDept(ByVal groupId As Integer, ByVal RedeemId As Integer) As DataTable
        Dim strSql As String = ""
        strSql = "SELECT d.ProductDeptID,d.ProductDeptCode,d.ProductDeptName FROM productgroup g " & _
                  " INNER JOIN productdept d ON g.ProductGroupID=d.ProductGroupID" & _
                  " INNER JOIN products p ON d.ProductDeptID=p.ProductDeptID" & _
                  " INNER JOIN redeempointproduct rw ON p.productid=rw.ProductID" & _
                  " WHERE p.Deleted = 0 And RedeemId=" & RedeemId
        If groupId > 0 Then
            strSql = strSql & "  AND g.productgroupid=" & groupId & " "
        End If
        strSql = strSql & " GROUP BY d.ProductDeptID,d.ProductDeptCode,d.ProductDeptName"
        Return objDB.List(strSql, objCnn)
    End Function
    ''' <summary>
    ''' Non-deleted offer products, narrowed to one department when deptId is positive.
    ''' </summary>
    Function CheckSelectProduct(ByVal deptId As Integer, ByVal RedeemId As Integer) As DataTable
        Dim strSql As String = ""
        strSql = "SELECT p.ProductID,p.ProductCode,p.ProductName FROM productgroup g " & _
                  " INNER JOIN productdept d ON g.ProductGroupID=d.ProductGroupID" & _
                  " INNER JOIN products p ON d.ProductDeptID=p.ProductDeptID" & _
                  " INNER JOIN redeempointproduct rw ON p.productid=rw.ProductID" & _
                  " WHERE p.Deleted = 0 And RedeemId=" & RedeemId
        If deptId > 0 Then
            strSql = strSql & "  AND d.productdeptid=" & deptId
        End If
        strSql = strSql & " GROUP BY p.ProductID,p.ProductCode,p.ProductName"
        Return objDB.List(strSql, objCnn)
    End Function

    ''' <summary>
    ''' Non-deleted groups whose ProductLevelId equals the shop id, ordered by code and then by
    ''' name.
    ''' </summary>
    Function GetProductGroup(ByVal shopId As Integer) As DataTable
        Dim strSql As String = ""
        strSql = "SELECT productgroupid,productgroupcode,productgroupname  " & _
                 " FROM productgroup WHERE deleted=0 AND ProductLevelId=" & shopId & _
                 " ORDER BY  productgroupcode,productgroupname"
        Return objDB.List(strSql, objCnn)
    End Function
    ''' <summary>
    ''' Non-deleted departments; a groupId of 0 or below, such as the -1 placeholder, drops the
    ''' group filter.
    ''' </summary>
    Function GetProductDept(ByVal groupId As Integer) As DataTable
        Dim strSql As String = ""
        strSql = "SELECT productdeptid,productdeptcode,productdeptname" & _
                 " FROM productdept WHERE deleted=0"
        If groupId > 0 Then
            strSql = strSql & " AND  productgroupid=" & groupId
        End If
        strSql = strSql & " ORDER BY productdeptcode,productdeptname"
        Return objDB.List(strSql, objCnn)
    End Function
    ''' <summary>
    ''' Non-deleted products; a deptId of 0 or below drops the department filter.
    ''' </summary>
    Function GetProduct(ByVal deptId As Integer) As DataTable
        Dim strSql As String = ""
        strSql = "SELECT productid,productcode,productname" & _
                 " FROM products WHERE deleted=0"
        If deptId > 0 Then
            strSql = strSql & " AND  productdeptid=" & deptId
        End If
        strSql = strSql & " ORDER BY productcode,productname"
        Return objDB.List(strSql, objCnn)
    End Function
    ''' <summary>
    ''' Shops are productlevel rows with a non-zero mastershop, or with both mastershop and
    ''' mastershoplink at zero; the text shown is "code : name".
    ''' </summary>
    Function GetShopInfo() As DataTable
        Dim strSql As String = ""
        strSql = "SELECT productlevelid,CONCAT(productlevelcode,' : ',productlevelname)AS productlevelname " & _
                 " FROM productlevel WHERE mastershop<>0 OR(mastershop=0 AND mastershoplink=0)"
        Return objDB.List(strSql, objCnn)
    End Function

    ''' <summary>
    ''' Turns the posted selList value into an integer list for SQL IN clauses: items that do not
    ''' parse are dropped, and the rest are rewritten from the parsed integer. For example, " 4,
    ''' 9,abc,012" gives "4,9,12", and Nothing gives "".
    ''' </summary>
    Private Function GetIdList(ByVal data As String) As String
        Dim ids As New List(Of String)
        If data Is Nothing Then Return ""
        For Each part As String In data.Split(","c)
            Dim id As Integer
            If Integer.TryParse(part.Trim(), id) Then ids.Add(id.ToString())
        Next
        Return String.Join(",", ids)
    End Function

    ''' <summary>
    ''' A new shop redraws the group list, so hdViewPage goes back to 1 even if departments or
    ''' products were shown.
    ''' </summary>
    Private Sub ddlShopInfo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlShopInfo.SelectedIndexChanged

        ShowProductGroup(CInt(ddlShopInfo.SelectedValue), CInt(Request.QueryString("RedeemId")))

    End Sub

    ''' <summary>
    ''' Draws the departments of the chosen group (all departments for the placeholder) and refills
    ''' the department drop-down with that group's departments.
    ''' </summary>
    Private Sub ddlProductGroup_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlProductGroup.SelectedIndexChanged

        ShowProductDept(CInt(ddlProductGroup.SelectedValue), RedeemId)
        ShowProductDepInfo(CInt(ddlProductGroup.SelectedValue))
    End Sub

    ''' <summary>
    ''' Draws the products of the chosen department, or all products for the -1 placeholder.
    ''' </summary>
    Private Sub ddlProductDept_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlProductDept.SelectedIndexChanged

        ShowProduct(CInt(ddlProductDept.SelectedValue), CInt(Request.QueryString("RedeemId")))

    End Sub

    ''' <summary>
    ''' Saves the ticks of the current table as the offer's products within the selected shop. It
    ''' deletes the offer's rows in the scope shown, inserts the products under the ticked ids, then
    ''' stamps UpdateDate and redraws. The delete comes first so that, in views 2 and 3, the insert
    ''' starts from a scope holding none of the offer's rows.
    ''' </summary>
    Protected Sub btnUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Dim str As String = ""
        Dim strList As String = ""
        Dim viewPage As Integer
        Dim j As Integer
        Dim k As Integer
        Dim l As Integer
        Dim str_group As String
        Dim str_dept As String

        ' The table is redrawn in the view that was saved (hdViewPage 1 to 3), which a change of
        ' shop or group may have switched from the op of the query string (0 to 2).
        viewPage = Val(hdViewPage.Value) - 1

        ' For example, ticking groups 4 and 9 posts "4,9".
        strList = GetIdList(Request.Form("selList"))

        ' With nothing ticked, the delete still runs, so saving with every box unticked removes
        ' the offer's products in the scope shown.
            Try

                '-----Delete-----
                str = "DELETE FROM redeempointproduct WHERE RedeemId=" & RedeemId & _
                      " AND  ProductID IN(" & _
                      " Select p.ProductID FROM productgroup g " & _
                      " INNER JOIN productdept d ON g.ProductGroupID=d.ProductGroupID" & _
                      " INNER JOIN products p ON d.ProductDeptID=p.ProductDeptID" & _
                      " WHERE p.Deleted=0" & _
                      " And g.productlevelid=" & CInt(ddlShopInfo.SelectedValue)

                ' Narrows the delete by view: view 2 to the selected group, and view 3 to the
                ' selected group and department. Each branch adds the closing bracket of the
                ' subquery.
                Select Case hdViewPage.Value

                    Case ("2")
                        If ddlProductGroup.SelectedValue <> -1 Then
                            str = str & " AND g.ProductGroupID=" & ddlProductGroup.SelectedValue & ")"
                        Else

                            str_group = ""

                            For j = 0 To ddlProductGroup.Items.Count - 1
                                str_group = str_group & "," & ddlProductGroup.Items(j).Value
                            Next

                            ' With the placeholder selected, every item of the group drop-down is
                            ' listed, the placeholder included; items -1, 4 and 9 build ",-1,4,9",
                            ' and Mid from position 2 gives "-1,4,9".
                            str = str & " AND g.ProductGroupID IN(" & Mid(str_group, 2) & "))"
                        End If


                    Case ("3")

                        If ddlProductGroup.SelectedValue <> -1 Then
                            str = str & " AND g.ProductGroupID=" & ddlProductGroup.SelectedValue & " "
                        Else

                            str_group = ""

                            For k = 0 To ddlProductGroup.Items.Count - 1
                                str_group = str_group & "," & ddlProductGroup.Items(k).Value
                            Next

                            str = str & " AND g.ProductGroupID IN(" & Mid(str_group, 2) & ")"
                        End If

                        ' Uses the same rule as the group filter: the chosen department, or every
                        ' item of the department drop-down including -1.
                        If ddlProductDept.SelectedValue <> -1 Then
                            str = str & " AND d.ProductDeptID=" & ddlProductDept.SelectedValue & ""
                        Else

                            str_dept = ""

                            For l = 0 To ddlProductDept.Items.Count - 1
                                str_dept = str_dept & "," & ddlProductDept.Items(l).Value
                            Next

                            str = str & " AND d.ProductDeptID IN(" & Mid(str_dept, 2) & ")"
                        End If

                        str = str & ")"
                    Case Else

                        ' View 1 (product groups) leaves out the ticked groups, so the delete covers
                        ' every product of this offer in the selected shop under an unticked group,
                        ' and a ticked group keeps the products it has.
                        If strList <> "" Then str = str & " AND g.ProductGroupID NOT IN(" & strList & ")"
                        str = str & ")"

                End Select
                ' Runs even when nothing is ticked.
                objDB.sqlExecute(str, objCnn)
                '-----Insert-----
                If strList <> "" Then
                    str = "INSERT INTO redeempointproduct(RedeemId,ProductID)"
                    str = str & "Select " & RedeemId & ", " & _
                        "p.ProductID FROM productgroup g " & _
                        " INNER JOIN productdept d ON g.ProductGroupID=d.ProductGroupID" & _
                        " INNER JOIN products p ON d.ProductDeptID=p.ProductDeptID" & _
                        " WHERE p.Deleted=0" & _
                        " And g.productlevelid=" & CInt(ddlShopInfo.SelectedValue)

                    ' The insert takes every non-deleted product in the selected shop under the
                    ' ticked ids, so ticking a department, or a group with none yet, adds all of
                    ' its products.
                    Select Case hdViewPage.Value
                        Case ("1")

                            ' Only a ticked group that holds none of the offer's products takes
                            ' all of them.
                            str = str & " AND g.ProductGroupID in(" & strList & ")"
                            ' This relies on the delete having run first: an unticked group has
                            ' already lost its rows, while a ticked group that kept some is
                            ' skipped here, so its partial choice stays as it was.
                            str = str & " AND g.ProductGroupID NOT IN(SELECT d2.ProductGroupID FROM productdept d2" & _
                                " INNER JOIN products p2 ON d2.ProductDeptID=p2.ProductDeptID" & _
                                " INNER JOIN redeempointproduct rp ON p2.ProductID=rp.ProductID" & _
                                " WHERE p2.Deleted=0 AND rp.RedeemId=" & RedeemId & ")"
                        ' View 2 adds every non-deleted product of each ticked department in the
                        ' selected shop.
                        Case ("2")
                            str = str & "  AND d.ProductDeptID in(" & strList & ")"

                        ' View 3 adds just the ticked products, as long as they are non-deleted
                        ' and belong to the selected shop.
                        Case ("3")
                            str = str & "  AND p.productid in(" & strList & ")"

                    End Select

                    objDB.sqlExecute(str, objCnn)
                End If


                ' Marks the offer as changed, using the server time from GetServerCurrentDateTime
                ' formatted for MySQL.
                str = "Update RedeemPointSetting Set UpdateDate = " & _
                        FormatDateTimeForMySQL(GetServerCurrentDateTime(objDB, objCnn)) & _
                        " Where RedeemID = " & RedeemId
                objDB.sqlExecute(str, objCnn)

                ' viewPage is numbered like op, one below hdViewPage: 0 shows groups (view 1), 1
                ' departments (view 2), 2 products (view 3). The table is rebuilt so the check marks
                ' show the saved state.
                Select Case viewPage
                    Case 0
                        ShowProductGroup(CInt(ddlShopInfo.SelectedValue), RedeemId)
                    Case 1
                        ShowProductDept(CInt(ddlProductGroup.SelectedValue), RedeemId)

                    Case 2
                        ShowProduct(CInt(ddlProductDept.SelectedValue), RedeemId)

                End Select

                ' Success message, taken from entry 13 of the language table.
                lbResponseText.Text = GetLanguageText(dtLangData, 13, strLangColumnName, "ปรับปรุ่งข้อมูลเรียบร้อยแล้ว.")

            Catch ex As Exception
                ' A failure in any statement shows only its HTML-encoded message.
                lbResponseText.Text = System.Web.HttpUtility.HtmlEncode(ex.Message)
            End Try

    End Sub

    ''' <summary>
    ''' Goes back to the offer list without saving.
    ''' </summary>
    Protected Sub btnBackToList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBackToList.Click
        Response.Redirect("../Redeem/RedeemManagement.aspx")
    End Sub

    ''' <summary>
    ''' Removes from the offer every product under the ticked ids of the current view, limited to
    ''' the selected shop; unlike the save, it does nothing when no box is ticked.
    ''' </summary>
    Protected Sub LbtnDeleteProd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LbtnDeleteProd.Click
        Dim str As String = ""
        Dim strList As String = ""
        Dim viewPage As Integer

        ' The table is redrawn in the view that was saved (hdViewPage 1 to 3), which a change of
        ' shop or group may have switched from the op of the query string (0 to 2).
        viewPage = Val(hdViewPage.Value) - 1

        strList = GetIdList(Request.Form("selList"))

        If strList <> "" Then
            Try
                '-----Delete-----
                str = "DELETE FROM redeempointproduct WHERE RedeemId=" & RedeemId & _
                                " AND  ProductID IN(" & _
                                " Select p.ProductID FROM productgroup g " & _
                                " INNER JOIN productdept d ON g.ProductGroupID=d.ProductGroupID" & _
                                " INNER JOIN products p ON d.ProductDeptID=p.ProductDeptID" & _
                                " WHERE p.Deleted=0" & _
                                " And g.productlevelid=" & CInt(ddlShopInfo.SelectedValue)
                ' View 1 removes all products of each ticked group, view 2 those of each ticked
                ' department, and view 3 only the ticked products.
                Select Case hdViewPage.Value

                    Case ("1")

                        str = str & " AND g.ProductGroupID in(" & strList & ")"
                    Case ("2")
                        str = str & "  AND d.ProductDeptID in(" & strList & ")"
                    Case ("3")
                        str = str & "  AND p.productid in(" & strList & ")"
                End Select

                ' Closes the IN subquery opened in the delete text.
                str = str & ")"
                objDB.sqlExecute(str, objCnn)

                str = "Update RedeemPointSetting Set UpdateDate = " & _
                        FormatDateTimeForMySQL(GetServerCurrentDateTime(objDB, objCnn)) & _
                        " Where RedeemID = " & RedeemId
                objDB.sqlExecute(str, objCnn)
                ' Redraws the same level so the removed items show unticked.
                Select Case viewPage
                    Case 0
                        ShowProductGroup(CInt(ddlShopInfo.SelectedValue), RedeemId)
                    Case 1
                        ShowProductDept(CInt(ddlProductGroup.SelectedValue), RedeemId)

                    Case 2
                        ShowProduct(CInt(ddlProductDept.SelectedValue), RedeemId)

                End Select
                ' Success message, taken from entry 14 of the language table.
                lbResponseText.Text = GetLanguageText(dtLangData, 14, strLangColumnName, "ลบข้อมูลสินค้าสินค้าเรียบร้อยแล้ว")

            Catch ex As Exception
                lbResponseText.Text = System.Web.HttpUtility.HtmlEncode(ex.Message)
            End Try
        End If
    End Sub
End Class
