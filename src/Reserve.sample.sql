-- Small sample data to start and try the page: one shop, two services, three sub rooms,
-- three staff members and one member.
SET NAMES utf8mb4;

INSERT INTO Property (ReserveAllowSelectStaff, ReserveAllowSelectRoom) VALUES (0, 0);

INSERT INTO ProductLevel (ProductLevelID, ProductLevelName, IsShop, Deleted, OrderSpaStaffByQueue, OpenHour, CloseHour)
  VALUES (2, 'สาขาสีลม', 1, 0, 0, '2000-01-01 10:00:00', '2000-01-01 22:00:00');
INSERT INTO ProductGroup (ProductGroupID, ProductLevelID, Deleted) VALUES (1, 2, 0);
INSERT INTO ProductDept (ProductDeptID, ProductGroupID, Deleted) VALUES (1, 1, 0);

INSERT INTO Products (ProductID, ProductCode, ProductName, ProductDeptID, ProductSet, ProductActivate, Deleted, DurationTime)
  VALUES (101, 'S01', 'นวดแผนไทย', 1, 3, 1, 0, 60),
         (102, 'S02', 'นวดน้ำมัน', 1, 3, 1, 0, 90);
INSERT INTO ProductPrice (ProductID, ProductPrice, MainPrice) VALUES (101, 500, 1), (102, 800, 1);

INSERT INTO TableNo (TableID, TableName, Capacity, Deleted) VALUES (1, 'ห้องคู่', 2, 0), (2, 'ห้องเดี่ยว', 1, 0);
INSERT INTO SubRoom (SubRoomID, RoomID, SubRoomNumber, Deleted) VALUES (1, 1, 1, 0), (2, 1, 2, 0), (3, 2, 1, 0);
INSERT INTO SpaProductRoom (ProductID, RoomID) VALUES (101, 1), (101, 2), (102, 1), (102, 2);

INSERT INTO Staffs (StaffID, StaffCode, StaffFirstName, StaffLastName, Activated, Deleted)
  VALUES (1, 'T01', 'สมศรี', 'ใจดี', 1, 0), (2, 'T02', 'สมใจ', 'รักงาน', 1, 0), (3, 'T03', 'มาลี', 'สุขใจ', 1, 0);
INSERT INTO SpaProductStaff (ProductID, StaffID) VALUES (101, 1), (101, 2), (101, 3), (102, 1), (102, 2), (102, 3);

INSERT INTO Members (MemberID, MemberCode, MemberGroupID, MemberFirstName, MemberLastName, Activated, MemberExpiration, Deleted)
  VALUES (1, 'M0001', 1, 'วิไล', 'ศรีสุข', 1, NULL, 0);
