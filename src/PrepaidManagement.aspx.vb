Imports System.Text
Imports POSMySQL.POSControl.CDBUtil
Imports MySql.Data.MySqlClient
Imports POSBackOfficeReport.BackOfficeReport
Imports POSDBSQLFront.POSUtilSQL

''' <summary>
''' Lists the prepaid product settings for one prepaid system type as HTML table rows and deletes a
''' setting when the page is requested with op=2. Page_Load opens the shared MySQL connection, loads
''' language text, and on a first request sets the headings, runs any requested delete, fills the
''' system-type combo and renders the rows. The delete runs before the listing so the removed row no
''' longer appears. DisplayPrepaidInfo reads the combo's selected item, so the combo must be filled
''' first. A combo change re-renders the rows, and Unload closes the connection every query shares.
''' </summary>
Public Class PrepaidManagement
    Inherits System.Web.UI.Page

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents lblHeader As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cboPrepaidSystemType As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents aLink As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents lblAddPrepaid As Global.System.Web.UI.WebControls.Label
    Protected WithEvents thProductName As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lblPrepaidProductName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents thPrepaidPrice As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lblPrepaidPrice As Global.System.Web.UI.WebControls.Label
    Protected WithEvents thExpireDate As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lblExpireDate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents thEdit As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lblEdit As Global.System.Web.UI.WebControls.Label
    Protected WithEvents thDelete As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents lblDelete As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lbResultText As Global.System.Web.UI.WebControls.Label

    Dim objDB As New POSMySQL.POSControl.CDBUtil
    ''' <summary>
    ''' Shared by every query on the page. It is opened in Page_Load and closed in
    ''' PrepaidManagement_Unload.
    ''' </summary>
    Dim objCnn As New MySqlConnection
    Dim dtLangData As DataTable
    Dim pageID As Integer = 5011
    ''' <summary>
    ''' Default language column, used when the session has no LangID. A LangID of 3 selects "Lang3".
    ''' </summary>
    Dim strLangColumnName As String = "Lang2"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Must run before anything else in this method, because every helper below queries
            ' through objCnn.
            objCnn = objDB.EstablishConnection
            If Session("LangID") IsNot Nothing Then
                strLangColumnName = "Lang" & Session("LangID")
            End If
            dtLangData = GetLanguageDataTable(Request.PhysicalApplicationPath, "RewardPrepaidLang.xml", pageID, -1)
            If Page.IsPostBack = False Then
                SetTextInLabel()
                If Not Request.QueryString("op") Is Nothing Then
                    ' A non-numeric op or ProductPrepaidID makes CInt throw. The Catch below then
                    ' shows the message instead of the table.
                    Dim operationType As Integer = CInt(Request.QueryString("op"))
                    Dim productPrepaidID As Integer = CInt(Request.QueryString("ProductPrepaidID"))
                    Select Case operationType
                        ' op=1 takes no action on this page; editing happens on PrepaidEdit.aspx.
                        Case 1
                        Case 2
                            DeletePrepaidProductSetting(productPrepaidID)
                    End Select

                End If
                ' The combo must be filled before DisplayPrepaidInfo, which reads
                ' cboPrepaidSystemType.SelectedItem.
                InitialSystemInCombo()
                ' If neither system is enabled, the combo is empty and SelectedItem would be
                ' Nothing, so the rows are not rendered.
                If cboPrepaidSystemType.Items.Count > 0 Then DisplayPrepaidInfo()
            End If

        Catch ex As Exception
            ' The error text replaces the table output and is HTML-encoded because the label
            ' renders its text as markup.
            lbResultText.Text = System.Web.HttpUtility.HtmlEncode(ex.Message)
        End Try
    End Sub

    Private Sub SetTextInLabel()
        ' Each label takes a numbered entry from the language data for the current column, or the
        ' given default text.
        lblHeader.Text = GetLanguageText(dtLangData, 0, strLangColumnName, "ตั้งค่าสินค้าสำหรับ Prepaid")
        lblAddPrepaid.Text = GetLanguageText(dtLangData, 6, strLangColumnName, "เพิ่มสินค้า Prepaid")
        lblPrepaidProductName.Text = GetLanguageText(dtLangData, 1, strLangColumnName, "Prepaid Product")
        lblPrepaidPrice.Text = GetLanguageText(dtLangData, 2, strLangColumnName, "Prepaid Amount")
        lblExpireDate.Text = GetLanguageText(dtLangData, 3, strLangColumnName, "วันหมดอายุ")
        lblEdit.Text = GetLanguageText(dtLangData, 4, strLangColumnName, "แก้ไข")
        lblDelete.Text = GetLanguageText(dtLangData, 5, strLangColumnName, "ลบ")
    End Sub

    Private Sub PrepaidManagement_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        objCnn.Close()
    End Sub

    Private Sub InitialSystemInCombo()

        Dim oListItem As ListItem
        Dim selectedIndex As Integer
        Dim selectedSystemType As Integer
        ' The SystemType query value chooses the initial selection. If it is absent, type 0 is
        ' chosen.
        If Request.QueryString("SystemType") Is Nothing Then
            selectedSystemType = 0
        Else
            selectedSystemType = CInt(Request.QueryString("SystemType"))
        End If

        cboPrepaidSystemType.Items.Clear()

        ' Stays 0 if the requested type is not added, so the first item is then selected.
        selectedIndex = 0
        If HasPrepaidSystem = True Then
            oListItem = New ListItem()
            oListItem.Value = 0
            oListItem.Text = GetLanguageText(dtLangData, 10, strLangColumnName, "สำหรับ prepaid")
            cboPrepaidSystemType.Items.Add(oListItem)
            If selectedSystemType = 0 Then
                ' Count - 1 is the index of the item just added. For example, with both systems
                ' enabled and SystemType=1, the items are [0, 1] and the selected index is 1.
                selectedIndex = cboPrepaidSystemType.Items.Count - 1
            End If
        End If

        If HasValueDesignPrepaidSystem() Then
            oListItem = New ListItem()
            oListItem.Value = 1
            oListItem.Text = GetLanguageText(dtLangData, 11, strLangColumnName, "สำหรับ Value Design Cash Card")
            cboPrepaidSystemType.Items.Add(oListItem)
            If selectedSystemType = 1 Then
                selectedIndex = cboPrepaidSystemType.Items.Count - 1
            End If
        End If

        ' With one item or none there is nothing to choose, so the combo is hidden but still
        ' supplies the selected type.
        If cboPrepaidSystemType.Items.Count <= 1 Then
            cboPrepaidSystemType.Visible = False
        End If

        If cboPrepaidSystemType.Items.Count > 0 Then
            cboPrepaidSystemType.SelectedIndex = selectedIndex
        End If

    End Sub

    Private Sub DisplayPrepaidInfo()

        Dim tbPrepaidProduct As New DataTable
        Dim strHtml As New StringBuilder
        Dim strText As String
        Dim i As Integer
        Dim systemType As Integer

        ' Type 1 has no expiry column. The row loop below also skips that cell so the columns stay
        ' aligned.
        Select Case cboPrepaidSystemType.SelectedItem.Value
            Case 1
                thExpireDate.Visible = False
            Case Else
                thExpireDate.Visible = True
        End Select

        systemType = CInt(cboPrepaidSystemType.SelectedItem.Value)
        ' The add link carries the current system type to the edit page.
        aLink.HRef = "../Prepaid/PrepaidEdit.aspx?SystemType=" & cboPrepaidSystemType.SelectedItem.Value
        tbPrepaidProduct = GetPrepaidProductSetting(systemType)

        If tbPrepaidProduct.Rows.Count > 0 Then
            For i = 0 To tbPrepaidProduct.Rows.Count - 1

                strHtml.Append("<tr>")

                ' Rows are numbered from 1.
                strHtml.Append("<td style=""text-align:center;"">" & i + 1 & ".</td>")

                'Prepaid Product Name
                strText = tbPrepaidProduct.Rows(i).Item("ProductCode") & " - " & tbPrepaidProduct.Rows(i).Item("ProductName")
                strHtml.Append("<td>" & System.Web.HttpUtility.HtmlEncode(strText) & "</td>")

                'Prepaid Price
                strText = Format(tbPrepaidProduct.Rows(i).Item("AddPrepaidAmount"), "#,##0.00")
                strHtml.Append("<td style=""text-align:center;"">" & strText & "</td>")

                Select Case systemType
                    Case 1
                    Case Else
                        'Expire Date
                        If tbPrepaidProduct.Rows(i).Item("ExpireDateAfterCreate") <> -1 Then
                            strText = GetLanguageText(dtLangData, 7, strLangColumnName, "หลังจากสร้าง") & " " & tbPrepaidProduct.Rows(i).Item("ExpireDateAfterCreate") & " " & GetLanguageText(dtLangData, 8, strLangColumnName, "วัน")
                        ElseIf Not IsDBNull(tbPrepaidProduct.Rows(i).Item("ExpireDate")) Then
                            strText = Format(tbPrepaidProduct.Rows(i).Item("ExpireDate"), "dd MMMM yyyy")
                        Else
                            strText = "-"
                        End If
                        strHtml.Append("<td style=""text-align:center;"">" & strText & "</td>")
                End Select

                'Edit
                strHtml.Append("<td style=""text-align:center;""><a title=""Edit""  href=""../Prepaid/PrepaidEdit.aspx?op=1&ProductPrepaidID=" & tbPrepaidProduct.Rows(i).Item("ProductPrepaidID") & "&SystemType=" & cboPrepaidSystemType.SelectedItem.Value & """><img src=""../images/BackOffice/edit.png""></a>" & "</td>")

                'Delete
                strText = GetLanguageText(dtLangData, 9, strLangColumnName, "คุณต้องการลบข้อมูลใช่หรือไม่ ")
                ' The product name sits in a JavaScript string inside an HTML attribute, so it is
                ' JavaScript-encoded and then HTML-encoded. The link returns here with op=2 but no
                ' SystemType, so after a delete the combo starts from type 0 again.
                strHtml.Append("<td  style=""text-align:center;""><a title=""Delete"" onClick=""javascript:return confirm('" & strText & " : " & System.Web.HttpUtility.HtmlEncode(System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(tbPrepaidProduct.Rows(i).Item("ProductName")))) & "?')""" & " href=""../Prepaid/PrepaidManagement.aspx?op=2&ProductPrepaidID=" & tbPrepaidProduct.Rows(i).Item("ProductPrepaidID") & """><img src=""../images/BackOffice/delete.png""></a>" & "</td>")

                strHtml.Append("</tr>")

            Next
        End If

        ' The rows are written as raw markup into the label; an empty result clears it.
        lbResultText.Text = strHtml.ToString

    End Sub

    Public Function GetPrepaidProductSetting(ByVal forSystemType As Integer) As DataTable
        Dim strSQL As String
        Dim whereSystemType As String
        ' If the ForSystemType column does not exist, no type filter is applied and every setting
        ' is listed whatever the chosen type.
        If IsFieldNameExist(objDB, objCnn, "ProductPrepaidSetting", "ForSystemType") = True Then
            whereSystemType = " AND pp.ForSystemType = " & forSystemType & " "
        Else
            whereSystemType = " "
        End If
        ' The join matches ProductPrepaidID to ProductID, so a setting's ID is its product's ID.
        ' Settings for deleted products are excluded.
        strSQL = "SELECT p.ProductCode, p.ProductName, pp.* FROM ProductPrepaidSetting pp, Products p " & _
        " WHERE pp.ProductPrepaidID = p.ProductID AND p.Deleted = 0 " & whereSystemType & _
        "Order By p.ProductCode, p.ProductName "

        Return objDB.List(strSQL, objCnn)
    End Function

    ''' <summary>
    ''' Removes only the setting row, not the product. Any database error is swallowed and reported
    ''' as False.
    ''' </summary>
    Public Function DeletePrepaidProductSetting(ByVal productID As Integer) As Boolean
        Dim sSQL As String
        sSQL = "Delete From ProductPrepaidSetting Where ProductPrepaidID = " & productID
        Try
            objDB.sqlExecute(sSQL, objCnn)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    Private Function HasPrepaidSystem() As Boolean
        Dim sSQL As String
        Dim dt As DataTable

        ' The system counts as enabled when at least one matching property row has a nonzero
        ' value.
        sSQL = "Select * From ProgramPropertyValue Where ProgramTypeID = " & 1 & " AND PropertyValue <> 0 AND  PropertyID = " & 120
        dt = objDB.List(sSQL, objCnn)

        If dt.Rows.Count = 0 Then
            Return False
        End If

        Return True

    End Function

    Private Function HasValueDesignPrepaidSystem() As Boolean
        Dim sSQL As String
        Dim dt As DataTable

        ' A failing query, such as a missing table, is treated as no rows, so the system counts as
        ' unavailable instead of raising an error.
        sSQL = "Select * From LinkOtherSystemFeature Where IsAvailable = 1 AND SystemTypeID = " & 2
        Try
            dt = objDB.List(sSQL, objCnn)
        Catch ex As Exception
            dt = New DataTable
        End Try


        If dt.Rows.Count = 0 Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' On postbacks Page_Load skips rendering, so this handler is what rebuilds the rows for the
    ''' newly selected type.
    ''' </summary>
    Private Sub cboPrepaidSystemType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboPrepaidSystemType.SelectedIndexChanged
        DisplayPrepaidInfo()
    End Sub

End Class
