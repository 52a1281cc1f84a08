' Stands in for the maker's library BLData60: the base class of the data objects, the IO method
' enumeration and the key check of numeric boxes, with only the members that the module calls.

Namespace BLData60

    Public Class BNHEnumData

        Public Enum BNHDatabeseIOMethod
            SqlDatabase
            Mixed
        End Enum

    End Class

    Public Class BNHBaseDataClass

        Private mvarTitle As String
        Private mvarTableName As String
        Private mvarDBWork As SqlConnection
        Private mvarACCWork As OleDb.OleDbConnection
        Private mvarDataIOMethod As BNHEnumData.BNHDatabeseIOMethod

        Public Property Title() As String
            Get
                Title = mvarTitle
            End Get
            Set(ByVal Value As String)
                mvarTitle = Value
            End Set
        End Property

        Public Property TableName() As String
            Get
                TableName = mvarTableName
            End Get
            Set(ByVal Value As String)
                mvarTableName = Value
            End Set
        End Property

        Public Property DBWork() As SqlConnection
            Get
                DBWork = mvarDBWork
            End Get
            Set(ByVal Value As SqlConnection)
                mvarDBWork = Value
            End Set
        End Property

        Public Property ACCWork() As OleDb.OleDbConnection
            Get
                ACCWork = mvarACCWork
            End Get
            Set(ByVal Value As OleDb.OleDbConnection)
                mvarACCWork = Value
            End Set
        End Property

        Public Property DataIOMethod() As BNHEnumData.BNHDatabeseIOMethod
            Get
                DataIOMethod = mvarDataIOMethod
            End Get
            Set(ByVal Value As BNHEnumData.BNHDatabeseIOMethod)
                mvarDataIOMethod = Value
            End Set
        End Property

        ' The data classes override these with their own stored procedures.
        Overridable Function Load() As Boolean
            Return False
        End Function

        Overridable Function Load(ByRef IsAccess As Boolean) As Boolean
            Return False
        End Function

        Overridable Function Save() As Boolean
            Return False
        End Function

        Overridable Function Save(ByRef IsAccess As Boolean) As Boolean
            Return False
        End Function

        Overridable Function Delete() As Boolean
            Return False
        End Function

        Overridable Function Delete(ByRef IsAccess As Boolean) As Boolean
            Return False
        End Function

    End Class

    Public Module BNHDataLibrary

        ' True for the keys that a numeric box takes: digits, control keys such as Backspace, and
        ' the current culture's decimal and group separators.
        Public Function IsNumber(ByVal e As KeyPressEventArgs) As Boolean
            Dim nf As Globalization.NumberFormatInfo = Globalization.NumberFormatInfo.CurrentInfo
            Return Char.IsDigit(e.KeyChar) OrElse Char.IsControl(e.KeyChar) _
                OrElse nf.NumberDecimalSeparator.Contains(e.KeyChar) _
                OrElse nf.NumberGroupSeparator.Contains(e.KeyChar)
        End Function

    End Module

End Namespace
