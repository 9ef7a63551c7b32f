-- The designer's item look-up searches by barcode.
CREATE INDEX IX_Items_Barcode ON dbo.Items (Barcode)
GO
