-- The packages that ran on this database (see UpgradePackageRunner).
CREATE TABLE dbo.SetupPackageHistory (
    PackageVersion NVARCHAR(50) NOT NULL PRIMARY KEY,
    PackageKind NVARCHAR(20) NOT NULL,
    AppliedOn DATETIME NOT NULL
)
GO
