-- Schema and data of the ASPNETKIT database, in T-SQL that SQLite also runs.
CREATE TABLE Products (
  ProductID int NOT NULL PRIMARY KEY,
  ProductName nvarchar(40) NOT NULL,
  Price money NOT NULL,
  Stock int NOT NULL
);

CREATE TABLE Customers (
  CustomerID int NOT NULL PRIMARY KEY,
  CustomerName nvarchar(40) NOT NULL,
  Address nvarchar(60) NOT NULL,
  Post nvarchar(10) NOT NULL,
  ContactName nvarchar(30) NOT NULL,
  Phone nvarchar(24) NOT NULL,
  Fax nvarchar(24) NOT NULL
);

CREATE TABLE Employees (
  EmployeeID int NOT NULL PRIMARY KEY,
  Name nvarchar(30) NOT NULL
);

CREATE TABLE Orders (
  OrderID uniqueidentifier NOT NULL PRIMARY KEY,
  CustomerID int NOT NULL REFERENCES Customers (CustomerID),
  EmployeeID int NOT NULL REFERENCES Employees (EmployeeID),
  OrderDate datetime NOT NULL,
  ShipDate datetime NULL,
  BillDate datetime NULL
);

CREATE TABLE [Order Details] (
  OrderID uniqueidentifier NOT NULL REFERENCES Orders (OrderID),
  ProductID int NOT NULL REFERENCES Products (ProductID),
  Quantity int NOT NULL,
  Price money NOT NULL,
  PRIMARY KEY (OrderID, ProductID)
);

INSERT INTO Products (ProductID, ProductName, Price, Stock) VALUES
  (1, 'コーヒー豆', 1200, 50),
  (2, '紅茶葉', 800, 40),
  (3, '緑茶', 600, 30),
  (4, 'ほうじ茶', 500, 25),
  (5, 'ココア', 700, 20),
  (6, '砂糖', 300, 100),
  (7, 'ミルク', 250, 60),
  (8, 'クッキー', 450, 35),
  (9, 'チョコレート', 350.5, 45),
  (10, 'マグカップ', 1500, 10),
  (11, 'ティーポット', 3000, 0),
  (12, 'コーヒーミル', 5000, 5);

INSERT INTO Customers (CustomerID, CustomerName, Address, Post, ContactName, Phone, Fax) VALUES
  (1, '山田商店', '東京都千代田区丸の内1-1-1', '100-0005', '山田太郎', '03-1111-1111', '03-1111-1112'),
  (2, '鈴木食品', '大阪府大阪市北区梅田2-2-2', '530-0001', '鈴木花子', '06-2222-2222', '06-2222-2223'),
  (3, '佐藤物産', '愛知県名古屋市中区栄3-3-3', '460-0008', '佐藤次郎', '052-333-3333', '052-333-3334');

INSERT INTO Employees (EmployeeID, Name) VALUES
  (1, '田中一郎'),
  (2, '高橋二郎'),
  (3, '伊藤三郎');
