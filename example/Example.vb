Imports BLData60
Imports BNH_SECURYTY05
Imports ObviVex

' Does a host's part: opens the database that the argument names, loads the stored calls and lists
' them. A double-click on "Add New..." enters calls; on a call, it opens the call and saves it on OK.
Module Example

    Private ReadOnly mCol As New BOMColGiaoDichDienThoai
    Private ReadOnly mForm As New Form With {.Width = 760, .Height = 400}
    Private ReadOnly mList As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True}

    <STAThread>
    Sub Main(ByVal args() As String)
        Dim db As New SqlConnection(args(0))
        db.Open()
        Dim user As New BSNguoiDung With {.ID = 1, .DBWork = db}
        user.Load()
        mCol.DBWork = db
        mCol.DataIOMethod = BNHEnumData.BNHDatabeseIOMethod.Mixed
        mCol.Title = "Calls"
        mCol.NguoiDung = user
        mCol.LoadAll()
        For Each name In {"NgayThang", "ChuGoi", "BiGoi", "ThoiGianGoi", "Tien"}
            mList.Columns.Add(name, 140)
        Next
        AddHandler mList.DoubleClick, AddressOf List_DoubleClick
        mForm.Controls.Add(mList)
        ShowList()
        Application.Run(mForm)
    End Sub

    Private Sub ShowList()
        mList.Items.Clear()
        mCol.ShowToListView(mList, True)
        mForm.Text = "Calls: " & mCol.TongSoTien().ToString("###,###,##0.00")
    End Sub

    Private Sub List_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim row = mList.SelectedItems(0)
        If "BNH_ADDNEW".Equals(row.Tag) Then
            mCol.InputData()
        ElseIf CType(row.Tag, BOMGiaoDichDienThoai).Show() Then
            CType(row.Tag, BOMGiaoDichDienThoai).Save()
        End If
        ShowList()
    End Sub

End Module
