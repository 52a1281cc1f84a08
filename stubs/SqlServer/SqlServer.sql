-- Tables that the stand-ins and the module read beside the call records: the users, the action
-- log, and Calls, the call log of the telephone exchange.
CREATE TABLE DATA_BSNguoiDung (
    ID int IDENTITY(1,1) NOT NULL,
    UserName nvarchar(50) NULL
)
GO
INSERT INTO DATA_BSNguoiDung (UserName) VALUES ('admin')
GO
CREATE PROCEDURE DATA_BSNguoiDung_Load
    @mvarID int
AS
SELECT ID, UserName FROM DATA_BSNguoiDung WHERE ID = @mvarID;
GO
CREATE PROCEDURE DATA_BSNguoiDung_Load_All
AS
SELECT ID, UserName FROM DATA_BSNguoiDung ORDER BY ID;
GO
CREATE TABLE DATA_BSTheoDoiHanhDong (
    ID int IDENTITY(1,1) NOT NULL,
    Parent int NULL,
    NgayThang datetime NULL,
    ObjectID int NULL,
    ActionID int NULL,
    TableID int NULL
)
GO
CREATE PROCEDURE DATA_BSTheoDoiHanhDong_Insert
    @mvarParent int,
    @mvarNgayThang datetime,
    @mvarObjectID int,
    @mvarActionID int,
    @mvarTableID int
AS
INSERT INTO DATA_BSTheoDoiHanhDong (Parent, NgayThang, ObjectID, ActionID, TableID)
VALUES (@mvarParent, @mvarNgayThang, @mvarObjectID, @mvarActionID, @mvarTableID);
GO
CREATE TABLE Calls (
    CallDate datetime NULL,
    Caller nvarchar(50) NULL,
    Line nvarchar(50) NULL,
    Called nvarchar(50) NULL,
    Duration nvarchar(50) NULL,
    Trunk nvarchar(50) NULL,
    Charge float NULL,
    Destination nvarchar(50) NULL,
    Note nvarchar(50) NULL,
    CallType int NULL,
    ForeignCurrency int NULL,
    ID int IDENTITY(1,1) NOT NULL
)
GO
