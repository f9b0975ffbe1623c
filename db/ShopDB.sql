-- Shop database: the tables and columns that the export jobs read and write.
CREATE TABLE PayType (TypeID INT PRIMARY KEY, DisplayName VARCHAR(100), IsSale TINYINT NOT NULL DEFAULT 1, IsVAT TINYINT NOT NULL DEFAULT 0, IsOtherReceipt TINYINT NOT NULL DEFAULT 0, IsAvailable TINYINT NOT NULL DEFAULT 1, Deleted TINYINT NOT NULL DEFAULT 0, PayTypeCode VARCHAR(50), EDCType INT NOT NULL DEFAULT 0, PayTypeOrdering INT NOT NULL DEFAULT 0);
CREATE TABLE Export_AutoExportToCenterDBLog (DataType INT NOT NULL, ShopID INT NOT NULL, LastExportDateTime DATETIME);
CREATE TABLE ErrorDetail (ErrorDateTime DATETIME, ErrorDetail TEXT);
CREATE TABLE Property (YearSetting INT NOT NULL DEFAULT 1);
CREATE TABLE ProductLevel (ProductLevelID INT PRIMARY KEY, ProductLevelCode VARCHAR(50), ProductLevelName VARCHAR(100), IsShop TINYINT NOT NULL DEFAULT 1, MasterShop INT NOT NULL DEFAULT 0, MasterShopLink INT NOT NULL DEFAULT 0, ServiceChargeType INT NOT NULL DEFAULT 0, ServiceCharge DECIMAL(18,4) NOT NULL DEFAULT 0, IsServiceChargeIncludeVAT TINYINT NOT NULL DEFAULT 0, ProductLevelOrder INT NOT NULL DEFAULT 0, Deleted TINYINT NOT NULL DEFAULT 0);
CREATE TABLE ComputerName (ComputerID INT PRIMARY KEY, RegistrationNumber VARCHAR(50));
CREATE TABLE DocumentType (DocumentTypeID INT NOT NULL, ShopID INT NOT NULL DEFAULT 0, ComputerID INT NOT NULL DEFAULT 0, LangID INT NOT NULL DEFAULT 1, DocumentTypeHeader VARCHAR(20), DocumentTypeName VARCHAR(100), MovementInStock INT NOT NULL DEFAULT 0);
CREATE TABLE TableNo (TableID INT PRIMARY KEY, TableName VARCHAR(50));
CREATE TABLE ProductGroup (ProductGroupID INT PRIMARY KEY, ProductLevelID INT NOT NULL DEFAULT 0, ProductGroupCode VARCHAR(50), ProductGroupName VARCHAR(100), ProductGroupOrdering INT NOT NULL DEFAULT 0);
CREATE TABLE ProductDept (ProductDeptID INT PRIMARY KEY, ProductGroupID INT NOT NULL, ProductDeptCode VARCHAR(50), ProductDeptName VARCHAR(100), ProductDeptOrdering INT NOT NULL DEFAULT 0);
CREATE TABLE Products (ProductID INT PRIMARY KEY, ProductCode VARCHAR(50), ProductName VARCHAR(100), ProductDeptID INT NOT NULL, ProductSet INT NOT NULL DEFAULT 0, VATType INT NOT NULL DEFAULT 1, HasServiceCharge TINYINT NOT NULL DEFAULT 1, ProductActivate TINYINT NOT NULL DEFAULT 1, Deleted TINYINT NOT NULL DEFAULT 0, ProductOrdering INT NOT NULL DEFAULT 0, UpdateDate DATETIME);
CREATE TABLE OrderTransaction (TransactionID INT NOT NULL, ComputerID INT NOT NULL, TransactionName VARCHAR(100), QueueName VARCHAR(50), ReceiptID INT NOT NULL DEFAULT 0, ReceiptYear INT NOT NULL DEFAULT 0, ReceiptMonth INT NOT NULL DEFAULT 0, DocType INT NOT NULL DEFAULT 0,
    TransactionStatusID INT NOT NULL, SaleMode INT NOT NULL DEFAULT 1, NoCustomer INT NOT NULL DEFAULT 1, TableID INT NOT NULL DEFAULT 0, ReferenceNo VARCHAR(50), SessionID INT NOT NULL DEFAULT 0, CloseComputerID INT NOT NULL, MemberDiscountID INT NOT NULL DEFAULT 0,
    IsCalculateServiceCharge TINYINT NOT NULL DEFAULT 0, VATPercent DECIMAL(18,4) NOT NULL DEFAULT 7, ServiceChargePercent DECIMAL(18,4) NOT NULL DEFAULT 0, OtherIncome DECIMAL(18,4) NOT NULL DEFAULT 0, OtherIncomeVAT DECIMAL(18,4) NOT NULL DEFAULT 0,
    ServiceCharge DECIMAL(18,4) NOT NULL DEFAULT 0, ServiceChargeVAT DECIMAL(18,4) NOT NULL DEFAULT 0, ReceiptSalePrice DECIMAL(18,4) NOT NULL DEFAULT 0, ReceiptDiscount DECIMAL(18,4) NOT NULL DEFAULT 0, ReceiptTotalAmount DECIMAL(18,4) NOT NULL DEFAULT 0,
    TransactionVAT DECIMAL(18,4) NOT NULL DEFAULT 0, TransactionVATAble DECIMAL(18,4) NOT NULL DEFAULT 0, TransactionExcludeVAT DECIMAL(18,4) NOT NULL DEFAULT 0, TransactionExemptVAT DECIMAL(18,4) NOT NULL DEFAULT 0,
    OpenTime DATETIME, PaidTime DATETIME, VoidTime DATETIME, VoidReason VARCHAR(200), SaleDate DATE NOT NULL, ShopID INT NOT NULL, PRIMARY KEY (TransactionID, ComputerID));
CREATE TABLE OrderTransactionFront LIKE OrderTransaction;
CREATE TABLE OrderDetail (TransactionID INT NOT NULL, ComputerID INT NOT NULL, OrderDetailID INT NOT NULL, ProductID INT NOT NULL DEFAULT 0, OtherFoodName VARCHAR(100), OtherProductGroupID INT NOT NULL DEFAULT 0, ProductSetType INT NOT NULL DEFAULT 0,
    SaleMode INT NOT NULL DEFAULT 1, OrderStatusID INT NOT NULL DEFAULT 1, Amount DECIMAL(18,4) NOT NULL DEFAULT 1, VATType INT NOT NULL DEFAULT 1, HasServiceCharge TINYINT NOT NULL DEFAULT 1, RetailPrice DECIMAL(18,4) NOT NULL DEFAULT 0, Price DECIMAL(18,4) NOT NULL DEFAULT 0,
    PRIMARY KEY (TransactionID, ComputerID, OrderDetailID));
CREATE TABLE OrderDetailFront LIKE OrderDetail;
CREATE TABLE OrderDiscountDetail (TransactionID INT NOT NULL, ComputerID INT NOT NULL, OrderDetailID INT NOT NULL, TotalRetailPrice DECIMAL(18,4) NOT NULL DEFAULT 0, TotalPrice DECIMAL(18,4) NOT NULL DEFAULT 0, SalePrice DECIMAL(18,4) NOT NULL DEFAULT 0);
CREATE TABLE OrderDetailPriceCalculateTemp (TransactionID INT NOT NULL, ComputerID INT NOT NULL, OrderID INT NOT NULL, FoodRetailPrice DECIMAL(18,4) NOT NULL DEFAULT 0, FoodTotalPrice DECIMAL(18,4) NOT NULL DEFAULT 0, CalculatePrice DECIMAL(18,4) NOT NULL DEFAULT 0);
CREATE TABLE OrderSpaProductSetLinkDetail (TransactionID INT NOT NULL, ComputerID INT NOT NULL, OrderDetailID INT NOT NULL, OrderLinkID INT NOT NULL);
CREATE TABLE OrderProductSetLinkDetailFront LIKE OrderSpaProductSetLinkDetail;
CREATE TABLE OrderPromotionDiscountDetail (TransactionID INT NOT NULL, ComputerID INT NOT NULL, OrderDetailID INT NOT NULL, TypeID INT NOT NULL DEFAULT 0, PriceGroupID INT NOT NULL DEFAULT 0, DiscountPrice DECIMAL(18,4) NOT NULL DEFAULT 0);
CREATE TABLE OrderPromotionDiscountDetailFront LIKE OrderPromotionDiscountDetail;
CREATE TABLE SCDDiscount_OrderDetail (TransactionID INT NOT NULL, ComputerID INT NOT NULL, OrderDetailID INT NOT NULL, PriceGroupID INT NOT NULL DEFAULT 0, VATType INT NOT NULL DEFAULT 1, DiscountPriceVAT DECIMAL(18,4) NOT NULL DEFAULT 0);
CREATE TABLE PayDetail (TransactionID INT NOT NULL, ComputerID INT NOT NULL, PayDetailID INT NOT NULL, PayTypeID INT NOT NULL, Amount DECIMAL(18,4) NOT NULL DEFAULT 0, PaymentVAT DECIMAL(18,4) NOT NULL DEFAULT 0, IsCalculateVAT TINYINT NOT NULL DEFAULT 1,
    SmartCardType INT NOT NULL DEFAULT 0, CreditCardType INT NOT NULL DEFAULT 0, CreditCardNo VARCHAR(50), BankName INT NOT NULL DEFAULT 0, PaidByName VARCHAR(100));
CREATE TABLE PayDetailFront LIKE PayDetail;
CREATE TABLE Export_Sale_Setting (NoDecimalDigitForCalculateVAT INT NOT NULL DEFAULT 2, ConvertToOriginalPayTypeID TINYINT NOT NULL DEFAULT 0);
INSERT INTO Export_Sale_Setting VALUES (2, 0);
CREATE TABLE Export_Sale_ShopConfigSetting (ProductLevelID INT NOT NULL, PriceIncludeServiceCharge INT NOT NULL DEFAULT 0, ServiceChargePercent DECIMAL(18,4) NOT NULL DEFAULT 0, ProductDeptNotIncludeServiceCharge VARCHAR(200));
CREATE TABLE ReportSummaryForReCreateSummary (ReCreateKey VARCHAR(50) NOT NULL, ReportTypeID INT NOT NULL, ShopID INT NOT NULL, SaleDate DATE NOT NULL);
CREATE TABLE Export_Sale_OrderTransaction (TransactionID INT NOT NULL, ComputerID INT NOT NULL, OpenTime DATETIME, PaidTime DATETIME, ReceiptNo VARCHAR(50), TransactionName VARCHAR(100), QueueName VARCHAR(50), TransactionStatusID INT, SaleMode INT, NoCustomer INT, TableID INT, TableName VARCHAR(50), ReferenceNo VARCHAR(50),
    CloseComputerID INT, VATPercent DECIMAL(18,4), ServiceChargePercent DECIMAL(18,4), ComputerRegisterNumber VARCHAR(50), TotalRetailPrice DECIMAL(18,4), TotalRetailPriceBeforeVAT DECIMAL(18,4), TotalRetailPriceVAT DECIMAL(18,4), DiscountPrice DECIMAL(18,4), DiscountPriceBeforeVAT DECIMAL(18,4), DiscountPriceVAT DECIMAL(18,4),
    OtherIncome DECIMAL(18,4), OtherIncomeBeforeVAT DECIMAL(18,4), OtherIncomeVAT DECIMAL(18,4), ServiceCharge DECIMAL(18,4), ServiceChargeBeforeVAT DECIMAL(18,4), ServiceChargeVAT DECIMAL(18,4), ReceiptSalePrice DECIMAL(18,4), ReceiptSalePriceBeforeVAT DECIMAL(18,4), ReceiptSalePriceVAT DECIMAL(18,4),
    TotalAmount DECIMAL(18,4), TransactionVAT DECIMAL(18,4), TransactionVATAble DECIMAL(18,4), SaleDate DATE, ShopID INT, UpdateDate DATETIME, TransactionExemptVAT DECIMAL(18,4), TotalRetailPriceSCDExemptVAT DECIMAL(18,4), DiscountPriceSCDExemptVAT DECIMAL(18,4));
CREATE TABLE Export_Sale_OrderDetail (TransactionID INT NOT NULL, ComputerID INT NOT NULL, OrderDetailID INT NOT NULL, ProductID INT, ProductCode VARCHAR(50), ProductName VARCHAR(100), ProductSetType INT, SaleMode INT, OrderStatusID INT, Amount DECIMAL(18,4), PricePerUnit DECIMAL(18,4), VATType INT, HasServiceCharge TINYINT,
    TotalRetailPrice DECIMAL(18,4), TotalRetailPriceBeforeVAT DECIMAL(18,4), TotalRetailPriceVAT DECIMAL(18,4), DiscountPrice DECIMAL(18,4), DiscountPriceBeforeVAT DECIMAL(18,4), DiscountPriceVAT DECIMAL(18,4), ServiceCharge DECIMAL(18,4), ServiceChargeBeforeVAT DECIMAL(18,4), ServiceChargeVAT DECIMAL(18,4),
    SalePrice DECIMAL(18,4), SalePriceBeforeVAT DECIMAL(18,4), SalePriceVAT DECIMAL(18,4), ParentOrderDetailID INT, SaleDate DATE, ShopID INT, TotalRetailPriceSCDExemptVAT DECIMAL(18,4), DiscountPriceSCDExemptVAT DECIMAL(18,4), SalePriceSCDExemptVAT DECIMAL(18,4));
CREATE TABLE Export_Sale_OrderLinkDetail LIKE Export_Sale_OrderDetail;
CREATE TABLE Export_Sale_OrderPromotionDiscountDetail (TransactionID INT NOT NULL, ComputerID INT NOT NULL, OrderDetailID INT NOT NULL, TypeID INT, PriceGroupID INT, DiscountPrice DECIMAL(18,4), DiscountPriceBeforeVAT DECIMAL(18,4), DiscountPriceVAT DECIMAL(18,4), SaleDate DATE, ShopID INT, DiscountPriceSCDExemptVAT DECIMAL(18,4));
CREATE TABLE Export_Sale_OrderPromotionDiscountLinkDetail LIKE Export_Sale_OrderPromotionDiscountDetail;
CREATE TABLE Export_Sale_PaymentDetail (TransactionID INT NOT NULL, ComputerID INT NOT NULL, PayDetailID INT NOT NULL, PayTypeID INT, PayPrice DECIMAL(18,4), PayPriceBeforeVAT DECIMAL(18,4), PayPriceVAT DECIMAL(18,4), CreditCardType INT, CreditCardNo VARCHAR(50), PaymentNote VARCHAR(200), SaleDate DATE, ShopID INT);
CREATE TABLE Export_Sale_PaymentByOrderDetail (TransactionID INT NOT NULL, ComputerID INT NOT NULL, OrderDetailID INT NOT NULL, PayDetailID INT NOT NULL, ProductID INT, ProductName VARCHAR(100), ProductSetType INT, PayTypeID INT, PayPrice DECIMAL(18,4), PayPriceBeforeVAT DECIMAL(18,4), PayPriceVAT DECIMAL(18,4), CreditCardType INT, CreditCardNo VARCHAR(50), PaymentNote VARCHAR(200), SaleDate DATE, ShopID INT);
CREATE TABLE MemberGroup (MemberGroupID INT PRIMARY KEY, MemberGroupCode VARCHAR(50), MemberGroupName VARCHAR(100));
CREATE TABLE Members (MemberID INT PRIMARY KEY, MemberCode VARCHAR(50), MemberFirstName VARCHAR(100), MemberLastName VARCHAR(100), MemberGroupID INT NOT NULL DEFAULT 0, MemberGender INT, MemberAddress1 VARCHAR(200), MemberAddress2 VARCHAR(200), MemberCity VARCHAR(100),
    MemberProvince INT, MemberZipCode VARCHAR(20), MemberTelephone VARCHAR(50), MemberMobile VARCHAR(50), MemberFax VARCHAR(50), MemberEmail VARCHAR(100), MemberBirthDay DATE, MemberExpiration DATE, MemberIDNumber VARCHAR(50), InsertAtProductLevelID INT NOT NULL DEFAULT 0, InputDate DATETIME, UpdateDate DATETIME);
CREATE TABLE PromotionPriceGroup (PriceGroupID INT PRIMARY KEY, PromotionCode VARCHAR(50), PromotionPriceName VARCHAR(100));
CREATE TABLE CreditCardType (CCTypeID INT PRIMARY KEY, CreditCardType VARCHAR(50));
CREATE TABLE BankName (BankNameID INT PRIMARY KEY, BankName VARCHAR(100));
CREATE TABLE SessionEndDayDetail (ProductLevelID INT NOT NULL, SessionDate DATE NOT NULL, IsEndDay TINYINT NOT NULL DEFAULT 0);
CREATE TABLE Export_Sale_AutoExportToCenterDBLog (ProductLevelID INT NOT NULL, SaleDate DATE NOT NULL, ExportDateTime DATETIME);
CREATE TABLE VoucherDetail (VoucherTypeID INT PRIMARY KEY, VoucherHeader VARCHAR(50), VoucherTypeName VARCHAR(100));
CREATE TABLE PayByVoucher (TransactionID INT NOT NULL, ComputerID INT NOT NULL, VoucherTypeID INT NOT NULL, CouponVoucherNo VARCHAR(50), ReferenceNo VARCHAR(50), TypeID INT NOT NULL DEFAULT 0, UsedAmount DECIMAL(18,4) NOT NULL DEFAULT 0, PriceGroupID INT NOT NULL DEFAULT 0);
CREATE TABLE PayByVoucherFront LIKE PayByVoucher;
CREATE TABLE Vendors (VendorID INT PRIMARY KEY, VendorCode VARCHAR(50), VendorName VARCHAR(100));
CREATE TABLE TermOfPayment (TermOfPaymentID INT NOT NULL, LangID INT NOT NULL DEFAULT 1, TermHeader VARCHAR(100));
CREATE TABLE MaterialGroup (MaterialGroupID INT PRIMARY KEY, MaterialGroupCode VARCHAR(50), MaterialGroupName VARCHAR(100));
CREATE TABLE MaterialDept (MaterialDeptID INT PRIMARY KEY, MaterialGroupID INT NOT NULL, MaterialDeptCode VARCHAR(50), MaterialDeptName VARCHAR(100));
CREATE TABLE Materials (MaterialID INT PRIMARY KEY, MaterialCode VARCHAR(50), MaterialName VARCHAR(100), MaterialDeptID INT NOT NULL, MaterialTaxType INT NOT NULL DEFAULT 1, UnitSmallID INT NOT NULL DEFAULT 0, Deleted TINYINT NOT NULL DEFAULT 0, UpdateDate DATETIME);
CREATE TABLE UnitLarge (UnitLargeID INT PRIMARY KEY, UnitLargeName VARCHAR(50));
CREATE TABLE UnitSmall (UnitSmallID INT PRIMARY KEY, UnitSmallName VARCHAR(50));
CREATE TABLE UnitRatio (UnitLargeID INT NOT NULL, UnitSmallID INT NOT NULL, UnitLargeRatio DECIMAL(18,4) NOT NULL DEFAULT 1, UnitSmallRatio DECIMAL(18,4) NOT NULL DEFAULT 1, Deleted TINYINT NOT NULL DEFAULT 0);
CREATE TABLE Document (DocumentID INT NOT NULL, ShopID INT NOT NULL, ProductLevelID INT NOT NULL, DocumentTypeID INT NOT NULL, DocumentYear INT, DocumentMonth INT, DocumentNumber INT NOT NULL DEFAULT 0, DocumentDate DATE NOT NULL, DocumentStatus INT NOT NULL DEFAULT 2, ReceiveBy INT NOT NULL DEFAULT 0,
    FromInvID INT NOT NULL DEFAULT 0, ToInvID INT NOT NULL DEFAULT 0, InvoiceRef VARCHAR(50), Remark VARCHAR(200), TermOfPayment INT NOT NULL DEFAULT 0, DueDate DATETIME, DocumentIDRef INT NOT NULL DEFAULT 0, DocIDRefShopID INT NOT NULL DEFAULT 0, VendorID INT NOT NULL DEFAULT 0,
    VATPercent DECIMAL(18,4) NOT NULL DEFAULT 0, InsertDate DATETIME, ApproveDate DATETIME, CancelDate DATETIME, UpdateDate DATETIME, PRIMARY KEY (DocumentID, ShopID));
CREATE TABLE DocDetail (DocDetailID INT NOT NULL, DocumentID INT NOT NULL, ShopID INT NOT NULL, ProductID INT NOT NULL, ProductAmount DECIMAL(18,4) NOT NULL DEFAULT 0, ProductPricePerUnit DECIMAL(18,4) NOT NULL DEFAULT 0, ProductTaxType INT NOT NULL DEFAULT 1,
    ProductDiscount DECIMAL(18,4) NOT NULL DEFAULT 0, ProductDiscountAmount DECIMAL(18,4) NOT NULL DEFAULT 0, ProductTax DECIMAL(18,4) NOT NULL DEFAULT 0, ProductNetPrice DECIMAL(18,4) NOT NULL DEFAULT 0, UnitSmallAmount DECIMAL(18,4) NOT NULL DEFAULT 0, UnitID INT NOT NULL DEFAULT 0, ProductUnit INT NOT NULL DEFAULT 0,
    ExtraValue1 INT NOT NULL DEFAULT 0, ExtraValue2 INT NOT NULL DEFAULT 0, ExtraValue3 INT NOT NULL DEFAULT 0, ExtraValue4 INT NOT NULL DEFAULT 0, ExtraValue5 INT NOT NULL DEFAULT 0, ExtraText1 VARCHAR(100), ExtraText2 VARCHAR(100), ExtraText3 VARCHAR(100), ExtraText4 VARCHAR(100), ExtraText5 VARCHAR(100));
CREATE TABLE Provinces (ProvinceID INT NOT NULL, LangID INT NOT NULL, ProvinceName VARCHAR(100));
CREATE TABLE RewardPointType (PointTypeID INT PRIMARY KEY, Description VARCHAR(100));
CREATE TABLE RewardPointSummary (MemberID INT PRIMARY KEY, TotalPoint DECIMAL(18,4) NOT NULL DEFAULT 0, UpdateDate DATETIME);
CREATE TABLE RewardPointHistory (HistoryID INT NOT NULL, HistoryComputerID INT NOT NULL, MemberID INT NOT NULL, PointDate DATETIME, TotalPoint DECIMAL(18,4) NOT NULL DEFAULT 0, ShopID INT NOT NULL, TransactionID INT NOT NULL DEFAULT 0, ComputerID INT NOT NULL DEFAULT 0,
    ReceiptNumber VARCHAR(50), PointType INT NOT NULL DEFAULT 0, Reason VARCHAR(200), InsertAtHQDateTime DATETIME);
CREATE TABLE RedeemPointSetting (RedeemID INT PRIMARY KEY, RedeemName VARCHAR(100), RedeemTypeID INT NOT NULL DEFAULT 1);
CREATE TABLE RedeemPointOrderTransaction (TransactionID INT NOT NULL, ComputerID INT NOT NULL, ReceiptID INT NOT NULL DEFAULT 0, ReceiptYear INT NOT NULL DEFAULT 0, ReceiptMonth INT NOT NULL DEFAULT 0, DocType INT NOT NULL DEFAULT 0, TransactionStatusID INT NOT NULL DEFAULT 2, SessionID INT NOT NULL DEFAULT 0,
    TotalRedeemPoint DECIMAL(18,4) NOT NULL DEFAULT 0, AfterRedeemPoint DECIMAL(18,4) NOT NULL DEFAULT 0, IsForPayment TINYINT NOT NULL DEFAULT 0, PaymentAmount DECIMAL(18,4) NOT NULL DEFAULT 0, PayForTransactionID INT NOT NULL DEFAULT 0, PayForComputerID INT NOT NULL DEFAULT 0,
    RedeemNote VARCHAR(200), RedeemDate DATE NOT NULL, RedeemDateTime DATETIME, VoidDateTime DATETIME, VoidReason VARCHAR(200), ShopID INT NOT NULL, MemberID INT NOT NULL);
CREATE TABLE RedeemPointOrderDetail (TransactionID INT NOT NULL, ComputerID INT NOT NULL, OrderDetailID INT NOT NULL, RedeemID INT NOT NULL, ProductID INT NOT NULL DEFAULT 0, IsCreateVoucherCoupon TINYINT NOT NULL DEFAULT 0, VoucherTypeID INT NOT NULL DEFAULT 0, CreateVoucherNo VARCHAR(50),
    Amount DECIMAL(18,4) NOT NULL DEFAULT 1, PointPerUnit DECIMAL(18,4) NOT NULL DEFAULT 0, PointPerPaymentAmount DECIMAL(18,4) NOT NULL DEFAULT 0, TotalPoint DECIMAL(18,4) NOT NULL DEFAULT 0, PaymentAmount DECIMAL(18,4) NOT NULL DEFAULT 0);
CREATE TABLE SaleMode (SaleModeID INT PRIMARY KEY, SaleModeName VARCHAR(100), Deleted TINYINT NOT NULL DEFAULT 0);
CREATE TABLE ProductPrice (ProductPriceID INT PRIMARY KEY, ProductID INT NOT NULL, SaleMode INT NOT NULL DEFAULT 1, ProductPrice DECIMAL(18,4) NOT NULL DEFAULT 0, FromDate DATE NOT NULL, ToDate DATE NOT NULL);
