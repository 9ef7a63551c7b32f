-- What the barcode label designer reads and writes: its templates and the ERP items it prints.
CREATE TABLE dbo.LabelTemplates (
    CompanyCode NVARCHAR(20) NOT NULL,
    TemplateCode NVARCHAR(50) NOT NULL,
    TemplateNameEn NVARCHAR(200) NULL,
    TemplateNameAr NVARCHAR(200) NULL,
    PrinterMode INT NOT NULL,
    TemplateXml NVARCHAR(MAX) NOT NULL,
    UpdatedAt DATETIME NULL,
    PRIMARY KEY (CompanyCode, TemplateCode)
)
GO
CREATE TABLE dbo.Items (
    CompanyCode NVARCHAR(20) NOT NULL,
    ItemCode NVARCHAR(50) NOT NULL,
    Barcode NVARCHAR(50) NULL,
    ProductName NVARCHAR(200) NULL,
    ProductNameAr NVARCHAR(200) NULL,
    Price DECIMAL(18, 3) NULL,
    Currency NVARCHAR(10) NULL,
    CompanyName NVARCHAR(200) NULL,
    Quantity DECIMAL(18, 3) NULL,
    Weight DECIMAL(18, 3) NULL,
    BatchNo NVARCHAR(50) NULL,
    ProDate DATETIME NULL,
    ExpDate DATETIME NULL,
    PRIMARY KEY (CompanyCode, ItemCode)
)
GO
