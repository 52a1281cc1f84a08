Imports ObviVex

' The list and the list views, needing no database.
Public Class ListTests
    Inherits NoMessageBoxes

    ''' <summary>
    ''' The call has no DBWork, so only in-memory behaviour is tested. The fixed date and duration
    ''' are what the list view columns show, and BiGoi follows ChuGoi, for example "101" gives
    ''' "0903101".
    ''' </summary>
    Private Shared Function NewCall(ByVal ChuGoi As String, ByVal Tien As Double, Optional ByVal Parent As Integer = 0) As BOMGiaoDichDienThoai
        Dim o As New BOMGiaoDichDienThoai
        o.ChuGoi = ChuGoi
        o.BiGoi = "0903" & ChuGoi
        o.ThoiGianGoi = "00:01:30"
        o.Tien = Tien
        o.Parent = Parent
        o.NgayThang = #3/4/2025 10:20:30 AM#
        Return o
    End Function

    <Fact>
    Public Sub ListAddsFindsAndRemovesCalls()
        Dim col As New BOMColGiaoDichDienThoai
        ' a and c share Parent 7 and b has 8, so FindAllChildrent(7) must return exactly a and c.
        Dim a = NewCall("101", 1000, 7), b = NewCall("102", 2000, 8), c = NewCall("103", 3000, 7)
        a.ID = 11 : b.ID = 12 : c.ID = 13
        col.Add(a) : col.Add(b) : col.Add(c)
        Assert.Equal(3, col.Count)
        Assert.Same(b, col.Item(b.Count))
        Assert.Same(c, col.FindByID(13))
        Assert.Null(col.FindByID(99))
        Dim seen As New List(Of String)
        ' Enumeration gives the calls in the order they were added.
        For Each o As BOMGiaoDichDienThoai In col
            seen.Add(o.ChuGoi)
        Next
        Assert.Equal({"101", "102", "103"}, seen)

        Dim children = col.FindAllChildrent(7)
        Assert.Equal(2, children.Count)
        Assert.Same(a, children.FindByID(11))
        Assert.Same(c, children.FindByID(13))

        ' After Remove, the list has two calls and FindByID(12) finds nothing.
        col.Remove(b)
        Assert.Equal(2, col.Count)
        Assert.Null(col.FindByID(12))
        col.RemoveAll()
        Assert.Equal(0, col.Count)
    End Sub

    <Fact>
    Public Sub DeleteOfUnsavedCallsEmptiesTheList()
        Dim col As New BOMColGiaoDichDienThoai
        col.Add(NewCall("101", 1000))
        col.Add(NewCall("102", 2000))
        ' The calls were never saved and have no DBWork, yet Delete(True) still succeeds and
        ' empties the list.
        Assert.True(col.Delete(True))
        Assert.Equal(0, col.Count)
    End Sub

    <Fact>
    Public Sub TongSoTienSumsTheCharges()
        Dim col As New BOMColGiaoDichDienThoai
        ' An empty list sums to 0.
        Assert.Equal(0.0, col.TongSoTien())
        col.Add(NewCall("101", 1000.5))
        col.Add(NewCall("102", 2500))
        ' 1000.5 + 2500 = 3500.5.
        Assert.Equal(3500.5, col.TongSoTien())
    End Sub

    <Fact>
    Public Sub CallShowsInListViewByColumnCount()
        Dim o = NewCall("101", 1234.5)
        Dim lv As New ListView
        lv.Columns.Add("a")
        ' With one column, the row holds only ChuGoi as its text, and its Tag keeps the call
        ' itself.
        Assert.True(o.ShowToListView(lv))
        Assert.Equal("101", lv.Items(0).Text)
        Assert.Same(o, lv.Items(0).Tag)

        For i As Integer = 2 To 4
            lv.Columns.Add("c" & i)
        Next
        ' This call adds a second row instead of replacing the first. With four columns, the row
        ' shows ChuGoi, then the date, duration and called number.
        Assert.True(o.ShowToListView(lv))
        Dim row = lv.Items(1)
        Assert.Equal({"101", CStr(o.NgayThang), "00:01:30", "0903101"}, {row.Text, row.SubItems(1).Text, row.SubItems(2).Text, row.SubItems(3).Text})

        lv = New ListView
        For i As Integer = 1 To 5
            lv.Columns.Add("c" & i)
        Next
        ' With five columns the order changes: date first, then ChuGoi, BiGoi, duration, and the
        ' amount formatted as "###,###,##0.00".
        o.ShowToListView(lv)
        Dim other = NewCall("202", 99)
        ' Given index 0, the call replaces that row instead of adding one, so the count stays 1
        ' and the Tag moves to the new call.
        Assert.True(other.ShowToListView(lv, 0))
        Assert.Equal(1, lv.Items.Count)
        row = lv.Items(0)
        Assert.Same(other, row.Tag)
        Assert.Equal({CStr(other.NgayThang), "202", "0903202", "00:01:30", (99.0).ToString("###,###,##0.00")},
                     {row.Text, row.SubItems(1).Text, row.SubItems(2).Text, row.SubItems(3).Text, row.SubItems(4).Text})
    End Sub

    <Fact>
    Public Sub ListShowsInListViewAfterTheAddNewRow()
        Dim col As New BOMColGiaoDichDienThoai
        col.Add(NewCall("101", 1000))
        col.Add(NewCall("102", 2000))
        Dim lv As New ListView
        For i As Integer = 1 To 5
            lv.Columns.Add("c" & i)
        Next
        ' True puts an "Add New..." row tagged "BNH_ADDNEW" first, so the calls follow at rows 1
        ' and 2, with ChuGoi in the second column of the five-column layout.
        col.ShowToListView(lv, True)
        Assert.Equal(3, lv.Items.Count)
        Assert.Equal("Add New...", lv.Items(0).Text)
        Assert.Equal("BNH_ADDNEW", lv.Items(0).Tag)
        Assert.Equal({"101", "102"}, {lv.Items(1).SubItems(1).Text, lv.Items(2).SubItems(1).Text})
    End Sub

    <Fact>
    Public Sub ComboBoxShowsTheCallers()
        Dim col As New BOMColGiaoDichDienThoai
        col.Add(NewCall("101", 1000))
        col.Add(NewCall("102", 2000))
        Dim cb As New ComboBox
        ' The "old" item must be gone afterwards, leaving only the callers.
        cb.Items.Add("old")
        Assert.True(col.ShowToComboBox(cb))
        Assert.Equal({"101", "102"}, cb.Items.Cast(Of Object)().Select(Function(i) cb.GetItemText(i)))
    End Sub

End Class
