' Holds a sorted, keyed set of BOMGiaoDichDienThoai records and loads them from SQL Server through
' DBWork or from an OLE DB source through ACCWork. Each loader runs one command and copies every
' reader row into an ArrayList of object arrays. It then closes the reader, maps each array to a
' new record with one of three column-layout mappers, and stores the record with Add. The mappers
' copy the collection's connection, TableName, DataIOMethod, Title and ReportFileName onto each
' record, so those must be set before loading. Save and Delete pass the work on to the records,
' and most methods show errors in a message box instead of throwing, so callers must check the
' returned Boolean or Nothing.
Imports System
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Windows.Forms

Imports BLData60
Imports BNH_SECURYTY05


''' <summary>
''' DBWork, ACCWork, TableName, DataIOMethod and Title, used through Me, are inherited from
''' BNHBaseDataClass. Implementing IEnumerable lets For Each walk the records in key order, as
''' FindByID, TongSoTien and the IsAccess Save and Delete do.
''' </summary>
Public Class BOMColGiaoDichDienThoai
    Inherits BNHBaseDataClass
    Implements System.Collections.IEnumerable
    ''' <summary>
    ''' Keys come from whichever Add overload stored the record, and enumeration follows ascending
    ''' key order, not insertion order. All keys must be comparable with one another: mixing types
    ''' such as Integer and String makes the default comparer throw, and so does a repeated key. Add
    ''' catches both cases, and the record is not stored.
    ''' </summary>
    Private mCol As New SortedList

    Private mvarIsSaveInput As Boolean
    Public Property IsSaveInput() As Boolean
        Get
            IsSaveInput = mvarIsSaveInput
        End Get
        Set(ByVal Value As Boolean)
            mvarIsSaveInput = Value
        End Set
    End Property

    ''' <summary>
    ''' Keys the record by its own Count property, which is the key Remove(mObj) uses. Every loader
    ''' stores through this overload, so two records with the same Count collide and the second is
    ''' dropped after the message.
    ''' </summary>
    Public Sub Add(ByRef mObj As BOMGiaoDichDienThoai)
        Try
            mCol.Add(mObj.Count, mObj)
        Catch Exp As Exception
            MessageBox.Show(Exp.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Keys the record by the list size at the time of the call, giving 0, 1, 2 and so on. After a
    ''' removal the size can match a key that is still present: with keys 0, 1, 2 and key 0 removed,
    ''' the size is 2 and the next add collides.
    ''' </summary>
    Public Sub Add(ByRef mObj As BOMGiaoDichDienThoai, ByRef ColCount As Integer)
        Try
            mCol.Add(mCol.Count, mObj)
        Catch Exp As Exception
            MessageBox.Show(Exp.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Key must not be Nothing and must be comparable with the keys already stored.
    ''' </summary>
    Public Sub Add(ByRef mObj As BOMGiaoDichDienThoai, ByRef Key As Object)
        Try
            mCol.Add(Key, mObj)
        Catch Exp As Exception
            MessageBox.Show(Exp.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The Boolean only selects this overload. The key is the record's ID, which matches
    ''' Remove(mObj, True).
    ''' </summary>
    Public Sub Add(ByRef mObj As BOMGiaoDichDienThoai, ByRef KeyID As Boolean)
        Try
            mCol.Add(mObj.ID, mObj)
        Catch Exp As Exception
            MessageBox.Show(Exp.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Dim mvarNguoiDung As BSNguoiDung
    Public Property NguoiDung() As BSNguoiDung
        Get
            NguoiDung = mvarNguoiDung
        End Get
        Set(ByVal Value As BSNguoiDung)
            mvarNguoiDung = Value
        End Set
    End Property

    ''' <summary>
    ''' When this is not Nothing, each mapper copies it onto every record it builds.
    ''' </summary>
    Dim mvarReportFileName As String
    Public Property ReportFileName() As String
        Get
            ReportFileName = mvarReportFileName
        End Get
        Set(ByVal Value As String)
            mvarReportFileName = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps the OLE DB loaders' row layout onto a new record wired to ACCWork. Column 11 is ID and
    ''' columns 0 and 1 are date and time. Columns 2 to 6 fill ChuGoi, BiGoi, ThoiGianGoi, TrungKe
    ''' and Tien, column 8 is KieuCuoc and column 9 is BuuCucDen. Null columns fall back to 0, an
    ''' empty string or the fixed date literal. Any exception, such as a row with fewer than 12
    ''' columns, shows the message and returns False, which stops the calling loader.
    ''' </summary>
    Private Function GetObject(ByRef mObj As BOMGiaoDichDienThoai, ByRef mRow As Object, ByRef IsAccess As Boolean) As Boolean
        Dim vntTime As Date
        Try
            mObj = New BOMGiaoDichDienThoai
            mObj.ACCWork = Me.ACCWork
            mObj.TableName = Me.TableName
            mObj.DataIOMethod = Me.DataIOMethod
            mObj.Title = Me.Title

            If Not ReportFileName Is Nothing Then
                mObj.ReportFileName = ReportFileName
            End If

            With mObj
                .ID = IIf(Not IsDBNull(mRow(11)), mRow(11), 0)

                ' Only the hour, minute and second of column 1 are added to column 0. A midnight
                ' date plus a time of 14:05:30 gives that day at 14:05:30, and a null time adds
                ' nothing because its fallback is midnight.
                .NgayThang = IIf(Not IsDBNull(mRow(0)), mRow(0), #1/1/1900#)
                vntTime = IIf(Not IsDBNull(mRow(1)), mRow(1), #1/1/1900#)
                mObj.NgayThang = mObj.NgayThang.AddHours(vntTime.Hour)
                mObj.NgayThang = mObj.NgayThang.AddMinutes(vntTime.Minute)
                mObj.NgayThang = mObj.NgayThang.AddSeconds(vntTime.Second)

                .ChuGoi = IIf(Not IsDBNull(mRow(2)), mRow(2), "")
                .BiGoi = IIf(Not IsDBNull(mRow(3)), mRow(3), "")

                .ThoiGianGoi = IIf(Not IsDBNull(mRow(4)), mRow(4), "")
                .TrungKe = IIf(Not IsDBNull(mRow(5)), mRow(5), "")
                .Tien = IIf(Not IsDBNull(mRow(6)), mRow(6), 0)


                .KieuCuoc = IIf(Not IsDBNull(mRow(8)), mRow(8), 0)
                .BuuCucDen = IIf(Not IsDBNull(mRow(9)), mRow(9), "")

            End With

            GetObject = True

        Catch Exp As Exception
            MessageBox.Show(Exp.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Maps a Calls row read by LoadFromID(nID, DBW) onto a record wired to DBWork. Column 11 is ID
    ''' and column 0 is the full date and time. Column 1 is ChuGoi, 3 is BiGoi, 4 to 6 are
    ''' ThoiGianGoi, TrungKe and Tien, 7 is BuuCucDen and 9 is KieuCuoc, while column 10 flags
    ''' conversion of Tien. The query uses SELECT *, so these positions follow the table's column
    ''' order.
    ''' </summary>
    Private Function GetObjectFromTelephone(ByRef mObj As BOMGiaoDichDienThoai, ByRef mRow As Object) As Boolean
        Try
            mObj = New BOMGiaoDichDienThoai
            mObj.DBWork = Me.DBWork
            mObj.TableName = Me.TableName
            mObj.DataIOMethod = Me.DataIOMethod
            mObj.Title = Me.Title

            If Not ReportFileName Is Nothing Then
                mObj.ReportFileName = ReportFileName
            End If

            With mObj
                .ID = IIf(Not IsDBNull(mRow(11)), mRow(11), 0)

                .NgayThang = IIf(Not IsDBNull(mRow(0)), mRow(0), 0)

                .ChuGoi = IIf(Not IsDBNull(mRow(1)), mRow(1), "")
                .BiGoi = IIf(Not IsDBNull(mRow(3)), mRow(3), "")

                .ThoiGianGoi = IIf(Not IsDBNull(mRow(4)), mRow(4), "")
                .TrungKe = IIf(Not IsDBNull(mRow(5)), mRow(5), "")
                .Tien = IIf(Not IsDBNull(mRow(6)), mRow(6), 0)

                ' If column 10 holds 1 and TYGIA_NGAMDINH is positive, Tien is divided by the rate
                ' and rounded to two decimals: 50000 at a rate of 25000 becomes 2. A rate of 0 or
                ' less leaves Tien as it is, which also avoids dividing by zero. Math.Round rounds
                ' halves to even, so a quotient of 1.125 becomes 1.12.
                If Not IsDBNull(mRow(10)) Then
                    If mRow(10) = 1 Then
                        If TYGIA_NGAMDINH > 0 Then
                            mObj.Tien = Math.Round(mObj.Tien / TYGIA_NGAMDINH, 2)
                        End If
                    End If
                End If

                .BuuCucDen = IIf(Not IsDBNull(mRow(7)), mRow(7), "")
                .KieuCuoc = IIf(Not IsDBNull(mRow(9)), mRow(9), 0)
            End With

            GetObjectFromTelephone = True

        Catch Exp As Exception
            MessageBox.Show(Exp.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Maps the SQL loaders' layout, which runs from column 0 as ID, Parent, NgayThang, ChuGoi,
    ''' BiGoi, ThoiGianGoi, TrungKe, Tien, KieuCuoc, BuuCucDen, the NguoiDung ID, CapDo and TGTN.
    ''' Only this mapper fills Parent, CapDo and TGTN and loads NguoiDung. It returns False after
    ''' the message on any exception.
    ''' </summary>
    Private Function GetObject(ByRef mObj As BOMGiaoDichDienThoai, ByRef mRow As Object) As Boolean
        Try
            mObj = New BOMGiaoDichDienThoai
            mObj.DBWork = Me.DBWork
            mObj.TableName = Me.TableName
            mObj.DataIOMethod = Me.DataIOMethod
            mObj.Title = Me.Title

            If Not ReportFileName Is Nothing Then
                mObj.ReportFileName = ReportFileName
            End If

            With mObj
                .ID = IIf(Not IsDBNull(mRow(0)), mRow(0), 0)

                .Parent = IIf(Not IsDBNull(mRow(1)), mRow(1), 0)
                .NgayThang = IIf(Not IsDBNull(mRow(2)), mRow(2), 0)
                .ChuGoi = IIf(Not IsDBNull(mRow(3)), mRow(3), "")

                .BiGoi = IIf(Not IsDBNull(mRow(4)), mRow(4), "")

                .ThoiGianGoi = IIf(Not IsDBNull(mRow(5)), mRow(5), "")
                .TrungKe = IIf(Not IsDBNull(mRow(6)), mRow(6), "")
                .Tien = IIf(Not IsDBNull(mRow(7)), mRow(7), 0)


                .KieuCuoc = IIf(Not IsDBNull(mRow(8)), mRow(8), 0)
                .BuuCucDen = IIf(Not IsDBNull(mRow(9)), mRow(9), "")
                .NguoiDung.ID = IIf(Not IsDBNull(mRow(10)), mRow(10), 0)
                .CapDo = IIf(Not IsDBNull(mRow(11)), mRow(11), 0)
                .TGTN = IIf(Not IsDBNull(mRow(12)), mRow(12), 0)
            End With

            ' NguoiDung is given the same DBWork and its Load runs once per row. For this reason
            ' the loaders close their reader before mapping, since an open SqlDataReader blocks
            ' other commands on its connection unless multiple active result sets are enabled.
            ' TableNameNguoiDung replaces NguoiDung's table only when it is set.
            mObj.NguoiDung.DBWork = Me.DBWork
            mObj.NguoiDung.DataIOMethod = Me.DataIOMethod
            If Not Me.TableNameNguoiDung Is Nothing Then
                mObj.NguoiDung.TableName = Me.TableNameNguoiDung
            End If
            mObj.NguoiDung.Load()

            GetObject = True

        Catch Exp As Exception
            MessageBox.Show(Exp.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Runs the procedure TableName plus "_Load_All" on DBWork, which must already be open, and
    ''' maps rows with the SQL-layout GetObject. Records are appended to the existing contents, so
    ''' call RemoveAll first for a fresh load. If a row fails to map, the function returns False and
    ''' keeps the records added so far.
    ''' </summary>
    Public Function LoadAll(Optional ByRef prg As Object = Nothing) As Boolean
        '================================================================================
        Dim mSqlComm As New SqlCommand
        Dim mRd As SqlDataReader
        Dim sSql As String
        Dim objVal As Object
        Dim mColRaw As ArrayList
        Dim mRowVals() As Object
        Dim mObj As BOMGiaoDichDienThoai
        '================================================================================

        Try
            sSql = Me.TableName & "_Load_All"
            mSqlComm.CommandText = sSql
            mSqlComm.Connection = Me.DBWork
            mSqlComm.CommandType = CommandType.StoredProcedure

            mRd = mSqlComm.ExecuteReader

            '---Read the result set to a temporary collection----------------------
            mColRaw = New ArrayList
            While mRd.Read
                ' A fresh array is needed for each row because GetValues fills the array in place.
                ' Reusing one array would leave every ArrayList entry holding the last row's
                ' values.
                ReDim mRowVals(mRd.FieldCount - 1)
                mRd.GetValues(mRowVals)
                mColRaw.Add(mRowVals)
                mRowVals = Nothing
            End While
            mRd.Close()

            ' prg is late bound. Any object with writable Maximum and Value members works, such as
            ' a ProgressBar. It is set to the row count first and reset to 0 once all are loaded.
            If Not prg Is Nothing Then
                prg.Maximum = mColRaw.Count
                prg.Value = 0
            End If
            For Each objVal In mColRaw
                'Calling GetObject method to loads Object
                If Not Me.GetObject(mObj, objVal) Then Exit Function
                Me.Add(mObj)
                If Not prg Is Nothing Then
                    ' The count rises once per stored record, so it reaches Maximum when every row
                    ' is stored. An early Exit Function leaves the bar partly filled and skips the
                    ' reset.
                    prg.Value += 1
                End If

                mObj = Nothing
            Next

            If Not prg Is Nothing Then
                prg.Value = 0
            End If

            LoadAll = True

        Catch Exp As Exception
            MessageBox.Show(Exp.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Function

    '====================================================================
    Public Function LoadAll(ByRef IsAccess As Boolean) As Boolean
        '================================================================================
        Dim mSqlComm As New OleDbCommand
        ' OLE DB counterpart of LoadAll: it runs the same procedure name on ACCWork, maps with the
        ' OLE DB layout and reports no progress.
        Dim mRd As OleDbDataReader
        Dim sSql As String
        Dim objVal As Object
        Dim mColRaw As ArrayList
        Dim mRowVals() As Object
        Dim mObj As BOMGiaoDichDienThoai
        '================================================================================

        Try
            sSql = Me.TableName & "_Load_All"

            mSqlComm.CommandText = sSql
            mSqlComm.Connection = Me.ACCWork
            mSqlComm.CommandType = CommandType.StoredProcedure

            mRd = mSqlComm.ExecuteReader

            '---Read the result set to a temporary collection----------------------
            mColRaw = New ArrayList
            While mRd.Read
                ReDim mRowVals(mRd.FieldCount - 1)
                mRd.GetValues(mRowVals)
                mColRaw.Add(mRowVals)
                mRowVals = Nothing
            End While
            mRd.Close()

            '---Loop throught Temporary collection---------------------------------
            For Each objVal In mColRaw
                'Calling GetObject method to loads Object
                If Not Me.GetObject(mObj, objVal, True) Then Exit Function
                Me.Add(mObj)
                mObj = Nothing
            Next

            LoadAll = True

        Catch Exp As Exception
            MessageBox.Show(Exp.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Function

    ''' <summary>
    ''' Returns a new collection with the records whose Parent equals ParentID, in this list's key
    ''' order, or an empty one when none match. The new collection is built with the default
    ''' constructor, so it carries the default TableName and none of this collection's connections
    ''' or Title. It returns Nothing after the message if anything throws.
    ''' </summary>
    Public Function FindAllChildrent(ByRef ParentID As Integer) As BOMColGiaoDichDienThoai
        Dim mObj As BOMGiaoDichDienThoai
        Dim mChild As BOMColGiaoDichDienThoai

        Try
            mChild = New BOMColGiaoDichDienThoai
            For Each mObj In mCol.Values
                If mObj.Parent = ParentID Then
                    mChild.Add(mObj)
                End If
            Next

            Return mChild

        Catch Exp As Exception
            MessageBox.Show(Exp.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Function

    Public Function LoadByParent(ByRef Parent As Integer, Optional ByRef prg As Object = Nothing) As Boolean
        '================================================================================
        Dim mSqlComm As New SqlCommand
        Dim mRd As SqlDataReader
        Dim sSql As String
        Dim objVal As Object
        Dim mColRaw As ArrayList
        Dim mRowVals() As Object
        Dim mObj As BOMGiaoDichDienThoai
        '================================================================================

        Try
            sSql = Me.TableName & "_Load_ByParent"
            mSqlComm.CommandText = sSql
            mSqlComm.Connection = Me.DBWork

            mSqlComm.Parameters.Add("@mvarParent", Parent)

            mSqlComm.CommandType = CommandType.StoredProcedure

            mRd = mSqlComm.ExecuteReader

            '---Read the result set to a temporary collection----------------------
            mColRaw = New ArrayList
            While mRd.Read
                ReDim mRowVals(mRd.FieldCount - 1)
                mRd.GetValues(mRowVals)
                mColRaw.Add(mRowVals)
                mRowVals = Nothing
            End While
            mRd.Close()

            If Not prg Is Nothing Then
                prg.Maximum = mColRaw.Count
                prg.Value = 0
            End If

            '---Loop throught Temporary collection---------------------------------
            For Each objVal In mColRaw
                'Calling GetObject method to loads Object
                If Not Me.GetObject(mObj, objVal) Then Exit Function
                Me.Add(mObj)

                If Not prg Is Nothing Then
                    prg.Value += 1
                End If

                mObj = Nothing
            Next

            If Not prg Is Nothing Then
                prg.Value = 0
            End If

            LoadByParent = True

        Catch Exp As Exception
            MessageBox.Show(Exp.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Function

    ''' <summary>
    ''' OLE DB counterpart through ACCWork that maps with the OLE DB layout and reports no progress.
    ''' </summary>
    Public Function LoadByParent(ByRef Parent As Integer, ByRef IsAccess As Boolean) As Boolean
        '================================================================================
        Dim mSqlComm As New OleDbCommand
        Dim mRd As OleDbDataReader
        Dim sSql As String
        Dim objVal As Object
        Dim mColRaw As ArrayList
        Dim mRowVals() As Object
        Dim mObj As BOMGiaoDichDienThoai
        '================================================================================

        Try
            sSql = Me.TableName & "_Load_ByParent"

            mSqlComm.CommandText = sSql
            mSqlComm.Connection = Me.ACCWork

            mSqlComm.Parameters.Add("@mvarParent", Parent)

            mSqlComm.CommandType = CommandType.StoredProcedure

            mRd = mSqlComm.ExecuteReader

            '---Read the result set to a temporary collection----------------------
            mColRaw = New ArrayList
            While mRd.Read
                ReDim mRowVals(mRd.FieldCount - 1)
                mRd.GetValues(mRowVals)
                mColRaw.Add(mRowVals)
                mRowVals = Nothing
            End While
            mRd.Close()

            '---Loop throught Temporary collection---------------------------------
            For Each objVal In mColRaw
                'Calling GetObject method to loads Object
                If Not Me.GetObject(mObj, objVal, True) Then Exit Function
                Me.Add(mObj)
                mObj = Nothing
            Next

            LoadByParent = True

        Catch Exp As Exception
            MessageBox.Show(Exp.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Function

    ''' <summary>
    ''' Runs TableName plus "_Load_ByNgayThang" with both dates, including their time parts. That
    ''' procedure decides whether the range ends are inclusive.
    ''' </summary>
    Public Function LoadByNgayThang(ByRef NgayDau As Date, ByRef NgayCuoi As Date, Optional ByRef prg As Object = Nothing) As Boolean
        '================================================================================
        Dim mSqlComm As New SqlCommand
        Dim mRd As SqlDataReader
        Dim sSql As String
        Dim objVal As Object
        Dim mColRaw As ArrayList
        Dim mRowVals() As Object
        Dim mObj As BOMGiaoDichDienThoai
        '================================================================================

        Try
            sSql = Me.TableName & "_Load_ByNgayThang"
            mSqlComm.CommandText = sSql
            mSqlComm.Connection = Me.DBWork

            mSqlComm.Parameters.Add("@mvarNgayDau", NgayDau)
            mSqlComm.Parameters.Add("@mvarNgayCuoi", NgayCuoi)

            mSqlComm.CommandType = CommandType.StoredProcedure

            mRd = mSqlComm.ExecuteReader

            '---Read the result set to a temporary collection----------------------
            mColRaw = New ArrayList
            While mRd.Read
                ReDim mRowVals(mRd.FieldCount - 1)
                mRd.GetValues(mRowVals)
                mColRaw.Add(mRowVals)
                mRowVals = Nothing
            End While
            mRd.Close()

            If Not prg Is Nothing Then
                prg.Maximum = mColRaw.Count
                prg.Value = 0
            End If

            '---Loop throught Temporary collection---------------------------------
            For Each objVal In mColRaw
                'Calling GetObject method to loads Object
                If Not Me.GetObject(mObj, objVal) Then Exit Function
                Me.Add(mObj)

                If Not prg Is Nothing Then
                    prg.Value += 1
                End If

                mObj = Nothing
            Next

            If Not prg Is Nothing Then
                prg.Value = 0
            End If

            LoadByNgayThang = True

        Catch Exp As Exception
            MessageBox.Show(Exp.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Function

    Public Function LoadByNgayThang(ByRef NgayDau As Date, ByRef NgayCuoi As Date, ByRef OnlyGuestRoom As Integer, Optional ByRef prg As Object = Nothing) As Boolean
        '================================================================================
        Dim mSqlComm As New SqlCommand
        Dim mRd As SqlDataReader
        Dim sSql As String
        Dim objVal As Object
        Dim mColRaw As ArrayList
        Dim mRowVals() As Object
        Dim mObj As BOMGiaoDichDienThoai
        '================================================================================

        Try
            sSql = Me.TableName & "_Load_ByNgayThang"
            mSqlComm.CommandText = sSql
            mSqlComm.Connection = Me.DBWork

            mSqlComm.Parameters.Add("@mvarNgayDau", NgayDau)
            mSqlComm.Parameters.Add("@mvarNgayCuoi", NgayCuoi)
            mSqlComm.Parameters.Add("@mvarInHouseOnly", OnlyGuestRoom)

            mSqlComm.CommandType = CommandType.StoredProcedure

            mRd = mSqlComm.ExecuteReader

            '---Read the result set to a temporary collection----------------------
            mColRaw = New ArrayList
            While mRd.Read
                ReDim mRowVals(mRd.FieldCount - 1)
                mRd.GetValues(mRowVals)
                mColRaw.Add(mRowVals)
                mRowVals = Nothing
            End While
            mRd.Close()
            If Not prg Is Nothing Then
                prg.Maximum = mColRaw.Count
                prg.Value = 0
            End If

            '---Loop throught Temporary collection---------------------------------
            For Each objVal In mColRaw
                'Calling GetObject method to loads Object
                If Not Me.GetObject(mObj, objVal) Then Exit Function
                Me.Add(mObj)
                If Not prg Is Nothing Then
                    prg.Value += 1
                End If

                mObj = Nothing
            Next

            If Not prg Is Nothing Then
                prg.Value = 0
            End If

            LoadByNgayThang = True

        Catch Exp As Exception
            MessageBox.Show(Exp.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Function

    Public Function LoadFromID(ByVal ID As Integer, ByRef IsAccess As Boolean) As Boolean
        '================================================================================
        Dim mSqlComm As New OleDbCommand
        Dim mRd As OleDbDataReader
        Dim sSql As String
        Dim objVal As Object
        Dim mColRaw As ArrayList
        Dim mRowVals() As Object
        Dim mObj As BOMGiaoDichDienThoai
        '================================================================================

        Try
            sSql = "BangCuoc_Load"

            mSqlComm.CommandText = sSql
            mSqlComm.Connection = Me.ACCWork

            mSqlComm.Parameters.Add("@mvarID", ID)

            mSqlComm.CommandType = CommandType.StoredProcedure

            mRd = mSqlComm.ExecuteReader

            '---Read the result set to a temporary collection----------------------
            mColRaw = New ArrayList
            While mRd.Read
                ReDim mRowVals(mRd.FieldCount - 1)
                mRd.GetValues(mRowVals)
                mColRaw.Add(mRowVals)
                mRowVals = Nothing
            End While
            mRd.Close()

            '---Loop throught Temporary collection---------------------------------
            For Each objVal In mColRaw
                'Calling GetObject method to loads Object
                If Not Me.GetObject(mObj, objVal, True) Then Exit Function
                Me.Add(mObj)
                mObj = Nothing
            Next

            LoadFromID = True

        Catch Exp As Exception
            MessageBox.Show(Exp.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Function

    '====================================================================
    Public Function LoadFromID(ByVal nID As Integer, ByRef DBW As SqlConnection) As Boolean
        '================================================================================
        Dim mSqlComm As New SqlCommand
        Dim mRd As SqlDataReader
        Dim sSql As String
        Dim objVal As Object
        Dim mColRaw As ArrayList
        Dim mRowVals() As Object
        Dim mObj As BOMGiaoDichDienThoai
        '================================================================================

        Try
            ' Selects every Calls row whose ID is at least nID, not just the row equal to it. The
            ' query runs on the open connection DBW, but the mapped records are wired to DBWork.
            sSql = "SELECT * FROM Calls WHERE [ID]>=" & nID

            mSqlComm.CommandText = sSql
            mSqlComm.Connection = DBW
            mSqlComm.CommandType = CommandType.Text

            mRd = mSqlComm.ExecuteReader

            '---Read the result set to a temporary collection----------------------
            mColRaw = New ArrayList
            While mRd.Read
                ReDim mRowVals(mRd.FieldCount - 1)
                mRd.GetValues(mRowVals)
                mColRaw.Add(mRowVals)
                mRowVals = Nothing
            End While
            mRd.Close()

            '---Loop throught Temporary collection---------------------------------
            For Each objVal In mColRaw
                'Calling GetObjectFromTelephone method to loads Object
                If Not Me.GetObjectFromTelephone(mObj, objVal) Then Exit Function
                Me.Add(mObj)
                mObj = Nothing
            Next

            LoadFromID = True

        Catch Exp As Exception
            MessageBox.Show(Exp.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Function

    '====================================================================
    Public Function LoadByNgayThang(ByRef NgayDau As Date, ByRef NgayCuoi As Date, ByRef IsAccess As Boolean) As Boolean
        '================================================================================
        Dim mSqlComm As New OleDbCommand
        Dim mRd As OleDbDataReader
        Dim sSql As String
        Dim objVal As Object
        Dim mColRaw As ArrayList
        Dim mRowVals() As Object
        Dim mObj As BOMGiaoDichDienThoai
        '================================================================================

        Try
            ' OLE DB date-range load on ACCWork that uses the same procedure and parameter names
            ' as the SQL version and reports no progress.
            sSql = Me.TableName & "_Load_ByNgayThang"

            mSqlComm.CommandText = sSql
            mSqlComm.Connection = Me.ACCWork

            mSqlComm.Parameters.Add("@mvarNgayDau", NgayDau)
            mSqlComm.Parameters.Add("@mvarNgayCuoi", NgayCuoi)

            mSqlComm.CommandType = CommandType.StoredProcedure

            mRd = mSqlComm.ExecuteReader

            '---Read the result set to a temporary collection----------------------
            mColRaw = New ArrayList
            While mRd.Read
                ReDim mRowVals(mRd.FieldCount - 1)
                mRd.GetValues(mRowVals)
                mColRaw.Add(mRowVals)
                mRowVals = Nothing
            End While
            mRd.Close()

            '---Loop throught Temporary collection---------------------------------
            For Each objVal In mColRaw
                'Calling GetObject method to loads Object
                If Not Me.GetObject(mObj, objVal, True) Then Exit Function
                Me.Add(mObj)
                mObj = Nothing
            Next

            LoadByNgayThang = True

        Catch Exp As Exception
            MessageBox.Show(Exp.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Function

    '====================================================================
    Public Overrides Function Delete() As Boolean
        ' Deletes each record according to its DataIOMethod: SqlDatabase records get Delete(True),
        ' Mixed records get Delete() and other modes are skipped. The list is then cleared,
        ' skipped records included. An exception from a record stops the loop, keeps the list and
        ' returns False.
        Dim mObj As BOMGiaoDichDienThoai

        Try
            For Each mObj In mCol.Values
                If mObj.DataIOMethod = BNHEnumData.BNHDatabeseIOMethod.SqlDatabase Then
                    mObj.Delete(True)

                ElseIf mObj.DataIOMethod = BNHEnumData.BNHDatabeseIOMethod.Mixed Then
                    mObj.Delete()
                End If
            Next

            Me.RemoveAll()

            Delete = True

        Catch Exp As Exception
            MessageBox.Show(Exp.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Function

    '====================================================================
    Public Overrides Function Save() As Boolean
        ' Uses the same dispatch as Delete, calling Save(True) for SqlDatabase records and Save()
        ' for Mixed ones. The list itself is left unchanged.
        Dim mObj As BOMGiaoDichDienThoai

        Try
            For Each mObj In mCol.Values
                If mObj.DataIOMethod = BNHEnumData.BNHDatabeseIOMethod.SqlDatabase Then
                    mObj.Save(True)

                ElseIf mObj.DataIOMethod = BNHEnumData.BNHDatabeseIOMethod.Mixed Then
                    mObj.Save()
                End If
            Next

            Save = True

        Catch Exp As Exception
            MessageBox.Show(Exp.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Function

    ''' <summary>
    ''' Looks the key up directly and returns Nothing for a missing key. Integer arguments bind to
    ''' the overload below, so this one handles other key types, such as String or Long.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As BOMGiaoDichDienThoai
        Get
            Try
                Item = CType(mCol.Item(vntIndexKey), BOMGiaoDichDienThoai)
            Catch Exp As Exception
                MessageBox.Show(Exp.Message)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' nPos is passed to the SortedList as a key, not a position. It finds a record only when an
    ''' Integer key of that value is stored, otherwise it returns Nothing. Keys of another type make
    ''' the comparison throw, which is shown in a message box.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal nPos As Integer) As BOMGiaoDichDienThoai
        Get
            Try
                Item = CType(mCol.Item(nPos), BOMGiaoDichDienThoai)
            Catch Exp As Exception
                MessageBox.Show(Exp.Message)
            End Try
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Count = mCol.Count
        End Get
    End Property

    ''' <summary>
    ''' Yields the records in ascending key order. Adding or removing records during a For Each
    ''' makes the enumerator throw.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = mCol.Values.GetEnumerator
    End Function

    ''' <summary>
    ''' Removes by Count, the key Add(mObj) uses. SortedList.Remove ignores an absent key, so
    ''' removing a missing record does nothing.
    ''' </summary>
    Public Sub Remove(ByRef mObj As BOMGiaoDichDienThoai)
        Try
            mCol.Remove(mObj.Count)
        Catch Exp As Exception
            MessageBox.Show(Exp.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Removes by ID, the key Add(mObj, True) uses.
    ''' </summary>
    Public Sub Remove(ByRef mObj As BOMGiaoDichDienThoai, ByRef KeyID As Boolean)
        Try
            mCol.Remove(mObj.ID)
        Catch Exp As Exception
            MessageBox.Show(Exp.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the entry whose key equals ColCount.
    ''' </summary>
    Public Sub Remove(ByRef mObj As BOMGiaoDichDienThoai, ByRef ColCount As Integer)
        Try
            mCol.Remove(ColCount)
        Catch Exp As Exception
            MessageBox.Show(Exp.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' A Nothing key makes the SortedList throw, which is caught and shown.
    ''' </summary>
    Public Sub Remove(ByRef Key As Object)
        Try
            mCol.Remove(Key)
        Catch Exp As Exception
            MessageBox.Show(Exp.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The default name gives procedures such as DATA_BOMGiaoDichDienThoai_Load_All.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.TableName = "DATA_BOMGiaoDichDienThoai"
    End Sub

    ''' <summary>
    ''' Table replaces the default name, so the name "X" yields procedures such as
    ''' X_Load_ByNgayThang. BangCuoc_Load and the Calls query are unaffected.
    ''' </summary>
    Public Sub New(ByVal Table As String)
        MyBase.New()
        Me.TableName = "DATA_BOMGiaoDichDienThoai"
        Me.TableName = Table
    End Sub

    ''' <summary>
    ''' Shows frmGiaoDichDienThoai modally around one newly created record that carries this
    ''' collection's TableName, DBWork and DataIOMethod. The form receives this collection as Col,
    ''' the save flag and the login user if one is given. The form's InputData is set True before
    ''' the dialog and again on OK. So a False result comes only from the form's own code or from an
    ''' exception.
    ''' </summary>
    Public Overridable Function InputData( _
    Optional ByRef frmCaption As String = "", _
    Optional ByRef bIsSaveInput As Boolean = True, _
    Optional ByRef mObjLogin As BSNguoiDung = Nothing) As Boolean

        Dim mfrm As frmGiaoDichDienThoai
        mfrm = New frmGiaoDichDienThoai

        Try
            With mfrm
                .InputData = True
                .IsSaveInput = bIsSaveInput
                .Col = Me
                If Not mObjLogin Is Nothing Then .UserLogin = mObjLogin

                .mObject = New BOMGiaoDichDienThoai(Me.TableName)
                .mObject.DBWork = Me.DBWork
                .mObject.DataIOMethod = Me.DataIOMethod
                .mObject.SetControlToObject(mfrm)

                ' A blank or whitespace-only caption keeps the form's own title.
                If Trim(frmCaption) <> "" Then
                    .Text = frmCaption
                End If

                .PrepareControls()
                .mObject.ShowObject()
                .SetStatusControls()

                .ShowDialog()

                If .DialogResult = DialogResult.OK Then
                    .InputData = True
                End If
            End With

            InputData = mfrm.InputData
            mfrm.Dispose()
            mfrm = Nothing
        Catch Exp As Exception
            MessageBox.Show(Exp.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            InputData = False

        End Try
    End Function

    '====================================================================
    Public Overridable Function ShowToListView(ByRef Lv As ListView, Optional ByVal AddItem As Boolean = False) As Boolean
        '------------------------------------------------------------
        Dim i As Integer
        ' This method has no error handler, so exceptions reach the caller. With AddItem set, a
        ' Nothing Lv fails at Items.Add. Clearing ListViewItemSorter stops a custom comparer from
        ' reordering rows as they are added.
        Dim lvItem As ListViewItem
        Dim mObject As BOMGiaoDichDienThoai
        '===========================================================

        If Not Lv Is Nothing Then Lv.ListViewItemSorter = Nothing

        ' The optional first row reads "Add New..." and is tagged BNH_ADDNEW to set it apart from
        ' record rows. It gets one empty subitem per column and a bold copy of its font.
        If AddItem Then
            lvItem = New ListViewItem
            lvItem.Text = "Add New..."
            lvItem.Tag = "BNH_ADDNEW"
            Lv.Items.Add(lvItem)

            For i = 1 To Lv.Columns.Count
                lvItem.SubItems.Add("")
            Next

            lvItem.Font = New System.Drawing.Font(lvItem.Font, lvItem.Font.Style Or FontStyle.Bold)
        End If

        ' Each record draws its own row, in key order.
        For Each mObject In mCol.Values
            mObject.ShowToListView(Lv)
            mObject = Nothing
        Next
    End Function

    ''' <summary>
    ''' Adds the record objects themselves, so the box displays each one's ToString and SelectedItem
    ''' returns the record.
    ''' </summary>
    Public Overridable Function ShowToComboBox(ByRef cbShow As ComboBox) As Boolean
        '------------------------------------------------------------------------------------------
        Dim mObject As BOMGiaoDichDienThoai
        '------------------------------------------------------------------------------------------

        Try
            cbShow.Items.Clear()

            For Each mObject In mCol.Values
                cbShow.Items.Add(mObject)
                mObject = Nothing
            Next

            ShowToComboBox = True

        Catch Exp As Exception
            MessageBox.Show(Exp.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Scans linearly in key order and returns the first record with a matching ID, or Nothing if
    ''' none matches.
    ''' </summary>
    Public Function FindByID(ByRef ID As Integer) As BOMGiaoDichDienThoai
        Try
            Dim mObj As BOMGiaoDichDienThoai
            For Each mObj In Me
                If mObj.ID = ID Then
                    Return mObj
                End If
            Next

        Catch Exp As Exception
            MessageBox.Show(Exp.Message.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Empties only the in-memory list and deletes nothing from any database.
    ''' </summary>
    Public Sub RemoveAll()
        mCol.Clear()
    End Sub

    ''' <summary>
    ''' Passes IsAccess to every record regardless of its DataIOMethod. The first exception stops
    ''' the loop, so the records after it are not saved.
    ''' </summary>
    Public Overrides Function Save(ByRef IsAccess As Boolean) As Boolean
        Dim mObj As BOMGiaoDichDienThoai
        Try
            For Each mObj In Me
                mObj.Save(IsAccess)
            Next

            Save = True
        Catch ex As Exception
            MessageBox.Show(ex.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' If any record throws, the list is kept and the records after it are not deleted.
    ''' </summary>
    Public Overrides Function Delete(ByRef IsAccess As Boolean) As Boolean
        Dim mObj As BOMGiaoDichDienThoai
        Try
            For Each mObj In Me
                mObj.Delete(IsAccess)
            Next
            Me.RemoveAll()

            Delete = True
        Catch ex As Exception
            MessageBox.Show(ex.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Rate read only by GetObjectFromTelephone for rows flagged in column 10. Its default of 0
    ''' turns conversion off.
    ''' </summary>
    Public TYGIA_NGAMDINH As Double
    ''' <summary>
    ''' Sums Tien over all records, and an empty list gives 0. If a record throws, the message is
    ''' shown and the partial sum is returned.
    ''' </summary>
    Public Function TongSoTien() As Double
        Dim mObj As BOMGiaoDichDienThoai
        Try
            For Each mObj In Me
                TongSoTien += mObj.Tien
            Next

        Catch ex As Exception
            MessageBox.Show(ex.ToString, Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Given to each record's NguoiDung by the SQL-layout GetObject. When it is Nothing, NguoiDung
    ''' keeps its own table.
    ''' </summary>
    Dim mvarTableNameNguoiDung As String
    Public Property TableNameNguoiDung() As String
        Get
            TableNameNguoiDung = mvarTableNameNguoiDung
        End Get
        Set(ByVal Value As String)
            mvarTableNameNguoiDung = Value
        End Set
    End Property
End Class
