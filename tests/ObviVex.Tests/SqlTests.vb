Imports BLData60
Imports BNH_SECURYTY05
Imports ObviVex

' The SQL Server jobs, with DBWork opened on the stand-in.
Public Class SqlTests
    Inherits NoMessageBoxes

    ''' <summary>
    ''' xUnit makes a new SqlTests for each test, so each test opens its own connection.
    ''' </summary>
    Private ReadOnly mDb As SqlConnection = Db.Open()

    ''' <summary>
    ''' Every stored field is filled, so a save-and-load round trip checks each column. The date can
    ''' be overridden for range tests.
    ''' </summary>
    Private Function NewCall(ByVal ChuGoi As String, Optional ByVal Parent As Integer = 0, Optional ByVal NgayThang As Date = #3/4/2025 10:20:30 AM#) As BOMGiaoDichDienThoai
        Dim o As New BOMGiaoDichDienThoai
        o.DBWork = mDb
        o.DataIOMethod = BNHEnumData.BNHDatabeseIOMethod.Mixed
        o.Parent = Parent
        o.NgayThang = NgayThang
        o.ChuGoi = ChuGoi
        o.BiGoi = "0903" & ChuGoi
        o.ThoiGianGoi = "00:02:15"
        o.TrungKe = "T2"
        o.Tien = 1234.5
        o.KieuCuoc = 3
        o.BuuCucDen = "HN"
        o.CapDo = 2
        Return o
    End Function

    Private Function NewList() As BOMColGiaoDichDienThoai
        Dim col As New BOMColGiaoDichDienThoai
        col.DBWork = mDb
        col.DataIOMethod = BNHEnumData.BNHDatabeseIOMethod.Mixed
        Return col
    End Function

    ''' <summary>
    ''' Asserts that the save succeeded and assigned a nonzero ID, then returns the same object so
    ''' calls can be chained.
    ''' </summary>
    Private Function Saved(ByVal o As BOMGiaoDichDienThoai) As BOMGiaoDichDienThoai
        Assert.True(o.Save())
        Assert.NotEqual(0, o.ID)
        Return o
    End Function

    ''' <summary>
    ''' Counts the rows with this ID: 1 while stored, 0 once deleted.
    ''' </summary>
    Private Function Stored(ByVal ID As Integer) As Integer
        Return CInt(Db.Scalar(mDb, "SELECT COUNT(*) FROM DATA_BOMGiaoDichDienThoai WHERE ID = @p0", ID))
    End Function

    <Fact>
    Public Sub SaveThenLoadGivesTheCallBack()
        Dim user As New BSNguoiDung With {.ID = 1, .DBWork = mDb}
        user.Load()
        Dim o = NewCall("201", 41)
        o.NguoiDung = user
        Saved(o)
        ' Saving with a user writes exactly one row to DATA_BSTheoDoiHanhDong for this object and
        ' table, with Parent equal to the user's ID, 1.
        Assert.Equal(1, CInt(Db.Scalar(mDb, "SELECT COUNT(*) FROM DATA_BSTheoDoiHanhDong WHERE ObjectID = @p0 AND TableID = @p1 AND Parent = 1", o.ID, BOMGiaoDichDienThoai.TABLE_ID)))

        Dim back As New BOMGiaoDichDienThoai With {.ID = o.ID, .DBWork = mDb}
        Assert.True(back.Load())
        ' CObj builds an Object array, so values of mixed types are compared in one assert. The
        ' user ID 1 comes back with the user name loaded too.
        Assert.Equal({CObj(41), o.NgayThang, "201", "0903201", "00:02:15", "T2", 1234.5, 3, "HN", 1, 2},
                     {CObj(back.Parent), back.NgayThang, back.ChuGoi, back.BiGoi, back.ThoiGianGoi, back.TrungKe, back.Tien, back.KieuCuoc, back.BuuCucDen, back.NguoiDung.ID, back.CapDo})
        Assert.Equal("admin", back.NguoiDung.UserName)
        ' TGTN is set at save time. The five-minute window allows for clock differences between
        ' the test machine and the server.
        Assert.InRange(back.TGTN, Now.AddMinutes(-5), Now.AddMinutes(5))
    End Sub

    <Fact>
    Public Sub SaveOnAClosedConnectionStoresNothing()
        ' The connection is created but never opened.
        Dim closed As New SqlConnection(mDb.ConnectionString)
        Dim before = BOMGiaoDichDienThoai.GetMaxID(mDb)
        Dim o = NewCall("202")
        o.DBWork = closed
        Assert.False(o.Save())
        Assert.Equal(0, o.ID)
        ' An unchanged maximum ID shows that no row was inserted.
        Assert.Equal(before, BOMGiaoDichDienThoai.GetMaxID(mDb))
    End Sub

    <Fact>
    Public Sub GetMaxIDGivesTheLastCall()
        Dim o = Saved(NewCall("203"))
        ' This relies on no other insert happening between Save and GetMaxID.
        Assert.Equal(o.ID, BOMGiaoDichDienThoai.GetMaxID(mDb))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheCall()
        Dim o = Saved(NewCall("204"))
        Assert.True(o.Delete())
        Assert.Equal(0, Stored(o.ID))
    End Sub

    <Fact>
    Public Sub DeleteByParentRemovesTheParentsCalls()
        Dim a = Saved(NewCall("205", 51)), b = Saved(NewCall("206", 51)), other = Saved(NewCall("207", 52))
        ' DeleteByParent is called on a, and it removes both calls under Parent 51 but leaves the
        ' call under 52.
        Assert.True(a.DeleteByParent())
        Assert.Equal({0, 0, 1}, {Stored(a.ID), Stored(b.ID), Stored(other.ID)})
    End Sub

    <Fact>
    Public Sub LoadAllGivesEveryCall()
        Dim a = Saved(NewCall("208")), b = Saved(NewCall("209"))
        Dim col = NewList()
        ' The bar starts at 1. After the load, Maximum equals the number of calls and Value is
        ' back at 0.
        Dim prg As New ProgressBar With {.Value = 1}
        Assert.True(col.LoadAll(prg))
        Assert.Equal({col.Count, 0}, {prg.Maximum, prg.Value})
        Assert.Equal("208", col.FindByID(a.ID).ChuGoi)
        Assert.Equal("209", col.FindByID(b.ID).ChuGoi)
        ' LoadAll reads the whole table, so the list count equals the table's row count.
        Assert.Equal(CInt(Db.Scalar(mDb, "SELECT COUNT(*) FROM DATA_BOMGiaoDichDienThoai")), col.Count)
    End Sub

    <Fact>
    Public Sub LoadByParentGivesTheParentsCalls()
        Dim a = Saved(NewCall("210", 61)), b = Saved(NewCall("211", 61))
        Saved(NewCall("212", 62))
        Dim col = NewList()
        Assert.True(col.LoadByParent(61))
        Assert.Equal({a.ID, b.ID}, col.Cast(Of BOMGiaoDichDienThoai)().Select(Function(o) o.ID))
    End Sub

    <Fact>
    Public Sub LoadByNgayThangGivesTheCallsInTheRange()
        ' In the range 5/1 to 5/4, 11:30 PM on 5/3 is included, while 12:00:01 AM on 5/4 is left
        ' out.
        Dim a = Saved(NewCall("213", 0, #5/1/2031 8:00:00 AM#)), b = Saved(NewCall("214", 0, #5/3/2031 11:30:00 PM#))
        Saved(NewCall("215", 0, #5/4/2031 12:00:01 AM#))
        Dim col = NewList()
        Assert.True(col.LoadByNgayThang(#5/1/2031#, #5/4/2031#))
        Assert.Equal({a.ID, b.ID}, col.Cast(Of BOMGiaoDichDienThoai)().Select(Function(o) o.ID))
        col = NewList()
        ' The extra argument 1 gives the same two calls here.
        Assert.True(col.LoadByNgayThang(#5/1/2031#, #5/4/2031#, 1))
        Assert.Equal({a.ID, b.ID}, col.Cast(Of BOMGiaoDichDienThoai)().Select(Function(o) o.ID))
    End Sub

    <Fact>
    Public Sub LoadFromIDReadsTheCallLogAndConvertsCharges()
        Dim sql = "INSERT INTO Calls (CallDate, Caller, Line, Called, Duration, Trunk, Charge, Destination, Note, CallType, ForeignCurrency) VALUES (@p0, @p1, 'L1', '0904', '00:01:00', 'T9', @p2, 'HCM', 'x', 2, @p3)"
        Db.Scalar(mDb, sql, #6/1/2031 9:00:00 AM#, "301", 100.0, 0)
        ' nID is one past the first row's ID, so loading starts at the "302" row and the "301" row
        ' is skipped.
        Dim nID = CInt(Db.Scalar(mDb, "SELECT MAX(ID) FROM Calls")) + 1
        Db.Scalar(mDb, sql, #6/2/2031 9:00:00 AM#, "302", 46000.0, 1)
        Db.Scalar(mDb, sql, #6/3/2031 9:00:00 AM#, "303", 500.0, 0)

        Dim col = NewList()
        ' With the rate set, the foreign-currency charge is divided by it: 46000 / 23000 = 2.0.
        ' The "303" row, flagged 0, keeps 500.
        col.TYGIA_NGAMDINH = 23000
        Assert.True(col.LoadFromID(nID, mDb))
        Dim calls = col.Cast(Of BOMGiaoDichDienThoai)().ToArray()
        Assert.Equal({"302", "303"}, calls.Select(Function(o) o.ChuGoi))
        Assert.Equal({2.0, 500.0}, calls.Select(Function(o) o.Tien))
        ' The call takes its ID from the source row, and CallDate, Called, Duration, Trunk,
        ' Destination and CallType map to the call's fields.
        Assert.Equal({CObj(nID), #6/2/2031 9:00:00 AM#, "0904", "00:01:00", "T9", "HCM", 2},
                     {CObj(calls(0).ID), calls(0).NgayThang, calls(0).BiGoi, calls(0).ThoiGianGoi, calls(0).TrungKe, calls(0).BuuCucDen, calls(0).KieuCuoc})

        ' A new list with no rate set keeps 46000 as stored.
        col = NewList()
        Assert.True(col.LoadFromID(nID, mDb))
        Assert.Equal({46000.0, 500.0}, col.Cast(Of BOMGiaoDichDienThoai)().Select(Function(o) o.Tien))
    End Sub

    <Fact>
    Public Sub ListSavesAndDeletesItsCalls()
        Dim col = NewList()
        Dim a = NewCall("216"), b = NewCall("217")
        col.Add(a)
        col.Add(b)
        ' The list saves each call in turn; Delete then removes both rows and empties the list.
        Assert.True(col.Save())
        Assert.Equal({1, 1}, {Stored(a.ID), Stored(b.ID)})
        Assert.True(col.Delete())
        Assert.Equal(0, col.Count)
        Assert.Equal({0, 0}, {Stored(a.ID), Stored(b.ID)})
    End Sub

    <Fact>
    Public Sub CopyGivesANewCallWithTheSameValues()
        Dim o = Saved(NewCall("218", 71))
        ' An unsaved copy has ID 0 but keeps every value, including TGTN.
        Dim c = o.Copy()
        Assert.Equal(0, c.ID)
        Assert.Equal({CObj(71), o.NgayThang, "218", "0903218", "00:02:15", "T2", 1234.5, 3, "HN", 2, o.TGTN},
                     {CObj(c.Parent), c.NgayThang, c.ChuGoi, c.BiGoi, c.ThoiGianGoi, c.TrungKe, c.Tien, c.KieuCuoc, c.BuuCucDen, c.CapDo, c.TGTN})

        ' IsSave:=True stores the copy as a new row with its own ID, which the reload below
        ' confirms.
        c = o.Copy(IsSave:=True)
        Assert.NotEqual(0, c.ID)
        Assert.NotEqual(o.ID, c.ID)
        Dim back As New BOMGiaoDichDienThoai With {.ID = c.ID, .DBWork = mDb}
        back.Load()
        Assert.Equal({CObj(71), "218", "0903218", 1234.5}, {CObj(back.Parent), back.ChuGoi, back.BiGoi, back.Tien})
    End Sub

End Class
