'A caller of StockOnlyReports: lists the stock-only pay types, prints the HTML of a report and, when a
'bill is given, of that bill. The connection string is the setting STOCKREPORTS_DB.
'  dotnet run --project example -- shopID startDate endDate viewOption [byProduct [docType [staffRoleID [transactionID computerID]]]]
'Dates are SQL date literals, such as "'2026-12-01'"; shopID "0" is every shop, "1,2" a list.
Module Program

    Sub Main(ByVal args() As String)

        Dim cnn As New MySqlConnection(If(Environment.GetEnvironmentVariable("STOCKREPORTS_DB"), _
                                          "Server=localhost;Database=stockreports;User ID=stockreports;Password=stockreports"))
        Dim reports As New StockOnlyReports.StReports
        Dim payTypes As DataTable
        Dim output As String = ""
        Dim grandTotal, vatTotal As Double
        Dim graphData As New DataSet
        Dim langPath As String = System.IO.Path.Combine(AppContext.BaseDirectory, "lang")
        Dim byProduct As Boolean = args.Length > 4 AndAlso CBool(args(4))
        Dim docType As String = If(args.Length > 5, args(5), "0")
        Dim staffRoleID As Integer = If(args.Length > 6, CInt(args(6)), 0)

        cnn.Open()
        payTypes = reports.PayTypeOnlyStockData(0, 0, 1, cnn)
        For Each row As DataRow In payTypes.Rows
            Console.WriteLine("pay type " & row("TypeID") & ": " & row("PayType") & " (" & row("PayTypeGroupName") & "), document type " & row("SaleDocumentTypeID"))
        Next

        Console.WriteLine(reports.SaleReports(payTypes, output, grandTotal, vatTotal, graphData, False, "#eeeeee", "#cccccc", 1, _
                                              CInt(args(3)), False, byProduct, False, 0, args(1), args(2), args(0), 0, 0, _
                                              False, False, False, docType, langPath, staffRoleID, cnn))
        Console.WriteLine("grand total: " & grandTotal)
        If graphData.Tables.Contains("Data") Then
            For Each row As DataRow In graphData.Tables("Data").Rows
                Console.WriteLine("graph: " & row("Description") & " = " & row("Value1"))
            Next
        End If

        If args.Length > 8 Then
            Console.WriteLine(reports.BillDetailStockOnly(output, "#eeeeee", "#cccccc", 1, CInt(args(0)), CInt(args(7)), CInt(args(8)), langPath, cnn))
        End If

        cnn.Close()

    End Sub

End Module
