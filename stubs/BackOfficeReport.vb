' Stand-in for the POS library POSBackOfficeReport (class BackOfficeReport), which is not to be had
' here. Only the members that the pages call: the page texts of a language file at the site root,
' <Page ID="..."> elements holding one <Text Lang1="..." Lang2="..."/> a text, in index order.
Imports System.Data
Imports System.IO
Imports System.Xml

Namespace POSBackOfficeReport
    Public Class BackOfficeReport

        ' The rows of page pageID, one column a language; every page passes langID -1.
        Public Shared Function GetLanguageDataTable(ByVal appPath As String, ByVal fileName As String, ByVal pageID As Integer, ByVal langID As Integer) As DataTable
            Dim dt As New DataTable
            Dim doc As New XmlDocument
            doc.Load(Path.Combine(appPath, fileName))
            For Each page As XmlElement In doc.DocumentElement.SelectNodes("Page")
                If page.GetAttribute("ID") <> CStr(pageID) Then Continue For
                For Each text As XmlElement In page.SelectNodes("Text")
                    Dim row As DataRow = dt.NewRow()
                    For Each attr As XmlAttribute In text.Attributes
                        If Not dt.Columns.Contains(attr.Name) Then dt.Columns.Add(attr.Name)
                        row(attr.Name) = attr.Value
                    Next
                    dt.Rows.Add(row)
                Next
            Next
            Return dt
        End Function

        Public Shared Function GetLanguageText(ByVal dt As DataTable, ByVal index As Integer, ByVal columnName As String, ByVal defaultText As String) As String
            If dt Is Nothing OrElse index < 0 OrElse index >= dt.Rows.Count OrElse Not dt.Columns.Contains(columnName) Then Return defaultText
            If IsDBNull(dt.Rows(index)(columnName)) Then Return defaultText
            Return CStr(dt.Rows(index)(columnName))
        End Function

    End Class
End Namespace
