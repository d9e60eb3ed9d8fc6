-- RFIDLive: the station's products, label templates, carriers, shipping counts, tag status and
-- SAP post/reply log (setting DBConnectionString). Statements are separated by GO lines.
-- Seeded products (GTIN-14, product id; the SAP stand-in's deliveries carry their EAN-13s): 00614141123452 100001, 00614141000012 100002,
-- 00614141000029 100003, 00614141000036 100004. BU partner 0000100001 (ship-to of the deliveries), and
-- 0000100002 (delivery 0080000003), whose orders load in a fixed order.

CREATE TABLE Products (GTIN14 VARCHAR(14) NOT NULL PRIMARY KEY, ProductId VARCHAR(18) NOT NULL, Description VARCHAR(40) NOT NULL,
    InvertLabel BIT NOT NULL, MaxPerPallet INT NOT NULL, RFIDEnabled BIT NOT NULL, IsAKit BIT NOT NULL, CasePackQty INT NOT NULL);
GO
CREATE TABLE Shippers (CustNum VARCHAR(10) NOT NULL PRIMARY KEY, Shipper VARCHAR(40) NOT NULL);
GO
CREATE TABLE BUPartners (BUPartner VARCHAR(10) NOT NULL PRIMARY KEY, ForceLoadInOrder BIT NOT NULL);
GO
CREATE TABLE DeclaredValues (BUPartner VARCHAR(10) NOT NULL, ProductId VARCHAR(18) NOT NULL, DeclaredValue INT NOT NULL,
    PRIMARY KEY (BUPartner, ProductId));
GO
CREATE TABLE ShippingLabelTemplates (BUPartner VARCHAR(10) NOT NULL PRIMARY KEY, Description VARCHAR(80), LabelTemplate VARCHAR(8000) NOT NULL);
GO
CREATE TABLE PackingLabelTemplates (BUPartner VARCHAR(10) NOT NULL PRIMARY KEY, LabelTemplate VARCHAR(8000) NOT NULL);
GO
CREATE TABLE Carriers (VendorNumber VARCHAR(10) NOT NULL PRIMARY KEY, SCS VARCHAR(40) NOT NULL, DocumentFormatSymbol VARCHAR(40) NOT NULL,
    UCC128Enabled BIT NOT NULL, PrintSpeed VARCHAR(4) NOT NULL, PrintDarkness VARCHAR(4) NOT NULL);
GO
CREATE TABLE Countries (CountryAbbr VARCHAR(3) NOT NULL PRIMARY KEY, Symbol VARCHAR(40) NOT NULL);
GO
CREATE TABLE SalesDivisions (Code VARCHAR(4) NOT NULL PRIMARY KEY, SalesDiv VARCHAR(40) NOT NULL);
GO
CREATE TABLE ShippingStatus (LineNum INT NOT NULL PRIMARY KEY, LastShippedPkgNum INT NOT NULL, TimeStamp DATETIME NOT NULL);
GO
CREATE TABLE TagStatus (EPC VARCHAR(100) NOT NULL PRIMARY KEY, GTIN14 VARCHAR(14) NOT NULL, ReaderId VARCHAR(40), PalletId VARCHAR(40), TimeStamp DATETIME NOT NULL);
GO
CREATE TABLE TagActivity (EPC VARCHAR(100) NOT NULL, GTIN14 VARCHAR(14) NOT NULL, SensorId VARCHAR(40), ReaderId VARCHAR(40), Status VARCHAR(60), TimeStamp DATETIME NOT NULL);
GO
CREATE TABLE Pallets (PalletId VARCHAR(40) NOT NULL PRIMARY KEY, TagId VARCHAR(100));
GO
CREATE TABLE SAPLog (SensorId VARCHAR(40), ReaderId VARCHAR(40), ObsId VARCHAR(60) NOT NULL, PostTime DATETIME, ReplyTime DATETIME,
    Status VARCHAR(60), StatusCode INT, MessageNum INT, ExtCmd VARCHAR(60));
GO
CREATE TABLE ShippingResults (TimeStamp DATETIME NOT NULL, DocNum VARCHAR(10) NOT NULL, BUPartner VARCHAR(10), PkgNum INT, MSN VARCHAR(20), TrackingNum VARCHAR(40));
GO
CREATE TABLE MixHist (GTIN14 VARCHAR(14) NOT NULL, Indicator VARCHAR(20) NOT NULL, ScanTime DATETIME NOT NULL, SerialNum VARCHAR(20),
    ScanEnd VARCHAR(20), StackQty INT, MixedLine INT);
GO
CREATE PROCEDURE sp_GetProductsList AS
SELECT GTIN14, ProductId, Description, InvertLabel, MaxPerPallet, RFIDEnabled, IsAKit, CasePackQty FROM Products ORDER BY GTIN14
GO
CREATE PROCEDURE sp_GetShippingLabelTemplateList AS
SELECT BUPartner, Description FROM ShippingLabelTemplates ORDER BY BUPartner
GO
CREATE PROCEDURE sp_LookupDeclaredValue @BUPartner VARCHAR(10), @ProductID VARCHAR(18) AS
SELECT DeclaredValue FROM DeclaredValues WHERE BUPartner = @BUPartner AND ProductId = @ProductID
GO
INSERT INTO Products VALUES ('00614141123452', '100001', 'Stroller, city', 0, 40, 1, 0, 1);
INSERT INTO Products VALUES ('00614141000012', '100002', 'Car seat, infant', 0, 48, 1, 0, 1);
INSERT INTO Products VALUES ('00614141000029', '100003', 'High chair', 1, 30, 1, 0, 2);
INSERT INTO Products VALUES ('00614141000036', '100004', 'Play yard, kit', 0, 24, 1, 1, 1);
INSERT INTO Shippers VALUES ('0000100001', 'ACME STORES');
INSERT INTO BUPartners VALUES ('0000100001', 0);
INSERT INTO DeclaredValues VALUES ('0000100001', '100001', 180);
INSERT INTO DeclaredValues VALUES ('0000100001', '100002', 120);
INSERT INTO DeclaredValues VALUES ('0000100001', '100003', 95);
INSERT INTO DeclaredValues VALUES ('0000100001', '100004', 150);
INSERT INTO ShippingLabelTemplates VALUES ('0000100001', 'Standard carton label',
'^XA^LH0,0^CF0N,28,28^FT280,47^FD[[Delivery.ShipTo.Name]]^FS^FT280,81^FD[[Delivery.ShipTo.Address]]^FS^FT280,115^FD[[Delivery.ShipTo.City]], [[Delivery.ShipTo.State]] [[Delivery.ShipTo.Zip]]^FS^FT150,375^FD[[Delivery.Carrier.Name]]^FS^FT150,425^FD[[DocNum]]^FS^FT150,475^FD[[DelItem.LoadNumber]]^FS^FT57,565^FD[[Delivery.ShipTo.DC]]^FS^FT199,565^FD[[Delivery.Type]]^FS^FT353,565^FD[[DelItem.Dept]]^FS^FT503,565^FD[[DelItem.CPO]]^FS^FT150,625^FD[[DelItem.SKU]]^FS^FT150,735^FD[[DelItem.ProductId]]^FS^FT50,785^FD[[DelItem.Description]]^FS^FT150,835^FD[[DelItem.PO]]^FS^FT150,885^BUN,60^FD[[DelItem.UPC]]^FS^FT100,980^BCN,120,N^FD[[SSCC96.GS1128BarcodeText]]^FS^FT610,990^FD[[CartonNumber]]^FS^XZ');
INSERT INTO ShippingLabelTemplates VALUES ('S2S', 'Site-to-store carton label',
'^XA^LH0,0^CF0N,28,28^FT40,60^FDSITE TO STORE^FS^FT40,110^FD[[Delivery.ShipTo.Name]]^FS^FT40,150^FD[[Delivery.ShipTo.City]], [[Delivery.ShipTo.State]] [[Delivery.ShipTo.Zip]]^FS^FT40,200^FD[[DocNum]] [[DelItem.PO]]^FS^FT40,250^FD[[DelItem.ProductId]] [[DelItem.Description]]^FS^FT100,400^BCN,120,N^FD[[SSCC96.GS1128BarcodeText]]^FS^FT610,450^FD[[CartonNumber]]^FS^XZ');
INSERT INTO PackingLabelTemplates VALUES ('0000100001',
'^XA^LL1800^LS0^FT40,100^A0N,30,28^FH\^FDS  [[SOLDTO.NAME]]^FS^FT40,140^A0N,30,28^FH\^FDO  [[SOLDTO.ADDRESS]]^FS^FT40,180^A0N,30,28^FH\^FDL  [[SOLDTO.CITYSTATEZIP]]^FS^FT40,260^A0N,30,28^FH\^FDS  [[SHIPTO.NAME]]^FS^FT40,300^A0N,30,28^FH\^FDH  [[SHIPTO.ADDRESS]]^FS^FT40,340^A0N,30,28^FH\^FDI  [[SHIPTO.CITYSTATEZIP]]^FS^FT40,600^A0N,30,28^FH\^FDP.O. #  [[PONUM]]    ORDER #  [[ORDERNUM]]^FS^FT40,640^A0N,30,28^FH\^FDPickList #  [[PICKLISTNUM]]  Ship Date:  [[SHIPDATE]]^FS^FT40,720^A0N,30,28^FH\^FD[[QUANTITY]]       [[MODELNUM]]             [[DESCRIPTION]]^FS^XZ');
INSERT INTO Shippers VALUES ('0000100002', 'BAYSIDE BABY');
INSERT INTO BUPartners VALUES ('0000100002', 1);
INSERT INTO DeclaredValues VALUES ('0000100002', '100002', 120);
INSERT INTO DeclaredValues VALUES ('0000100002', '100003', 95);
INSERT INTO ShippingLabelTemplates SELECT '0000100002', Description, LabelTemplate FROM ShippingLabelTemplates WHERE BUPartner = '0000100001';
INSERT INTO PackingLabelTemplates SELECT '0000100002', LabelTemplate FROM PackingLabelTemplates WHERE BUPartner = '0000100001';
INSERT INTO Carriers VALUES ('0000200001', 'TANDATA_UPS.UPS.GND', 'UPS_MAXICODE_LABEL', 1, '4', '15');
INSERT INTO Carriers VALUES ('0000200002', 'TANDATA_FEDEXFSMS.FEDEX.GND', 'FEDEX_GROUND_LABEL', 1, '4', '15');
INSERT INTO Countries VALUES ('US', 'UNITED_STATES');
INSERT INTO Countries VALUES ('CA', 'CANADA');
INSERT INTO SalesDivisions VALUES ('10', 'JUVENILE');
GO
