' Stands in for the maker's library BNH_SECURYTY05: the users and their list, with only the
' members that the module calls.

Imports BLData60

Namespace BNH_SECURYTY05

    Public Class BSNguoiDung
        Inherits BNHBaseDataClass

        Private mvarID As Integer
        Private mvarUserName As String = ""

        Public Property ID() As Integer
            Get
                ID = mvarID
            End Get
            Set(ByVal Value As Integer)
                mvarID = Value
            End Set
        End Property

        Public Property UserName() As String
            Get
                UserName = mvarUserName
            End Get
            Set(ByVal Value As String)
                mvarUserName = Value
            End Set
        End Property

        Public Sub New()
            TableName = "DATA_BSNguoiDung"
        End Sub

        Overrides Function Load() As Boolean
            Dim DBComm As New SqlCommand(TableName & "_Load", DBWork)
            Try
                DBComm.CommandType = CommandType.StoredProcedure
                DBComm.Parameters.AddWithValue("@mvarID", mvarID)
                Dim myReader As SqlDataReader = DBComm.ExecuteReader
                If myReader.Read Then GetObject(myReader)
                myReader.Close()
                Return True
            Catch ex As Exception
                MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        End Function

        ' Takes ID and UserName from the reader's current row.
        Friend Sub GetObject(ByVal myReader As SqlDataReader)
            mvarID = CInt(myReader("ID"))
            mvarUserName = CStr(IIf(IsDBNull(myReader("UserName")), "", myReader("UserName")))
        End Sub

        ' The combo boxes show and find a user by this text.
        Public Overrides Function ToString() As String
            Return mvarUserName
        End Function

    End Class

    Public Class BSColNguoiDung
        Inherits BNHBaseDataClass

        Private mCol As New ArrayList

        Public Sub New()
            TableName = "DATA_BSNguoiDung"
        End Sub

        ' Adds every user, through the stored procedure <TableName>_Load_All.
        Public Function LoadAll() As Boolean
            Dim DBComm As New SqlCommand(TableName & "_Load_All", DBWork)
            Try
                DBComm.CommandType = CommandType.StoredProcedure
                Dim myReader As SqlDataReader = DBComm.ExecuteReader
                While myReader.Read
                    Dim mObj As New BSNguoiDung
                    mObj.DBWork = DBWork
                    mObj.DataIOMethod = DataIOMethod
                    mObj.GetObject(myReader)
                    mCol.Add(mObj)
                End While
                myReader.Close()
                Return True
            Catch ex As Exception
                MessageBox.Show(ex.Message.ToString, Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End Try
        End Function

        ' Empties the box and adds each user, which shows by its name.
        Public Function ShowToComboBox(ByRef cbShow As ComboBox) As Boolean
            cbShow.Items.Clear()
            For Each mObj As BSNguoiDung In mCol
                cbShow.Items.Add(mObj)
            Next
            Return True
        End Function

    End Class

End Namespace
