-- The company, its currency and country, and its users (filled by the setup wizard's company step).
CREATE TABLE dbo.Country (
    CountryCode NVARCHAR(10) NOT NULL PRIMARY KEY,
    CountryName NVARCHAR(100) NOT NULL
)
GO
CREATE TABLE dbo.Currency (
    CurrencyCode NVARCHAR(10) NOT NULL PRIMARY KEY,
    CurrencyDigits INT NOT NULL
)
GO
CREATE TABLE dbo.Company (
    CompanyId INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    CompanyName NVARCHAR(200) NOT NULL,
    CountryCode NVARCHAR(10) NOT NULL,
    CurrencyCode NVARCHAR(10) NOT NULL,
    Phone2 NVARCHAR(50) NULL,
    Mobile NVARCHAR(50) NULL
)
GO
CREATE TABLE dbo.Users (
    UserId NVARCHAR(50) NOT NULL PRIMARY KEY,
    UserName NVARCHAR(100) NOT NULL,
    PasswordHash NVARCHAR(64) NOT NULL,
    IsAdmin BIT NOT NULL
)
GO
