' Stands in for the maker's library BSHotelSercurity: the action log and the server date, with
' only the members that the module calls.

Imports BLData60
Imports BNH_SECURYTY05

Namespace BSHotelSercurity

    Public Class BSTheoDoiHanhDong
        Inherits BNHBaseDataClass

        Private mvarParent As BSNguoiDung
        Private mvarObjectID As Integer
        Private mvarActionID As Integer
        Private mvarTableID As Integer
        Private mvarNgayThang As Date

        Public Property Parent() As BSNguoiDung
            Get
                Parent = mvarParent
            End Get
            Set(ByVal Value As BSNguoiDung)
                mvarParent = Value
            End Set
        End Property

        Public Property ObjectID() As Integer
            Get
                ObjectID = mvarObjectID
            End Get
            Set(ByVal Value As Integer)
                mvarObjectID = Value
            End Set
        End Property

        Public Property ActionID() As Integer
            Get
                ActionID = mvarActionID
            End Get
            Set(ByVal Value As Integer)
                mvarActionID = Value
            End Set
        End Property

        Public Property TableID() As Integer
            Get
                TableID = mvarTableID
            End Get
            Set(ByVal Value As Integer)
                mvarTableID = Value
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

        Public Sub New()
            TableName = "DATA_BSTheoDoiHanhDong"
        End Sub

        ' Writes one row of the action log.
        Overrides Function Save() As Boolean
            Dim DBComm As New SqlCommand(TableName & "_Insert", DBWork)
            Try
                DBComm.CommandType = CommandType.StoredProcedure
                DBComm.Parameters.AddWithValue("@mvarParent", mvarParent.ID)
                DBComm.Parameters.AddWithValue("@mvarNgayThang", mvarNgayThang)
                DBComm.Parameters.AddWithValue("@mvarObjectID", mvarObjectID)
                DBComm.Parameters.AddWithValue("@mvarActionID", mvarActionID)
                DBComm.Parameters.AddWithValue("@mvarTableID", mvarTableID)
                DBComm.ExecuteNonQuery()
                Return True
            Catch ex As Exception
                MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        End Function

    End Class

    Public Module BSHSubFunctions

        ' Sets d to the server's current date and time.
        Public Function GetServeDate(ByRef d As Date, ByRef DBW As SqlConnection) As Boolean
            Try
                d = CDate(New SqlCommand("SELECT GETDATE()", DBW).ExecuteScalar)
                Return True
            Catch ex As Exception
                MessageBox.Show(ex.Message.ToString, "", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        End Function

    End Module

End Namespace
