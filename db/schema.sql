-- The database that the jobs need, in its plainest form (T-SQL; the SQL Server stand-in loads it
-- into each new database). Tables and columns are those the code uses; parts add theirs below.

CREATE TABLE formatosdelta (
    formato nvarchar(100) NOT NULL PRIMARY KEY,
    codigo nvarchar(max) NULL,
    referencias nvarchar(max) NULL,
    csharp nvarchar(10) NULL,
    usufecha datetime NULL,
    usuhora nvarchar(20) NULL,
    descrip nvarchar(255) NULL
)
GO

-- 001_My: sales, sale lines and stock movements get Guids.
CREATE TABLE ventas (
    venta int NULL,
    guid nvarchar(50) NULL
)
GO

CREATE TABLE partvta (
    id_salida int NULL,
    puid nvarchar(50) NULL
)
GO

CREATE TABLE movsinv (
    consec int NULL,
    guid nvarchar(50) NULL
)
GO
