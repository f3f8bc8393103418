Imports MySql.Data.MySqlClient
Imports System.Text


''' <summary>
''' Builds HTML table rows for sale reports on stock documents from the MySQL order tables.
''' SaleReports works out the shop list, the document types and the date range, then takes one of
''' two paths: SaleReportByProduct for per-product rows grouped by pay-type department, or
''' SaleReportByDate for one row per receipt, month, shop or sale date, which also fills a graph
''' table. In the per-receipt listing each receipt number links to a bill page whose line items
''' BillDetailStockOnly renders. Shop and document-type lists are bound as query parameters through
''' InListParams, and one parameter list serves every query of a SaleReports call. The returned
''' strings hold only rows, plus a closing table tag from the two report methods, so the caller
''' writes the opening table tag and the header.
''' </summary>
Public Class StReports

    ''' <summary>
    ''' Every query in the class goes through this object on the caller's connection. List returns a
    ''' DataTable and sqlExecute runs a statement that returns nothing. Because both use the same
    ''' connection, a temporary table created with sqlExecute can be read by a later List call.
    ''' </summary>
    Private objDB As New POSMySQL.POSControl.CDBUtil()
    ''' <summary>
    ''' Formats sale dates with "DateOnly" in the by-date report and the paid time with
    ''' "DateAndTime" in the bill detail, each for the caller's LangID.
    ''' </summary>
    Private DateTimeUtil As New POSMySQL.GlobalFunctions.MyDateTime()
    ''' <summary>
    ''' GetReceiptHeader turns a document header text plus a receipt year, month and ID into a
    ''' receipt number. It is used for ordinary receipts, full tax invoices and the bill header.
    ''' </summary>
    Private FormatDocNumber As New POSMySQL.GlobalFunctions.FormatText
    Private Fm As New POSMySQL.POSControl.UtilityFunction
    ''' <summary>
    ''' Passed together with LangID to FormatParam in each report method. The first row of the
    ''' returned table supplies the QtyFormat, PercentFormat and CurrencyFormat patterns used for
    ''' every number printed.
    ''' </summary>
    Private FormatObject As New POSMySQL.POSControl.FormatClass

    ''' <summary>
    ''' Lists pay types flagged IsOtherReceipt=1 and not deleted, each with its group name and its
    ''' PaymentTypeMaterialDocument rows. The joins are inner joins, so a pay type with no group or
    ''' no document mapping is left out, and one with several mappings appears once per mapping. A
    ''' filter argument counts only when it is above zero. SaleReports calls it as (0, 0, 1), which
    ''' adds only the LangID filter.
    ''' </summary>
    Public Function PayTypeOnlyStockData( _
                    ByVal PayTypeGroupID As Integer, _
                    ByVal PayTypeID As Integer, _
                    ByVal LangID As Integer, _
                    ByVal objCnn As MySqlConnection _
                    ) As DataTable

        Dim SQLCmd As String = ""

        If PayTypeGroupID > 0 Then
            SQLCmd &= " AND a.PayTypeGroupID=" & PayTypeGroupID.ToString
        End If

        If PayTypeID > 0 Then
            SQLCmd &= " AND a.TypeID=" & PayTypeID.ToString
        End If

        If LangID > 0 Then
            SQLCmd &= " AND b.LangID=" & LangID.ToString
        End If

        SQLCmd &= " AND a.IsOtherReceipt=1"

        Dim dt As DataTable
        ' Each optional filter begins with AND so it can follow a.Deleted=0 directly. The integer
        ' arguments are written straight into the text. Rows come sorted by pay type ordering,
        ' then type ID.
        Dim Str As String = "select a.*,b.PayTypeGroupName,c.* from PayType a, PayTypeGroup b, PaymentTypeMaterialDocument c where a.PayTypeGroupID=b.PayTypeGroupID AND a.TypeID=c.PayTypeID AND a.Deleted=0 " & SQLCmd & " order by a.PayTypeOrdering,a.TypeID"

        dt = objDB.List(Str, objCnn)

        Return dt

    End Function

    ''' <summary>
    ''' Same report as the full overload, with staffRoleID 0. In the all-shops case that makes the
    ''' shop list come from GetProductLevel rather than the role-restricted GetProductLevelAccess.
    ''' </summary>
    Public Function SaleReports(ByRef PayTypeList As DataTable, _
                                ByRef outputString As String, _
                                ByRef grandTotal As Double, _
                                ByRef VATTotal As Double, _
                                ByRef GraphData As DataSet, _
                                ByVal ShowSummary As Boolean, _
                                ByVal GrayBGColor As String, _
                                ByVal AdminBGColor As String, _
                                ByVal LangID As Integer, _
                                ByVal ViewOption As Integer, _
                                ByVal ReportByBill As Boolean, _
                                ByVal ReportByProduct As Boolean, _
                                ByVal ReportByTime As Boolean, _
                                ByVal GroupByParam As Integer, _
                                ByVal StartDate As String, _
                                ByVal EndDate As String, _
                                ByVal shopID As String, _
                                ByVal TransactionID As Integer, _
                                ByVal ComputerID As Integer, _
                                ByVal DisplaySummary As Boolean, _
                                ByVal ExpandReceipt As Boolean, _
                                ByVal DisplayGraph As Boolean, _
                                ByVal DocType As String, _
                                ByVal LangPath As String, _
                                ByVal objCnn As MySqlConnection _
                            ) As String

        Return SaleReports(PayTypeList, _
                                       outputString, _
                                       grandTotal, _
                                       VATTotal, _
                                       GraphData, _
                                       ShowSummary, _
                                       GrayBGColor, _
                                       AdminBGColor, _
                                       LangID, _
                                       ViewOption, _
                                       ReportByBill, _
                                       ReportByProduct, _
                                       ReportByTime, _
                                       GroupByParam, _
                                       StartDate, _
                                       EndDate, _
                                       shopID, _
                                       TransactionID, _
                                       ComputerID, _
                                       DisplaySummary, _
                                       ExpandReceipt, _
                                       DisplayGraph, _
                                       DocType, _
                                       LangPath, _
                                       0, _
                                       objCnn)

    End Function

    ''' <summary>
    ''' Chooses a query shape from the flags, runs it with the shared parameters and passes the
    ''' result tables to one of the two renderers. The product path fills outputString and
    ''' grandTotal and returns the same HTML. Every other path returns the HTML from
    ''' SaleReportByDate, which also adds the "Data" table to GraphData. The date arguments may
    ''' arrive wrapped in single quotes.
    ''' </summary>
    Public Function SaleReports(ByRef PayTypeList As DataTable, _
                                ByRef outputString As String, _
                                ByRef grandTotal As Double, _
                                ByRef VATTotal As Double, _
                                ByRef GraphData As DataSet, _
                                ByVal ShowSummary As Boolean, _
                                ByVal GrayBGColor As String, _
                                ByVal AdminBGColor As String, _
                                ByVal LangID As Integer, _
                                ByVal ViewOption As Integer, _
                                ByVal ReportByBill As Boolean, _
                                ByVal ReportByProduct As Boolean, _
                                ByVal ReportByTime As Boolean, _
                                ByVal GroupByParam As Integer, _
                                ByVal StartDate As String, _
                                ByVal EndDate As String, _
                                ByVal shopID As String, _
                                ByVal TransactionID As Integer, _
                                ByVal ComputerID As Integer, _
                                ByVal DisplaySummary As Boolean, _
                                ByVal ExpandReceipt As Boolean, _
                                ByVal DisplayGraph As Boolean, _
                                ByVal DocType As String, _
                                ByVal LangPath As String, _
                                ByVal staffRoleID As Integer, _
                                ByVal objCnn As MySqlConnection _
                            ) As String

        Dim SQLCmd As String = ""
        ' Shared by every query of this call. Shop IDs become @ShopID0.., document types
        ' @DocType0.., and the range @StartDate and @EndDate. Each List call below receives the
        ' whole array.
        Dim SQLParams As New List(Of MySqlParameter)
        Dim shopIDParams, docTypeParams As String
        Dim ReportIsMultipleShop As Boolean
        Dim DT As DataTable

        Dim CpreferencesObject As BackOfficeClass.Configuration.CPreferences
        Dim EnableNotinRevenue As Boolean
        Dim orderBy As String

        Dim dtPayByCreditMoney, dtPayment, CpreferencesTable As DataTable
        Dim Result As String = ""
        CpreferencesObject = New BackOfficeClass.Configuration.CPreferences
        ' Preference row 1 is read only to get EnableNotInRevenue in the Try below.
        CpreferencesTable = CpreferencesObject.PropertyInfo(1, objCnn)
        EnableNotinRevenue = False

        Dim SaleCmd, PaySummaryCmd, PaymentCmd, shopList, strVoidTransType, SQLSaleAmountVAT, SQLSummarySaleReport As String

        Try
            ' The value comes from the first preference row. If anything fails (no rows, no such
            ' column, or a value that will not convert to Boolean), the flag stays False.
            EnableNotinRevenue = CpreferencesTable.Rows(0).Item("EnableNotInRevenue")
        Catch ex As Exception
            EnableNotinRevenue = False
        End Try

        Dim dtProductLevel As DataTable
        Dim saleCateObj As BackOfficeClass.Configuration.CCategory
        Dim i As Integer

        ' A shopID of "0" means every shop the staff role may see. The IDs are collected from the
        ' product level list into text such as "3, 5, 9".
        If shopID = "0" Then
            'saleReport all shop
            saleCateObj = New BackOfficeClass.Configuration.CCategory

            If staffRoleID = 0 Then
                ' staffRoleID 0 gives the unrestricted list. Any other role gets only the product
                ' levels it has access to.
                dtProductLevel = saleCateObj.GetProductLevel(-999, objCnn)
            Else
                dtProductLevel = saleCateObj.GetProductLevelAccess(-999, staffRoleID, objCnn)
            End If

            shopList = ""

            For i = 0 To dtProductLevel.Rows.Count - 1
                ' Each ID is followed by ", ", so the loop always leaves a trailing separator to
                ' cut off below.
                shopList = shopList & (dtProductLevel.Rows(i).Item("ProductLevelID") & ", ")
            Next

            If shopList <> "" Then
                ' Removes the last two characters. For example "3, 5, " becomes "3, 5".
                shopList = Mid(shopList, 1, Len(shopList) - 2)
            Else
                'no shop to report on (none the staff role may see): a shop ID that no shop has
                shopList = "-1"
            End If

            ' The all-shops case is always treated as multiple shops, even when the list holds one
            ' ID. So the per-receipt listing below is never chosen when shopID is "0".
            ReportIsMultipleShop = True
        Else
            ' Any other shopID is used as given: one ID or a comma-separated list. "4" is a single
            ' shop and "4,7" is multiple. An empty shopID leaves shopList empty, and then no shop
            ' filter is added.
            shopList = shopID
            Dim sH() As String = Split(shopList, ",")
            If sH.Length > 1 Then
                'report for multiple shop
                ReportIsMultipleShop = True
            Else
                'report for only 1 shop
                ReportIsMultipleShop = False
            End If
        End If

        ' Narrows every query to one transaction only when both IDs are positive. If either is
        ' zero, all transactions in the range count.
        If TransactionID > 0 And ComputerID > 0 Then
            SQLCmd &= " AND ( a.TransactionID = " & TransactionID.ToString & " AND a.ComputerID = " & ComputerID.ToString & ")"
        End If

        ' Three filter strings grow side by side. SQLCmd filters queries with OrderTransaction as
        ' alias a. SQLSaleAmountVAT uses unqualified ShopID and PayDate columns.
        ' SQLSummarySaleReport uses the a.-qualified shop, document-type and date filters.
        SQLSaleAmountVAT = ""
        SQLSummarySaleReport = ""

        'add shopid condition if shopList is not "" 
        If shopList <> "" Then
            ' The placeholders are made once and written into all three filters. One set of
            ' @ShopIDn parameters therefore serves every query that uses them.
            shopIDParams = InListParams("ShopID", shopList, SQLParams)
            SQLCmd &= " AND a.ShopID IN (" & shopIDParams & ")"
            SQLSaleAmountVAT = SQLSaleAmountVAT & " AND ShopID IN (" & shopIDParams & ")"
            SQLSummarySaleReport = SQLSummarySaleReport & " AND a.ShopID IN (" & shopIDParams & ")"
        End If

        ' A blank or whitespace-only DocType adds no document-type filter at all.
        If Trim(DocType) <> "" Then
            If DocType = "0" Then
                'all stock doctype (payment doctype that without foodstock)
                Dim dtStockDoctype As DataTable = PayTypeOnlyStockData(0, 0, 1, objCnn)
                Dim tmpDoctypeStr As String = ""
                For i = 0 To dtStockDoctype.Rows.Count - 1
                    tmpDoctypeStr &= "," & dtStockDoctype.Rows(i)("SaleDocumentTypeID").ToString
                Next
                ' A leading "0" is added so the IN list is never empty. Mapped IDs 5 and 7 give
                ' ",5,7", which becomes "0,5,7". With no mapped types the list is just "0".
                tmpDoctypeStr = "0" & tmpDoctypeStr
                SQLCmd &= " AND a.DocType IN (" & tmpDoctypeStr & ")"
                SQLSummarySaleReport = SQLSummarySaleReport & " AND a.DocType IN (" & tmpDoctypeStr & ")"

            Else
                ' Any other DocType is one ID or a comma-separated list, bound as @DocType0... The
                ' document type is never added to SQLSaleAmountVAT.
                docTypeParams = InListParams("DocType", DocType, SQLParams)
                SQLCmd &= " AND a.DocType IN (" & docTypeParams & ")"
                SQLSummarySaleReport = SQLSummarySaleReport & " AND a.DocType IN (" & docTypeParams & ")"
            End If
        End If

        ' This is the transaction status that only the by-product query selects. DocType exactly
        ' "8" gives status 2. Every other value, including blank and "0", gives 11.
        strVoidTransType = "2"
        If DocType <> "8" Then
            strVoidTransType = "11"
        End If

        ' The date filter needs both ends. If either string is empty, no date range is applied.
        If StartDate <> "" And EndDate <> "" Then
            'the dates come as SQL date literals: their values without the quotes
            SQLParams.Add(New MySqlParameter("@StartDate", Trim(StartDate).Trim("'"c)))
            SQLParams.Add(New MySqlParameter("@EndDate", Trim(EndDate).Trim("'"c)))
            ' The range includes StartDate and excludes EndDate, so a sale stamped exactly at
            ' EndDate falls outside the report.
            SQLCmd &= " AND (a.SaleDate >= @StartDate AND a.SaleDate < @EndDate)"
            SQLSaleAmountVAT = SQLSaleAmountVAT & " AND (PayDate >= @StartDate AND PayDate < @EndDate)"
            SQLSummarySaleReport = SQLSummarySaleReport & " AND (a.SaleDate >= @StartDate AND a.SaleDate < @EndDate)"
        End If

        ' SQLSaleAmountVAT stays empty only when there is no shop list and no date range. "AND
        ' 0=1" then makes those queries return no rows rather than the whole table.
        If Trim(SQLSaleAmountVAT) = "" Then
            SQLSaleAmountVAT = " AND 0=1"
            SQLSummarySaleReport = " AND 0=1"
        End If

        orderBy = " a.DocType,a.ReceiptYear,a.ReceiptMonth,a.ReceiptID,b.OrderDetailID,d.PayTypeID"

        SaleCmd = "select sum(payamount) AS TotalPay, sum(PaymentVAT) AS TotalVAT, a.PayTypeID,b.PayType AS PayTypeName from paybycreditmoney a left outer join paytype b ON a.PayTypeID=b.TypeID where a.CreditMoneyStatusID=2 " & SQLSaleAmountVAT & " group by a.PayTypeID,b.PayType order by a.PayTypeID,b.PayType"

        PaymentCmd = "select * from BankName where 0=1"

        ' The product layout is used when ReportByProduct is set, or when the day view (ViewOption
        ' 0) is asked to expand receipts. Both cases render the same per-product table.
        If ReportByProduct Or _
           (Not ReportByProduct And ViewOption = 0 And ExpandReceipt = True) Then
            ' Gives one row per status, product, free-text name, order status, set type, VAT type
            ' and pay-type department. The department is reached through document type, then
            ' PaymentTypeMaterialDocument, then PayType. ProductGroupID is fixed at 1 ('All
            ' Types'), so the renderer sees a single group. Rows with set types -1 and -3, and
            ' receipts with ReceiptID 0, are excluded. TotalDiscount is TotalPrice minus SalePrice
            ' for set types below zero, and TotalRetailPrice minus SalePrice otherwise.
            SaleCmd = "SELECT a.TransactionStatusID,b.ProductID,b.OtherFoodName,b.OrderStatusID,b.ProductSetType,b.VATType, " & _
                    "p.ProductCode,p.ProductName, " & _
                    "bb.TypeID AS ProductDeptID,bb.PayTypeOrdering,1 AS ProductGroupID, " & _
                    "bb.PayType AS ProductDeptName,'All Types' AS ProductGroupName,SUM(b.Amount) AS Amount," & _
                    "SUM(c.TotalPrice) AS TotalPrice,SUM(c.TotalRetailPrice) AS TotalRetailPrice,SUM(c.SalePrice) As SalePrice," & _
                    "SUM(IF (b.ProductSetType<0, c.TotalPrice, c.TotalRetailPrice)-c.SalePrice) As TotalDiscount " & _
                    "FROM ordertransaction a inner join orderdetail b " & _
                    "ON a.TransactionID=b.TransactionID AND a.ComputerID=b.ComputerID  " & _
                    "inner join orderdiscountdetail c " & _
                    "ON b.TransactionID=c.TransactionID AND b.ComputerID=c.ComputerID " & _
                    "AND b.OrderDetailID=c.OrderDetailID " & _
                    "left outer join Products p ON b.ProductID=p.ProductID " & _
                    "left outer join PaymentTypeMaterialDocument aa ON a.DocType=aa.SaleDocumentTypeID " & _
                    "left outer join PayType bb ON aa.PayTypeID=bb.TypeID " & _
                    "WHERE a.ReceiptID > 0 AND b.ProductSetType NOT IN (-1,-3) AND a.TransactionStatusID=" & strVoidTransType & " " & SQLCmd & " " & _
                    " GROUP BY a.TransactionStatusID,b.ProductID,b.OtherFoodName,b.OrderStatusID,b.ProductSetType,b.VATType, " & _
                    "p.ProductCode,p.ProductName, bb.TypeID, bb.PayType, bb.PayTypeOrdering " & _
                    "ORDER BY bb.PayTypeOrdering,bb.TypeID,p.ProductName"

            ' Sums PayDetail per pay type and per IsSale/IsVAT/IsOtherReceipt combination, for
            ' status-11 transactions only. TotalPayDiscount rounds each line to two places first:
            ' an Amount of 250 at PrepaidDiscountPercent 10 adds 25.00.
            PaySummaryCmd = "select b.PayTypeID,c.PayType AS PayTypeName," & _
                    "SUM(b.Amount) AS TotalPay,SUM(Round(b.Amount*b.PrepaidDiscountPercent/100,2)) AS TotalPayDiscount, " & _
                    "sum(paymentVAT) AS TotalVAT, IsSale, IsVAT, IsOtherReceipt " & _
                    "from ordertransaction a, paydetail b, " & _
                    "paytype c where a.transactionid=b.transactionid and a.computerid=b.computerid " & _
                    "and b.PayTypeID=c.TypeID and a.TransactionStatusID=11 " & SQLCmd & _
                    " group by b.PayTypeID,c.PayType,IsSale, IsVAT, IsOtherReceipt order by b.PayTypeID,c.PayType,IsSale DESC"

            ' Runs with the full parameter array, so the @ShopIDn, @DocTypen and date placeholders
            ' in SQLCmd are bound.
            DT = objDB.List(SaleCmd, objCnn, SQLParams.ToArray)

            ' Cleared before the call because SaleReportByProduct writes its HTML and total back
            ' through these same ByRef variables.
            outputString = ""
            grandTotal = 0

            ' The pay summary query is run inline and passed as the payment table. The shop list
            ' and document type are passed through unchanged.
            SaleReportByProduct(outputString, grandTotal, VATTotal, ShowSummary, GrayBGColor, AdminBGColor, _
                                shopList, ViewOption, StartDate, EndDate, DT, _
                                objDB.List(PaySummaryCmd, objCnn, SQLParams.ToArray), dtPayByCreditMoney, DocType, _
                                LangID, LangPath, objCnn)

            ' Returns before the cleanup at the end of the method. This path never creates
            ' DummyDocType, so that cleanup has nothing of its own to remove here.
            Return outputString
        End If

        'condition for sale report in backend select by day but not expand receipt
        Dim ReportIsclicky As Boolean = False

        ' The per-receipt listing needs a single shop, the day view, no receipt expansion, and
        ' neither product nor time grouping. With shopID "0" it is never chosen, because that case
        ' is always multiple.
        If Not ReportByProduct And Not ReportByTime And _
           ViewOption = 0 And _
           ExpandReceipt = False And _
           Not ReportIsMultipleShop Then
            'ViewOption = 0, only click sale report when day selected
            ReportIsclicky = True
        End If

        Dim strPayAmountVoid As String = ""
        ' Every other mode counts only status-11 transactions. The receipt listing keeps all
        ' statuses so SaleReportByDate can show the others in red as "(Voided)".
        If Not ReportIsclicky Then
            strPayAmountVoid = "  AND a.TransactionStatusID=11"
        End If

        ' Select Sum Command
        If ReportIsclicky Then
            ' Dropped first so a second receipt report on the same connection does not fail when
            ' the create runs.
            objDB.sqlExecute("DROP TEMPORARY TABLE IF EXISTS DummyDocType", objCnn)
            ' A session-temporary table. It must exist before the receipt query runs, because that
            ' query left-joins alias dt1 to it.
            objDB.sqlExecute("create temporary table DummyDocType (DocumentTypeID int, ComputerID int, DocumentTypeHeader varchar(50))", objCnn)
            ' Copies the headers of document type 11 in the caller's language. The receipt query
            ' matches them to a full tax invoice's document type and computer to get
            ' DocTypeHeader.
            objDB.sqlExecute("insert into DummyDocType select DocumentTypeID,ComputerID,DocumentTypeHeader from DocumentType where DocumentTypeID=11 AND langid=" & LangID.ToString, objCnn)

            '--- Get data only stock bill
            SaleCmd = "select CONCAT('T=',a.TransactionID,':C=',a.ComputerID) AS SaleDate," & _
                    "a.TransactionID,a.ComputerID,a.TransactionStatusID, a.ShopID, " & _
                    "a.ReceiptID,a.ReceiptMonth,a.ReceiptYear,a.DocType, dt.DocumentTypeHeader," & _
                    "aa.PayTypeID,bb.PayType AS PayTypeName," & _
                    "CONCAT(s.StaffFirstName,' ',s.StaffLastName) AS PaidStaffName,cc.PaidByName," & _
                    "ft.ReceiptID AS FReceiptID,ft.ReceiptMonth AS FReceiptMonth,ft.ReceiptYear AS FReceiptYear," & _
                    "dt1.DocumentTypeHeader AS DocTypeHeader," & _
                    "count(distinct a.TransactionID,a.ComputerID) AS TotalBill," & _
                    "SUM(a.ServiceCharge) AS ServiceCharge,SUM(a.ServiceChargeVAT) AS ServiceChargeVAT," & _
                    "SUM(b.Amount) AS Amount," & _
                    "SUM(IF (b.ProductSetType<0, c.TotalPrice,c.TotalRetailPrice)-c.SalePrice) AS TotalDiscount," & _
                    "SUM(IF (b.ProductSetType<0, c.TotalPrice, c.TotalRetailPrice)) AS TotalRetailPrice, SUM(c.SalePrice) AS SalePrice," & _
                    "a.TableID,t.TableNumber,t.TableName "

            ' Table Command
            SaleCmd = SaleCmd & "FROM OrderTransaction a inner join OrderDetail b " & _
                    "ON a.TransactionID=b.TransactionID AND a.ComputerID=b.ComputerID " & _
                    "inner join OrderDiscountDetail c " & _
                    "ON b.TransactionID=c.TransactionID AND b.ComputerID=c.ComputerID " & _
                    "AND b.OrderDetailID=c.OrderDetailID inner join PayDetail cc " & _
                    "ON a.TransactionID=cc.TransactionID AND a.ComputerID=cc.ComputerID " & _
                    "left outer join DocumentType dt ON a.DocType=dt.DocumentTypeID AND (a.ShopID=dt.ShopID) " & _
                    " left outer join OrderTransactionFullTaxInvoice ft " & _
                    "ON a.TransactionID=ft.TransactionID AND a.ComputerID=ft.ComputerID " & _
                    "left outer join DummyDocType dt1 " & _
                    "ON ft.DocType=dt1.DocumentTypeID AND ft.ComputerID=dt1.ComputerID" & _
                    " left outer join TableNo t ON a.TableID=t.TableID " & _
                    "  left outer join PaymentTypeMaterialDocument aa ON a.DocType=aa.SaleDocumentTypeID" & _
                    " left outer join PayType bb ON aa.PayTypeID=bb.TypeID " & _
                    " left outer join Staffs s ON a.PaidStaffID=s.StaffID"

            ' Where Command
            SaleCmd = SaleCmd & " Where a.ReceiptID > 0 AND b.ProductSetType NOT IN (-1,-3) AND dt.LangID=" & LangID.ToString & SQLCmd & strPayAmountVoid & " group by a.TransactionID,a.ComputerID," & _
                     "a.TransactionStatusID,a.ShopID,a.ReceiptID,a.ReceiptMonth,a.ReceiptYear,a.DocType," & _
                     "aa.PayTypeID,  " & _
                     "bb.PayType,s.StaffFirstName,s.StaffLastName,cc.PaidByName Order By a.DocType,a.ReceiptYear,a.ReceiptMonth,a.ReceiptID"

            '--- sum amount pay for all
            PaymentCmd = "select CONCAT('T=',a.TransactionID,':C=',a.ComputerID) AS SaleDate," & _
                        "a.TransactionID,a.ComputerID,a.TransactionStatusID,a.DocType," & _
                        "b.PayTypeID,c.PayType AS PayTypeName," & _
                        "SUM(b.Amount) AS TotalPay,SUM(Round(b.Amount*b.PrepaidDiscountPercent/100,2)) AS TotalPayDiscount, " & _
                        "sum(paymentVAT) AS TotalVAT, IsSale, IsVAT " & _
                        "from ordertransaction a, paydetail b, " & _
                        "paytype c where a.transactionid=b.transactionid and a.computerid=b.computerid " & _
                        "and b.PayTypeID=c.TypeID " & SQLCmd & _
                        " group by b.PayTypeID,c.PayType,IsSale,IsVAT,a.TransactionID,a.ComputerID,a.DocType," & _
                        "a.TransactionStatusID order by a.DocType,a.ReceiptYear,a.ReceiptMonth,a.ReceiptID"

            ' Joining PayDetail gives one row per payment line. Each receipt sum is divided by the
            ' count of distinct PayDetailID to undo that repetition: a receipt totalling 100 and
            ' paid in two lines sums to 200, and 200 / 2 = 100. Max picks one PaidByName when
            ' there are several. Because dt.LangID is tested in the WHERE clause, a receipt whose
            ' shop has no header row in that language is dropped.
            SaleCmd = "Select CONCAT('T=',a.TransactionID,':C=',a.ComputerID) AS SaleDate,a.TransactionID,a.ComputerID," & _
                    " a.ShopID, a.TransactionStatusID,a.ReceiptID, a.ReceiptMonth,a.ReceiptYear,a.DocType,dt.DocumentTypeHeader," & _
                    " aa.PayTypeID, bb.PayType AS PayTypeName," & _
                    "  CONCAT(s.StaffFirstName,' ',s.StaffLastName) AS PaidStaffName," & _
                    " Max(cc.PaidByName) as PaidByName, " & _
                    " ft.ReceiptID AS FReceiptID,ft.ReceiptMonth AS FReceiptMonth,ft.ReceiptYear AS FReceiptYear," & _
                    "dt1.DocumentTypeHeader AS DocTypeHeader, " & _
                    " Count(DISTINCT a.TransactionID,a.ComputerID) AS TotalBill, " & _
                    " SUM(a.ServiceCharge)/Count(Distinct cc.PayDetailID) AS ServiceCharge, " & _
                    " SUM(a.ServiceChargeVAT)/Count(Distinct cc.PayDetailID) AS ServiceChargeVAT, " & _
                    " SUM(a.ReceiptTotalAmount)/Count(Distinct cc.PayDetailID) AS Amount, " & _
                    " SUM(a.ReceiptDiscount)/Count(Distinct cc.PayDetailID) AS TotalDiscount, " & _
                    " SUM(a.ReceiptProductRetailPrice)/(Count(Distinct cc.PayDetailID)) AS TotalRetailPrice, " & _
                    " SUM(a.ReceiptSalePrice - a.ServiceCharge - a.ServiceChargeVAT - a.TransactionExcludeVAT)/Count(Distinct cc.PayDetailID) AS SalePrice, " & _
                    " SUM(a.ReceiptPayPrice)/Count(Distinct cc.PayDetailID) AS ReceiptPayPrice," & _
                    " a.TableID,t.TableNumber,t.TableName"

            ' Table Command
            SaleCmd = SaleCmd & " FROM OrderTransaction a inner join PayDetail cc" & _
                     " ON a.TransactionID=cc.TransactionID AND a.ComputerID=cc.ComputerID " & _
                     "  left outer join DocumentType dt ON a.DocType=dt.DocumentTypeID AND (a.ShopID=dt.ShopID) " & _
                     "  left outer join OrderTransactionFullTaxInvoice ft" & _
                     " ON a.TransactionID=ft.TransactionID AND a.ComputerID=ft.ComputerID " & _
                     "  left outer join DummyDocType dt1" & _
                     " ON ft.DocType=dt1.DocumentTypeID AND ft.ComputerID=dt1.ComputerID  " & _
                     " left outer join TableNo t ON a.TableID=t.TableID " & _
                     "   left outer join PaymentTypeMaterialDocument aa ON a.DocType=aa.SaleDocumentTypeID" & _
                     "   left outer join PayType bb ON aa.PayTypeID=bb.TypeID " & _
                     "  left outer join Staffs s ON a.PaidStaffID=s.StaffID"

            ' Where Command
            SaleCmd = SaleCmd & " Where a.ReceiptID > 0 AND dt.LangID=" & LangID.ToString & SQLCmd & strPayAmountVoid & " Group by a.TransactionID,a.ComputerID,a.TransactionStatusID,a.ShopID, a.ReceiptID,a.ReceiptMonth,a.ReceiptYear,a.DocType," & _
                     "  aa.PayTypeID,bb.PayType, s.StaffFirstName,s.StaffLastName Order By a.DocType,a.ReceiptYear,a.ReceiptMonth,a.ReceiptID "

            '---------- Command for select sum amount pay for all (not group by shop)
            PaymentCmd = "select CONCAT('T=',a.TransactionID,':C=',a.ComputerID) AS SaleDate," & _
                         "a.TransactionID,a.ComputerID,a.TransactionStatusID,a.DocType," & _
                         "pm.PayTypeID,c.PayType AS PayTypeName," & _
                         "SUM(b.Amount) AS TotalPay,SUM(Round(b.Amount*b.PrepaidDiscountPercent/100,2)) AS TotalPayDiscount, " & _
                         "sum(paymentVAT) AS TotalVAT, IsSale, IsVAT" & _
                         " from ordertransaction a, paymenttypematerialdocument pm, paydetail b," & _
                         " paytype c where a.transactionid=b.transactionid and a.computerid=b.computerid and a.DocType=pm.SaleDocumentTypeID" & _
                         " AND pm.PayTypeID=c.TypeID " & _
                         SQLCmd & _
                         " group by pm.PayTypeID,c.PayType,IsSale,IsVAT,a.TransactionID,a.ComputerID,a.DocType," & _
                         "a.TransactionStatusID order by a.DocType,a.ReceiptYear,a.ReceiptMonth,a.ReceiptID"

        ElseIf ViewOption = 4 Then
            ' ViewOption = 4 is Each Month

            SaleCmd = "select DATE_FORMAT(a.SaleDate,'%M') AS SaleDate, " & _
                    "Count(distinct a.TransactionID,a.ComputerID) AS TotalBill,  " & _
                    "SUM(a.ServiceCharge) AS ServiceCharge," & _
                    "SUM(a.ServiceChargeVAT) AS ServiceChargeVAT," & _
                    "SUM(a.ReceiptTotalAmount) AS Amount, " & _
                    "SUM(a.ReceiptDiscount) AS TotalDiscount, " & _
                    "SUM(a.ReceiptProductRetailPrice) AS TotalRetailPrice, " & _
                    "SUM(a.ReceiptSalePrice - a.ServiceCharge - a.ServiceChargeVAT - a.TransactionExcludeVAT) AS SalePrice, " & _
                    "SUM(a.ReceiptPayPrice) as ReceiptPayPrice " & _
                    " FROM OrderTransaction a " & _
                    " where a.ReceiptID > 0 " & SQLCmd & strPayAmountVoid & _
                    "  group by MONTH(a.SaleDate) Order By MONTH(a.SaleDate)"

            ' Month view. Like the sale query above it, this groups by month number alone, so the
            ' same month in different years shares one row. SaleDate carries the month name from
            ' DATE_FORMAT %M, which becomes the row label.
            PaymentCmd = "select DATE_FORMAT(a.SaleDate,'%M') AS SaleDate,b.PayTypeID,c.PayType AS PayTypeName," & _
                    "SUM(b.Amount) AS TotalPay,SUM(Round(b.Amount*b.PrepaidDiscountPercent/100,2)) AS TotalPayDiscount, " & _
                    "sum(paymentVAT) AS TotalVAT, IsSale, IsVAT " & _
                    "from ordertransaction a, paydetail b, " & _
                    "paytype c where a.transactionid=b.transactionid and a.computerid=b.computerid " & _
                    "and b.PayTypeID=c.TypeID and a.TransactionStatusID=11 " & SQLCmd & _
                    " group by b.PayTypeID,c.PayType,IsSale,IsVAT,MONTH(a.SaleDate) " & _
                    "order by MONTH(a.SaleDate),b.PayTypeID"

        ElseIf ReportIsMultipleShop Then

            ' Select Sum Command
            SaleCmd = "select CONCAT(pl.ProductLevelCode,':',pl.ProductLevelName) as SaleDate, " & _
                     "aa.PayTypeID, bb.PayType as PayTypeName, " & _
                     " pl.ProductLevelCode, pl.ProductLevelName, pl.ProductLevelID, " & _
                     " Count(Distinct a.TransactionID,a.ComputerID) AS TotalBill, " & _
                     " SUM(a.ServiceCharge)  AS ServiceCharge, " & _
                     " SUM(a.ServiceChargeVAT)  AS ServiceChargeVAT, " & _
                     " SUM(a.ReceiptTotalAmount)  AS Amount, " & _
                     " SUM(a.ReceiptDiscount)  AS TotalDiscount, " & _
                     " SUM(a.ReceiptProductRetailPrice)  AS TotalRetailPrice, " & _
                     " SUM(a.ReceiptSalePrice - a.ServiceCharge - a.ServiceChargeVAT - a.TransactionExcludeVAT) AS SalePrice, " & _
                     " SUM(a.ReceiptPayPrice) as ReceiptPayPrice " & _
                     " FROM OrderTransaction a " & _
                     "INNER JOIN ProductLevel pl ON a.ShopID = pl.ProductLevelID " & _
                     " LEFT OUTER JOIN PaymentTypeMaterialDocument aa ON a.DocType = aa.SaleDocumentTypeID " & _
                     " LEFT OUTER JOIN PayType bb ON aa.PayTypeID = bb.TypeID " & _
                     " where a.ReceiptID > 0 " & SQLCmd & strPayAmountVoid & _
                     " Group by pl.ProductLevelCode, pl.ProductLevelName, aa.PayTypeID, bb.PayType, pl.ProductLevelID " & _
                     " Order By pl.ProductLevelID, SaleDate, PayTypeName "


            ' select sum amount pay
            PaymentCmd = "select a.SaleDate,b.PayTypeID,c.PayType AS PayTypeName," & _
                    "SUM(b.Amount) AS TotalPay,  SUM(Round(b.Amount*b.PrepaidDiscountPercent/100,2)) AS TotalPayDiscount, " & _
                    "sum(paymentVAT) AS TotalVAT, IsSale, IsVAT  " & _
                    "from ordertransaction a, paydetail b, " & _
                    "paytype c  where a.transactionid=b.transactionid and a.computerid=b.computerid " & _
                    "and b.PayTypeID=c.TypeID and a.TransactionStatusID=11 " & SQLCmd & _
                    " group by b.PayTypeID,c.PayType,IsSale,IsVAT,a.SaleDate " & _
                    " order by a.SaleDate,b.PayTypeID"
        Else
            ' Select Sum Command
            SaleCmd = "select a.SaleDate, " & "count(distinct a.TransactionID,a.ComputerID) AS TotalBill," & _
                     "SUM(a.ServiceCharge) AS ServiceCharge, " & _
                     " SUM(a.ServiceChargeVAT) AS ServiceChargeVAT,SUM(a.ReceiptTotalAmount) AS Amount, " & _
                     " SUM(a.ReceiptDiscount) AS TotalDiscount, SUM(a.ReceiptProductRetailPrice) AS TotalRetailPrice, " & _
                     " SUM(a.ReceiptSalePrice - a.ServiceCharge - a.ServiceChargeVAT - a.TransactionExcludeVAT) AS SalePrice, " & _
                     " SUM(a.ReceiptPayPrice) as ReceiptPayPrice " & _
                     " FROM OrderTransaction a " & _
                     " where a.ReceiptID > 0 " & SQLCmd & strPayAmountVoid & _
                     " Group by a.SaleDate " & _
                     " Order By a.SaleDate "

            ' select sum amount pay
            PaymentCmd = "select a.SaleDate,b.PayTypeID,c.PayType AS PayTypeName," & _
                    "SUM(b.Amount) AS TotalPay,  SUM(Round(b.Amount*b.PrepaidDiscountPercent/100,2)) AS TotalPayDiscount, " & _
                    "sum(paymentVAT) AS TotalVAT, IsSale, IsVAT  " & _
                    "from ordertransaction a, paydetail b, " & _
                    "paytype c  where a.transactionid=b.transactionid and a.computerid=b.computerid " & _
                    "and b.PayTypeID=c.TypeID and a.TransactionStatusID=11 " & SQLCmd & _
                    " group by b.PayTypeID,c.PayType,IsSale,IsVAT,a.SaleDate " & _
                    " order by a.SaleDate,b.PayTypeID"
        End If

        ' get data for group sale and pay
        PaySummaryCmd = "select b.PayTypeID,c.PayType AS PayTypeName," & _
            "SUM(b.Amount) AS TotalPay,SUM(Round(b.Amount*b.PrepaidDiscountPercent/100,2)) AS TotalPayDiscount, " & _
            " sum(paymentVAT) AS TotalVAT, IsSale, IsVAT, IsOtherReceipt " & _
            "From ordertransaction a, paydetail b, " & _
            "paytype c Where a.transactionid=b.transactionid and a.computerid=b.computerid " & _
            "and b.PayTypeID=c.TypeID and a.TransactionStatusID=11 " & SQLCmd & _
            " Group by b.PayTypeID,c.PayType,IsSale,IsVAT, IsOtherReceipt Order by b.PayTypeID,c.PayType,IsSale DESC "

        ' DT holds the rows from whichever sale query the branch built. In multi-shop mode there
        ' is one row per shop and pay type, with SaleDate set to "code:name". In the default mode
        ' there is one row per SaleDate.
        DT = objDB.List(SaleCmd, objCnn, SQLParams.ToArray)
        ' Passed on to SaleReportByDate as PayTypeData.
        dtPayment = objDB.List(PaymentCmd, objCnn, SQLParams.ToArray)

        ' isMultipleShop is forced to False in the month view because the month query has no
        ' PayTypeName column, which the renderer reads for the multi-shop pay-type column.
        ' ReportIsclicky is passed as DisplayReceipt, so receipt formatting follows the same
        ' condition that chose the receipt query.
        Result = SaleReportByDate(GraphData, GrayBGColor, AdminBGColor, shopList, ReportIsMultipleShop And ViewOption <> 4, _
                                  ViewOption, StartDate, EndDate, DT, objDB.List(PaySummaryCmd, objCnn, SQLParams.ToArray), _
                                  dtPayByCreditMoney, PayTypeList, dtPayment, DisplayGraph, ReportIsclicky, _
                                  LangID, LangPath, objCnn)

        ' Runs after the report is built, so the receipt query has already read the table. IF
        ' EXISTS makes this harmless in modes that never created it.
        objDB.sqlExecute("DROP TEMPORARY TABLE IF EXISTS DummyDocType", objCnn)
        ' These four plain tables are not created anywhere in this class. Each is dropped from the
        ' database on this connection if a table of that name exists.
        objDB.sqlExecute("DROP TABLE IF EXISTS DummySaleSummary", objCnn)
        objDB.sqlExecute("DROP TABLE IF EXISTS DummyNoVAT", objCnn)
        objDB.sqlExecute("DROP TABLE IF EXISTS DummyProductRevenue", objCnn)
        objDB.sqlExecute("DROP TABLE IF EXISTS DummyProductRevenue1", objCnn)
        objDB.sqlExecute("DROP TABLE IF EXISTS DummyUsedPackage", objCnn)

        Return Result

    End Function

    ''' <summary>
    ''' Renders one row per product row, with department subtotals inside a group subtotal, then an
    ''' optional grand total. A first pass sums the status-11 rows to serve as percentage
    ''' denominators; a second pass emits rows and subtotals as the department changes. Rows of one
    ''' department must be adjacent, as the caller's ORDER BY on PayTypeOrdering and TypeID ensures;
    ''' otherwise a department repeats with a fresh header. Rows with any other status are shown but
    ''' never totalled.
    ''' </summary>
    Public Function SaleReportByProduct(ByRef ResultString As String, _
                                        ByRef grandTotal As Double, _
                                        ByRef VATTotal As Double, _
                                        ByVal ShowSummary As Boolean, _
                                        ByVal GrayBGColor As String, _
                                        ByVal AdminBGColor As String, _
                                        ByVal groupOfShopID As String, _
                                        ByVal ViewOption As Integer, _
                                        ByVal StartDate As String, _
                                        ByVal EndDate As String, _
                                        ByVal dtTable As DataTable, _
                                        ByVal PaymentResult As DataTable, _
                                        ByVal PayByCreditMoney As DataTable, _
                                        ByVal DocType As String, _
                                        ByVal LangID As Integer, _
                                        ByVal LangPath As String, _
                                        ByVal objCnn As MySqlConnection _
                                        ) As String

        Dim bgColor As String
        Dim groupDeptID, productGroupID, RecNo As Integer
        Dim currentDeptID, currentGroupID As Integer
        Dim FormatOfNumber As DataTable
        Dim PreferencesObj As BackOfficeClass.Configuration.CPreferences
        Dim PreferencesDT As DataTable
        Dim i As Integer

        ' The label table is indexed by row number. The column is "lang" plus LangID, so LangID 2
        ' reads column "lang2".
        Dim TreeNames As DataTable = pRoMiSeLanguage.pRoMiSeLanguage.LangInfo(6, 2, -1, LangPath)
        Dim LangTreeStr As String = "lang" & LangID.ToString

        ' Row 0 of this table holds the patterns passed to Format for quantities, percentages and
        ' currency throughout.
        FormatOfNumber = Fm.FormatParam(FormatObject, LangID, objCnn)
        Dim sDetails As System.Text.StringBuilder = New System.Text.StringBuilder

        Dim UnitPrice, QtyPerAmount, DeptDiscount As Double
        Dim ProductRetailPrice As Double = 0

        Dim GrandTotalNoVatDiscount As Double = 0
        Dim TotalProductRevenue As Double = 0
        Dim TotalProductDiscount As Double = 0
        Dim TotalProductQty As Double = 0
        Dim TotalProductPrice As Double = 0
        Dim TotalProductVAT As Double = 0
        Dim TotalVoidNovatDiscount As Double = 0

        Dim QtyByDept As Double = 0
        Dim PriceByDept As Double = 0
        Dim RetailPriceByDept As Double = 0
        Dim ProductDiscountByDept As Double = 0
        Dim ProductRevenueByDept As Double = 0
        Dim ProductPayPriceByDept As Double = 0
        Dim ProductNovatDiscountByDept As Double = 0

        Dim QtyByGroup As Double = 0
        Dim PriceByGroup As Double = 0
        Dim RetailPriceByGroup As Double = 0
        Dim ProductDiscountByGroup As Double = 0
        Dim ProductRevenueByGroup As Double = 0
        Dim ProductPayPriceByGroup As Double = 0
        Dim ProductNovatDiscountByGroup As Double = 0

        bgColor = "white"

        PreferencesObj = New BackOfficeClass.Configuration.CPreferences
        PreferencesDT = PreferencesObj.PropertyInfo(1, objCnn)

        Dim classText3 As String = "smallText"
        RecNo = 1

        ' TotalQty is an Integer, so each running sum is converted back to a whole number after
        ' every addition.
        Dim TotalQty As Integer
        Dim TotalPrice As Double = 0
        Dim TotalProductRetailPrice As Double = 0
        TotalQty = 0

        Dim VATTypeStr As String

        ' First pass: sums SalePrice, TotalRetailPrice and Amount over status-11 rows only. These
        ' totals are the denominators of every percentage column below.
        For i = 0 To dtTable.Rows.Count - 1
            If dtTable.Rows(i).Item("TransactionStatusID") = 11 Then
                If Not IsDBNull(dtTable.Rows(i).Item("SalePrice")) Then
                    TotalPrice = TotalPrice + dtTable.Rows(i).Item("SalePrice")
                End If
                If Not IsDBNull(dtTable.Rows(i).Item("TotalRetailPrice")) Then
                    TotalProductRetailPrice = TotalProductRetailPrice + dtTable.Rows(i).Item("TotalRetailPrice")
                End If
                ' Amount is read with no DBNull check, so a status-11 row must carry a quantity.
                TotalQty = TotalQty + dtTable.Rows(i).Item("Amount")
            End If
        Next

        ' ---- Start Sum Total Qty and Total Amount by Each Dept and Group -----
        For i = 0 To dtTable.Rows.Count - 1

            ' ---------------- Display Group/Dept Header among Product of each dept data ----------------
            If Not IsDBNull(dtTable.Rows(i).Item("ProductGroupID")) Then
                ' A null group or department ID is treated as 0 for the change test below.
                productGroupID = dtTable.Rows(i).Item("ProductGroupID")
            Else
                productGroupID = 0
            End If

            If Not IsDBNull(dtTable.Rows(i).Item("ProductDeptID")) Then
                groupDeptID = dtTable.Rows(i).Item("ProductDeptID")
            Else
                groupDeptID = 0
            End If

            ' A change in either ID closes the previous department. currentGroupID and
            ' currentDeptID start at 0, so a first row with group 1 writes a department header,
            ' while a first row whose IDs are both null (0) writes none.
            If Not (currentGroupID = productGroupID And currentDeptID = groupDeptID) Then

                ' ----- display revenue of each dept -----
                If i <> 0 Then

                    ' Subtotal of the department just finished. Its name comes from the previous
                    ' row, and its percentages are measured against the first-pass totals.
                    sDetails = sDetails.Append("<tr bgColor=""" & bgColor & """>")
                    sDetails = sDetails.Append("<td colspan=""4"" align=""right"" class=""" + classText3 + """>" + TreeNames.Rows(91).Item(LangTreeStr) + " " + dtTable.Rows(i - 1).Item("ProductDeptName") + "</td>")
                    sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(QtyByDept, FormatOfNumber.Rows(0).Item("QtyFormat")) & "</td>")
                    sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(QtyByDept / TotalQty, FormatOfNumber.Rows(0).Item("PercentFormat")) & "</td>")
                    sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(PriceByDept, FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
                    sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(PriceByDept / TotalProductRetailPrice, FormatOfNumber.Rows(0).Item("PercentFormat")) & "</td>")
                    sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(RetailPriceByDept + ProductDiscountByDept, FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
                    sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(ProductNovatDiscountByDept, FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
                    sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(ProductNovatDiscountByDept / TotalPrice, FormatOfNumber.Rows(0).Item("PercentFormat")) & "</td>")
                    sDetails = sDetails.Append("<td></td></tr>")

                    ' Adds the finished department into the group sums before the department sums
                    ' are reset below.
                    RetailPriceByGroup = RetailPriceByGroup + RetailPriceByDept
                    ProductDiscountByGroup = ProductDiscountByGroup + ProductDiscountByDept
                    ProductRevenueByGroup = ProductRevenueByGroup + ProductRevenueByDept
                    ProductPayPriceByGroup = ProductPayPriceByGroup + ProductPayPriceByDept
                    ProductNovatDiscountByGroup = ProductNovatDiscountByGroup + ProductNovatDiscountByDept
                    PriceByGroup = PriceByGroup + PriceByDept
                    QtyByGroup = QtyByGroup + QtyByDept

                End If

                ' ---- display revenue of each product group ----
                If currentGroupID <> productGroupID Then

                    ' No group subtotal is written before the first row. With the query
                    ' SaleReports builds, every row is group 1, so the only change is on the first
                    ' row; the group total therefore appears only after the loop.
                    If i <> 0 Then

                        sDetails = sDetails.Append("<tr bgColor=""" & GrayBGColor & """>")
                        sDetails = sDetails.Append("<td colspan=""4"" align=""right"" class=""" + classText3 + """>" + TreeNames.Rows(89).Item(LangTreeStr) + " " + dtTable.Rows(i - 1).Item("ProductGroupName") + TreeNames.Rows(90).Item(LangTreeStr) + "</td>")
                        sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(QtyByGroup, FormatOfNumber.Rows(0).Item("QtyFormat")) & "</td>")
                        sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(QtyByGroup / TotalQty, FormatOfNumber.Rows(0).Item("PercentFormat")) & "</td>")
                        sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(PriceByGroup, FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
                        sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(PriceByGroup / TotalProductRetailPrice, FormatOfNumber.Rows(0).Item("PercentFormat")) & "</td>")
                        sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(RetailPriceByGroup + ProductDiscountByGroup, FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
                        sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(ProductNovatDiscountByGroup, FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
                        sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(ProductNovatDiscountByGroup / TotalPrice, FormatOfNumber.Rows(0).Item("PercentFormat")) & "</td>")
                        sDetails = sDetails.Append("<td></td></tr>")

                    End If

                    ' Reset value of previous group
                    RetailPriceByGroup = 0
                    ' Group sums start again from zero for the new group.
                    ProductDiscountByGroup = 0
                    ProductRevenueByGroup = 0
                    ProductPayPriceByGroup = 0
                    ProductNovatDiscountByGroup = 0
                    PriceByGroup = 0
                    QtyByGroup = 0

                End If

                ' The department header spans all twelve columns and shows the new row's
                ' department name.
                sDetails = sDetails.Append("<tr><td colspan=""12"" class=""tdHeader"" bgColor=""" + AdminBGColor + """>" + dtTable.Rows(i).Item("ProductDeptName") + "</td></tr>")

                ' Line numbers restart at 1 in each department.
                RecNo = 1

                ' Reset value of previous Dept
                RetailPriceByDept = 0
                ProductDiscountByDept = 0
                ProductRevenueByDept = 0
                ProductPayPriceByDept = 0
                ProductNovatDiscountByDept = 0
                PriceByDept = 0
                QtyByDept = 0

            End If

            Dim ProductType As String

            sDetails = sDetails.Append("<tr bgColor=""" & bgColor & """>")
            sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & RecNo.ToString & ")</td>")

            If Not IsDBNull(dtTable.Rows(i).Item("ProductCode")) Then
                sDetails = sDetails.Append("<td align=""left"" class=""" & classText3 & """>" & dtTable.Rows(i).Item("ProductCode") & "</td>")
            Else
                sDetails = sDetails.Append("<td align=""left"" class=""" & classText3 & """>" & "-" & "</td>")
            End If

            ' Set types below zero get "**". Otherwise order status 5 gets " (P)". The suffix is
            ' only added to ProductName.
            If dtTable.Rows(i).Item("ProductSettype") < 0 Then
                ProductType = "**"
            ElseIf dtTable.Rows(i).Item("OrderStatusID") = 5 Then
                ProductType = " (P)"
            Else
                ProductType = ""
            End If

            ' ProductName wins over OtherFoodName, and an OtherFoodName is shown without a suffix.
            ' When both are null, "-" is shown.
            If Not IsDBNull(dtTable.Rows(i).Item("ProductName")) Then
                sDetails = sDetails.Append("<td align=""left"" class=""" & classText3 & """>" & dtTable.Rows(i).Item("ProductName") + ProductType & "</td>")
            ElseIf Not IsDBNull(dtTable.Rows(i).Item("OtherFoodName")) Then
                sDetails = sDetails.Append("<td align=""left"" class=""" & classText3 & """>" & dtTable.Rows(i).Item("OtherFoodName") & "</td>")
            Else
                sDetails = sDetails.Append("<td align=""left"" class=""" & classText3 & """>" & "-" & "</td>")
            End If

            ' ---- Product's Qty ----
            If Not IsDBNull(dtTable.Rows(i).Item("Amount")) Then
                ' The quantity is always shown, but it counts toward department and report totals
                ' only for status 11.
                QtyPerAmount = dtTable.Rows(i).Item("Amount")

                If dtTable.Rows(i).Item("TransactionStatusID") = 11 Then
                    QtyByDept = QtyByDept + QtyPerAmount
                    TotalProductQty = TotalProductQty + QtyPerAmount
                End If

            Else
                QtyPerAmount = 0
            End If

            ' ---- Display Product's Total Price ----
            If Not IsDBNull(dtTable.Rows(i).Item("TotalRetailPrice")) Then
                ' Rows with a set type below zero show a retail price of 0, so they add nothing to
                ' the unit price, the price column or the pay price.
                If dtTable.Rows(i).Item("ProductSettype") < 0 Then
                    ProductRetailPrice = 0
                Else
                    ProductRetailPrice = dtTable.Rows(i).Item("TotalRetailPrice")
                End If

                ' The unit price is the row's retail total over its quantity: 300 over 3 gives
                ' 100.
                UnitPrice = ProductRetailPrice / QtyPerAmount
                sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(UnitPrice, FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
                ' Quantity and its share of TotalQty are printed only for a positive quantity.
                ' Zero or a negative quantity prints "-" in both cells.
                If QtyPerAmount > 0 Then
                    sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(QtyPerAmount, FormatOfNumber.Rows(0).Item("QtyFormat")) & "</td>")
                    sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(QtyPerAmount / TotalQty, FormatOfNumber.Rows(0).Item("PercentFormat")) & "</td>")
                Else
                    sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & "-" & "</td>")
                    sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & "-" & "</td>")
                End If
                sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(ProductRetailPrice, FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
                sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(ProductRetailPrice / TotalProductRetailPrice, FormatOfNumber.Rows(0).Item("PercentFormat")) & "</td>")
                ' Only status-11 rows with set type zero or above add their retail total to the
                ' department and report price sums.
                If dtTable.Rows(i).Item("TransactionStatusID") = 11 And dtTable.Rows(i).Item("ProductSettype") >= 0 Then
                    PriceByDept = PriceByDept + dtTable.Rows(i).Item("TotalRetailPrice")
                    TotalProductPrice = TotalProductPrice + dtTable.Rows(i).Item("TotalRetailPrice")
                End If
            Else
                ' A null retail total prints zeros and leaves UnitPrice and ProductRetailPrice at
                ' 0 for the pay-price columns below.
                sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(0, FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
                If QtyPerAmount > 0 Then
                    sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(QtyPerAmount, FormatOfNumber.Rows(0).Item("QtyFormat")) & "</td>")
                    sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(QtyPerAmount / TotalQty, FormatOfNumber.Rows(0).Item("PercentFormat")) & "</td>")
                Else
                    sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & "-" & "</td>")
                    sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & "-" & "</td>")
                End If
                sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(0, FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
                sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(0, FormatOfNumber.Rows(0).Item("PercentFormat")) & "</td>")
                UnitPrice = 0
                ProductRetailPrice = 0
            End If

            ' ---- Display Product's Discount ----
            DeptDiscount = dtTable.Rows(i).Item("TotalDiscount")

            ' TotalDiscount was read with no DBNull check just above. It adds to the sums only for
            ' status 11 but is always displayed.
            If dtTable.Rows(i).Item("TransactionStatusID") = 11 Then
                ProductDiscountByDept = ProductDiscountByDept + DeptDiscount
                TotalProductDiscount = TotalProductDiscount + DeptDiscount
            End If

            sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(DeptDiscount, FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")

            ' ---- Product's Revenue ----
            If Not IsDBNull(dtTable.Rows(i).Item("SalePrice")) Then
                ' Revenue sums take SalePrice from status-11 rows only and skip a null SalePrice.
                If dtTable.Rows(i).Item("TransactionStatusID") = 11 Then
                    ProductRevenueByDept = ProductRevenueByDept + dtTable.Rows(i).Item("SalePrice")
                    TotalProductRevenue = TotalProductRevenue + dtTable.Rows(i).Item("SalePrice")
                End If
            End If

            ' ---- Display Product's Pay Price ----
            sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(ProductRetailPrice - DeptDiscount, FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")

            ' ---- Display Product's percent revenue ----
            sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format((ProductRetailPrice - DeptDiscount) / TotalPrice, FormatOfNumber.Rows(0).Item("PercentFormat")) & "</td>")

            ' Pay price is retail minus discount: retail 120 with discount 20 gives 100. For set
            ' type zero or above it goes to the department and grand total on status 11, and into
            ' the voided sum otherwise.
            If dtTable.Rows(i).Item("ProductSettype") >= 0 Then
                If dtTable.Rows(i).Item("TransactionStatusID") = 11 Then
                    ProductNovatDiscountByDept = ProductNovatDiscountByDept + (ProductRetailPrice - DeptDiscount)
                    GrandTotalNoVatDiscount = GrandTotalNoVatDiscount + (ProductRetailPrice - DeptDiscount)
                Else
                    TotalVoidNovatDiscount = TotalVoidNovatDiscount + (ProductRetailPrice - DeptDiscount)
                End If
            End If

            ' VATType 0 prints "N", 1 prints "V", and any other value prints "E".
            If dtTable.Rows(i).Item("VATType") = 0 Then
                VATTypeStr = "N"
            ElseIf dtTable.Rows(i).Item("VATType") = 1 Then
                VATTypeStr = "V"
            Else
                VATTypeStr = "E"
            End If

            sDetails = sDetails.Append("<td align=""center"" class=""" & classText3 & """>" & VATTypeStr & "</td>")

            ' Display Last TR Tag
            sDetails = sDetails.Append("</tr>")

            RecNo = RecNo + 1

            ' Remembers this row's IDs so the next row's change test compares against it.
            If Not IsDBNull(dtTable.Rows(i).Item("ProductGroupID")) Then
                currentGroupID = dtTable.Rows(i).Item("ProductGroupID")
            Else
                currentGroupID = 0
            End If

            If Not IsDBNull(dtTable.Rows(i).Item("ProductDeptID")) Then
                currentDeptID = dtTable.Rows(i).Item("ProductDeptID")
            Else
                currentDeptID = 0
            End If

        Next

        ' --------------- Display Rev of last dept ----------

        If RecNo > 0 Then

            ' RecNo starts at 1 and is only reset to 1 or incremented, so this closing department
            ' row is always written. With no rows it has an empty label and zero sums.
            sDetails = sDetails.Append("<tr bgColor=""" & bgColor & """>")
            ' After the loop, i equals the row count. When it is above zero, Rows(i - 1) is the
            ' last row, which names the last department.
            If i > 0 Then
                sDetails = sDetails.Append("<td colspan=""4"" align=""right"" class=""" + classText3 + """>" + TreeNames.Rows(91).Item(LangTreeStr) + " " + dtTable.Rows(i - 1).Item("ProductDeptName") + "</td>")
            Else
                sDetails = sDetails.Append("<td colspan=""4"" align=""right"" class=""" & classText3 & """></td>")
            End If
            sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(QtyByDept, FormatOfNumber.Rows(0).Item("QtyFormat")) & "</td>")
            sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(QtyByDept / TotalQty, FormatOfNumber.Rows(0).Item("PercentFormat")) & "</td>")
            sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(PriceByDept, FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
            sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(PriceByDept / TotalProductRetailPrice, FormatOfNumber.Rows(0).Item("PercentFormat")) & "</td>")
            sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(RetailPriceByDept + ProductDiscountByDept, FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
            sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(ProductNovatDiscountByDept, FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
            sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(ProductNovatDiscountByDept / TotalPrice, FormatOfNumber.Rows(0).Item("PercentFormat")) & "</td>")
            sDetails = sDetails.Append("<td></td></tr>")

            ' The last department was never folded into the group sums, so this final group row
            ' adds both. For example, earlier departments with quantity 10 plus a last department
            ' with 4 show 14.
            If dtTable.Rows.Count > 0 Then

                sDetails = sDetails.Append("<tr bgColor=""" & GrayBGColor & """>")
                sDetails = sDetails.Append("<td colspan=""4"" align=""right"" class=""" + classText3 + """>" + TreeNames.Rows(89).Item(LangTreeStr) + " " + dtTable.Rows(i - 1).Item("ProductGroupName") + TreeNames.Rows(90).Item(LangTreeStr) + "</td>")
                sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(QtyByDept + QtyByGroup, FormatOfNumber.Rows(0).Item("QtyFormat")) & "</td>")
                ' Unlike the other percentage cells, this one multiplies by 100, formats with the
                ' currency pattern and appends "%". A quantity of 14 out of 56 prints as 25 in
                ' currency format, followed by "%".
                sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format((QtyByDept + QtyByGroup) / TotalQty * 100, FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "%</td>")
                sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(PriceByGroup + PriceByDept, FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
                sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format((PriceByGroup + PriceByDept) / TotalProductRetailPrice, FormatOfNumber.Rows(0).Item("PercentFormat")) & "</td>")
                sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(RetailPriceByGroup + RetailPriceByDept + ProductDiscountByGroup + ProductDiscountByDept, FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
                sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(ProductNovatDiscountByGroup + ProductNovatDiscountByDept, FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
                sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format((ProductNovatDiscountByGroup + ProductNovatDiscountByDept) / TotalPrice, FormatOfNumber.Rows(0).Item("PercentFormat")) & "</td>")
                sDetails = sDetails.Append("<td></td></tr>")

            End If

            ' The grand-total row, showing revenue and pay price, is written only when ShowSummary
            ' is False.
            If Not ShowSummary Then
                sDetails = sDetails.Append("<tr bgColor=""" & GrayBGColor & """>")
                sDetails = sDetails.Append("<td colspan=""7"" align=""right"" class=""" + classText3 + """>" + TreeNames.Rows(92).Item(LangTreeStr) + "</td>")
                sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(TotalProductRevenue, FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
                sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(TotalProductVAT, FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
                sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(GrandTotalNoVatDiscount, FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
                sDetails = sDetails.Append("<td></td></tr>")
            End If

        End If

        ' grandTotal receives the sum of retail minus discount over status-11 rows with set type
        ' zero or above, the same figure printed in the last column of the grand-total row.
        VATTotal = TotalProductVAT
        ' Only the closing tag is written here. The opening table tag and the column headers come
        ' from the caller.
        sDetails = sDetails.Append("</table>")
        grandTotal = GrandTotalNoVatDiscount
        ResultString = sDetails.ToString

        Return ResultString

    End Function

    ''' <summary>
    ''' Writes one row per sale row: a label (date, hour range, receipt link, month name or shop),
    ''' optional receipt or shop columns, bill count, retail price, discount and sale price, then a
    ''' totals footer. Every row's SalePrice also goes into the graph table. In receipt mode
    ''' (DisplayReceipt) only status-11 receipts are totalled. PaymentResult, PayByCreditMoney,
    ''' PayTypeList and PayTypeData are accepted but this code reads none of them.
    ''' </summary>
    Public Function SaleReportByDate(ByRef GraphData As DataSet, ByVal GrayBGColor As String, ByVal AdminBGColor As String, _
                                     ByVal groupOfShopID As String, ByVal isMultipleShop As Boolean, _
                                     ByVal ViewOption As Integer, _
                                     ByVal StartDate As String, _
                                     ByVal EndDate As String, _
                                     ByVal dtTable As DataTable, ByVal PaymentResult As DataTable, ByVal PayByCreditMoney As DataTable, _
                                     ByVal PayTypeList As DataTable, _
                                     ByVal PayTypeData As DataTable, _
                                     ByVal displaygraph As Boolean, _
                                     ByVal DisplayReceipt As Boolean, _
                                     ByVal LangID As Integer, _
                                     ByVal LangPath As String, _
                                     ByVal objCnn As MySqlConnection _
                                     ) As String

        Dim totalAmount() As Double
        Dim strGroupDate As String
        Dim i As Integer

        Dim classText3 As String
        Dim receiptNo As String
        Dim tmpReceiptRef As String

        ' Labels are read by row number from the column "lang" plus LangID, as in the product
        ' report.
        Dim treeNames As DataTable = pRoMiSeLanguage.pRoMiSeLanguage.LangInfo(6, 2, -1, LangPath)
        Dim langTreeStr As String = "lang" & LangID.ToString

        Dim formatOfNumber As DataTable = Fm.FormatParam(FormatObject, LangID, objCnn)

        Dim cCat As New BackOfficeClass.Configuration.CCategory()
        Dim prefs As New BackOfficeClass.Configuration.CPreferences()
        Dim preferencesDT As DataTable = prefs.PropertyInfo(1, objCnn)

        Dim sDetails As System.Text.StringBuilder = New System.Text.StringBuilder

        Dim totalBill As Integer = 0

        Dim totalQty As Double = 0
        Dim totalPrice As Double = 0
        Dim compPrice As Double = 0

        Dim productPayPrice As Double
        Dim totalProductRetailPrice As Double = 0
        Dim totalProductDiscount As Double = 0
        Dim totalProductPayPrice As Double = 0
        Dim totalProductSalePrice As Double = 0
        Dim retailVoidSalePrice As Double = 0

        Dim saleDiscount As Double = 0
        Dim salePrice As Double

        Dim totalProductSale As Double = 0
        Dim totalProductRev As Double = 0
        Dim totalProductDisc As Double = 0

        Dim dtGraphData As DataTable

        Dim strGroupHeader As String
        Dim OtherReceiptStr As String
        Dim dtShop As DataTable
        Dim ShowOtherReceiptColumn As Boolean
        Dim bAutoVoid As Boolean
        Dim tmpColspan As Integer
        Dim shopParams As New List(Of MySqlParameter)

        totalAmount = New Double(7) {}

        ' Adds a table named "Data" to the caller's DataSet. The DataSet must exist and must not
        ' already hold a table of that name, or Tables.Add throws.
        dtGraphData = GraphData.Tables.Add("Data")
        dtGraphData.Columns.Add("Description")
        dtGraphData.Columns.Add("Value1", GetType(Double))

        OtherReceiptStr = ""
        strGroupHeader = ""

        ' Check if one of shop is type "bar"
        dtShop = objDB.List("select * from ProductLevel where ProductLevelID IN (" & InListParams("ShopID", groupOfShopID, shopParams) & ") ", objCnn, shopParams.ToArray)
        ShowOtherReceiptColumn = False
        For i = 0 To dtShop.Rows.Count - 1
            ' If any listed shop has ShopType 1, receipt mode adds a table-name column. One match
            ' is enough, so the loop stops there.
            If dtShop.Rows(i).Item("ShopType") = 1 Then
                ShowOtherReceiptColumn = True
                Exit For
            End If
        Next

        bAutoVoid = False

        ' TotalDiscount and SalePrice are read with no DBNull check, so every sale row must carry
        ' both.
        For i = 0 To dtTable.Rows.Count - 1
            saleDiscount = dtTable.Rows(i).Item("TotalDiscount")
            salePrice = dtTable.Rows(i).Item("SalePrice")

            Dim row1 As System.Data.DataRow
            row1 = dtGraphData.NewRow()

            ' The SaleDate column decides the label. For a date, the graph gets the day of the
            ' month and the row gets the formatted date.
            If IsDate(dtTable.Rows(i).Item("SaleDate")) Then
                row1("Description") = Day(dtTable.Rows(i).Item("SaleDate"))
                strGroupDate = DateTimeUtil.FormatDateTime(dtTable.Rows(i).Item("SaleDate"), "DateOnly", LangID, objCnn)
            ElseIf IsNumeric(dtTable.Rows(i).Item("SaleDate")) Then
                Dim IntHour As Integer
                ' A numeric SaleDate is an hour, and the label shows its one-hour span: 13 gives
                ' "13 - 14".
                IntHour = dtTable.Rows(i).Item("SaleDate") + 1
                row1("Description") = dtTable.Rows(i).Item("SaleDate").ToString & " - " & IntHour.ToString
                strGroupDate = dtTable.Rows(i).Item("SaleDate").ToString & " - " & IntHour.ToString
            Else
                ' Only the receipt query has a TransactionID column. Its SaleDate text, such as
                ' "T=12:C=3", is neither a date nor a number, so it reaches this branch.
                If dtTable.Columns.Contains("TransactionID") Then
                    '--- show receipt ref only ---
                    tmpReceiptRef = ""
                    If Not IsDBNull(dtTable.Rows(i).Item("DocumentTypeHeader")) Then
                        tmpReceiptRef = dtTable.Rows(i).Item("DocumentTypeHeader")
                    End If
                    ' If any part of the receipt number is null, "-" is shown and no link is made.
                    If IsDBNull(dtTable.Rows(i).Item("ReceiptID")) Or IsDBNull(dtTable.Rows(i).Item("ReceiptMonth")) Or IsDBNull(dtTable.Rows(i).Item("ReceiptYear")) Then
                        receiptNo = "-"
                    Else
                        receiptNo = FormatDocNumber.GetReceiptHeader(tmpReceiptRef, _
                                                                        dtTable.Rows(i).Item("ReceiptYear"), dtTable.Rows(i).Item("ReceiptMonth"), dtTable.Rows(i).Item("ReceiptID"))
                    End If

                    '---- for full tax invoice ----
                    If Not IsDBNull(dtTable.Rows(i).Item("DocTypeHeader")) Then
                        ' A receipt with a full tax invoice shows that invoice number on a second
                        ' line. The string is set again on every receipt row, so it never carries
                        ' over from an earlier row.
                        OtherReceiptStr = "<br>" & FormatDocNumber.GetReceiptHeader(dtTable.Rows(i).Item("DocTypeHeader"), _
                               dtTable.Rows(i).Item("FReceiptYear"), dtTable.Rows(i).Item("FReceiptMonth"), _
                               dtTable.Rows(i).Item("FReceiptID"))
                    Else
                        OtherReceiptStr = ""
                    End If
                    If receiptNo <> "-" Then
                        ' The link opens BillDetailsStockOnly.aspx in a new window with the
                        ' computer, shop and transaction IDs, the same keys BillDetailStockOnly
                        ' uses to find the bill.
                        strGroupDate = "<a class=""smallText"" href=""JavaScript: newWindow = window.open( 'BillDetailsStockOnly.aspx?ComputerID=" & dtTable.Rows(i).Item("ComputerID").ToString & _
                                        "&ShopID=" & dtTable.Rows(i).Item("ShopID").ToString & _
                                        "&TransactionID=" & dtTable.Rows(i).Item("TransactionID").ToString & _
                                        "', '', 'width=750,height=600,toolbar=0,location=0,directories=0,status=0,menuBar=0,scrollBars=1,resizable=1' ); " & _
                                        "newWindow.focus()"">" & receiptNo & "</a>" & OtherReceiptStr
                    Else
                        strGroupDate = receiptNo
                    End If

                    row1("Description") = strGroupDate
                Else
                    ' Month names and shop "code:name" labels are used exactly as the query
                    ' returned them.
                    row1("Description") = dtTable.Rows(i).Item("SaleDate")
                    strGroupDate = dtTable.Rows(i).Item("SaleDate")
                End If
            End If

            ' The graph gets every row's SalePrice, including rows later marked "(Voided)".
            row1("Value1") = salePrice
            dtGraphData.Rows.Add(row1)

            ' In receipt mode only status-11 receipts add to the footer, and others are labelled
            ' red with "(Voided)". Other modes add every row, because their queries already kept
            ' only status 11.
            If DisplayReceipt Then
                If dtTable.Rows(i).Item("TransactionStatusID") = 11 Then
                    classText3 = "smallText"
                    ' The footer shows three of these sums: retail price (totalProductRev),
                    ' discount (totalProductDisc) and sale price (totalProductSalePrice).
                    totalProductRev = totalProductRev + dtTable.Rows(i).Item("TotalRetailPrice")
                    totalProductDisc = totalProductDisc + saleDiscount
                    totalProductPayPrice = totalProductPayPrice + (dtTable.Rows(i).Item("ServiceCharge") + dtTable.Rows(i).Item("ServiceChargeVAT"))
                    totalProductDiscount = totalProductDiscount + dtTable.Rows(i).Item("ServiceChargeVAT")

                    totalProductRetailPrice = totalProductRetailPrice + salePrice
                    totalProductSale = totalProductSale + 0
                    totalProductSalePrice = totalProductSalePrice + salePrice
                    retailVoidSalePrice = retailVoidSalePrice + 0

                Else
                    classText3 = "smallRedText"
                    strGroupDate = strGroupDate & " (Voided)"
                End If
            Else
                classText3 = "smallText"
                totalProductRev = totalProductRev + dtTable.Rows(i).Item("TotalRetailPrice")
                totalProductDisc = totalProductDisc + saleDiscount
                totalProductPayPrice = totalProductPayPrice + (dtTable.Rows(i).Item("ServiceCharge") + dtTable.Rows(i).Item("ServiceChargeVAT"))
                totalProductDiscount = totalProductDiscount + dtTable.Rows(i).Item("ServiceChargeVAT")

                totalProductRetailPrice = totalProductRetailPrice + salePrice
                totalProductSale = totalProductSale + 0
                totalProductSalePrice = totalProductSalePrice + salePrice
                retailVoidSalePrice = retailVoidSalePrice + 0

            End If

            sDetails = sDetails.Append("<tr bgColor=""white"">")
            sDetails = sDetails.Append("<td align=""left"" class=""" & classText3 & """>" & strGroupDate & "</td>")

            If DisplayReceipt Then
                ' Nulls are replaced with "" in the row itself so the string concatenation below
                ' works. This changes the caller's DataTable.
                If IsDBNull(dtTable.Rows(i).Item("PayTypeName")) Then
                    dtTable.Rows(i).Item("PayTypeName") = ""
                End If
                If IsDBNull(dtTable.Rows(i).Item("PaidStaffName")) Then
                    dtTable.Rows(i).Item("PaidStaffName") = ""
                End If
                sDetails = sDetails.Append("<td align=""left"" class=""" + classText3 + """>" + dtTable.Rows(i).Item("PayTypeName") + "</td>")
                sDetails = sDetails.Append("<td align=""left"" class=""" + classText3 + """>" + dtTable.Rows(i).Item("PaidStaffName") + "</td>")
                If Not IsDBNull(dtTable.Rows(i).Item("PaidByName")) Then
                    ' Only the payer's name is HTML-encoded before it is written into the cell.
                    sDetails = sDetails.Append("<td align=""left"" class=""" + classText3 + """>" + System.Net.WebUtility.HtmlEncode(dtTable.Rows(i).Item("PaidByName")) + "</td>")
                Else
                    sDetails = sDetails.Append("<td align=""left"" class=""" & classText3 & """>" & "-" & "</td>")
                End If

                ' The table-name column appears only when one of the listed shops has ShopType 1.
                ' A null name is stored back as "".
                If ShowOtherReceiptColumn Then
                    '--- show table name ---
                    If IsDBNull(dtTable.Rows(i).Item("TableName")) Then
                        dtTable.Rows(i).Item("TableName") = ""
                    End If
                    sDetails = sDetails.Append("<td align=""left"" class=""" + classText3 + """>" + dtTable.Rows(i).Item("TableName") + "</td>")
                End If
            Else
                ' Multi-shop rows add a pay-type column next to the shop label.
                If isMultipleShop Then
                    If IsDBNull(dtTable.Rows(i).Item("PayTypeName")) Then
                        dtTable.Rows(i).Item("PayTypeName") = ""
                    End If
                    sDetails = sDetails.Append("<td align=""left"" class=""" & classText3 & """>" & dtTable.Rows(i).Item("PayTypeName") & "</td>")
                End If

                ' ---------------- Start Product Data ----------------
                totalBill = totalBill + dtTable.Rows(i).Item("TotalBill")
                ' Receipt mode has no bill-count column. Here each row's TotalBill is shown and
                ' added to the footer total.
                sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(dtTable.Rows(i).Item("TotalBill"), formatOfNumber.Rows(0).Item("QtyFormat")) & "</td>")
            End If


            ' ---- Display Product's Total Price ----
            sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(dtTable.Rows(i).Item("TotalRetailPrice"), formatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")

            ' ---- Display Product's Discount ---- 
            sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(saleDiscount, formatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")

            ' ---- Display Product's Revenue ---- 
            sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(salePrice, formatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")

            totalQty = 0
            totalPrice = 0
            compPrice = 0

            sDetails = sDetails.Append("</tr>")
        Next


        productPayPrice = 0

        ' No footer is written when there are no rows, but the closing table tag still is.
        If dtTable.Rows.Count > 0 Then
            sDetails = sDetails.Append("<tr bgColor=""#ebebeb"">")
            ' The label cell spans the columns before the amounts: 5 for receipt, pay type, staff,
            ' payer and table; 2 for shop and pay type; 4 for receipt mode without the table
            ' column; otherwise 1.
            If DisplayReceipt And ShowOtherReceiptColumn Then
                tmpColspan = 5
            ElseIf isMultipleShop Then
                tmpColspan = 2
            ElseIf ViewOption = 0 Then
                tmpColspan = 4
            Else
                tmpColspan = 1
            End If
            sDetails = sDetails.Append("<td align=""right"" colspan=""" & tmpColspan & """ class=""smallText"">" & treeNames.Rows(97).Item(langTreeStr) & "</td>")
            ' The bill total appears only outside receipt mode, matching the bill column of the
            ' rows.
            If Not DisplayReceipt Then
                sDetails = sDetails.Append("<td align=""right"" class=""smallText"">" & Format(totalBill, formatOfNumber.Rows(0).Item("QtyFormat")) & "</td>")
            End If

            sDetails = sDetails.Append("<td align=""right"" class=""smallText"">" & Format(totalProductRev, formatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
            sDetails = sDetails.Append("<td align=""right"" class=""smallText"">" & Format(totalProductDisc, formatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
            sDetails = sDetails.Append("<td align=""right"" class=""smallText"">" & Format(totalProductSalePrice, formatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")

            sDetails = sDetails.Append("</tr>")

        End If
        ' Closes the table whose opening tag the caller wrote.
        sDetails = sDetails.Append("</table>")

        totalAmount(0) = totalProductDisc

        Return sDetails.ToString

    End Function

    ''' <summary>
    ''' Renders the lines of one bill: a header row, one row per order line, a totals row, then a
    ''' line for each payment and one for the receiving staff member. It returns the rows as one
    ''' string without table tags. ShopID is accepted but not used in any query.
    ''' </summary>
    Public Function BillDetailStockOnly(ByRef ResultString As String, _
                               ByVal GrayBGColor As String, _
                               ByVal AdminBGColor As String, _
                               ByVal LangID As Integer, _
                               ByVal ShopID As Integer, _
                               ByVal TransactionID As Integer, _
                               ByVal ComputerID As Integer, _
                               ByVal LangPath As String, _
                               ByVal objCnn As MySqlConnection _
                                ) As String

        Dim SQLCmd, bgColor As String
        Dim dt As DataTable
        Dim ProductName, paidByStr As String
        Dim FormatOfNumber As DataTable
        Dim i As Integer

        Dim treeNames As DataTable = pRoMiSeLanguage.pRoMiSeLanguage.LangInfo(6, 2, -1, LangPath)
        Dim langTreeStr As String = "lang" & LangID.ToString

        FormatOfNumber = Fm.FormatParam(FormatObject, LangID, objCnn)
        SQLCmd = ""

        Dim sDetails As System.Text.StringBuilder
        Dim dtPay As DataTable
        Dim payResult, receiptHeader As String
        Dim CmdStr As String = ""
        Dim totalPrice As Double
        Dim classText3 As String
        Dim totalProductDiscount, totalQty, totalSalePrice As Double
        Dim VATTypeStr As String

        ' Both IDs must be positive to pick the bill. If either is zero, no filter is added and
        ' the lines of every transaction are listed.
        If TransactionID > 0 And ComputerID > 0 Then
            SQLCmd = SQLCmd & " AND a.TransactionID=" & TransactionID.ToString & " AND a.ComputerID=" & ComputerID.ToString
        End If

        ' Left joins keep a transaction that has no lines as one row with null line fields.
        ' Document headers are always taken in language 1, whatever LangID is.
        CmdStr = "select a.*,c.*,b.*,dt.DocumentTypeHeader,CONCAT(m.MemberFirstName, ' ', m.MemberLastName) AS MemberName, " & _
                 "CONCAT(s.StaffFirstName, ' ', s.StaffLastName) AS ReceivedBy, p.ProductCode,p.ProductName " & _
                 "from OrderTransaction a left outer join OrderDetail b ON a.TransactionID=b.TransactionID AND a.ComputerID=b.ComputerID " & _
                 "left outer join OrderDiscountDetail c ON b.OrderDetailID=c.OrderDetailID AND b.TransactionID=c.TransactionID AND b.ComputerID=c.ComputerID " & _
                 "left outer join DocumentType dt ON a.DocType=dt.DocumentTypeID AND a.ShopID=dt.ShopID AND dt.LangID=1  " & _
                 "left outer join Products p ON b.ProductID=p.ProductID " & _
                 "left outer join Staffs s ON a.PaidStaffID=s.StaffID " & _
                 "left outer join Members m ON a.MemberDiscountID=m.MemberID WHERE 0=0 " & SQLCmd

        dt = objDB.List(CmdStr, objCnn)

        classText3 = "text"
        sDetails = New System.Text.StringBuilder
        bgColor = "white"

        ' The receipt number, paid time and member name all come from the first row, since every
        ' row of one bill shares them.
        If dt.Rows.Count > 0 Then
            receiptHeader = FormatDocNumber.GetReceiptHeader(dt.Rows(0).Item("DocumentTypeHeader"), dt.Rows(0).Item("ReceiptYear"), dt.Rows(0).Item("ReceiptMonth"), dt.Rows(0).Item("ReceiptID"))
            sDetails = sDetails.Append("<tr bgColor=""" + bgColor + """><td></td><td colspan=""4"" class=""" + classText3 + """>" + receiptHeader + " : " + _
                                       DateTimeUtil.FormatDateTime(dt.Rows(0).Item("PaidTime"), "DateAndTime", LangID, objCnn) + _
                                       "</td><td colspan=""5"" align=""right"" class=""" + classText3 + """>" + dt.Rows(0).Item("MemberName") + "</td><td></td></tr>")
            sDetails = sDetails.Append("</tr>")
        End If

        totalQty = 0
        totalPrice = 0
        totalProductDiscount = 0
        totalSalePrice = 0

        For i = 0 To dt.Rows.Count - 1

            ' Order status 3 marks a line red and adds "(Voided)" to its name.
            If dt.Rows(i).Item("OrderStatusID") = 3 Then
                classText3 = "RedText"
            Else
                classText3 = "text"
            End If

            sDetails = sDetails.Append("<tr bgColor=""" & bgColor & """>")
            sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & (i + 1).ToString & ")</td>")

            If Not IsDBNull(dt.Rows(i).Item("ProductCode")) Then
                sDetails = sDetails.Append("<td align=""left"" class=""" & classText3 & """>" & dt.Rows(i).Item("ProductCode") & "</td>")
            Else
                sDetails = sDetails.Append("<td align=""left"" class=""" & classText3 & """>" & "-" & "</td>")
            End If

            If dt.Rows(i).Item("ProductSettype") < 0 Then
                ProductName = "**"
            Else
                ProductName = ""
            End If

            If dt.Rows(i).Item("OrderStatusID") = 3 Then
                ProductName = ProductName & " (Voided)"
            End If

            ' Nulls are written back as 0 so the subtraction and the sums below have numbers to
            ' work with.
            If IsDBNull(dt.Rows(i).Item("SalePrice")) Then
                dt.Rows(i).Item("SalePrice") = 0
            End If
            If IsDBNull(dt.Rows(i).Item("TotalRetailPrice")) Then
                dt.Rows(i).Item("TotalRetailPrice") = 0
            End If

            ' A set type below zero is printed indented as quantity "x" name with "**". For
            ' example, Amount 2 prints "2x" followed by the name, with the quantity in QtyFormat.
            If dt.Rows(i).Item("ProductSetType") < 0 Then
                sDetails = sDetails.Append("<td align=""left"" class=""" + classText3 + """>&nbsp;&nbsp;&nbsp;&nbsp;" + CDbl(dt.Rows(i).Item("Amount")).ToString(FormatOfNumber.Rows(0).Item("QtyFormat")) + "x" + dt.Rows(i).Item("ProductName") + "**</td>")
            ElseIf Not IsDBNull(dt.Rows(i).Item("ProductName")) Then
                sDetails = sDetails.Append("<td align=""left"" class=""" & classText3 & """>" & dt.Rows(i).Item("ProductName") + ProductName & "</td>")
            ElseIf Not IsDBNull(dt.Rows(i).Item("OtherFoodName")) Then
                sDetails = sDetails.Append("<td align=""left"" class=""" & classText3 & """>" & dt.Rows(i).Item("OtherFoodName") & "</td>")
            Else
                sDetails = sDetails.Append("<td align=""left"" class=""" & classText3 & """>" & "-" & "</td>")
            End If

            If dt.Rows(i).Item("ProductSetType") < 0 Then
                ' Set-type lines show only Price and SalePrice, leaving the quantity, amount and
                ' discount cells blank.
                sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(dt.Rows(i).Item("Price"), FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
                sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """> </td>")
                sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """> </td>")
                sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """> </td>")
                sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(dt.Rows(i).Item("SalePrice"), FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
            Else
                ' Normal lines show unit price, quantity, unit price times quantity, the discount
                ' as TotalRetailPrice minus SalePrice, and the sale price. For example, 120 retail
                ' and 100 sale shows a discount of 20.
                sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(dt.Rows(i).Item("RetailPrice"), FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
                sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(dt.Rows(i).Item("Amount"), FormatOfNumber.Rows(0).Item("QtyFormat")) & "</td>")
                sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(dt.Rows(i).Item("RetailPrice") * dt.Rows(i).Item("Amount"), FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
                sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(dt.Rows(i).Item("TotalRetailPrice") - dt.Rows(i).Item("SalePrice"), FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
                sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(dt.Rows(i).Item("SalePrice"), FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
            End If

            If dt.Rows(i).Item("VATType") = 0 Then
                VATTypeStr = "N"
            ElseIf dt.Rows(i).Item("VATType") = 1 Then
                VATTypeStr = "V"
            Else
                VATTypeStr = "E"
            End If

            sDetails = sDetails.Append("<td align=""center"" class=""" & classText3 & """>" & VATTypeStr & "</td>")
            sDetails = sDetails.Append("</tr>")

            ' Totals skip only set types below zero. Voided lines are still counted, since the
            ' order status is not tested here.
            If dt.Rows(i).Item("ProductSetType") >= 0 Then
                totalQty = totalQty + dt.Rows(i).Item("Amount")
                totalPrice = totalPrice + dt.Rows(i).Item("RetailPrice") * dt.Rows(i).Item("Amount")
                totalProductDiscount = totalProductDiscount + (dt.Rows(i).Item("TotalRetailPrice") - dt.Rows(i).Item("SalePrice"))
                totalSalePrice = totalSalePrice + dt.Rows(i).Item("SalePrice")
            End If
        Next

        classText3 = "text"

        sDetails = sDetails.Append("<tr bgColor=""" & bgColor & """>")
        sDetails = sDetails.Append("<td colspan=""4"" align=""right"" class=""" + classText3 + """>" + treeNames.Rows(97).Item(langTreeStr) + "</td>")
        sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(totalQty, FormatOfNumber.Rows(0).Item("QtyFormat")) & "</td>")
        sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(totalPrice, FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
        sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(totalProductDiscount, FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
        sDetails = sDetails.Append("<td align=""right"" class=""" & classText3 & """>" & Format(totalSalePrice, FormatOfNumber.Rows(0).Item("CurrencyFormat")) & "</td>")
        sDetails = sDetails.Append("<td></td></tr>")

        ' The filter text refers to alias a, which is OrderTransaction in the line query and
        ' PayDetail here. The same text therefore picks this bill's payments.
        dtPay = objDB.List("select * from PayDetail a left outer join PayType b ON a.PayTypeID=b.TypeID where 0=0" & SQLCmd, objCnn)
        payResult = ""

        If dtPay.Rows.Count > 0 Then
            For i = 0 To dtPay.Rows.Count - 1
                paidByStr = ""
                ' A non-blank payer name is trimmed, HTML-encoded and shown in parentheses.
                If Not IsDBNull(dtPay.Rows(i).Item("PaidByName")) AndAlso Trim(dtPay.Rows(i).Item("PaidByName")) <> "" Then
                    paidByStr = " (" & System.Net.WebUtility.HtmlEncode(Trim(dtPay.Rows(i).Item("PaidByName"))) & ")"
                End If
                ' The amount of each payment is shown only when the bill has more than one
                ' payment.
                If dtPay.Rows.Count > 1 Then
                    paidByStr = paidByStr & " " & Format(dtPay.Rows(i).Item("Amount"), FormatOfNumber.Rows(0).Item("CurrencyFormat"))
                End If
                payResult = payResult & "<tr bgColor=""" & bgColor & """>"
                payResult += "<td colspan=""9"" align=""left"" class=""" + classText3 + """>" + treeNames.Rows(113).Item(langTreeStr) + " " + dtPay.Rows(i).Item("PayType") + paidByStr + "</td>"
                payResult &= "</tr>"
            Next
        End If

        ' The received-by line is written only when the line query returned a row, since it reads
        ' the first row.
        If dt.Rows.Count > 0 Then
            payResult = payResult & "<tr bgColor=""" & bgColor & """>"
            payResult += "<td colspan=""9"" align=""left"" class=""" + classText3 + """>" + treeNames.Rows(109).Item(langTreeStr) + " " + dt.Rows(0).Item("ReceivedBy") + "</td>"
            payResult &= "</tr>"
        End If

        ' The payment lines follow the detail rows in the same string.
        Return sDetails.ToString & payResult
    End Function

    'The values of a comma separated list as the parameters @Name0,@Name1... of an IN list
    Private Function InListParams(ByVal ParamName As String, _
                                  ByVal ValueList As String, _
                                  ByVal SQLParams As List(Of MySqlParameter) _
                                  ) As String

        ' Each value becomes a parameter named from ParamName and its position, and the returned
        ' text lists the placeholders. For example, "3, 5" with "ShopID" adds @ShopID0="3" and
        ' @ShopID1="5" and returns "@ShopID0,@ShopID1". Values are trimmed but stay strings. Two
        ' calls with the same name on one list would create duplicate parameter names.
        Dim Values() As String = Split(ValueList, ",")
        Dim i As Integer

        For i = 0 To Values.Length - 1
            SQLParams.Add(New MySqlParameter("@" & ParamName & i.ToString, Trim(Values(i))))
            Values(i) = "@" & ParamName & i.ToString
        Next

        Return Join(Values, ",")

    End Function
End Class
