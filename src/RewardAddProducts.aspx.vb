Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports MySql
Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports System.Data
Imports POSMySQL.POSControl
Imports System.Text
Imports pRoMiSeUtil.pRoMiSeUtil
Imports POSBackOfficeReport.BackOfficeReport
Imports POSDBSQLFront.POSUtilSQL

Partial Class RewardAddProducts
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Helper used for every query and statement on this page, always together with objCnn;
    ''' Page_Load opens that connection on each request, before any event handler runs.
    ''' </summary>
    Dim objDB As New CDBUtil()
    ''' <summary>
    ''' Replaced by the connection from objDB.EstablishConnection at the start of each Page_Load, so
    ''' the handlers and Show/Get methods share one connection per request.
    ''' </summary>
    Dim objCnn As New MySqlConnection()
    Dim staffId As Integer = 1
    ''' <summary>
    ''' Set from the "op" query value only on the first load; 1 opens the department view of a group
    ''' and 2 the product view of a department.
    ''' </summary>
    Dim op As Integer
    ''' <summary>
    ''' Read from the "rewardid" query value on every load, postbacks included, because the form
    ''' posts back to the same URL; it stays 0 when that value is absent.
    ''' </summary>
    Dim rewardId As Integer
    Dim urlLink As String = ""
    ''' <summary>
    ''' Loaded fresh on each request from RewardPrepaidLang.xml for pageID, so every GetLanguageText
    ''' call below can read it.
    ''' </summary>
    Dim dtLangData As DataTable
    Dim pageID As Integer = 5004
    ''' <summary>
    ''' Carried through every generated link so the value survives navigation between views;
    ''' SetTextInLabel uses it to choose between two sets of header and delete-button texts.
    ''' </summary>
    Dim forPointBaseOn As Integer
    ''' <summary>
    ''' Used when the session has no LangID; otherwise it becomes "Lang" plus that ID, e.g. LangID 1
    ''' gives "Lang1".
    ''' </summary>
    Dim strLangColumnName As String = "Lang2"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not Session("LangID") Is Nothing Then
            strLangColumnName = "Lang" & Session("LangID")
        End If

        ' The language table is loaded before the Try, so an error while reading it is not caught
        ' by the handler below.
        dtLangData = GetLanguageDataTable(Request.PhysicalApplicationPath, "RewardPrepaidLang.xml", pageID, -1)

        Try

            objCnn = objDB.EstablishConnection

            If Not Request.QueryString("rewardid") Is Nothing Then
                ' Converted implicitly to Integer; a non-numeric value throws, and the Catch then
                ' shows the message.
                rewardId = Request.QueryString("rewardid")
            End If
            lbResponseText.Text = ""

            ' A missing or non-numeric PointBaseOn falls back to 0, which SetTextInLabel treats
            ' like any value other than 3.
            If IsDBNull(Request.QueryString("PointBaseOn")) Then
                forPointBaseOn = 0
            ElseIf Not IsNumeric(Request.QueryString("PointBaseOn")) Then
                forPointBaseOn = 0
            Else
                forPointBaseOn = Request.QueryString("PointBaseOn")
            End If

            '-- Set Text-------------------------------------------------------------
            SetTextInLabel()
            ' Dropdowns and the table are built only on the first request; on postbacks the event
            ' handlers redraw them, and the controls keep their state between requests.
            If Not Page.IsPostBack Then
                ' Shops must be bound before the shopid selection below can take effect; with no
                ' shopid in the query string, the first shop bound stays selected.
                ShowShopInfo()
                If Not Request.QueryString("shopid") Is Nothing Then
                    ddlShopInfo.SelectedValue = Request.QueryString("shopid")
                End If
                Dim deptid As Integer
                Dim groupid As Integer
                Dim shopid As Integer

                ' With an op value, both dropdowns are filled for the shop and group in the query
                ' string, and the table shows a deeper level. Without it, the group table for the
                ' selected shop is shown and the dropdowns stay hidden.
                If Not Request.QueryString("op") Is Nothing Then
                    op = Request.QueryString("op")
                    ddlProductGroup.Visible = True
                    shopid = Request.QueryString("shopid")
                    groupid = Request.QueryString("groupid")
                    ShowProductGroupInfo(shopid)
                    ' Called with the query groupid, so a missing groupid gives 0 and
                    ' GetProductDept then lists departments of every group.
                    ShowProductDepInfo(groupid)

                    Select Case op
                        Case 1
                            ShowProductDept(groupid, rewardId)
                        Case 2
                            deptid = Request.QueryString("deptid")
                            ShowProduct(deptid, rewardId)
                            ddlProductDept.Visible = True
                    End Select
                    ' These selections run after the dropdowns are bound; with op 1, deptid stays
                    ' 0 here, and the deptid check below can override it.
                    ddlShopInfo.SelectedValue = shopid
                    ddlProductGroup.SelectedValue = groupid
                    ddlProductDept.SelectedValue = deptid
                Else
                    ' Group view of the shop selected above; this is the only initial path that
                    ' leaves the dropdowns hidden.
                    ShowProductGroup(ddlShopInfo.SelectedValue, Request.QueryString("rewardid"))
                    ddlProductGroup.Visible = False
                    ddlProductDept.Visible = False

                End If

                If Not Request.QueryString("groupid") Is Nothing Then
                    ddlProductGroup.SelectedValue = Request.QueryString("groupid")
                End If

                If Not Request.QueryString("deptid") Is Nothing Then
                    ddlProductDept.SelectedValue = Request.QueryString("deptid")
                End If
            End If

            ' Rebuilt on every request from the current dropdown values, so the link returns to
            ' the same shop, group and department with the same PointBaseOn.
            urlLink = "<a href=""../Reward/RewardAddProducts.aspx?rewardid=" + Request.QueryString("rewardid") + "&shopid=" + ddlShopInfo.SelectedValue + "&PointBaseOn=" & forPointBaseOn & "&groupid=" + ddlProductGroup.SelectedValue + "&deptid=" + ddlProductDept.SelectedValue + """>กลุ่มสินค้า</a>"
            lbLink.InnerHtml = urlLink

        Catch ex As Exception
            ' Any error in loading or querying replaces the response text with the HTML-encoded
            ' exception message.
            lbResponseText.Text = HttpUtility.HtmlEncode(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Value 3 uses language entries 15 and 16 and every other value uses 0 and 3; the save and
    ''' finish captions do not depend on it.
    ''' </summary>
    Private Sub SetTextInLabel()
        Select Case forPointBaseOn
            Case 3
                lblHeader.Text = GetLanguageText(dtLangData, 15, strLangColumnName, "กำหนดสินค้าที่ไม่เข้าร่วม")
                LbtnDeleteProd.Text = GetLanguageText(dtLangData, 16, strLangColumnName, "ลบสินค้าที่ไม่เข้าร่วมตามที่เลือก")
            Case Else
                lblHeader.Text = GetLanguageText(dtLangData, 0, strLangColumnName, "กำหนดสินค้าเข้าร่วม")
                LbtnDeleteProd.Text = GetLanguageText(dtLangData, 3, strLangColumnName, "ลบสินค้าเข้าร่วมตามที่เลือก")
        End Select
        btnUpdate.Text = GetLanguageText(dtLangData, 1, strLangColumnName, "บันทึก")
        btnBackToList.Text = GetLanguageText(dtLangData, 2, strLangColumnName, "เสร็จสิ้น")
    End Sub
    ''' <summary>
    ''' Fills the department dropdown for a group and then inserts a placeholder at index 0 with
    ''' value -1. The -1 is what btnUpdate tests to tell "no department chosen" from a real one.
    ''' </summary>
    Sub ShowProductDepInfo(ByVal groupId As Integer)
        Dim dt As New DataTable

        dt = GetProductDept(groupId)
        ddlProductDept.Items.Clear()
        If dt.Rows.Count > 0 Then
            ddlProductDept.DataTextField = "ProductDeptName"
            ddlProductDept.DataValueField = "ProductDeptID"
            ddlProductDept.DataSource = dt
            ddlProductDept.DataBind()
        End If
        ' Inserted after DataBind, so it stays first even when the group has no departments and
        ' the placeholder is the only item.
        ddlProductDept.Items.Insert(0, GetLanguageText(dtLangData, 4, strLangColumnName, "-- เลือกหมวดสินค้า --"))
        ddlProductDept.Items(0).Value = -1
    End Sub

    ''' <summary>
    ''' Same pattern as ShowProductDepInfo: the groups of one shop, then a placeholder at index 0
    ''' with value -1.
    ''' </summary>
    Sub ShowProductGroupInfo(ByVal shopId As Integer)
        Dim dt As New DataTable

        dt = GetProductGroup(shopId)
        ddlProductGroup.Items.Clear()
        If dt.Rows.Count > 0 Then
            ddlProductGroup.DataTextField = "ProductGroupName"
            ddlProductGroup.DataValueField = "ProductGroupID"
            ddlProductGroup.DataSource = dt
            ddlProductGroup.DataBind()
        End If
        ddlProductGroup.Items.Insert(0, GetLanguageText(dtLangData, 5, strLangColumnName, "-- เลือกกลุ่มสินค้า --"))
        ddlProductGroup.Items(0).Value = -1
    End Sub
    ''' <summary>
    ''' No placeholder is added, so an actual shop is always selected whenever any shop exists; the
    ''' update and delete queries filter on that value.
    ''' </summary>
    Sub ShowShopInfo()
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
    ''' Draws the group-level table into lbResultText and records view 1 in hdViewPage, which
    ''' btnUpdate and LbtnDeleteProd read to decide what a ticked checkbox means.
    ''' </summary>
    Sub ShowProductGroup(ByVal shopId As Integer, ByVal rewardId As Integer)
        Dim dt As New DataTable
        Dim dtSelect As New DataTable
        Dim strFindRowOb As String = ""
        Dim strFindRow As String = ""
        Dim rowFind() As DataRow
        Dim objSB As New System.Text.StringBuilder
        Dim strCheck As String = ""

        strCheck = ""
        strFindRow = ""
        dt = GetProductGroup(shopId)
        ' Groups in which the reward already has at least one non-deleted product; a row whose
        ' group is found here is drawn ticked.
        dtSelect = CheckSelectProductGroup(rewardId)
        hdViewPage.Value = 1
        objSB.Append("<table class=""blue"" style=""width:50%;"">")
        Dim strCaptionGroupId, strCaptionGroupName As String
        Dim strCaptionSelect As String = GetLanguageText(dtLangData, 7, strLangColumnName, "เลือก")
        strCaptionGroupId = GetLanguageText(dtLangData, 8, strLangColumnName, "รหัสกลุ่มสินค้า")
        strCaptionGroupName = GetLanguageText(dtLangData, 9, strLangColumnName, "ชื่อกลุ่มสินค้า")
        objSB.Append("<tr><th style=""width:10%;"">" + strCaptionSelect + "</th><th style=""width:15%;"">" + strCaptionGroupId + "</th><th>" + strCaptionGroupName + "</th></tr>")


        If dt.Rows.Count > 0 Then
            For i As Integer = 0 To dt.Rows.Count - 1
                strFindRowOb = "ProductGroupID=" & dt.Rows(i)("ProductGroupID")
                rowFind = dtSelect.Select(strFindRowOb)
                ' Select returns an empty array when nothing matches, whose upper bound is -1, so
                ' ">= 0" means at least one match.
                If (rowFind.GetUpperBound(0) >= 0) Then
                    strCheck = "checked"
                Else
                    strCheck = ""
                End If
                objSB.Append("<tr>")
                ' All checkboxes share the name selList, so the browser posts the ticked values as
                ' one comma-separated form value, which ToIdList splits.
                objSB.Append("<td style=""text-align:center;""><input type=""checkbox"" name=""selList"" value=""" & dt.Rows(i)("ProductGroupID") & """" & strCheck & "></td>")
                objSB.Append("<td>&nbsp;" & HttpUtility.HtmlEncode(Convert.ToString(dt.Rows(i)("ProductGroupCode"))) & "</td>")
                ' The name links to the department view (op=1) of this group, and the reward, shop
                ' and PointBaseOn are carried along.
                objSB.Append("<td>&nbsp;<a href=""../Reward/RewardAddProducts.aspx?" + "op=1&shopid=" + ddlShopInfo.SelectedValue + "&rewardid=" & rewardId & "&PointBaseOn=" & forPointBaseOn & "&groupid=" & dt.Rows(i)("ProductGroupID") & """>" & HttpUtility.HtmlEncode(Convert.ToString(dt.Rows(i)("ProductGroupName"))) & "</a></td>")

                objSB.Append("</tr>")
            Next
        End If
        objSB.Append("</table>")
        lbResultText.Text = objSB.ToString
    End Sub

    ''' <summary>
    ''' Department-level table for one group, recorded as view 2; the departments come from
    ''' GetProductDept, so a groupId of 0 or less lists departments of every group.
    ''' </summary>
    Sub ShowProductDept(ByVal groupId As Integer, ByVal rewardId As Integer)
        Dim dt As New DataTable
        Dim dtSelect As New DataTable
        Dim strFindRowOb As String = ""
        Dim strFindRow As String = ""
        Dim rowFind() As DataRow
        Dim objSB As New System.Text.StringBuilder
        Dim strCheck As String = ""

        strCheck = ""
        strFindRow = ""
        dt = GetProductDept(groupId)
        ' Departments of this group that contain at least one product of the reward; they are
        ' drawn ticked.
        dtSelect = CheckSelectProductDept(groupId, rewardId)
        hdViewPage.Value = 2
        objSB.Append("<table class=""blue"" style=""width:50%;"">")
        Dim strCaptionDeptId, strCaptionDeptName As String
        Dim strCaptionSelect As String = GetLanguageText(dtLangData, 7, strLangColumnName, "เลือก")
        strCaptionDeptId = GetLanguageText(dtLangData, 10, strLangColumnName, "รหัสหมวดสินค้า")
        strCaptionDeptName = GetLanguageText(dtLangData, 11, strLangColumnName, "ชื่อหมวดสินค้า")
        objSB.Append("<tr><th style=""width:10%;"">" + strCaptionSelect + "</th><th style=""width:15%;"">" + strCaptionDeptId + "</th><th>" + strCaptionDeptName + "</th></tr>")

        If dt.Rows.Count > 0 Then
            For i As Integer = 0 To dt.Rows.Count - 1
                strFindRowOb = "ProductDeptID=" & dt.Rows(i)("ProductDeptID")
                rowFind = dtSelect.Select(strFindRowOb)
                If (rowFind.GetUpperBound(0) >= 0) Then
                    strCheck = "checked"
                Else
                    strCheck = ""
                End If
                objSB.Append("<tr>")
                objSB.Append("<td style=""text-align:center;""><input type=""checkbox"" name=""selList"" value=""" & dt.Rows(i)("ProductDeptID") & """" & strCheck & "></td>")
                objSB.Append("<td>&nbsp;" & HttpUtility.HtmlEncode(Convert.ToString(dt.Rows(i)("ProductDeptCode"))) & "</td>")
                ' Links to the product view (op=2) of this department; unlike the group table, the
                ' shop is taken from the query string rather than from the dropdown.
                objSB.Append("<td>&nbsp;<a href=""../Reward/RewardAddProducts.aspx?" + "op=2&shopid=" + Request.QueryString("shopid") + "&rewardid=" & rewardId & "&PointBaseOn=" & forPointBaseOn & "&groupid=" & groupId & "&deptid=" & dt.Rows(i)("ProductDeptID") & """>" & HttpUtility.HtmlEncode(Convert.ToString(dt.Rows(i)("ProductDeptName"))) & "</a></td>")

                objSB.Append("</tr>")
            Next
        End If
        objSB.Append("</table>")
        lbResultText.Text = objSB.ToString
    End Sub

    ''' <summary>
    ''' Product-level table for one department, recorded as view 3; the product names are plain text
    ''' because this is the deepest level.
    ''' </summary>
    Sub ShowProduct(ByVal deptId As Integer, ByVal rewardId As Integer)
        Dim dt As New DataTable
        Dim dtSelect As New DataTable
        Dim strFindRowOb As String = ""
        Dim strFindRow As String = ""
        Dim strCheck As String = ""
        Dim rowFind() As DataRow
        Dim objSB As New System.Text.StringBuilder

        strCheck = ""
        strFindRow = ""
        dt = GetProduct(deptId)
        ' Products of the department that are already linked to the reward, for the ticks.
        dtSelect = CheckSelectProduct(deptId, rewardId)
        hdViewPage.Value = 3
        objSB.Append("<table class=""blue"" style=""width:50%;"">")
        Dim strCaptionProductId, strCaptionProductName As String
        Dim strCaptionSelect As String = GetLanguageText(dtLangData, 7, strLangColumnName, "เลือก")
        strCaptionProductId = GetLanguageText(dtLangData, 12, strLangColumnName, "รหัสสินค้า")
        strCaptionProductName = GetLanguageText(dtLangData, 13, strLangColumnName, "ชื่อสินค้า")
        objSB.Append("<tr><th style=""width:10%;"">" + strCaptionSelect + "</th><th style=""width:15%;"">" + strCaptionProductId + "</th><th>" + strCaptionProductName + "</th></tr>")

        If dt.Rows.Count > 0 Then
            For i As Integer = 0 To dt.Rows.Count - 1
                strFindRowOb = "ProductID=" & dt.Rows(i)("ProductID")
                rowFind = dtSelect.Select(strFindRowOb)
                If (rowFind.GetUpperBound(0) >= 0) Then
                    strCheck = "checked"
                Else
                    strCheck = ""
                End If
                objSB.Append("<tr>")
                objSB.Append("<td style=""text-align:center;""><input type=""checkbox"" name=""selList"" value=""" & dt.Rows(i)("ProductID") & """" & strCheck & "></td>")
                objSB.Append("<td>&nbsp;" & HttpUtility.HtmlEncode(Convert.ToString(dt.Rows(i)("ProductCode"))) & "</td>")
                objSB.Append("<td>&nbsp;" & HttpUtility.HtmlEncode(Convert.ToString(dt.Rows(i)("ProductName"))) & "</td>")
                objSB.Append("</tr>")
            Next
        End If
        objSB.Append("</table>")
        lbResultText.Text = objSB.ToString
    End Sub

    ''' <summary>
    ''' Groups with at least one non-deleted product in the reward's rows of
    ''' rewardpointproductsetting. The result is not limited to one shop, and GROUP BY collapses the
    ''' many product rows of a group into one.
    ''' </summary>
    Function CheckSelectProductGroup(ByVal rewardId As Integer) As DataTable
        Dim sql As String = ""
        sql = "SELECT g.ProductGroupID, g.ProductGroupCode,g.ProductGroupName " & _
        "FROM productgroup g " & _
        " INNER JOIN productdept d ON g.ProductGroupID=d.ProductGroupID " & _
        "INNER JOIN products p ON d.ProductDeptID=p.ProductDeptID " & _
        "INNER JOIN rewardpointproductsetting rw ON p.productid=rw.ProductID " & _
        "WHERE p.Deleted = 0 And RewardSettingID=" & rewardId & " " & _
        "GROUP BY g.ProductGroupID, g.ProductGroupCode,g.ProductGroupName"

        Return objDB.List(sql, objCnn)

    End Function

    ''' <summary>
    ''' Departments with at least one product in the reward; the group filter is applied only when
    ''' groupId is above 0, so the -1 placeholder leaves it off.
    ''' </summary>
    Function CheckSelectProductDept(ByVal groupId As Integer, ByVal rewardId As Integer) As DataTable
        Dim sql As String = ""
        sql = "SELECT d.ProductDeptID,d.ProductDeptCode,d.ProductDeptName " & _
        "FROM productgroup g " & _
        " INNER JOIN productdept d ON g.ProductGroupID=d.ProductGroupID " & _
        "INNER JOIN products p ON d.ProductDeptID=p.ProductDeptID " & _
        "INNER JOIN rewardpointproductsetting rw ON p.productid=rw.ProductID " & _
        "WHERE p.Deleted = 0 And RewardSettingID=" & rewardId

        If (groupId > 0) Then
            sql += "  AND g.productgroupid=" & groupId & " "
        End If
        sql += " GROUP BY d.ProductDeptID,d.ProductDeptCode,d.ProductDeptName"
        Return objDB.List(sql, objCnn)

    End Function

    ''' <summary>
    ''' Products linked to the reward; the department filter is applied only for a deptId above 0.
    ''' </summary>
    Function CheckSelectProduct(ByVal deptId As Integer, ByVal rewardId As Integer) As DataTable
        Dim sql As String = ""
        sql = "SELECT p.ProductID,p.ProductCode,p.ProductName " & _
        "FROM productgroup g " & _
        " INNER JOIN productdept d ON g.ProductGroupID=d.ProductGroupID " & _
        "INNER JOIN products p ON d.ProductDeptID=p.ProductDeptID " & _
        "INNER JOIN rewardpointproductsetting rw ON p.productid=rw.ProductID " & _
        "WHERE p.Deleted = 0 And RewardSettingID=" & rewardId

        If (deptId > 0) Then
            sql += "  AND d.productdeptid=" & deptId
        End If
        sql += " GROUP BY p.ProductID,p.ProductCode,p.ProductName"
        Return objDB.List(sql, objCnn)

    End Function

    ''' <summary>
    ''' Non-deleted groups of one shop, where the shop is the ProductLevelId, in code and then name
    ''' order.
    ''' </summary>
    Function GetProductGroup(ByVal shopId As Integer) As DataTable
        Dim sql As String = ""
        sql = "SELECT productgroupid,productgroupcode,productgroupname " & _
           "  FROM productgroup " & _
           "WHERE deleted=0 " & _
           "AND ProductLevelId=" & shopId & " " & _
           "ORDER BY  productgroupcode,productgroupname"
        Return objDB.List(sql, objCnn)

    End Function

    ''' <summary>
    ''' With no group above 0 (for example the -1 placeholder), every non-deleted department is
    ''' returned.
    ''' </summary>
    Function GetProductDept(ByVal groupId As Integer) As DataTable
        Dim sql As String = ""
        sql = "SELECT productdeptid,productdeptcode,productdeptname " & _
           "FROM productdept " & _
           "WHERE deleted=0"
        If (groupId > 0) Then
            sql += " AND  productgroupid=" & groupId
        End If
        sql += " ORDER BY productdeptcode,productdeptname"
        Return objDB.List(sql, objCnn)

    End Function

    ''' <summary>
    ''' With no department above 0, every non-deleted product is returned.
    ''' </summary>
    Function GetProduct(ByVal deptId As Integer) As DataTable
        Dim sql As String = ""
        sql = "SELECT productid,productcode,productname " & _
           "FROM products " & _
           "WHERE deleted=0"
        If (deptId > 0) Then
            sql += " AND  productdeptid=" & deptId
        End If
        sql += " ORDER BY productcode,productname"
        Return objDB.List(sql, objCnn)

    End Function

    ''' <summary>
    ''' Shops are non-deleted productlevel rows flagged IsShop with an ID above 1, limited further
    ''' by the mastershop and mastershoplink condition. Each label reads as code, " : ", name.
    ''' </summary>
    Function GetShopInfo() As DataTable
        Dim sql As String = ""
        sql = "SELECT productlevelid,CONCAT(productlevelcode,' : ',productlevelname)AS productlevelname " & _
        " FROM productlevel WHERE (mastershop<>0 OR(mastershop=0 AND mastershoplink=0)) AND Deleted = 0 AND IsShop = 1 AND ProductLevelID > 1 " & _
        "Order By ProductLevelCode, ProductLevelName "
        Return objDB.List(sql, objCnn)
    End Function

    ''' <summary>
    ''' Keeps only the parts that parse as integers and rebuilds them as a comma list. For example,
    ''' "12, 7,x,,3" gives "12,7,3", and null or empty input gives "". The result is pasted into
    ''' IN(...) clauses, which is why callers test it for "".
    ''' </summary>
    Private Function ToIdList(ByVal value As String) As String
        Dim ids As New List(Of String)
        If String.IsNullOrEmpty(value) Then Return ""
        For Each part As String In value.Split(","c)
            Dim id As Integer
            If Integer.TryParse(part.Trim(), id) Then ids.Add(id.ToString())
        Next
        Return String.Join(",", ids)
    End Function

    Private Sub ddlShopInfo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlShopInfo.SelectedIndexChanged
        ' Redraws the group table for the newly selected shop; the group and department dropdowns
        ' are not refilled here.
        ShowProductGroup(ddlShopInfo.SelectedValue, Request.QueryString("rewardid"))
    End Sub

    Private Sub ddlProductGroup_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlProductGroup.SelectedIndexChanged
        ' The table is drawn from the selected group first, then the department dropdown is
        ' refilled for that group, which resets its selection to the placeholder.
        ShowProductDept(ddlProductGroup.SelectedValue, rewardId)
        ShowProductDepInfo(ddlProductGroup.SelectedValue)
    End Sub

    Private Sub ddlProductDept_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlProductDept.SelectedIndexChanged
        ' The dropdown value goes to ShowProduct, so the -1 placeholder lists products of every
        ' department.
        ShowProduct(ddlProductDept.SelectedValue, Request.QueryString("rewardid"))
    End Sub

    ''' <summary>
    ''' Makes the reward's products within the current shop match the ticked rows of the view shown:
    ''' first it deletes the reward's products in that scope, then it inserts the products of the
    ''' ticked items, stamps UpdateDate and redraws the view.
    ''' </summary>
    Protected Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click
        Dim strsql As String = ""
        Dim strList As String = ""
        Dim viewPage As Integer
        Dim strDeptList As String = ""
        Dim strGroupList As String = ""

        ' The table is redrawn in the view that was saved (hdViewPage 1 to 3), which a change of
        ' shop or group may have switched from the op of the query string (0 to 2).
        viewPage = Val(hdViewPage.Value) - 1

        ' The checkbox values are the IDs of the level in view: groups in view 1, departments in
        ' view 2 and products in view 3.
        strList = ToIdList(Request.Form("selList"))

        Try
            ' The delete always stays inside this reward and the selected shop; each case below
            ' adds the narrower scope and closes the IN( sub-select.
            strsql = "DELETE FROM rewardpointproductsetting WHERE RewardSettingID=" & rewardId & _
                    " AND  ProductID IN( " & _
                    "Select p.ProductID FROM productgroup g " & _
                    " INNER JOIN productdept d ON g.ProductGroupID=d.ProductGroupID " & _
                    "INNER JOIN products p ON d.ProductDeptID=p.ProductDeptID " & _
                    "WHERE p.Deleted=0 and g.productlevelid=" & ddlShopInfo.SelectedValue

            Select Case hdViewPage.Value
                Case 2
                    ' In the department view, all products of the selected group are removed, so
                    ' after the insert exactly the ticked departments of that group remain.
                    If ddlProductGroup.SelectedValue <> -1 Then
                        strsql += " AND g.ProductGroupID=" & ddlProductGroup.SelectedValue & ")"
                    Else
                        For i = 0 To ddlProductGroup.Items.Count - 1
                            ' With the placeholder selected, every item value is collected, the
                            ' placeholder's -1 included. For example, items -1, 4 and 9 give
                            ' ",-1,4,9", and Mid from position 2 drops the leading comma.
                            strGroupList += "," + ddlProductGroup.Items(i).Value
                        Next
                        strsql += " AND g.ProductGroupID IN(" & Mid(strGroupList, 2) & "))"
                    End If
                ' The product view narrows the delete by group and by department, with the same
                ' placeholder rule for each, and closes the sub-select once at the end.
                Case 3
                    If ddlProductGroup.SelectedValue <> -1 Then
                        strsql += " AND g.ProductGroupID=" & ddlProductGroup.SelectedValue & " "
                    Else
                        For i = 0 To ddlProductGroup.Items.Count - 1
                            strGroupList += "," + ddlProductGroup.Items(i).Value
                        Next
                        strsql += " AND g.ProductGroupID IN(" & Mid(strGroupList, 2) & ")"
                    End If
                    If ddlProductDept.SelectedValue <> -1 Then
                        strsql += " AND d.ProductDeptID=" & ddlProductDept.SelectedValue & ""
                    Else
                        For i = 0 To ddlProductDept.Items.Count - 1
                            strDeptList += "," + ddlProductDept.Items(i).Value
                        Next
                        strsql += " AND d.ProductDeptID IN(" & Mid(strDeptList, 2) & ")"
                    End If
                    strsql += ")"
                Case Else
                    ' In the group view a ticked group keeps the products it has; the insert below
                    ' fills only the ticked groups that have none.
                    If strList <> "" Then strsql += " AND g.ProductGroupID NOT IN(" & strList & ")"
                    ' With nothing ticked in the group view, no NOT IN is added, so every product
                    ' of the reward in this shop is deleted.
                    strsql += ")"
            End Select

            ' The delete runs even when nothing is ticked; the insert below runs only when
            ' something is.
            objDB.sqlExecute(strsql, objCnn)

            If strList <> "" Then
                strsql = "INSERT INTO rewardpointproductsetting(RewardSettingID,ProductID)"
                ' The insert copies the products of the ticked items, within the selected shop and
                ' without deleted products, into the reward.
                strsql += "Select " & rewardId.ToString & ", p.ProductID FROM productgroup g " & _
                    " INNER JOIN productdept d ON g.ProductGroupID=d.ProductGroupID " & _
                    "INNER JOIN products p ON d.ProductDeptID=p.ProductDeptID " & _
                    "WHERE p.Deleted=0 And g.productlevelid=" & ddlShopInfo.SelectedValue
                Select Case hdViewPage.Value
                    Case 1
                        strsql += " AND g.ProductGroupID in(" & strList & ")"
                        ' Example in the group view: groups 4 and 9 are ticked and only 4 already
                        ' has products in the reward. The delete above keeps group 4's rows, and
                        ' this filter lets only group 9's products be inserted, so the same rows
                        ' of group 4 are not inserted again.
                        strsql += " AND g.ProductGroupID NOT IN(SELECT d2.ProductGroupID FROM productdept d2 " & _
                            "INNER JOIN products p2 ON d2.ProductDeptID=p2.ProductDeptID " & _
                            "INNER JOIN rewardpointproductsetting rw ON p2.ProductID=rw.ProductID " & _
                            "WHERE p2.Deleted=0 AND rw.RewardSettingID=" & rewardId & ")"
                    Case 2
                        strsql += "  AND d.ProductDeptID in(" & strList & ")"
                    Case 3
                        strsql += "  AND p.productid in(" & strList & ")"
                End Select
                objDB.sqlExecute(strsql, objCnn)
            End If
            ' The reward's UpdateDate is stamped with the server's clock whenever the save gets
            ' this far.
            strsql = "Update RewardPointSetting Set UpdateDate = " + FormatDateTimeForMySQL(GetServerCurrentDateTime(objDB, objCnn)) + " Where RewardSettingID = " + rewardId.ToString
            objDB.sqlExecute(strsql, objCnn)
            ' The view is redrawn from the database, so the ticks show what was actually stored.
            Select Case viewPage
                Case 0
                    ShowProductGroup(ddlShopInfo.SelectedValue, rewardId)
                Case 1
                    ShowProductDept(ddlProductGroup.SelectedValue, rewardId)
                Case 2
                    ShowProduct(ddlProductDept.SelectedValue, rewardId)
            End Select
            lbResponseText.Text = GetLanguageText(dtLangData, 14, strLangColumnName, "ปรับปรุ่งข้อมูลเรียบร้อยแล้ว.")
        Catch ex As Exception
            lbResponseText.Text = System.Web.HttpUtility.HtmlEncode(ex.Message)
        End Try
    End Sub

    Protected Sub btnBackToList_Click(sender As Object, e As EventArgs) Handles btnBackToList.Click
        Response.Redirect("../Reward/RewardManagement.aspx")
    End Sub

    ''' <summary>
    ''' Removes only the products under the ticked items of the current view, for this reward and
    ''' shop; unlike btnUpdate, it inserts nothing.
    ''' </summary>
    Protected Sub LbtnDeleteProd_Click(sender As Object, e As EventArgs) Handles LbtnDeleteProd.Click
        Dim strsql As String = ""
        Dim strList As String = ""
        Dim viewPage As Integer

        ' The table is redrawn in the view that was saved (hdViewPage 1 to 3), which a change of
        ' shop or group may have switched from the op of the query string (0 to 2).
        viewPage = Val(hdViewPage.Value) - 1

        strList = ToIdList(Request.Form("selList"))
        ' With nothing ticked, it returns at once with no message, no delete and no UpdateDate
        ' change.
        If strList = "" Then Exit Sub

        Try
            If strList <> "" Then
                strsql = "DELETE FROM rewardpointproductsetting WHERE RewardSettingID=" & rewardId.ToString & _
                    " AND  ProductID IN( " & _
                    "Select p.ProductID FROM productgroup g " & _
                    " INNER JOIN productdept d ON g.ProductGroupID=d.ProductGroupID " & _
                    "INNER JOIN products p ON d.ProductDeptID=p.ProductDeptID " & _
                    "WHERE p.Deleted=0 and g.productlevelid=" & ddlShopInfo.SelectedValue
                Select Case hdViewPage.Value
                    Case 1
                        ' In the group view, a ticked group loses every product of the reward it
                        ' contains; in the department view a ticked department does; and in the
                        ' product view only the ticked products are removed.
                        strsql += " AND g.ProductGroupID in(" & strList & ")"
                    Case 2
                        strsql += "  AND d.ProductDeptID in(" & strList & ")"
                    Case 3
                        strsql += "  AND p.productid in(" & strList & ")"
                End Select
                strsql += ")"
                objDB.sqlExecute(strsql, objCnn)
            End If
            strsql = "Update RewardPointSetting Set UpdateDate = " + FormatDateTimeForMySQL(GetServerCurrentDateTime(objDB, objCnn)) + " Where RewardSettingID = " + rewardId.ToString
            objDB.sqlExecute(strsql, objCnn)
            ' Redraws the view that was in use so the removed items appear unticked, then shows
            ' language entry 6.
            Select Case viewPage
                Case 0
                    ShowProductGroup(ddlShopInfo.SelectedValue, rewardId)
                Case 1
                    ShowProductDept(ddlProductGroup.SelectedValue, rewardId)
                Case 2
                    ShowProduct(ddlProductDept.SelectedValue, rewardId)
            End Select
            lbResponseText.Text = GetLanguageText(dtLangData, 6, strLangColumnName, "ลบข้อมูลสินค้าสินค้าเรียบร้อยแล้ว")
        Catch ex As Exception
            lbResponseText.Text = System.Web.HttpUtility.HtmlEncode(ex.Message)
        End Try
    End Sub


End Class
