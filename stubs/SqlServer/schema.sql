-- Stand-in for SQL Server, speaking TDS on loopback over SQLite: schema of the FenbeNex database.
-- Plain SQLite DDL, run once when data/FenbeNex.db is missing. Column types are written as SQL
-- Server types because the stand-in types its result columns from them; text columns compare
-- without case (COLLATE NOCASE), as under SQL Server's default collation.

-- Files the updaters download: BuildSqlString, GetAttachment and the client-renew queries.
CREATE TABLE wsProductUpdater (
    itemcode    nvarchar(100) COLLATE NOCASE,
    fileversion datetime,
    targetdir   nvarchar(255) COLLATE NOCASE,
    register    int,
    filetype    nvarchar(1)   COLLATE NOCASE,
    Contract    nvarchar(20)  COLLATE NOCASE,
    release     nvarchar(10)  COLLATE NOCASE,
    attachment  image
);

-- Read by GetLicenseType; ships empty and nothing fills it.
CREATE TABLE FenbenexLicense (
    ItemCode    nvarchar(50)  COLLATE NOCASE,
    LicenseType int
);

-- Update history; FDate is text because the code filters on FDate = 'Update'.
CREATE TABLE wsHistUpdater (
    Contract nvarchar(20)  COLLATE NOCASE,
    FName    nvarchar(255) COLLATE NOCASE,
    FSize    nvarchar(50)  COLLATE NOCASE,
    FStatus  nvarchar(50)  COLLATE NOCASE,
    FDate    nvarchar(50)  COLLATE NOCASE,
    FDesc    nvarchar(255) COLLATE NOCASE,
    FVersion nvarchar(50)  COLLATE NOCASE,
    FDone    bit
);

-- Silent-update switch: a row Contract = 'AUTO', Version NULL, Selected 1 enables silent updates.
CREATE TABLE wsCompaniesUpdater (
    Contract  nvarchar(20)  COLLATE NOCASE,
    Version   nvarchar(20)  COLLATE NOCASE,
    CompanyDB nvarchar(128) COLLATE NOCASE,
    Selected  bit
);
