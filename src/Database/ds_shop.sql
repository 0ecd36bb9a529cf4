-- ds_shop: the shop tables and columns that SyncOrders reads or writes, as T-SQL for SQL Server.
-- Also loaded by the SQL Server stand-in (stubs/SqlServer) used for development and tests, which
-- skips the CREATE FUNCTION batches and supplies dbo.fn_find and dbo.fn_split itself.
-- Sys_log_All is not here: ModuleMain.Set_log_sale creates it on first use.

CREATE TABLE [Orders] (
    [OrderID] [int] IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [CustomerID] [int] NULL,
    [EmployeeID] [int] NULL,
    [OrderDate] [datetime] NULL,
    [Final] [nvarchar](50) NULL,
    [Status] [nvarchar](50) NULL,
    [FacturaID] [int] NULL,
    [AlbaranID] [int] NULL,
    [RequiredDate] [datetime] NULL,
    [ShipName] [nvarchar](100) NULL,
    [ShipAddress] [nvarchar](255) NULL,
    [Remark] [ntext] NULL,
    [SubTotal] [money] NULL,
    [ValueAddTax] [money] NULL,
    [Receivd] [money] NULL,
    [PayMode] [nvarchar](50) NULL,
    [Cash] [money] NULL,
    [VISA] [money] NULL,
    [PayOthers] [money] NULL,
    [TaxInclude] [bit] NULL,
    [Profits] [money] NULL,
    [TaxC] [float] NULL,
    [PriceBase] [money] NULL,
    [PriceIncTax] [money] NULL,
    [AttachTax] [money] NULL,
    [ShipPostalCode] [nvarchar](20) NULL,
    [Discount] [float] NULL,
    [Bank] [money] NULL,
    [TaxType] [int] NULL,
    [fjson] [nvarchar](max) NULL
)
GO

CREATE TABLE [Order Details] (
    [ID] [int] IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [OrderID] [int] NULL,
    [ProductID] [int] NULL,
    [BarCode] [nvarchar](50) NULL,
    [UserCode] [nvarchar](50) NULL,
    [ProductName] [nvarchar](255) NULL,
    [UnitPricePuchase] [money] NULL,
    [UnitPrice] [money] NULL,
    [QuantityPerUnit2nd] [int] NULL,
    [QuantityPerUnit] [int] NULL,
    [Quantity] [int] NULL,
    [Discount] [float] NULL,
    [Tax] [float] NULL,
    [Bultos2nd] [float] NULL,
    [Bultos] [float] NULL
)
GO

CREATE TABLE [Products] (
    [ProductID] [int] IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [BarCode] [nvarchar](50) NULL,
    [UserCode] [nvarchar](50) NULL,
    [ProductName] [nvarchar](255) NULL,
    [PricePurchase] [money] NULL,
    [UnitPrice] [money] NULL,
    [QuantityPerUnit2nd] [int] NULL,
    [QuantityPerUnit] [int] NULL,
    [Discount] [float] NULL,
    [Tax] [float] NULL,
    [UnitsOnOrder] [int] NULL,
    [UnitsInStock] [int] NULL,
    [CategoryID] [int] NULL,
    [Remark] [ntext] NULL
)
GO

CREATE TABLE [Categories] (
    [CategoryID] [int] IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [CategoryName] [nvarchar](50) NULL,
    [CategoryName2] [nvarchar](50) NULL
)
GO

CREATE TABLE [Customers] (
    [CustomerID] [int] IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [Phone] [nvarchar](50) NULL,
    [fjson] [nvarchar](max) NULL
)
GO

CREATE TABLE [Suppliers] (
    [SupplierID] [int] IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [CompanyName] [nvarchar](100) NULL
)
GO

CREATE TABLE [Config] (
    [EmployeeID] [int] IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [UserID] [nvarchar](50) NULL
)
GO

CREATE TABLE [SyncOrders] (
    [ID] [int] IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [CompanyName] [nvarchar](100) NULL,
    [Remark] [nvarchar](255) NULL,
    [API_URL] [nvarchar](255) NULL,
    [API_getOrder] [nvarchar](255) NULL,
    [API_writebackOrder] [nvarchar](255) NULL,
    [API_writebackPackageStatus] [nvarchar](255) NULL,
    [API_token] [nvarchar](255) NULL,
    [usertype] [int] NULL,
    [posSupplierID] [int] NULL,
    [posVerifyCustomerPhone] [int] NULL,
    [posUnit] [int] NULL,
    [API_008] [nvarchar](50) NULL
)
GO

CREATE TABLE [SyncConfig] (
    [ID] [int] IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [usertype] [int] NULL,
    [StatusName] [nvarchar](50) NULL,
    [StatusValue] [nvarchar](50) NULL
)
GO

-- Package states offered for each kind of source: usertype 0 (packet API codes), usertype 1 (YunApp texts).
INSERT INTO [SyncConfig] ([usertype], [StatusName], [StatusValue]) VALUES (0, N'代发货', N'WAIT_DISPLAY')
INSERT INTO [SyncConfig] ([usertype], [StatusName], [StatusValue]) VALUES (0, N'代确认', N'SEND_CONFIRM')
INSERT INTO [SyncConfig] ([usertype], [StatusName], [StatusValue]) VALUES (0, N'等待JOC拣货', N'WAIT_PICKING')
INSERT INTO [SyncConfig] ([usertype], [StatusName], [StatusValue]) VALUES (0, N'代付款', N'WAIT_PAY')
INSERT INTO [SyncConfig] ([usertype], [StatusName], [StatusValue]) VALUES (0, N'等待协商', N'WAIT_NEGOTIATION')
INSERT INTO [SyncConfig] ([usertype], [StatusName], [StatusValue]) VALUES (0, N'等待打印运单', N'WAIT_WAYBILL')
INSERT INTO [SyncConfig] ([usertype], [StatusName], [StatusValue]) VALUES (0, N'等待上传物流商系统', N'WAIT_UPLOAD')
INSERT INTO [SyncConfig] ([usertype], [StatusName], [StatusValue]) VALUES (1, N'全部', N'')
INSERT INTO [SyncConfig] ([usertype], [StatusName], [StatusValue]) VALUES (1, N'待发货', N'待发货')
INSERT INTO [SyncConfig] ([usertype], [StatusName], [StatusValue]) VALUES (1, N'待收货', N'待收货')
INSERT INTO [SyncConfig] ([usertype], [StatusName], [StatusValue]) VALUES (1, N'已完成', N'已完成')
GO

-- Position (1-based, like CHARINDEX) of the @n-th occurrence of @find in @text; 0 when there is none.
CREATE FUNCTION [dbo].[fn_find] (@find nvarchar(max), @text nvarchar(max), @n int)
RETURNS int
AS
BEGIN
    IF @find IS NULL OR @text IS NULL OR @n IS NULL RETURN NULL
    DECLARE @pos int, @i int
    SELECT @pos = 0, @i = 0
    WHILE @i < @n
    BEGIN
        SET @pos = CHARINDEX(@find, @text, @pos + 1)
        IF @pos = 0 RETURN 0
        SET @i = @i + 1
    END
    RETURN @pos
END
GO

-- The pieces of @text between occurrences of @separator, one row each, in column tid.
CREATE FUNCTION [dbo].[fn_split] (@text nvarchar(max), @separator nvarchar(10))
RETURNS @result TABLE ([tid] nvarchar(max))
AS
BEGIN
    DECLARE @pos int, @seplen int
    SET @seplen = DATALENGTH(@separator) / 2
    IF @text IS NULL OR @seplen = 0 RETURN
    SET @text = @text + @separator
    SET @pos = CHARINDEX(@separator, @text)
    WHILE @pos > 0
    BEGIN
        INSERT INTO @result ([tid]) VALUES (LEFT(@text, @pos - 1))
        SET @text = SUBSTRING(@text, @pos + @seplen, DATALENGTH(@text) / 2)
        SET @pos = CHARINDEX(@separator, @text)
    END
    RETURN
END
GO
