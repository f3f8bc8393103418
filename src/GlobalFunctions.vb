Namespace Global.POSMySQL.GlobalFunctions

    Public Class MyDateTime

        'FormatType "DateOnly" gives the date, "DateAndTime" the date and time, in the formats of the language
        Public Function FormatDateTime(ByVal DateValue As Object, _
                                       ByVal FormatType As String, _
                                       ByVal LangID As Integer, _
                                       ByVal objCnn As MySqlConnection _
                                       ) As String

            Dim formatRow As DataRow
            Dim pattern As String

            formatRow = New POSMySQL.POSControl.UtilityFunction().FormatParam(Nothing, LangID, objCnn).Rows(0)
            pattern = formatRow.Item("DateFormat")
            If FormatType = "DateAndTime" Then
                pattern = pattern & " " & formatRow.Item("TimeFormat")
            End If

            Return Format(CDate(DateValue), pattern)

        End Function

    End Class

    Public Class FormatText

        'The printed receipt number: document type header, year, month and running number, e.g. ST202612/000015
        Public Function GetReceiptHeader(ByVal DocumentTypeHeader As String, _
                                         ByVal ReceiptYear As Integer, _
                                         ByVal ReceiptMonth As Integer, _
                                         ByVal ReceiptID As Integer _
                                         ) As String

            Return DocumentTypeHeader & ReceiptYear.ToString("0000") & ReceiptMonth.ToString("00") & "/" & ReceiptID.ToString("000000")

        End Function

    End Class

End Namespace
