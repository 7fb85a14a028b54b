-- Sample catalog for the SQL Server stand-in: two databases with a few tables, indexes and rows.
CREATE DATABASE Sales
GO
USE Sales
GO
CREATE TABLE dbo.Customers (
    CustomerID int NOT NULL PRIMARY KEY,
    Name varchar(50) NOT NULL,
    City varchar(30) NULL,
    Region char(2) NULL
)
CREATE TABLE dbo.Orders (
    OrderID int NOT NULL,
    CustomerID int NOT NULL,
    OrderDate datetime NOT NULL,
    Amount money NOT NULL,
    Status varchar(10) NULL
)
CREATE NONCLUSTERED INDEX IX_Orders_OrderDate ON dbo.Orders (OrderDate)
CREATE TABLE dbo.OrderLines (
    OrderID int NOT NULL,
    LineNumber int NOT NULL,
    ProductCode varchar(20) NOT NULL,
    Quantity int NOT NULL,
    CONSTRAINT PK_OrderLines PRIMARY KEY CLUSTERED (OrderID, LineNumber)
)
CREATE TABLE dbo.Products (
    ProductCode varchar(20) NOT NULL PRIMARY KEY NONCLUSTERED,
    Description nvarchar(100) NULL,
    Price money NOT NULL
)
GO
INSERT INTO dbo.Customers (CustomerID, Name, City, Region) VALUES
    (1, 'Alder Supplies', 'Leeds', 'YK'), (2, 'Birch Retail', 'York', 'YK'), (3, 'Cedar Trading', 'Hull', 'YK')
INSERT INTO dbo.Orders VALUES (10, 1, '2013-01-05', 120.00, 'OPEN'), (11, 1, '2013-02-11', 80.50, 'SHIPPED'),
    (12, 2, '2013-02-12', 15.25, 'OPEN'), (13, 3, '2013-03-01', 990.00, 'OPEN')
INSERT INTO dbo.OrderLines VALUES (10, 1, 'BOLT-10', 100), (10, 2, 'NUT-10', 100), (11, 1, 'WASHER', 50)
INSERT INTO dbo.Products VALUES ('BOLT-10', N'Bolt, 10 mm', 0.10), ('NUT-10', N'Nut, 10 mm', 0.05)
GO
CREATE DATABASE Inventory
GO
USE Inventory
GO
CREATE TABLE dbo.Stock (
    ProductCode varchar(20) NOT NULL,
    Warehouse char(3) NOT NULL,
    OnHand int NOT NULL
)
CREATE CLUSTERED INDEX IX_Stock_ProductCode ON dbo.Stock (ProductCode)
INSERT INTO dbo.Stock VALUES ('BOLT-10', 'LDS', 5000), ('NUT-10', 'LDS', 8000)
GO
