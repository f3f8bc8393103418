-- Rows of the tests: shop 1 (Main) and shop 2 (Bar, ShopType 1); staff role 5 sees only shop 2.
-- Stock pay types 10 (doc type 30) and 11 (doc type 31); 12 is a cash sale, 13 is deleted.
INSERT INTO ProductLevel VALUES (1,'S1','Main',0),(2,'S2','Bar',1);
INSERT INTO StaffRoleAccess VALUES (5,2);
INSERT INTO Staffs VALUES (1,'Ann','Lee'),(2,'Bob','Ray');
INSERT INTO Members VALUES (1,'Tom','Hill');
INSERT INTO Products VALUES (1,'P001','Rice'),(2,'P002','Soup'),(3,'P003',NULL),(4,'P004','Tea');
INSERT INTO TableNo VALUES (1,5,'T5');
INSERT INTO PayTypeGroup VALUES (1,1,'Other receipts'),(2,1,'Cash sales');
INSERT INTO PayType VALUES (10,'Staff meal',1,1,0,0,1,0),(11,'Spoilage',1,2,0,0,1,0),(12,'Cash',2,3,1,1,0,0),(13,'Old stock',1,4,0,0,1,1);
INSERT INTO PaymentTypeMaterialDocument VALUES (10,30),(11,31),(12,1),(13,32);
INSERT INTO DocumentType VALUES (30,1,1,0,'SM'),(31,1,1,0,'SP'),(30,2,1,0,'SM'),(1,1,1,0,'R'),(11,1,1,1,'FT');
INSERT INTO LanguageFormat VALUES (2,'0.0','0.000','0%','yyyy-MM-dd','HH:mm:ss');
INSERT INTO OrderTransaction (TransactionID,ComputerID,ShopID,TransactionStatusID,DocType,ReceiptID,ReceiptMonth,ReceiptYear,SaleDate,PaidTime,PaidStaffID,MemberDiscountID,TableID,ReceiptTotalAmount,ReceiptProductRetailPrice,ReceiptDiscount,ReceiptSalePrice,ReceiptPayPrice) VALUES
 (1,1,1,11,30,1,12,2026,'2026-12-01','2026-12-01 12:30',1,1,0,3,130,10,120,120),
 (2,1,1,11,31,2,12,2026,'2026-12-02','2026-12-02 09:05',2,0,0,4,20,0,20,20),
 (3,1,1,2,30,3,12,2026,'2026-12-02','2026-12-02 10:00',1,0,0,1,30,0,30,30),
 (4,1,2,11,30,1,12,2026,'2026-12-03','2026-12-03 20:00',1,0,1,1,50,0,50,50),
 (5,1,1,11,1,4,12,2026,'2026-12-01','2026-12-01 13:00',1,0,0,1,30,0,30,30),
 (6,1,1,11,31,5,11,2026,'2026-11-20','2026-11-20 11:00',2,0,0,1,50,0,50,50),
 (7,1,1,11,30,6,1,2025,'2025-01-02','2025-01-02 08:00',0,0,0,1,10,0,10,10);
INSERT INTO OrderDetail (OrderDetailID,TransactionID,ComputerID,ProductID,OtherFoodName,OrderStatusID,ProductSetType,VATType,Amount,Price,RetailPrice) VALUES
 (1,1,1,1,NULL,1,0,1,2,50,50),(2,1,1,2,NULL,1,0,1,1,30,30),(3,1,1,4,NULL,3,0,1,1,50,50),
 (1,2,1,3,'Old bread',1,0,0,4,5,5),(2,2,1,2,NULL,1,-1,2,1,0,0),
 (1,3,1,2,NULL,1,0,1,1,30,30),(1,4,1,1,NULL,1,0,1,1,50,50),(1,5,1,2,NULL,1,0,1,1,30,30),(1,6,1,1,NULL,1,0,1,1,50,50),
 (1,7,1,99,NULL,1,0,1,1,10,10);
INSERT INTO OrderDiscountDetail VALUES (1,1,1,100,100,90),(2,1,1,30,30,30),(3,1,1,50,50,0),(1,2,1,20,20,20),(2,2,1,0,0,0),
 (1,3,1,30,30,30),(1,4,1,50,50,50),(1,5,1,30,30,30),(1,6,1,50,50,50),(1,7,1,10,10,10);
INSERT INTO PayDetail (TransactionID,ComputerID,PayTypeID,Amount,PaidByName) VALUES
 (1,1,10,120,'Kitchen'),(2,1,11,20,NULL),(3,1,10,30,NULL),(4,1,10,50,'Bar staff <night>'),(5,1,12,30,NULL),(6,1,11,50,NULL);
INSERT INTO OrderTransactionFullTaxInvoice VALUES (1,1,11,7,12,2026);
