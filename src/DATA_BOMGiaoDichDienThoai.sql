-- The table of the telephone call records and the stored procedures that the module calls.
CREATE TABLE DATA_BOMGiaoDichDienThoai (
    ID int IDENTITY(1,1) NOT NULL,
    Parent int NULL,
    NgayThang datetime NULL,
    ChuGoi nvarchar(50) NULL,
    BiGoi nvarchar(50) NULL,
    ThoiGianGoi nvarchar(50) NULL,
    TrungKe nvarchar(50) NULL,
    Tien float NULL,
    KieuCuoc int NULL,
    BuuCucDen nvarchar(50) NULL,
    NguoiDung int NULL,
    CapDo int NULL,
    TGTN datetime NULL
)
GO
-- Adds the call when @mvarID is 0 and returns its new ID there; updates call @mvarID otherwise.
CREATE PROCEDURE DATA_BOMGiaoDichDienThoai_Insert
    @mvarID int OUTPUT,
    @mvarParent int,
    @mvarNgayThang datetime,
    @mvarChuGoi nvarchar(50),
    @mvarBiGoi nvarchar(50),
    @mvarThoiGianGoi nvarchar(50),
    @mvarTrungKe nvarchar(50),
    @mvarTien float,
    @mvarKieuCuoc int,
    @mvarBuuCucDen nvarchar(50),
    @mvarNguoiDung int,
    @mvarCapDo int,
    @mvarTGTN datetime
AS
UPDATE DATA_BOMGiaoDichDienThoai SET Parent = @mvarParent, NgayThang = @mvarNgayThang,
    ChuGoi = @mvarChuGoi, BiGoi = @mvarBiGoi, ThoiGianGoi = @mvarThoiGianGoi,
    TrungKe = @mvarTrungKe, Tien = @mvarTien, KieuCuoc = @mvarKieuCuoc,
    BuuCucDen = @mvarBuuCucDen, NguoiDung = @mvarNguoiDung, CapDo = @mvarCapDo, TGTN = @mvarTGTN
WHERE ID = @mvarID;
INSERT INTO DATA_BOMGiaoDichDienThoai (Parent, NgayThang, ChuGoi, BiGoi, ThoiGianGoi, TrungKe,
    Tien, KieuCuoc, BuuCucDen, NguoiDung, CapDo, TGTN)
SELECT @mvarParent, @mvarNgayThang, @mvarChuGoi, @mvarBiGoi, @mvarThoiGianGoi, @mvarTrungKe,
    @mvarTien, @mvarKieuCuoc, @mvarBuuCucDen, @mvarNguoiDung, @mvarCapDo, @mvarTGTN
WHERE @mvarID = 0;
SET @mvarID = CASE WHEN @mvarID = 0 THEN SCOPE_IDENTITY() ELSE @mvarID END;
GO
CREATE PROCEDURE DATA_BOMGiaoDichDienThoai_Load
    @mvarID int
AS
SELECT * FROM DATA_BOMGiaoDichDienThoai WHERE ID = @mvarID;
GO
CREATE PROCEDURE DATA_BOMGiaoDichDienThoai_Load_All
AS
SELECT * FROM DATA_BOMGiaoDichDienThoai ORDER BY ID;
GO
CREATE PROCEDURE DATA_BOMGiaoDichDienThoai_Load_ByParent
    @mvarParent int
AS
SELECT * FROM DATA_BOMGiaoDichDienThoai WHERE Parent = @mvarParent ORDER BY ID;
GO
-- The calls between the two dates. This table holds no guest or room data, so
-- @mvarInHouseOnly narrows nothing.
CREATE PROCEDURE DATA_BOMGiaoDichDienThoai_Load_ByNgayThang
    @mvarNgayDau datetime,
    @mvarNgayCuoi datetime,
    @mvarInHouseOnly int = 0
AS
SELECT * FROM DATA_BOMGiaoDichDienThoai WHERE NgayThang BETWEEN @mvarNgayDau AND @mvarNgayCuoi ORDER BY ID;
GO
CREATE PROCEDURE DATA_BOMGiaoDichDienThoai_Delete
    @mvarID int
AS
DELETE FROM DATA_BOMGiaoDichDienThoai WHERE ID = @mvarID;
GO
CREATE PROCEDURE DATA_BOMGiaoDichDienThoai_Delete_ByParent
    @mvarParent int
AS
DELETE FROM DATA_BOMGiaoDichDienThoai WHERE Parent = @mvarParent;
GO
CREATE PROCEDURE DATA_BOMGiaoDichDienThoai_LoadMaxID
AS
SELECT COALESCE(MAX(ID), 0) FROM DATA_BOMGiaoDichDienThoai;
GO
