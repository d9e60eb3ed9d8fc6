-- ADSIShipping: delivery batches and third-party billing (setting ADSIShippingDBConnectionString).
-- Statements are separated by GO lines. Batch id BATCH01 expands to deliveries 0080000001 and 0080000002.

CREATE TABLE DeliveryBatches (BatchId VARCHAR(20) NOT NULL, DocNum VARCHAR(10) NOT NULL, PRIMARY KEY (BatchId, DocNum));
GO
CREATE TABLE ThirdPartyBilling (CustId VARCHAR(10) NOT NULL, DistChannel VARCHAR(2) NOT NULL, Division VARCHAR(2) NOT NULL, CarrierCode VARCHAR(10) NOT NULL,
    ThirdPartyBillingAcct VARCHAR(20) NOT NULL, Contact VARCHAR(40), Address1 VARCHAR(40), Address2 VARCHAR(40), Address3 VARCHAR(40),
    City VARCHAR(40), State VARCHAR(3), PostalCode VARCHAR(10), Country VARCHAR(3), Company VARCHAR(40), Phone VARCHAR(20),
    Email VARCHAR(60), Fax VARCHAR(20), IsResidential BIT NOT NULL, PRIMARY KEY (CustId, DistChannel, Division, CarrierCode));
GO
INSERT INTO DeliveryBatches VALUES ('BATCH01', '0080000001');
INSERT INTO DeliveryBatches VALUES ('BATCH01', '0080000002');
INSERT INTO ThirdPartyBilling VALUES ('0000100001', '10', '10', '0000200001', '1X2Y3Z', 'Shipping Office', '1 Billing Plaza', NULL, NULL,
    'Springfield', 'IL', '62701', 'US', 'ACME STORES INC', '217-555-0100', 'shipping@acme.example', NULL, 0);
GO
