-- Schema for the reservation page: every table and column that clsReserveMySQL.vb names.
SET NAMES utf8mb4;

CREATE TABLE Property (
  ReserveAllowSelectStaff INT NOT NULL DEFAULT 0,
  ReserveAllowSelectRoom INT NOT NULL DEFAULT 0
) DEFAULT CHARSET = utf8mb4;

-- A shop is a ProductLevel row with IsShop = 1. OpenHour and CloseHour are read through CDate,
-- so only their time of day counts.
CREATE TABLE ProductLevel (
  ProductLevelID INT NOT NULL PRIMARY KEY,
  ProductLevelName VARCHAR(100) NOT NULL,
  IsShop INT NOT NULL DEFAULT 0,
  Deleted INT NOT NULL DEFAULT 0,
  OrderSpaStaffByQueue INT NOT NULL DEFAULT 0,
  OpenHour DATETIME NULL,
  CloseHour DATETIME NULL
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE ProductGroup (
  ProductGroupID INT NOT NULL PRIMARY KEY,
  ProductLevelID INT NOT NULL,
  Deleted INT NOT NULL DEFAULT 0
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE ProductDept (
  ProductDeptID INT NOT NULL PRIMARY KEY,
  ProductGroupID INT NOT NULL,
  Deleted INT NOT NULL DEFAULT 0
) DEFAULT CHARSET = utf8mb4;

-- ProductSet 3 is a spa service; DurationTime is in minutes.
CREATE TABLE Products (
  ProductID INT NOT NULL PRIMARY KEY,
  ProductCode VARCHAR(30) NOT NULL DEFAULT '',
  ProductName VARCHAR(100) NOT NULL,
  ProductDeptID INT NOT NULL,
  ProductSet INT NOT NULL DEFAULT 3,
  ProductActivate INT NOT NULL DEFAULT 1,
  Deleted INT NOT NULL DEFAULT 0,
  DurationTime INT NOT NULL DEFAULT 0,
  DiscountAllow INT NOT NULL DEFAULT 0,
  VATType INT NOT NULL DEFAULT 0,
  HasServiceCharge INT NOT NULL DEFAULT 0,
  LimitDiscountAmount DECIMAL(12, 2) NOT NULL DEFAULT 0,
  LimitDiscountPercent DECIMAL(12, 2) NOT NULL DEFAULT 0
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE ProductPrice (
  ProductID INT NOT NULL,
  ProductPrice DECIMAL(12, 2) NOT NULL DEFAULT 0,
  MainPrice INT NOT NULL DEFAULT 0
) DEFAULT CHARSET = utf8mb4;

-- Rooms; each has one or more sub rooms (one per customer).
CREATE TABLE TableNo (
  TableID INT NOT NULL PRIMARY KEY,
  TableName VARCHAR(100) NOT NULL,
  Capacity INT NOT NULL DEFAULT 1,
  Deleted INT NOT NULL DEFAULT 0
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE SubRoom (
  SubRoomID INT NOT NULL PRIMARY KEY,
  RoomID INT NOT NULL,
  SubRoomNumber INT NOT NULL DEFAULT 1,
  Deleted INT NOT NULL DEFAULT 0
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE SpaProductRoom (
  ProductID INT NOT NULL,
  RoomID INT NOT NULL,
  PRIMARY KEY (ProductID, RoomID)
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE Staffs (
  StaffID INT NOT NULL PRIMARY KEY,
  StaffCode VARCHAR(30) NOT NULL DEFAULT '',
  StaffFirstName VARCHAR(100) NOT NULL DEFAULT '',
  StaffLastName VARCHAR(100) NOT NULL DEFAULT '',
  Activated INT NOT NULL DEFAULT 1,
  Deleted INT NOT NULL DEFAULT 0
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE SpaProductStaff (
  ProductID INT NOT NULL,
  StaffID INT NOT NULL,
  PRIMARY KEY (ProductID, StaffID)
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE StaffQueue (
  StaffID INT NOT NULL,
  WorkingDate DATE NOT NULL,
  PRIMARY KEY (StaffID, WorkingDate)
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE Members (
  MemberID INT NOT NULL PRIMARY KEY,
  MemberCode VARCHAR(30) NOT NULL,
  MemberGroupID INT NOT NULL DEFAULT 0,
  MemberFirstName VARCHAR(100) NOT NULL DEFAULT '',
  MemberLastName VARCHAR(100) NOT NULL DEFAULT '',
  Activated INT NOT NULL DEFAULT 1,
  LastUseDate DATETIME NULL,
  MemberExpiration DATE NULL,
  Deleted INT NOT NULL DEFAULT 0
) DEFAULT CHARSET = utf8mb4;

-- TimeSlot is hex text: one bit a 15-minute range of the day, set when taken.
CREATE TABLE ReserveStaffTimeSlot (
  StaffID INT NOT NULL,
  ReserveDate DATE NOT NULL,
  TimeSlot VARCHAR(100) NOT NULL,
  PRIMARY KEY (StaffID, ReserveDate)
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE ReserveSubRoomTimeSlot (
  RoomID INT NOT NULL,
  SubRoomID INT NOT NULL,
  ReserveDate DATE NOT NULL,
  TimeSlot VARCHAR(100) NOT NULL,
  PRIMARY KEY (SubRoomID, ReserveDate)
) DEFAULT CHARSET = utf8mb4;

-- NoOrder counts the customers booked for the product in slot SlotNumber of the day.
CREATE TABLE ReserveProductTimeSlot (
  ProductID INT NOT NULL,
  ReserveDate DATE NOT NULL,
  SlotNumber INT NOT NULL,
  NoOrder INT NOT NULL DEFAULT 0,
  TimeSlot VARCHAR(100) NULL,
  PRIMARY KEY (ProductID, ReserveDate, SlotNumber)
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE ReserveDetail (
  ReserveID INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  ReserveDate DATE NOT NULL,
  ReserveFirstName VARCHAR(100) NOT NULL DEFAULT '',
  ReserveLastName VARCHAR(100) NOT NULL DEFAULT '',
  ReserveStaffID INT NOT NULL DEFAULT 0,
  ReserveMemberID INT NOT NULL DEFAULT 0,
  ReserveStatusID INT NOT NULL DEFAULT 0,
  ReserveNote VARCHAR(255) NOT NULL DEFAULT '',
  NoOfCustomer INT NOT NULL DEFAULT 1,
  ReserveTelephone VARCHAR(50) NOT NULL DEFAULT '',
  ReferenceID INT NULL,
  ReferenceYear INT NULL,
  ReferenceMonth INT NULL
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE ReserveLink (
  ReserveID INT NOT NULL,
  TransactionID INT NOT NULL,
  ComputerID INT NOT NULL
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE MaxTransactionNo (
  ComputerID INT NOT NULL PRIMARY KEY,
  MaxTransactionNo INT NOT NULL
) DEFAULT CHARSET = utf8mb4;

-- Closed transactions; only their numbers seed MaxTransactionNo.
CREATE TABLE OrderTransaction (
  TransactionID INT NOT NULL,
  ComputerID INT NOT NULL,
  PRIMARY KEY (TransactionID, ComputerID)
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE OrderTransactionFront (
  TransactionID INT NOT NULL,
  ComputerID INT NOT NULL,
  OpenStaffID INT NOT NULL DEFAULT 0,
  OpenTime DATETIME NULL,
  TransactionName VARCHAR(255) NOT NULL DEFAULT '',
  TransactionStatusID INT NOT NULL DEFAULT 0,
  NoCustomer INT NOT NULL DEFAULT 1,
  SaleDate DATE NULL,
  ShopID INT NOT NULL DEFAULT 0,
  PRIMARY KEY (TransactionID, ComputerID)
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE OrderDetailFront (
  TransactionID INT NOT NULL,
  ComputerID INT NOT NULL,
  OrderDetailID INT NOT NULL,
  ProductID INT NOT NULL,
  Amount DOUBLE NOT NULL DEFAULT 1,
  RetailPrice DECIMAL(12, 2) NOT NULL DEFAULT 0,
  Price DECIMAL(12, 2) NOT NULL DEFAULT 0,
  MinimumPrice DECIMAL(12, 2) NOT NULL DEFAULT 0,
  Comment VARCHAR(255) NOT NULL DEFAULT '',
  VATType INT NOT NULL DEFAULT 0,
  DiscountAllow INT NOT NULL DEFAULT 0,
  OrderStatusID INT NOT NULL DEFAULT 0,
  PromotionPriceID INT NOT NULL DEFAULT 0,
  PromotionNPriceID INT NOT NULL DEFAULT 0,
  StaffID INT NOT NULL DEFAULT 0,
  SubRoomID INT NOT NULL DEFAULT 0,
  StartTime DATETIME NULL,
  DurationTime INT NOT NULL DEFAULT 0,
  ProductSetType INT NOT NULL DEFAULT 0,
  HasServiceCharge INT NOT NULL DEFAULT 0,
  PRIMARY KEY (TransactionID, ComputerID, OrderDetailID)
) DEFAULT CHARSET = utf8mb4;

CREATE TABLE SlotDetailFront (
  TransactionID INT NOT NULL,
  ComputerID INT NOT NULL,
  OrderDetailID INT NOT NULL,
  OrderDate DATE NOT NULL,
  StartSlot INT NOT NULL,
  EndSlot INT NOT NULL,
  ProductID INT NOT NULL,
  SubRoomID INT NOT NULL,
  StaffID INT NOT NULL,
  CustomerFirstName VARCHAR(100) NOT NULL DEFAULT '',
  CustomerLastName VARCHAR(100) NOT NULL DEFAULT '',
  MemberID INT NOT NULL DEFAULT 0,
  TransactionStatus INT NOT NULL DEFAULT 0,
  StartTime DATETIME NULL,
  EndTime DATETIME NULL
) DEFAULT CHARSET = utf8mb4;
