' Holds one record of the DATA_BOMGiaoDichDienThoai table (the default TableName) and moves it
' between a frmGiaoDichDienThoai dialog and a database, using SQL Server through DBWork or OleDb
' through ACCWork. The overloads that take an IsAccess argument use ACCWork, and the others use
' DBWork. Every stored procedure name is TableName plus a suffix such as _Load, _Insert, _Update
' or _Delete. Show binds the dialog's controls to the WithEvents fields through
' SetControlToObject, and only then can ShowObject, ResetControls and TakeObject work, because
' they read and write through those fields. Most errors are shown in a message box, and the method
' then returns False.
Option Explicit On 

#Region "Imports"

#Region "Use"

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports BLData60
Imports BLData60.BNHDataLibrary
Imports BNH_SECURYTY05
Imports BSHotelSercurity
Imports BSHotelSercurity.BSHSubFunctions

#End Region

#End Region

#Region "Class"

''' <summary>
''' Inherits TableName, DBWork, ACCWork, DataIOMethod and Title from BNHBaseDataClass; every
''' database method here relies on them being set before it is called.
''' </summary>
Public Class BOMGiaoDichDienThoai
    Inherits BNHBaseDataClass

#Region "Const"

#Region "Table Name"

    ''' <summary>
    ''' Passed as TableID on the action record that the SQL Save writes, so that the record can be
    ''' tied back to this table.
    ''' </summary>
    Public Const TABLE_ID As Integer = 200

#End Region

#End Region

#Region "Variable"

#Region "Global Variables"

    ''' <summary>
    ''' Shared across all instances and incremented by each constructor. The first object created
    ''' gets 1, the next gets 2, and so on.
    ''' </summary>
    Private Shared mvarCount As Integer
    ''' <summary>
    ''' Snapshot of the shared counter taken at construction, so Count returns this object's
    ''' creation number and does not change when later objects are built.
    ''' </summary>
    Private mvarCountMe As Integer

#End Region

#End Region

#Region "Properties"

    Public ReadOnly Property Count() As Integer
        Get
            Count = mvarCountMe
        End Get
    End Property

#Region "IsSpyAction"

    ''' <summary>
    ''' Defaults to True. When it is True, a successful SQL Save also saves a BSTheoDoiHanhDong
    ''' record; the Access Save never logs, whatever this is set to.
    ''' </summary>
    Private mvarIsSpyAction As Boolean = True

    Public Property IsSpyAction() As Boolean
        Get
            IsSpyAction = mvarIsSpyAction
        End Get
        Set(ByVal Value As Boolean)
            mvarIsSpyAction = Value
        End Set
    End Property

#End Region

#Region "ReportFileName"

    ''' <summary>
    ''' Stored here and carried over by Copy; no method in this class reads it.
    ''' </summary>
    Private mvarReportFileName As String

    'Report object which is used to print
    Public Property ReportFileName() As String
        Get
            ReportFileName = mvarReportFileName
        End Get
        Set(ByVal Value As String)
            mvarReportFileName = Value
        End Set
    End Property

#End Region

#Region "Efficient Properties of Form"

#Region "Controls Variables"

    ''' <summary>
    ''' These stay Nothing until SetControlToObject copies them from a form. Because they are
    ''' WithEvents, that assignment is what attaches the Handles handlers below, and assigning a
    ''' different form's control detaches the old one.
    ''' </summary>
    Private WithEvents cmdOK As System.Windows.Forms.Button
    Private WithEvents cmdCancel As System.Windows.Forms.Button
    Private WithEvents cmdNone As System.Windows.Forms.Button
    Private WithEvents cmdPrint As System.Windows.Forms.Button

    Private WithEvents txtNgayThang As System.Windows.Forms.TextBox
    Private WithEvents txtChuGoi As System.Windows.Forms.TextBox
    Private WithEvents txtBiGoi As System.Windows.Forms.TextBox
    Private WithEvents txtThoiGianGoi As System.Windows.Forms.TextBox
    Private WithEvents txtTrungKe As System.Windows.Forms.TextBox
    Private WithEvents txtTien As System.Windows.Forms.TextBox
    Private WithEvents txtKieuCuoc As System.Windows.Forms.TextBox
    Private WithEvents txtBuuCucDen As System.Windows.Forms.TextBox
    Private WithEvents cboNguoiDung As System.Windows.Forms.ComboBox
    Private WithEvents txtCapDo As System.Windows.Forms.TextBox
    Private WithEvents txtTGTN As System.Windows.Forms.TextBox

#End Region

#End Region

#Region "Variables mapping with Fields in Table"

    ''' <summary>
    ''' Zero means the record has not been stored yet: Save then takes the new key back from the
    ''' database, Delete returns True without a call, and ShowObject disables printing.
    ''' </summary>
    Private mvarID As Integer
    ''' <summary>
    ''' Sent on save and used as the only key by DeleteByParent.
    ''' </summary>
    Private mvarParent As Integer

    ''' <summary>
    ''' #1/1/1900# marks an empty date. The constructors and TakeObject (on blank text) set it, and
    ''' ShowObject shows Now in its place.
    ''' </summary>
    Private mvarNgayThang As Date
    Private mvarChuGoi As String
    Private mvarBiGoi As String
    Private mvarThoiGianGoi As String
    Private mvarTrungKe As String
    ''' <summary>
    ''' Shown and listed with two decimals, for example 1234.5 appears as "1,234.50" under the en-US
    ''' culture.
    ''' </summary>
    Private mvarTien As Double
    Private mvarKieuCuoc As Integer
    Private mvarBuuCucDen As String

    ''' <summary>
    ''' Each constructor creates a new instance, so it is not Nothing unless the property is set to
    ''' Nothing. The SQL GetObject sets its ID and loads it, and both Saves send its ID.
    ''' </summary>
    Private mvarNguoiDung As BSNguoiDung
    Private mvarCapDo As Integer
    ''' <summary>
    ''' TakeObject overwrites it with Now, and the SQL Save replaces it with the server date when
    ''' DBWork is open.
    ''' </summary>
    Private mvarTGTN As Date

#End Region

#Region "Properties mapping with Fields in Table"

    Public Property ID() As Integer
        Get
            ID = mvarID
        End Get
        Set(ByVal Value As Integer)
            mvarID = Value
        End Set
    End Property

    Public Property Parent() As Integer
        Get
            Parent = mvarParent
        End Get
        Set(ByVal Value As Integer)
            mvarParent = Value
        End Set
    End Property

    Public Property NgayThang() As Date
        Get
            NgayThang = mvarNgayThang
        End Get
        Set(ByVal Value As Date)
            mvarNgayThang = Value
        End Set
    End Property

    Public Property ChuGoi() As String
        Get
            ChuGoi = mvarChuGoi
        End Get
        Set(ByVal Value As String)
            mvarChuGoi = Value
        End Set
    End Property

    Public Property BiGoi() As String
        Get
            BiGoi = mvarBiGoi
        End Get
        Set(ByVal Value As String)
            mvarBiGoi = Value
        End Set
    End Property

    Public Property ThoiGianGoi() As String
        Get
            ThoiGianGoi = mvarThoiGianGoi
        End Get
        Set(ByVal Value As String)
            mvarThoiGianGoi = Value
        End Set
    End Property

    Public Property TrungKe() As String
        Get
            TrungKe = mvarTrungKe
        End Get
        Set(ByVal Value As String)
            mvarTrungKe = Value
        End Set
    End Property

    Public Property Tien() As Double
        Get
            Tien = mvarTien
        End Get
        Set(ByVal Value As Double)
            mvarTien = Value
        End Set
    End Property

    Public Property KieuCuoc() As Integer
        Get
            KieuCuoc = mvarKieuCuoc
        End Get
        Set(ByVal Value As Integer)
            mvarKieuCuoc = Value
        End Set
    End Property

    Public Property BuuCucDen() As String
        Get
            BuuCucDen = mvarBuuCucDen
        End Get
        Set(ByVal Value As String)
            mvarBuuCucDen = Value
        End Set
    End Property

    Public Property NguoiDung() As BSNguoiDung
        Get
            NguoiDung = mvarNguoiDung
        End Get
        Set(ByVal Value As BSNguoiDung)
            mvarNguoiDung = Value
        End Set
    End Property

    Public Property CapDo() As Integer
        Get
            CapDo = mvarCapDo
        End Get
        Set(ByVal Value As Integer)
            mvarCapDo = Value
        End Set
    End Property

    Public Property TGTN() As Date
        Get
            TGTN = mvarTGTN
        End Get
        Set(ByVal Value As Date)
            mvarTGTN = Value
        End Set
    End Property

#End Region

#End Region

#Region "BOMGiaoDichDienThoai Specifications"

    ''' <summary>
    ''' Returns True only when the dialog closes with DialogResult.OK; any other close leaves the
    ''' Boolean default of False. A blank or all-space caption keeps the form's own caption.
    ''' Exceptions are shown and return False, and in that case the form is not disposed here.
    ''' </summary>
    Overridable Function Show(Optional ByRef frmCaption As String = "", Optional ByRef mObjLogin As BSNguoiDung = Nothing) As Boolean
        Dim mForm = New frmGiaoDichDienThoai()
        Try
            With mForm
                If Trim(frmCaption) <> "" Then
                    .Text = frmCaption
                End If
                ' Gives the form this object before any control is filled.
                .mObject = Me
                If Not mObjLogin Is Nothing Then
                    .UserLogin = mObjLogin
                End If
                ' Must run before ShowObject, because ShowObject writes through the control fields
                ' that this call assigns and that are otherwise Nothing.
                SetControlToObject(mForm)
                .PrepareControls()
                ' Runs between PrepareControls and SetStatusControls, so the values land in the
                ' prepared controls before the status step runs.
                ShowObject()
                .SetStatusControls()
                ' Blocks until the user closes the dialog; the handlers below run on this object
                ' during that time.
                .ShowDialog()
                If .DialogResult = DialogResult.OK Then
                    Show = True
                End If
                .Dispose()
            End With
            mForm = Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

#Region "Link object with VB Form"

#Region "Show Variables to Form"

    ''' <summary>
    ''' Late-bound through Object, so each control is looked up by name at run time. A form that
    ''' lacks one of these members throws, and the function then shows a message and returns False.
    ''' Fields assigned before the failing name stay bound.
    ''' </summary>
    Protected Friend Function SetControlToObject(ByRef mForm As Object) As Boolean
        Try
            With mForm
                txtNgayThang = .txtNgayThang
                txtChuGoi = .txtChuGoi
                txtBiGoi = .txtBiGoi
                txtThoiGianGoi = .txtThoiGianGoi
                txtTrungKe = .txtTrungKe
                txtTien = .txtTien
                txtKieuCuoc = .txtKieuCuoc
                txtBuuCucDen = .txtBuuCucDen
                cboNguoiDung = .cboNguoiDung
                txtCapDo = .txtCapDo
                txtTGTN = .txtTGTN
                cmdOK = .cmdOK
                cmdCancel = .cmdCancel
                cmdNone = .cmdNone
                cmdPrint = .cmdPrint
            End With

            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Clears the bound controls without touching the object's fields. The numeric boxes get "0"
    ''' and the others get blank text. It needs SetControlToObject to have run first.
    ''' </summary>
    Protected Friend Function ResetControls(ByRef mForm As Object) As Boolean
        Try
            txtNgayThang.Text = ""
            txtChuGoi.Text = ""
            txtBiGoi.Text = ""
            txtThoiGianGoi.Text = ""
            txtTrungKe.Text = ""
            txtTien.Text = "0"
            txtKieuCuoc.Text = "0"
            txtBuuCucDen.Text = ""
            cboNguoiDung.Text = ""
            txtCapDo.Text = "0"
            txtTGTN.Text = ""
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copies the fields into the bound controls. A sentinel date shows as Now, and zero numbers
    ''' show as "0". Other numbers use a two-decimal format, so a KieuCuoc of 3 displays "3.00".
    ''' </summary>
    Friend Function ShowObject() As Boolean
        Try
            txtNgayThang.Text = CStr(IIf(mvarNgayThang <> #1/1/1900#, mvarNgayThang, Now))
            txtChuGoi.Text = mvarChuGoi
            txtBiGoi.Text = mvarBiGoi
            txtThoiGianGoi.Text = mvarThoiGianGoi
            txtTrungKe.Text = mvarTrungKe
            txtTien.Text = CStr(IIf(mvarTien <> 0, mvarTien.ToString("###,###,##0.00"), 0))
            txtKieuCuoc.Text = CStr(IIf(mvarKieuCuoc <> 0, mvarKieuCuoc.ToString("###,###,##0.00"), 0))
            txtBuuCucDen.Text = mvarBuuCucDen
            ' FindStringExact matches the trimmed UserName and returns -1 when no item matches,
            ' which leaves the combo with no selection. A Nothing user or UserName throws and
            ' lands in the Catch.
            cboNguoiDung.SelectedIndex = cboNguoiDung.FindStringExact(mvarNguoiDung.UserName.Trim)
            txtCapDo.Text = CStr(IIf(mvarCapDo <> 0, mvarCapDo.ToString("###,###,##0.00"), 0))
            txtTGTN.Text = CStr(IIf(mvarTGTN <> #1/1/1900#, mvarTGTN, Now))
            ' An unsaved record cannot be printed. Nothing in this method enables the button again
            ' for a non-zero ID.
            If ID = 0 Then
                cmdPrint.Enabled = False
            End If

            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

#End Region

#Region "Get Variables from Form"

    ''' <summary>
    ''' Reads the controls back into the fields in order, using culture-dependent CDate, CDbl and
    ''' CInt. A bad value stops it at that line. For example, with txtTien set to "abc", the date
    ''' and text fields are already updated, but Tien and the later fields keep their old values.
    ''' The function then returns False after the message.
    ''' </summary>
    Friend Function TakeObject() As Boolean
        Try
            If txtNgayThang.Text.Trim <> "" Then
                mvarNgayThang = CDate(txtNgayThang.Text.Trim)
            Else
                mvarNgayThang = #1/1/1900#
            End If
            mvarChuGoi = txtChuGoi.Text.Trim
            mvarBiGoi = txtBiGoi.Text.Trim
            mvarThoiGianGoi = txtThoiGianGoi.Text.Trim
            mvarTrungKe = txtTrungKe.Text.Trim
            ' Blank text becomes 0 rather than throwing.
            mvarTien = If(txtTien.Text.Trim <> "", CDbl(txtTien.Text.Trim), 0)
            ' CInt rounds to the nearest even number, so "2.5" becomes 2 and "3.5" becomes 4. Text
            ' shown by ShowObject, such as "3.00", reads back as 3.
            mvarKieuCuoc = If(txtKieuCuoc.Text.Trim <> "", CInt(txtKieuCuoc.Text.Trim), 0)
            mvarBuuCucDen = txtBuuCucDen.Text.Trim
            mvarCapDo = If(txtCapDo.Text.Trim <> "", CInt(txtCapDo.Text.Trim), 0)
            ' The text box is not read. TGTN always takes the current local time here, and the
            ' user combo is not read either.
            mvarTGTN = Now
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

#End Region

#End Region

#Region "Get/Load Object With SQL Server/Access"

    ''
    ' Get record from database
    '
    ' Parameters:
    '     [out] OleDbDataReader
    '
    ' Returns:
    '     Boolean.
    ''
    Private Function GetObject(ByRef myReader As OleDb.OleDbDataReader, ByRef IsAccess As Boolean) As Boolean
        ' Reads at most one row, by fixed column positions: ID from column 11, the date from
        ' column 0, the texts from columns 2 to 5 and 9, Tien from 6 and KieuCuoc from 8. Parent,
        ' NguoiDung, CapDo and TGTN are left unchanged. With no row, every field keeps its value
        ' and the result is still True. On an exception, it closes the reader and returns False.
        Try
            If myReader.Read Then
                ' IIf evaluates both branches, so GetValue runs even for a null column. The DBNull
                ' it returns is discarded in favour of the default.
                mvarID = CInt(IIf(myReader.IsDBNull(11), 0, myReader.GetValue(11)))
                mvarNgayThang = CDate(IIf(myReader.IsDBNull(0), #1/1/1900#, myReader.GetValue(0)))
                Dim Gio As String = CStr(IIf(myReader.IsDBNull(1), 0, myReader.GetValue(1)))
                mvarChuGoi = CStr(IIf(myReader.IsDBNull(2), "", myReader.GetValue(2)))
                mvarBiGoi = CStr(IIf(myReader.IsDBNull(3), "", myReader.GetValue(3)))
                mvarThoiGianGoi = CStr(IIf(myReader.IsDBNull(4), "", myReader.GetValue(4)))
                mvarTrungKe = CStr(IIf(myReader.IsDBNull(5), "", myReader.GetValue(5)))
                mvarTien = CDbl(IIf(myReader.IsDBNull(6), 0, myReader.GetValue(6)))
                mvarKieuCuoc = CInt(IIf(myReader.IsDBNull(8), 0, myReader.GetValue(8)))
                mvarBuuCucDen = CStr(IIf(myReader.IsDBNull(9), "", myReader.GetValue(9)))
            End If
            ' The reader is closed on both the success path and the error path, so the caller's
            ' connection is free afterwards.
            myReader.Close()
            Return True
        Catch ex As Exception
            myReader.Close()
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Expects the _Load procedure to return columns 0 to 12 in field order: ID, Parent, date, four
    ''' texts, Tien, KieuCuoc, BuuCucDen, user ID, CapDo and TGTN. With no row, the fields stay as
    ''' they were, but the user is still reloaded with its current ID.
    ''' </summary>
    Private Function GetObject(ByRef myReader As SqlClient.SqlDataReader) As Boolean
        Try
            If myReader.Read Then
                mvarID = CInt(IIf(myReader.IsDBNull(0), 0, myReader.GetValue(0)))
                mvarParent = CInt(IIf(myReader.IsDBNull(1), 0, myReader.GetValue(1)))
                mvarNgayThang = CDate(IIf(myReader.IsDBNull(2), 0, myReader.GetValue(2)))
                mvarChuGoi = CStr(IIf(myReader.IsDBNull(3), "", myReader.GetValue(3)))
                mvarBiGoi = CStr(IIf(myReader.IsDBNull(4), "", myReader.GetValue(4)))
                mvarThoiGianGoi = CStr(IIf(myReader.IsDBNull(5), "", myReader.GetValue(5)))
                mvarTrungKe = CStr(IIf(myReader.IsDBNull(6), "", myReader.GetValue(6)))
                mvarTien = CDbl(IIf(myReader.IsDBNull(7), 0, myReader.GetValue(7)))
                mvarKieuCuoc = CInt(IIf(myReader.IsDBNull(8), 0, myReader.GetValue(8)))
                mvarBuuCucDen = CStr(IIf(myReader.IsDBNull(9), "", myReader.GetValue(9)))
                ' Only the user's ID comes from the row; the rest of the user is filled by its own
                ' Load below.
                mvarNguoiDung.ID = CInt(IIf(myReader.IsDBNull(10), 0, myReader.GetValue(10)))
                mvarCapDo = CInt(IIf(myReader.IsDBNull(11), 0, myReader.GetValue(11)))
                mvarTGTN = CDate(IIf(myReader.IsDBNull(12), 0, myReader.GetValue(12)))
            End If
            myReader.Close()
            ' Runs after the reader is closed. A SqlConnection without MARS allows only one open
            ' reader, and the user's Load uses the same connection and I/O method.
            mvarNguoiDung.DBWork = DBWork
            mvarNguoiDung.DataIOMethod = DataIOMethod
            mvarNguoiDung.Load()
            Return True
        Catch ex As Exception
            myReader.Close()
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''
    ' Get record from database
    '
    ' Parameters:
    '
    ' Returns:
    '     Boolean.
    ''
    Overrides Function Load() As Boolean
        ' DBWork must already be open, because nothing here opens it. The record is chosen by the
        ' current mvarID, so ID must be set before this call. Errors are shown, and the result is
        ' the default False.
        Dim DBComm As New SqlCommand
        Try
            Dim strSQL As String = TableName & "_Load"
            DBComm.CommandText = strSQL
            DBComm.Connection = DBWork
            DBComm.Parameters.Add("@mvarID", mvarID)
            DBComm.CommandType = CommandType.StoredProcedure
            Dim myReader As SqlDataReader = DBComm.ExecuteReader
            ' Returns True whenever the command runs and GetObject reads the row, whether or not a
            ' row was found. With no row, the fields keep their previous values.
            If Not GetObject(myReader) Then Return False
            myReader = Nothing
            DBComm = Nothing
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Uses a fixed procedure name that does not depend on TableName, and it works on the
    ''' connection passed in rather than on an instance. Any exception, including a DBNull result
    ''' that CInt cannot convert, is swallowed silently, so the caller gets 0.
    ''' </summary>
    Public Shared Function GetMaxID(ByRef DBW As SqlConnection) As Integer
        Dim DBComm As New SqlCommand

        Try
            Dim strSQL As String = "DATA_BOMGiaoDichDienThoai_LoadMaxID"
            DBComm.CommandText = strSQL
            DBComm.Connection = DBW
            DBComm.CommandType = CommandType.StoredProcedure

            GetMaxID = CInt(DBComm.ExecuteScalar)
            DBComm = Nothing
            Return GetMaxID
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' The IsAccess value is not read; it only selects this OleDb overload. The procedure runs on
    ''' ACCWork, and the row is parsed with the Access column layout.
    ''' </summary>
    Overrides Function Load(ByRef IsAccess As Boolean) As Boolean
        Dim DBComm As New OleDbCommand
        Try
            Dim strSQL As String = TableName & "_Load"
            DBComm.CommandText = strSQL
            DBComm.Connection = ACCWork
            ' OleDb binds parameters by position, not by name, so this single parameter is matched
            ' as the procedure's first one.
            DBComm.Parameters.Add("@mvarID", mvarID)
            DBComm.CommandType = CommandType.StoredProcedure
            Dim myReader As OleDbDataReader = DBComm.ExecuteReader
            If Not GetObject(myReader, True) Then Return False
            myReader = Nothing
            DBComm = Nothing
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

#End Region

#Region "Insert/Update Object To SQL Server/Access"

    ''
    ' Insert new record from database
    '
    ' Parameters:
    '
    ' Returns:
    '     Boolean.
    ''
    Overrides Function Save() As Boolean
        ' Always runs _Insert, because bNewRecord is never set to False. The steps before Try are
        ' not guarded, so an exception while building the command or reading the server date
        ' reaches the caller. Errors inside Try return False without a message box, unlike the
        ' other methods.
        Dim DBComm As New SqlClient.SqlCommand
        Dim strSQL As String
        Dim bNewRecord As Boolean = True

        strSQL = TableName & "_Insert"
        DBComm.CommandText = strSQL
        ' InputOutput lets the procedure hand back the new key. The current mvarID is sent in, so
        ' a non-zero ID goes to _Insert as well.
        DBComm.Parameters.Add("@mvarID", mvarID).Direction = ParameterDirection.InputOutput
        DBComm.Connection = DBWork
        DBComm.CommandType = CommandType.StoredProcedure
        DBComm.Parameters.Add("@mvarParent", mvarParent)
        DBComm.Parameters.Add("@mvarNgayThang", mvarNgayThang)
        DBComm.Parameters.Add("@mvarChuGoi", mvarChuGoi)
        DBComm.Parameters.Add("@mvarBiGoi", mvarBiGoi)
        DBComm.Parameters.Add("@mvarThoiGianGoi", mvarThoiGianGoi)
        DBComm.Parameters.Add("@mvarTrungKe", mvarTrungKe)
        DBComm.Parameters.Add("@mvarTien", mvarTien)
        DBComm.Parameters.Add("@mvarKieuCuoc", mvarKieuCuoc)
        DBComm.Parameters.Add("@mvarBuuCucDen", mvarBuuCucDen)
        DBComm.Parameters.Add("@mvarNguoiDung", mvarNguoiDung.ID)
        DBComm.Parameters.Add("@mvarCapDo", mvarCapDo)
        ' The server date replaces the client value only when the connection is open. Otherwise
        ' the existing TGTN is sent, and ExecuteNonQuery on a closed connection then fails inside
        ' Try.
        If DBWork.State = ConnectionState.Open Then
            Call GetServeDate(mvarTGTN, DBWork)
        End If
        DBComm.Parameters.Add("@mvarTGTN", mvarTGTN)
        Try
            DBComm.ExecuteNonQuery()
            ' The key is read back only for a new object; a non-zero ID is kept even if the
            ' procedure changed the output value.
            If mvarID = 0 Then
                mvarID = CInt(DBComm.Parameters("@mvarID").Value)
            End If
            ' The action record uses the same connection and the user as its Parent. It gets
            ' ActionID 4 on this path, because bNewRecord is always True here. If the record's
            ' Save throws, this Save returns False even though the row was already inserted.
            If mvarIsSpyAction Then
                Dim oAction As New BSTheoDoiHanhDong
                oAction.DBWork = DBWork
                oAction.DataIOMethod = DataIOMethod
                oAction.Parent = mvarNguoiDung
                oAction.ObjectID = mvarID
                If bNewRecord Then
                    oAction.ActionID = 4
                Else
                    oAction.ActionID = 1
                End If
                oAction.TableID = TABLE_ID
                With oAction
                    Call GetServeDate(.NgayThang, DBWork)
                End With

                oAction.Save()
            End If
            Save = True
        Catch ex As Exception
            Save = False
        End Try
        DBComm = Nothing
    End Function

    ''' <summary>
    ''' Chooses _Insert when mvarID is 0, and _Update otherwise. Unlike the SQL Save, it sends TGTN
    ''' as it stands, with no server date, and writes no action record.
    ''' </summary>
    Overrides Function Save(ByRef IsAccess As Boolean) As Boolean
        Dim DBComm As New OleDbCommand
        If mvarID = 0 Then
            DBComm.CommandText = TableName & "_Insert"
        Else
            ' Added before the other parameters, so under OleDb's positional binding the key is
            ' the first argument of _Update. On insert, the argument list starts with Parent
            ' instead.
            DBComm.Parameters.Add("@mvarID", mvarID)
            DBComm.CommandText = TableName & "_Update"
        End If
        DBComm.Connection = ACCWork
        DBComm.CommandType = CommandType.StoredProcedure
        DBComm.Parameters.Add("@mvarParent", mvarParent)
        DBComm.Parameters.Add("@mvarNgayThang", mvarNgayThang)
        DBComm.Parameters.Add("@mvarChuGoi", mvarChuGoi)
        DBComm.Parameters.Add("@mvarBiGoi", mvarBiGoi)
        DBComm.Parameters.Add("@mvarThoiGianGoi", mvarThoiGianGoi)
        DBComm.Parameters.Add("@mvarTrungKe", mvarTrungKe)
        DBComm.Parameters.Add("@mvarTien", mvarTien)
        DBComm.Parameters.Add("@mvarKieuCuoc", mvarKieuCuoc)
        DBComm.Parameters.Add("@mvarBuuCucDen", mvarBuuCucDen)
        DBComm.Parameters.Add("@mvarNguoiDung", mvarNguoiDung.ID)
        DBComm.Parameters.Add("@mvarCapDo", mvarCapDo)
        DBComm.Parameters.Add("@mvarTGTN", mvarTGTN)
        Try
            DBComm.ExecuteNonQuery()
            ' @@IDENTITY is read on the same connection right after the insert. If that read
            ' fails, a message is shown, but Save still returns True with mvarID left at 0.
            If mvarID = 0 Then
                Dim updateCommand As New OleDbCommand
                updateCommand.Connection = ACCWork
                updateCommand.CommandText = "SELECT @@IDENTITY "
                Try
                    mvarID = CInt(updateCommand.ExecuteScalar)
                    updateCommand = Nothing
                Catch ex As Exception
                    updateCommand = Nothing
                    MessageBox.Show(ex.Message.ToString & "Can't get object's ID after inserted to database", Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            End If
            Save = True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Save = False
        End Try
        DBComm = Nothing
    End Function

#End Region

#Region "Object Used at Forms"

    ''' <summary>
    ''' Any of the bound text boxes receiving non-blank text enables OK. Clearing a box never
    ''' disables it again. sender is late-bound, so it must expose Text.
    ''' </summary>
    Private Sub txt_KeyChange(ByVal sender As Object, ByVal e As EventArgs) Handles _
        txtNgayThang.TextChanged, txtChuGoi.TextChanged, txtBiGoi.TextChanged, _
        txtThoiGianGoi.TextChanged, txtTrungKe.TextChanged, txtTien.TextChanged, _
        txtKieuCuoc.TextChanged, txtBuuCucDen.TextChanged, txtCapDo.TextChanged, _
        txtTGTN.TextChanged
        If sender.text.trim() <> "" Then
            cmdOK.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Pressing Enter in a bound box moves focus to the next control by sending a TAB keystroke.
    ''' </summary>
    Private Sub txt_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _
        txtNgayThang.KeyDown, txtChuGoi.KeyDown, txtBiGoi.KeyDown, _
        txtThoiGianGoi.KeyDown, txtTrungKe.KeyDown, txtTien.KeyDown, _
        txtKieuCuoc.KeyDown, txtBuuCucDen.KeyDown, txtCapDo.KeyDown, _
        txtTGTN.KeyDown
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If
    End Sub

    ''' <summary>
    ''' Editable boxes turn yellow while focused; read-only boxes keep their colour.
    ''' </summary>
    Private Sub txt_Hilight(ByVal sender As Object, ByVal e As EventArgs) Handles _
        txtNgayThang.GotFocus, txtChuGoi.GotFocus, txtBiGoi.GotFocus, _
        txtThoiGianGoi.GotFocus, txtTrungKe.GotFocus, txtTien.GotFocus, _
        txtKieuCuoc.GotFocus, txtBuuCucDen.GotFocus, txtCapDo.GotFocus, _
        txtTGTN.GotFocus
        If Not sender.ReadOnly Then
            sender.BackColor = Color.Yellow
        End If
    End Sub

    ''' <summary>
    ''' Restores white on leaving focus, and again leaves read-only boxes alone. This is the pair to
    ''' txt_Hilight.
    ''' </summary>
    Private Sub txt_UnHilight(ByVal sender As Object, ByVal e As EventArgs) Handles _
        txtNgayThang.LostFocus, txtChuGoi.LostFocus, txtBiGoi.LostFocus, _
        txtThoiGianGoi.LostFocus, txtTrungKe.LostFocus, txtTien.LostFocus, _
        txtKieuCuoc.LostFocus, txtBuuCucDen.LostFocus, txtCapDo.LostFocus, _
        txtTGTN.LostFocus
        If Not sender.ReadOnly Then
            sender.BackColor = Color.White
        End If

    End Sub

#End Region

#Region "New and Destroy Object"

    ''' <summary>
    ''' Numeric fields start at 0 by language default. The dates start at the empty sentinel, and
    ''' the strings start as "" rather than Nothing, so Trim and list display work on a fresh
    ''' object.
    ''' </summary>
    Public Sub New()
        mvarCount = mvarCount + 1
        mvarCountMe = mvarCount
        mvarNgayThang = #1/1/1900#
        mvarChuGoi = ""
        mvarBiGoi = ""
        mvarThoiGianGoi = ""
        mvarTrungKe = ""
        mvarBuuCucDen = ""
        mvarNguoiDung = New BSNguoiDung
        mvarTGTN = #1/1/1900#
        TableName = "DATA_BOMGiaoDichDienThoai"
    End Sub

    ''' <summary>
    ''' Same defaults as the parameterless constructor, but TableName is replaced by Table. All
    ''' procedure names, such as Table &amp; "_Load", then derive from the value given.
    ''' </summary>
    Public Sub New(ByVal Table As String)
        mvarCount = mvarCount + 1
        mvarCountMe = mvarCount
        mvarNgayThang = #1/1/1900#
        mvarChuGoi = ""
        mvarBiGoi = ""
        mvarThoiGianGoi = ""
        mvarTrungKe = ""
        mvarBuuCucDen = ""
        mvarNguoiDung = New BSNguoiDung
        mvarTGTN = #1/1/1900#
        TableName = "DATA_BOMGiaoDichDienThoai"
        TableName = Table
    End Sub

    ''' <summary>
    ''' Only the Tien, KieuCuoc and CapDo boxes are filtered. Any key press that IsNumber rejects is
    ''' marked handled, so the box never receives it.
    ''' </summary>
    Private Sub Check_NumberData(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _
        txtTien.KeyPress, txtKieuCuoc.KeyPress, txtCapDo.KeyPress
        If Not IsNumber(e) Then
            e.Handled = True
        End If
    End Sub

#End Region

#Region "Add One Item To ListView"

    ''' <summary>
    ''' Given a ListView, it appends a new item with blank sub-items, fills it and scrolls it into
    ''' view. Given a ListViewItem, it fills that item in place. Tag holds this object, so selection
    ''' code can get the record back from the row.
    ''' </summary>
    Function ShowToListView(ByRef Lv As Object) As Boolean
        Try
            Dim itmX As ListViewItem
            Dim LvX As ListView
            If TypeOf (Lv) Is ListView Then
                LvX = CType(Lv, ListView)
                itmX = LvX.Items.Add("")
                For iCount As Integer = 1 To LvX.Columns.Count
                    itmX.SubItems.Add("")
                Next
            Else
                itmX = CType(Lv, ListViewItem)
                LvX = itmX.ListView
            End If
            With itmX
                .Tag = Me
                ' The layout depends on the column count. With 3 columns, the row shows ChuGoi,
                ' the date and ThoiGianGoi. With 5 columns, the date comes first and Tien appears
                ' last with two decimals. With 0 or more than 5 columns, the item stays blank but
                ' is still tagged and made visible.
                Select Case LvX.Columns.Count
                    Case 1
                        .Text = mvarChuGoi
                    Case 2
                        .Text = mvarChuGoi
                        ' The date is turned into text by implicit conversion, so the current
                        ' culture decides its format.
                        .SubItems(1).Text = mvarNgayThang
                    Case 3
                        .Text = mvarChuGoi
                        .SubItems(1).Text = mvarNgayThang
                        .SubItems(2).Text = mvarThoiGianGoi
                    Case 4
                        .Text = mvarChuGoi
                        .SubItems(1).Text = mvarNgayThang
                        .SubItems(2).Text = mvarThoiGianGoi
                        .SubItems(3).Text = mvarBiGoi
                    Case 5
                        .Text = mvarNgayThang
                        .SubItems(1).Text = mvarChuGoi
                        .SubItems(2).Text = mvarBiGoi
                        .SubItems(3).Text = mvarThoiGianGoi
                        .SubItems(4).Text = mvarTien.ToString("###,###,##0.00")
                End Select
                .EnsureVisible()
            End With
            itmX = Nothing
            LvX = Nothing
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ''' <summary>
    ''' Refreshes an existing row instead of adding one. With a ListView, nPos picks the item, and
    ''' an index out of range throws into the Catch, which shows a message and returns False.
    ''' </summary>
    Function ShowToListView(ByRef Lv As Object, ByVal nPos As Integer) As Boolean
        Try
            Dim itmX As ListViewItem
            Dim LvX As ListView
            If TypeOf (Lv) Is ListView Then
                LvX = CType(Lv, ListView)
                itmX = LvX.Items(nPos)
            Else
                itmX = CType(Lv, ListViewItem)
                LvX = itmX.ListView
            End If
            With itmX
                .Tag = Me
                Select Case LvX.Columns.Count
                    Case 1
                        .Text = mvarChuGoi
                    Case 2
                        .Text = mvarChuGoi
                        .SubItems(1).Text = mvarNgayThang
                    Case 3
                        .Text = mvarChuGoi
                        .SubItems(1).Text = mvarNgayThang
                        .SubItems(2).Text = mvarThoiGianGoi
                    Case 4
                        .Text = mvarChuGoi
                        .SubItems(1).Text = mvarNgayThang
                        .SubItems(2).Text = mvarThoiGianGoi
                        .SubItems(3).Text = mvarBiGoi
                    Case 5
                        .Text = mvarNgayThang
                        .SubItems(1).Text = mvarChuGoi
                        .SubItems(2).Text = mvarBiGoi
                        .SubItems(3).Text = mvarThoiGianGoi
                        .SubItems(4).Text = mvarTien.ToString("###,###,##0.00")
                End Select
                .EnsureVisible()
            End With
            itmX = Nothing
            LvX = Nothing
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

    ' The text that a combo box shows for this call.
    Public Overrides Function ToString() As String
        Return mvarChuGoi
    End Function

#End Region

#Region "Copy Object"

    ''
    ' Create New object and set the same value with this object
    '
    ' Parameters:
    '
    ' Returns:
    '      New object
    ''
    Public Function Copy(Optional ByVal IsAccess As Boolean = False, Optional ByVal IsSave As Boolean = False) As BOMGiaoDichDienThoai
        ' Builds a new object through the parameterless constructor, so it gets a new creation
        ' count and IsSpyAction starts as True rather than copied. The table name and connections
        ' are then copied over.
        Try
            Copy = New BOMGiaoDichDienThoai

            With Copy
                .Parent = mvarParent
                .NgayThang = mvarNgayThang
                .ChuGoi = mvarChuGoi
                .BiGoi = mvarBiGoi
                .ThoiGianGoi = mvarThoiGianGoi
                .TrungKe = mvarTrungKe
                .Tien = mvarTien
                .KieuCuoc = mvarKieuCuoc
                .BuuCucDen = mvarBuuCucDen
                .NguoiDung = mvarNguoiDung
                .CapDo = mvarCapDo
                .TGTN = mvarTGTN
                .DBWork = DBWork
                .ACCWork = ACCWork
                .DataIOMethod = DataIOMethod
                .TableName = TableName
                .Title = Title
                .ReportFileName = mvarReportFileName
                ' ID 0 makes the copy a new record, so saving it inserts a row instead of touching
                ' this one.
                .ID = 0
                ' When IsSave is set, the copy is saved through the backend that IsAccess selects.
                ' The save's result is not checked, and the copy is returned either way.
                If IsSave Then
                    If Not IsAccess Then
                        .Save()
                    Else
                        .Save(True)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

#End Region

#Region "Delete Object with DBNull"

    ''' <summary>
    ''' An unsaved object (ID 0) counts as deleted without a database call. After a successful
    ''' delete, mvarID is not reset, so the object still carries the old key.
    ''' </summary>
    Overrides Function Delete() As Boolean
        Dim DBComm As New SqlCommand
        If mvarID = 0 Then
            Return True
        End If
        DBComm.CommandText = TableName & "_Delete"
        DBComm.Connection = DBWork
        DBComm.CommandType = CommandType.StoredProcedure
        DBComm.Parameters.Add("@mvarID", mvarID)
        Try
            DBComm.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        DBComm = Nothing
    End Function

    ''' <summary>
    ''' Same as Delete, but the command runs on ACCWork; errors are shown and return False.
    ''' </summary>
    Overrides Function Delete(ByRef IsAccess As Boolean) As Boolean
        Dim DBComm As New OleDbCommand
        If mvarID = 0 Then
            Return True
        End If
        DBComm.CommandText = TableName & "_Delete"
        DBComm.Connection = ACCWork
        DBComm.CommandType = CommandType.StoredProcedure
        DBComm.Parameters.Add("@mvarID", mvarID)
        Try
            DBComm.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Delete = False
        End Try
        DBComm = Nothing
    End Function

    ''' <summary>
    ''' The guard tests mvarID, not mvarParent, so an unsaved object returns True without deleting
    ''' any rows for its parent. A saved object deletes every row that the _Delete_ByParent
    ''' procedure matches for mvarParent.
    ''' </summary>
    Function DeleteByParent() As Boolean
        Dim DBComm As New SqlCommand
        If mvarID = 0 Then
            Return True
        End If
        DBComm.CommandText = TableName & "_Delete_ByParent"
        DBComm.Connection = DBWork
        DBComm.CommandType = CommandType.StoredProcedure
        DBComm.Parameters.Add("@mvarParent", mvarParent)
        Try
            DBComm.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        DBComm = Nothing
    End Function

    ''' <summary>
    ''' The OleDb counterpart of DeleteByParent, on ACCWork, with the same guard on mvarID.
    ''' </summary>
    Function DeleteByParent(ByRef IsAccess As Boolean) As Boolean
        Dim DBComm As New OleDbCommand
        If mvarID = 0 Then
            Return True
        End If
        DBComm.CommandText = TableName & "_Delete_ByParent"
        DBComm.Connection = ACCWork
        DBComm.CommandType = CommandType.StoredProcedure
        DBComm.Parameters.Add("@mvarParent", mvarParent)
        Try
            DBComm.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            DeleteByParent = False
        End Try
        DBComm = Nothing
    End Function

#End Region

#End Region

End Class

#End Region
