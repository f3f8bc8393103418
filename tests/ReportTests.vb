'The reports of StReports, as the back office's pages call them, on the rows of data.sql
<Collection("database")>
Public Class ReportTests

    ''' <summary>
    ''' xUnit builds the fixture once for the collection "database" and hands it to every test class
    ''' in it. Tests in one collection run one after another, so they share the database without
    ''' running at the same time.
    ''' </summary>
    Private ReadOnly fx As DatabaseFixture
    Private ReadOnly reports As New StReports
    ''' <summary>
    ''' The tests read grandTotal and graph after a call of Report, so both hold the results of the
    ''' last report made.
    ''' </summary>
    Private grandTotal As Double
    Private graph As DataSet

    Public Sub New(ByVal fixture As DatabaseFixture)
        fx = fixture
    End Sub

    ''' <summary>
    ''' The end date is always '2027-01-01', so the default range is December 2026. shopID is passed
    ''' as text: "0" for every shop, or a list such as "1,2".
    ''' </summary>
    Private Function Report(ByVal shopID As String, ByVal viewOption As Integer, _
                            Optional ByVal byProduct As Boolean = False, _
                            Optional ByVal docType As String = "0", _
                            Optional ByVal staffRoleID As Integer = 0, _
                            Optional ByVal startDate As String = "'2026-12-01'") As String()
        Dim output As String = ""
        Dim vatTotal As Double
        ' The DataSet is new on each call, so the graph tables a test reads afterwards come from
        ' this report only.
        graph = New DataSet
        Return DatabaseFixture.Rows(reports.SaleReports(Nothing, output, grandTotal, vatTotal, graph, False, "gray", "admin", 1, _
                                                        viewOption, False, byProduct, False, 0, startDate, "'2027-01-01'", shopID, 0, 0, _
                                                        False, False, False, docType, fx.LangPath, staffRoleID, fx.Cnn))
    End Function

    <Fact>
    Public Sub PayTypeOnlyStockDataListsTheStockPayTypesNotDeleted()
        Dim dt As DataTable = reports.PayTypeOnlyStockData(0, 0, 1, fx.Cnn)
        ' Each string is TypeID, PayType, group name and SaleDocumentTypeID; the test expects
        ' exactly these two pay types.
        Assert.Equal({"10 Staff meal Other receipts 30", "11 Spoilage Other receipts 31"}, _
                     dt.Rows.Cast(Of DataRow).Select(Function(r) r("TypeID") & " " & r("PayType") & " " & r("PayTypeGroupName") & " " & r("SaleDocumentTypeID")))
        Assert.Equal(11, reports.PayTypeOnlyStockData(1, 11, 0, fx.Cnn).Rows(0)("TypeID"))
        Assert.Equal(0, reports.PayTypeOnlyStockData(2, 0, 0, fx.Cnn).Rows.Count)
    End Sub

    <Fact>
    Public Sub ReportByProductGivesARowAProductUnderItsPayType()
        ' The percentages are shares of the whole report. For the first line, quantity 2 of 8
        ' gives 25.00%, amount 100 of 200 gives 50.00%, and net 90 of 140 gives 64.29%. The line
        ' with discount 50.00 on an amount of 50.00 nets 0.00.
        Assert.Equal({"Staff meal|", _
                      "1)|P001|Rice|50.00|2|25.00%|100.00|50.00%|10.00|90.00|64.29%|V|", _
                      "2)|P002|Soup|30.00|1|12.50%|30.00|15.00%|0.00|30.00|21.43%|V|", _
                      "3)|P004|Tea|50.00|1|12.50%|50.00|25.00%|50.00|0.00|0.00%|V|", _
                      "Total of Staff meal|4|50.00%|180.00|90.00%|60.00|120.00|85.71%||", _
                      "Spoilage|", _
                      "1)|P003|Old bread|5.00|4|50.00%|20.00|10.00%|0.00|20.00|14.29%|N|", _
                      "Total of Spoilage|4|50.00%|20.00|10.00%|0.00|20.00|14.29%||", _
                      "Total of All Types group|8|100.00%|200.00|100.00%|60.00|140.00|100.00%||", _
                      "Grand total|140.00|0.00|140.00||"}, Report("1", 0, byProduct:=True))
        ' grandTotal is the net total: 200.00 less 60.00 of discounts.
        Assert.Equal(140, grandTotal)
    End Sub

    <Fact>
    Public Sub BillListOfOneShopLinksEachBillAndLeavesVoidedOnesOutOfTheTotal()
        Dim html As String
        ' The voided bill is listed but left out of the Total: 130.00 plus 20.00 makes 150.00, not
        ' 180.00.
        Assert.Equal({"SM202612/000001 FT202612/000007|Staff meal|Ann Lee|Kitchen|130.00|10.00|120.00|", _
                      "SM202612/000003 (Voided)|Staff meal|Ann Lee|-|30.00|0.00|30.00|", _
                      "SP202612/000002|Spoilage|Bob Ray|-|20.00|0.00|20.00|", _
                      "Total|150.00|10.00|140.00|"}, Report("1", 0))
        ' The first graph row's Description carries the HTML that links to the bill's detail page.
        html = graph.Tables("Data").Rows(0)("Description")
        Assert.Contains("'BillDetailsStockOnly.aspx?ComputerID=1&ShopID=1&TransactionID=1'", html)
        'a bar shop shows the table of the bill; the payer name is text, not markup
        Assert.Equal({"SM202612/000001|Staff meal|Ann Lee|Bar staff &lt;night&gt;|T5|50.00|0.00|50.00|", "Total|50.00|0.00|50.00|"}, Report("2", 0))
        'the table of the receipt headers is the report's own: another of its name stays
        Call New MySqlCommand("CREATE TABLE DummyDocType (DocumentTypeID int)", fx.Cnn).ExecuteNonQuery()
        ' The report runs while a table named DummyDocType already exists.
        Report("1", 0)
        ' COUNT(*) comes back as a Long, so the expected value is 0L. The same statement drops the
        ' table, so later tests find no leftover.
        Assert.Equal(0L, New MySqlCommand("SELECT COUNT(*) FROM DummyDocType; DROP TABLE DummyDocType", fx.Cnn).ExecuteScalar())
    End Sub

    <Fact>
    Public Sub ReportByDayGivesARowADayInsideTheDates()
        ' There is one row per day. The graph labels each day by its day of the month and uses the
        ' net amount as its value.
        Assert.Equal({"01/12/2026|1|130.00|10.00|120.00|", "02/12/2026|1|20.00|0.00|20.00|", "Total|2|150.00|10.00|140.00|"}, Report("1", 1))
        Assert.Equal({"1=120", "2=20"}, graph.Tables("Data").Rows.Cast(Of DataRow).Select(Function(r) r("Description") & "=" & r("Value1")))
        ' Starting on the second leaves out the bill of the first day.
        Assert.Equal({"02/12/2026|1|20.00|0.00|20.00|", "Total|1|20.00|0.00|20.00|"}, Report("1", 1, startDate:="'2026-12-02'"))
    End Sub

    <Fact>
    Public Sub ReportByMonthGivesARowAMonth()
        ' Bills before startDate count once the range starts in November.
        Assert.Equal({"November|1|50.00|0.00|50.00|", "December|2|150.00|10.00|140.00|", "Total|3|200.00|10.00|190.00|"}, _
                     Report("1", 4, startDate:="'2026-11-01'"))
        'over every shop a month sums the bills of both shops
        Assert.Equal({"November|1|50.00|0.00|50.00|", "December|3|200.00|10.00|190.00|", "Total|4|250.00|10.00|240.00|"}, _
                     Report("0", 4, startDate:="'2026-11-01'"))
    End Sub

    <Fact>
    Public Sub ReportOverShopsGivesARowAShopAndPayType()
        Dim allShops() As String = {"S1:Main|Spoilage|1|20.00|0.00|20.00|", "S1:Main|Staff meal|1|130.00|10.00|120.00|", _
                                    "S2:Bar|Staff meal|1|50.00|0.00|50.00|", "Total|3|200.00|10.00|190.00|"}
        Assert.Equal(allShops, Report("0", 1))
        ' A list of both shops gives the same rows as "0".
        Assert.Equal(allShops, Report("1,2", 1))
        ' Staff role 5 may see only shop 2, so shop 1's rows drop out.
        Assert.Equal({"S2:Bar|Staff meal|1|50.00|0.00|50.00|", "Total|1|50.00|0.00|50.00|"}, Report("0", 1, staffRoleID:=5))
    End Sub

    <Fact>
    Public Sub DocTypeChoosesTheBillsThatCount()
        ' docType "31" is the SaleDocumentTypeID of the Spoilage pay type, so only that bill
        ' counts.
        Assert.Equal({"02/12/2026|1|20.00|0.00|20.00|", "Total|1|20.00|0.00|20.00|"}, Report("1", 1, docType:="31"))
        ' An empty docType counts a second bill on the first day: 160.00 gross against 130.00 with
        ' the default "0".
        Assert.Equal({"01/12/2026|2|160.00|10.00|150.00|", "02/12/2026|1|20.00|0.00|20.00|", "Total|3|180.00|10.00|170.00|"}, _
                     Report("1", 1, docType:=""))
    End Sub

    'The rows of a bill without their line numbers, in order: the query of the lines has no order
    Private Function BillRows(ByVal TransactionID As Integer, ByRef html As String) As String()
        Dim output As String = ""
        ' The arguments are shop 1, this TransactionID and computer 1.
        html = reports.BillDetailStockOnly(output, "gray", "admin", 1, 1, TransactionID, 1, fx.LangPath, fx.Cnn)
        ' An ordinal sort puts rows that start with "|" after rows that start with letters,
        ' because "|" sorts after every letter.
        Return DatabaseFixture.Rows(html).Select(Function(r) Regex.Replace(r, "^\d+\)", "")).OrderBy(Function(r) r, StringComparer.Ordinal).ToArray()
    End Function

    <Fact>
    Public Sub BillDetailGivesTheLinesTotalsPaymentsAndStaff()
        Dim html As String = ""
        ' The voided line's amount and discount both enter the totals: 100+30+50 makes 180.00
        ' gross, 10+50 makes 60.00 discount, and the net is 120.00.
        Assert.Equal({"Paid by Staff meal (Kitchen)|", _
                      "Received by Ann Lee|", _
                      "Total|4|180.00|60.00|120.00||", _
                      "|P001|Rice|50.00|2|100.00|10.00|90.00|V|", _
                      "|P002|Soup|30.00|1|30.00|0.00|30.00|V|", _
                      "|P004|Tea (Voided)|50.00|1|50.00|50.00|0.00|V|", _
                      "|SM202612/000001 : 01/12/2026 12:30|Tom Hill||"}, BillRows(1, html))
        ' The voided line's name is written in the RedText style.
        Assert.Contains("class=""RedText"">Tea (Voided)<", html)
        'a set item is marked and left out of the totals; no member, no payer name
        Assert.Equal({"Paid by Spoilage|", _
                      "Received by Bob Ray|", _
                      "Total|4|20.00|0.00|20.00||", _
                      "|P002|1xSoup**|0.00| | | |0.00|E|", _
                      "|P003|Old bread|5.00|4|20.00|0.00|20.00|N|", _
                      "|SP202612/000002 : 02/12/2026 09:05|||"}, BillRows(2, html))
        'a line of no known product and a bill of no known staff; a bill that does not exist
        Assert.Contains("|-|-|10.00|1|10.00|0.00|10.00|V|", BillRows(7, html))
        ' A bill with no known staff still prints the label, with an empty name after it.
        Assert.Contains("Received by |", BillRows(7, html))
        Assert.Contains("Paid by Staff meal (Bar staff &lt;night&gt;)|", BillRows(4, html))
        ' A TransactionID with no bill gives only a zero Total row.
        Assert.Equal({"Total|0|0.00|0.00|0.00||"}, BillRows(99, html))
    End Sub

End Class
