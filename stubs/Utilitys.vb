' Stand-in for the POS library CLRUtility (class Utilitys), which is not to be had here. Only the
' members that the pages call.
Imports System.Globalization
Imports System.Text

Namespace CLRUtility
    Public Class Utilitys

        Public Shared Function FormatDate(ByVal value As DateTime) As String
            Return pRoMiSeUtil.pRoMiSeUtil.FormatDateForMySQL(value)
        End Function

        Public Shared Function FormatDateTime(ByVal value As DateTime) As String
            Return pRoMiSeUtil.pRoMiSeUtil.FormatDateTimeForMySQL(value)
        End Function

        ' Three selects posted as name_Day, name_Month and name_Year, the years running from
        ' yearsBefore years before the current one to yearsAfter years after it. Each starts with
        ' an empty choice, selected where its part is -1: the pages read an empty part as no date.
        ' attributes goes into each select tag; month names are Thai for langID 1, else English.
        Public Shared Function ShowDropDownListDate(ByVal name As String, ByVal attributes As String, ByVal langID As Integer,
                                                    ByVal day As Integer, ByVal month As Integer, ByVal year As Integer,
                                                    ByVal yearsBefore As Integer, ByVal yearsAfter As Integer,
                                                    ByVal showDay As Boolean, ByVal showMonth As Boolean, ByVal showYear As Boolean,
                                                    ByVal withEmptyChoice As Boolean) As String
            Dim monthNames() As String = CultureInfo.GetCultureInfo(If(langID = 1, "th-TH", "en-US")).DateTimeFormat.MonthNames
            Dim html As New StringBuilder
            If showDay Then AppendSelect(html, name & "_Day", attributes, day, withEmptyChoice, 1, 31, Nothing)
            If showMonth Then AppendSelect(html, name & "_Month", attributes, month, withEmptyChoice, 1, 12, monthNames)
            If showYear Then AppendSelect(html, name & "_Year", attributes, year, withEmptyChoice, Now.Year - yearsBefore, Now.Year + yearsAfter, Nothing)
            Return html.ToString()
        End Function

        Private Shared Sub AppendSelect(ByVal html As StringBuilder, ByVal name As String, ByVal attributes As String, ByVal selected As Integer,
                                        ByVal withEmptyChoice As Boolean, ByVal first As Integer, ByVal last As Integer, ByVal texts() As String)
            html.Append("<select name=""" & name & """ id=""" & name & """ " & attributes & ">")
            If withEmptyChoice Then html.Append("<option value=""""" & If(selected = -1, " selected", "") & "></option>")
            For value As Integer = first To last
                html.Append("<option value=""" & value & """" & If(value = selected, " selected", "") & ">")
                html.Append(If(texts Is Nothing, CStr(value), texts(value - 1)) & "</option>")
            Next
            html.Append("</select> ")
        End Sub

    End Class
End Namespace
