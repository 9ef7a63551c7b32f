-- The countries the company step offers. Fresh install only: an existing database has its own.
INSERT INTO dbo.Country (CountryCode, CountryName) VALUES ('BH', 'Bahrain')
INSERT INTO dbo.Country (CountryCode, CountryName) VALUES ('KW', 'Kuwait')
INSERT INTO dbo.Country (CountryCode, CountryName) VALUES ('SA', 'Saudi Arabia')
INSERT INTO dbo.Country (CountryCode, CountryName) VALUES ('AE', 'United Arab Emirates')
INSERT INTO dbo.Country (CountryCode, CountryName) VALUES ('OM', 'Oman')
INSERT INTO dbo.Country (CountryCode, CountryName) VALUES ('QA', 'Qatar')
INSERT INTO dbo.Country (CountryCode, CountryName) VALUES ('EG', 'Egypt')
INSERT INTO dbo.Country (CountryCode, CountryName) VALUES ('SD', 'Sudan')
INSERT INTO dbo.Country (CountryCode, CountryName) VALUES ('IQ', 'Iraq')
INSERT INTO dbo.Country (CountryCode, CountryName) VALUES ('LB', 'Lebanon')
INSERT INTO dbo.Country (CountryCode, CountryName) VALUES ('SY', 'Syria')
INSERT INTO dbo.Country (CountryCode, CountryName) VALUES ('LY', 'Libya')
GO
