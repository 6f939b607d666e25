-- The sample database the auditor checks by default (SQLAuditorNorthwind). Plain SQL that SQL
-- Server and SQLite both take: one statement a line, ended by a semicolon. Each rule finds
-- something here, and passes something else.
-- On SQL Server the row of OrderLines that refers to a missing order is refused while
-- FK_OrderLines_Orders stands; the SQL Server stand-in, like SQLite, keeps it.

CREATE TABLE [dbo].[Customers] (
  [CustomerID] int IDENTITY(1,1) NOT NULL,
  [CompanyName] nvarchar(40) NOT NULL,
  [ContactName] varchar(30) NULL,
  [Code] char(5) NOT NULL,
  [Phone] nchar(24) NULL,
  [Notes] ntext NULL,
  [IsActive] bit NULL,
  [Created] datetime NULL,
  [rowguid] uniqueidentifier ROWGUIDCOL NULL,
  CONSTRAINT [PK_Customers] PRIMARY KEY ([CustomerID])
);
CREATE INDEX [CompanyName] ON [dbo].[Customers] ([CompanyName]);
CREATE INDEX [IX_Customers_rowguid] ON [dbo].[Customers] ([rowguid]);

CREATE TABLE [dbo].[Orders] (
  [OrderID] int NOT NULL,
  [CustomerID] int NOT NULL,
  [OrderDate] datetime NULL,
  [Shipped Date] datetime NULL,
  [Freight] money NULL,
  [E-mail] varchar(60) NULL,
  CONSTRAINT [PK_Orders] PRIMARY KEY ([OrderID]),
  CONSTRAINT [FK_Orders_Customers] FOREIGN KEY ([CustomerID]) REFERENCES [Customers] ([CustomerID]) ON UPDATE CASCADE ON DELETE CASCADE
);

CREATE TABLE [dbo].[Products] (
  [ProductID] int IDENTITY(1,1) NOT NULL,
  [ProductName] varchar(40) NOT NULL,
  [UnitPrice] money NULL,
  [Discontinued] bit NOT NULL,
  [Picture] image NULL,
  [TimeStamp] timestamp NULL,
  [LastModified] datetime NOT NULL,
  CONSTRAINT [PK_Products] PRIMARY KEY ([ProductID]),
  CONSTRAINT [CK_Products_UnitPrice] CHECK ([UnitPrice] >= 0)
);

CREATE TABLE [dbo].[OrderLines] (
  [OrderID] int NOT NULL,
  [ProductID] int NOT NULL,
  [Quantity] smallint NOT NULL,
  CONSTRAINT [FK_OrderLines_Orders] FOREIGN KEY ([OrderID]) REFERENCES [Orders] ([OrderID]),
  CONSTRAINT [FK_OrderLines_Products] FOREIGN KEY ([ProductID]) REFERENCES [Products] ([ProductID])
);

CREATE TABLE [dbo].[Order Notes] (
  [NoteID] int NOT NULL,
  [Note] varchar(200) NULL,
  [User] varchar(20) NULL,
  CONSTRAINT [PK_Order Notes] PRIMARY KEY ([NoteID])
);

CREATE TABLE [dbo].[CustomerDemographicsHistoryArchive] (
  [ArchiveID] int IDENTITY(1,1) NOT NULL,
  [Description] varchar(100) NULL,
  CONSTRAINT [PK_CustomerDemographicsHistoryArchive] PRIMARY KEY ([ArchiveID])
);

CREATE VIEW [dbo].[CustomerList] AS SELECT [CustomerID], [CompanyName] FROM [Customers];
CREATE VIEW [dbo].[vwOrders] AS SELECT [OrderID], [CustomerID], [OrderDate] FROM [Orders];

INSERT INTO [dbo].[Customers] ([CompanyName], [ContactName], [Code], [Phone], [IsActive], [Created]) VALUES ('Alfreds Futterkiste', 'Maria Anders', 'ALFKI', '030-0074321', 1, '2005-03-01');
INSERT INTO [dbo].[Customers] ([CompanyName], [ContactName], [Code], [Phone], [IsActive], [Created]) VALUES (' Ana Trujillo Emparedados', 'Ana Trujillo', '', '(5) 555-4729', NULL, '2005-04-12');
INSERT INTO [dbo].[Customers] ([CompanyName], [ContactName], [Code], [Phone], [IsActive], [Created]) VALUES ('Antonio Moreno Taqueria', '
Antonio Moreno', 'ANTON', '(5) 555-3932', 0, '2006-01-20');

INSERT INTO [dbo].[Orders] ([OrderID], [CustomerID], [OrderDate], [Shipped Date], [Freight], [E-mail]) VALUES (10248, 1, '1850-07-04', '2005-07-16', 32.38, 'maria@example.com');
INSERT INTO [dbo].[Orders] ([OrderID], [CustomerID], [OrderDate], [Shipped Date], [Freight], [E-mail]) VALUES (10249, 2, '2005-07-05', '2005-07-10', 11.61, 'ana@example.com');
INSERT INTO [dbo].[Orders] ([OrderID], [CustomerID], [OrderDate], [Shipped Date], [Freight], [E-mail]) VALUES (10250, 3, '2005-07-08', NULL, 65.83, NULL);

INSERT INTO [dbo].[Products] ([ProductName], [UnitPrice], [Discontinued], [LastModified]) VALUES ('Chai', 18, 0, '2005-01-01');
INSERT INTO [dbo].[Products] ([ProductName], [UnitPrice], [Discontinued], [LastModified]) VALUES ('Chang', 19, 0, '2005-01-01');
INSERT INTO [dbo].[Products] ([ProductName], [UnitPrice], [Discontinued], [LastModified]) VALUES ('Aniseed Syrup', 10, 1, '2005-01-01');

INSERT INTO [dbo].[OrderLines] ([OrderID], [ProductID], [Quantity]) VALUES (10248, 1, 12);
INSERT INTO [dbo].[OrderLines] ([OrderID], [ProductID], [Quantity]) VALUES (10249, 2, 10);
INSERT INTO [dbo].[OrderLines] ([OrderID], [ProductID], [Quantity]) VALUES (10999, 3, 5);
INSERT INTO [dbo].[OrderLines] ([OrderID], [ProductID], [Quantity]) VALUES (10248, 2, 6);
INSERT INTO [dbo].[OrderLines] ([OrderID], [ProductID], [Quantity]) VALUES (10248, 3, 7);
INSERT INTO [dbo].[OrderLines] ([OrderID], [ProductID], [Quantity]) VALUES (10249, 1, 8);
INSERT INTO [dbo].[OrderLines] ([OrderID], [ProductID], [Quantity]) VALUES (10249, 3, 9);
INSERT INTO [dbo].[OrderLines] ([OrderID], [ProductID], [Quantity]) VALUES (10248, 2, 11);

INSERT INTO [dbo].[Order Notes] ([NoteID], [Note], [User]) VALUES (1, 'Deliver before noon', 'maria');
INSERT INTO [dbo].[CustomerDemographicsHistoryArchive] ([Description]) VALUES ('Archived segment');
