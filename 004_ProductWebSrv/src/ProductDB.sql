-- ProductDB: the tables that Products.asmx.vb reads and writes (run in the ProductDB database).
CREATE TABLE products (
    productid int IDENTITY(1,1) PRIMARY KEY,
    productname nvarchar(32) NOT NULL,
    price money NOT NULL,
    comment nvarchar(80) NULL,
    lastupdate datetime NOT NULL,
    deleted bit NOT NULL DEFAULT 0,
    version rowversion
);

CREATE TABLE orders (
    orderid int IDENTITY(1,1) PRIMARY KEY,
    customername nvarchar(100) NOT NULL,
    zip nvarchar(10) NULL,
    address nvarchar(100) NULL,
    tel nvarchar(32) NULL,
    comment nvarchar(80) NULL,
    orderdate datetime NOT NULL,
    lastupdate datetime NOT NULL,
    deleted bit NOT NULL DEFAULT 0,
    version rowversion
);

CREATE TABLE details (
    detailid int IDENTITY(1,1) PRIMARY KEY,
    reforderid int NOT NULL,
    refproductid int NOT NULL,
    price money NOT NULL,
    num int NOT NULL,
    comment nvarchar(80) NULL,
    lastupdate datetime NOT NULL,
    deleted bit NOT NULL DEFAULT 0,
    version rowversion
);
