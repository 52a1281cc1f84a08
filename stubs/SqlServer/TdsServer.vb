' Stands in for SQL Server: a TDS 7.4 listener on 127.0.0.1 that takes what System.Data.SqlClient
' sends (PRELOGIN, LOGIN7, SQL batches, RPC calls of stored procedures and of sp_executesql) and
' hands the work to one in-memory SQLite database that every connection shares. It translates only
' what SQLite lacks: GO batches, CREATE PROCEDURE, SET @p = ..., IDENTITY(1,1), GETDATE() and
' SCOPE_IDENTITY(). Values travel as int, float, datetime or nvarchar.

Imports System.Globalization
Imports System.Net
Imports System.Net.Sockets
Imports Mono.Data.Sqlite

Public Class TdsServer

    Private Const INTN As Byte = &H26, FLTN As Byte = &H6D, DATETIMN As Byte = &H6F, NVARCHAR As Byte = &HE7
    Private Const DONE As Byte = &HFD, DONEPROC As Byte = &HFE, DONEINPROC As Byte = &HFF
    Private Shared ReadOnly Collation() As Byte = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared ReadOnly Day0 As New Date(1900, 1, 1)

    ' A stored procedure: its parameters (name and default, Nothing when it has none) and body.
    Private Class Proc
        Public Params As New List(Of String())
        Public Body As String
    End Class

    ' A parameter of an RPC call.
    Private Class Arg
        Public Name As String
        Public Output As Boolean
        Public Type As Byte
        Public Value As Object
    End Class

    Private ReadOnly mDb As New SqliteConnection("Data Source=:memory:")
    Private ReadOnly mProcs As New Dictionary(Of String, Proc)(StringComparer.OrdinalIgnoreCase)
    Private mListener As TcpListener

    ' Opens the database and runs the module's schema and the stand-ins' own script.
    Public Sub New()
        ' The schema comes from script files beside the program and lives only in memory, so each
        ' start begins with just their contents and nothing written survives the process, unlike a
        ' SQL Server database.
        mDb.Open()
        For Each script In {"DATA_BOMGiaoDichDienThoai.sql", "SqlServer.sql"}
            RunScript(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, script)))
        Next
    End Sub

    ' Listens on 127.0.0.1 at port, 0 for any free one, and returns the port.
    Public Function Start(ByVal port As Integer) As Integer
        mListener = New TcpListener(IPAddress.Loopback, port)
        mListener.Start()
        Call New Thread(AddressOf AcceptLoop) With {.IsBackground = True}.Start()
        Return CType(mListener.LocalEndpoint, IPEndPoint).Port
    End Function

    Private Sub AcceptLoop()
        Do
            Dim client As TcpClient = mListener.AcceptTcpClient()
            Call New Thread(Sub() Serve(client)) With {.IsBackground = True}.Start()
        Loop
    End Sub

#Region "Scripts and statements"

    ' Runs a T-SQL script: its GO batches in turn, keeping each CREATE PROCEDURE for the calls.
    Private Sub RunScript(ByVal text As String)
        text = Regex.Replace(text, "--[^\r\n]*", "")
        For Each batch In Regex.Split(text, "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
            Dim m = Regex.Match(batch, "^\s*CREATE\s+PROC(?:EDURE)?\s+([\w.\[\]]+)(.*?)\bAS\b(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If m.Success Then
                Dim p As New Proc With {.Body = m.Groups(3).Value}
                For Each a As Match In Regex.Matches(m.Groups(2).Value, "(@\w+)[^,=]*(?:=\s*([^,\s]+))?")
                    p.Params.Add({a.Groups(1).Value, If(a.Groups(2).Success, a.Groups(2).Value, Nothing)})
                Next
                mProcs(ProcName(m.Groups(1).Value)) = p
            ElseIf batch.Trim <> "" Then
                Execute(batch, New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase), Nothing, DONE)
            End If
        Next
    End Sub

    Private Shared Function ProcName(ByVal name As String) As String
        Return Regex.Replace(name.Replace("[", "").Replace("]", ""), "^dbo\.", "", RegexOptions.IgnoreCase)
    End Function

    Private Shared Function Translate(ByVal sql As String) As String
        sql = Regex.Replace(sql, "\bint\s+IDENTITY\s*\(\s*1\s*,\s*1\s*\)", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase)
        sql = Regex.Replace(sql, "\bGETDATE\s*\(\s*\)", "strftime('%Y-%m-%d %H:%M:%f','now','localtime')", RegexOptions.IgnoreCase)
        Return Regex.Replace(sql, "\bSCOPE_IDENTITY\s*\(\s*\)", "last_insert_rowid()", RegexOptions.IgnoreCase)
    End Function

    Private Function Command(ByVal sql As String, ByVal vars As Dictionary(Of String, Object)) As SqliteCommand
        Dim cmd As New SqliteCommand(Translate(sql), mDb)
        For Each name In Regex.Matches(sql, "@\w+").Cast(Of Match)().Select(Function(v) v.Value).Distinct()
            If Not vars.ContainsKey(name) Then Throw New ArgumentException("Must declare the scalar variable """ & name & """.")
            cmd.Parameters.AddWithValue(name, vars(name))
        Next
        Return cmd
    End Function

    ' Runs each statement of sql with the variables in vars, writing result sets and counts to w.
    Private Sub Execute(ByVal sql As String, ByVal vars As Dictionary(Of String, Object), ByVal w As BinaryWriter, ByVal doneToken As Byte)
        For Each stmt In Regex.Split(sql, ";(?=(?:[^']*'[^']*')*[^']*$)").Where(Function(s) s.Trim <> "")
            Dim m = Regex.Match(stmt, "^\s*SET\s+(@\w+)\s*=(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If m.Success Then
                vars(m.Groups(1).Value) = Command("SELECT " & m.Groups(2).Value, vars).ExecuteScalar()
                Continue For
            End If
            Using rd = Command(stmt, vars).ExecuteReader()
                Dim types = Enumerable.Range(0, rd.FieldCount).Select(Function(i) If(rd.GetDataTypeName(i) = "", Nothing, rd.GetFieldType(i))).ToArray()
                Dim rows As New List(Of Object())
                While rd.Read
                    Dim v(rd.FieldCount - 1) As Object
                    rd.GetValues(v)
                    rows.Add(v)
                End While
                If w Is Nothing Then Continue For
                If rd.FieldCount > 0 Then WriteRows(rd, types, rows, w)
                WriteDone(w, doneToken, &H11, If(rd.FieldCount > 0, rows.Count, Math.Max(rd.RecordsAffected, 0)))
            End Using
        Next
    End Sub

#End Region

#Region "Connections and messages"

    Private Sub Serve(ByVal client As TcpClient)
        Using client
            Dim s As NetworkStream = client.GetStream()
            Try
                Do
                    Dim type As Byte
                    Dim msg = ReadMessage(s, type)
                    If msg Is Nothing Then Exit Do
                    Dim buf As New MemoryStream
                    Dim w As New BinaryWriter(buf, Encoding.Unicode)
                    Select Case type
                        Case &H12
                            WritePreLogin(w)
                        Case &H10
                            ' Any LOGIN7 gets a login acknowledgement, so this stub accepts every
                            ' user name and password, unlike SQL Server, which checks them and
                            ' refuses a failed login.
                            WriteLoginAck(w)
                        Case &H1, &H3
                            ' Batches and calls from all connections run one after another under
                            ' this lock, while SQL Server runs requests from different connections
                            ' at the same time.
                            SyncLock mDb
                                If type = &H1 Then SqlBatch(msg, w) Else Rpc(msg, w)
                            End SyncLock
                        Case Else
                            ' Other requests only get a done token with the attention bit set.
                            ' These include the transaction manager requests that SqlClient sends
                            ' for BeginTransaction, Commit and Rollback, so no transaction is
                            ' started, committed or rolled back here as SQL Server would do.
                            WriteDone(w, DONE, &H20, 0)
                    End Select
                    Send(s, buf.ToArray())
                Loop
            Catch ex As IOException
            End Try
        End Using
    End Sub

    Private Shared Function ReadMessage(ByVal s As Stream, ByRef type As Byte) As Byte()
        Dim msg As New MemoryStream
        Dim head(7) As Byte
        Do
            If Not ReadFull(s, head) Then Return Nothing
            type = head(0)
            Dim body(head(2) * 256 + head(3) - 9) As Byte
            If Not ReadFull(s, body) Then Return Nothing
            msg.Write(body, 0, body.Length)
        Loop Until (head(1) And 1) = 1
        Return msg.ToArray()
    End Function

    Private Shared Function ReadFull(ByVal s As Stream, ByVal b() As Byte) As Boolean
        Dim n As Integer = 0
        While n < b.Length
            Dim r = s.Read(b, n, b.Length - n)
            If r = 0 Then Return False
            n += r
        End While
        Return True
    End Function

    ' Sends a reply in packets of at most 4096 bytes, the size agreed at login.
    Private Shared Sub Send(ByVal s As Stream, ByVal data() As Byte)
        Dim pos As Integer = 0, id As Integer = 1
        Do
            Dim n = Math.Min(4088, data.Length - pos)
            Dim last = pos + n = data.Length
            s.Write(New Byte() {4, CByte(If(last, 1, 0)), CByte((n + 8) \ 256), CByte((n + 8) Mod 256), 0, 0, CByte(id Mod 256), 0}, 0, 8)
            s.Write(data, pos, n)
            pos += n
            id += 1
        Loop Until pos = data.Length
    End Sub

    Private Shared Sub WritePreLogin(ByVal w As BinaryWriter)
        ' Options VERSION, ENCRYPTION (not supported), INSTOPT, THREADID and MARS, then their data.
        Dim lengths() As Integer = {6, 1, 1, 4, 1}
        Dim offset As Integer = lengths.Length * 5 + 1
        For i As Integer = 0 To lengths.Length - 1
            w.Write(New Byte() {CByte(i), 0, CByte(offset), 0, CByte(lengths(i))})
            offset += lengths(i)
        Next
        w.Write(CByte(&HFF))
        w.Write(New Byte() {11, 0, 0, 0, 0, 0, 2, 0, 0, 0, 0, 0, 0})
    End Sub

    Private Shared Sub WriteLoginAck(ByVal w As BinaryWriter)
        WriteToken(w, &HE3, Sub(b)
                                b.Write(CByte(7))
                                b.Write(CByte(5))
                                b.Write(Collation)
                                b.Write(CByte(0))
                            End Sub)
        WriteToken(w, &HE3, Sub(b)
                                b.Write(CByte(4))
                                ' The packet size is reported as 4096 whatever size the client
                                ' asked for in its login, whereas SQL Server takes the requested
                                ' size within its limits.
                                WriteBVarChar(b, "4096")
                                WriteBVarChar(b, "4096")
                            End Sub)
        WriteToken(w, &HAD, Sub(b)
                                b.Write(CByte(1))
                                b.Write(New Byte() {&H74, 0, 0, 4})
                                WriteBVarChar(b, "SqlServer stand-in")
                                b.Write(New Byte() {11, 0, 0, 0})
                            End Sub)
        WriteDone(w, DONE, 0, 0)
    End Sub

    Private Sub SqlBatch(ByVal msg() As Byte, ByVal w As BinaryWriter)
        Dim skip = BitConverter.ToInt32(msg, 0)
        Try
            Execute(Encoding.Unicode.GetString(msg, skip, msg.Length - skip), New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase), w, DONE)
            WriteDone(w, DONE, 0, 0)
        Catch ex As Exception
            WriteError(w, ex.Message)
            WriteDone(w, DONE, 2, 0)
        End Try
    End Sub

    Private Sub Rpc(ByVal msg() As Byte, ByVal w As BinaryWriter)
        Dim r As New BinaryReader(New MemoryStream(msg), Encoding.Unicode)
        Try
            r.ReadBytes(r.ReadInt32() - 4)
            Dim n = r.ReadUInt16()
            Dim name As String = If(n = &HFFFF, If(r.ReadUInt16() = 10, "sp_executesql", "?"), ReadChars(r, n))
            r.ReadUInt16()
            Dim args As New List(Of Arg)
            While r.BaseStream.Position < r.BaseStream.Length
                Dim a As New Arg With {.Name = ReadChars(r, r.ReadByte()), .Output = (r.ReadByte() And 1) = 1}
                a.Value = ReadValue(r, a.Type)
                args.Add(a)
            End While

            Dim vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            Dim sql As String
            If name = "sp_executesql" Then
                sql = CStr(args(0).Value)
                For Each a In args.Skip(2)
                    vars(a.Name) = a.Value
                Next
            Else
                Dim p As Proc = Nothing
                If Not mProcs.TryGetValue(ProcName(name), p) Then Throw New ArgumentException("Could not find stored procedure '" & name & "'.")
                For Each param In p.Params
                    Dim a = args.FirstOrDefault(Function(x) String.Equals(x.Name, param(0), StringComparison.OrdinalIgnoreCase))
                    vars(param(0)) = If(a IsNot Nothing, a.Value, If(param(1) Is Nothing, DBNull.Value, Command("SELECT " & param(1), vars).ExecuteScalar()))
                Next
                sql = p.Body
            End If
            Execute(sql, vars, w, DONEINPROC)

            w.Write(CByte(&H79))
            w.Write(0)
            For i As Integer = 0 To args.Count - 1
                If Not args(i).Output Then Continue For
                w.Write(CByte(&HAC))
                w.Write(CUShort(i))
                WriteBVarChar(w, args(i).Name)
                w.Write(CByte(1))
                w.Write(0)
                w.Write(CUShort(0))
                WriteTypeInfo(w, args(i).Type)
                WriteValue(w, args(i).Type, If(vars.ContainsKey(args(i).Name), vars(args(i).Name), args(i).Value))
            Next
            WriteDone(w, DONEPROC, 0, 0)
        Catch ex As Exception
            WriteError(w, ex.Message)
            WriteDone(w, DONEPROC, 2, 0)
        End Try
    End Sub

#End Region

#Region "Values and tokens"

    Private Shared Function ReadChars(ByVal r As BinaryReader, ByVal n As Integer) As String
        Return Encoding.Unicode.GetString(r.ReadBytes(n * 2))
    End Function

    ' Reads a TYPE_INFO and the value after it, giving the type in type.
    Private Shared Function ReadValue(ByVal r As BinaryReader, ByRef type As Byte) As Object
        type = r.ReadByte()
        If type = NVARCHAR Then
            Dim max = r.ReadUInt16()
            r.ReadBytes(5)
            If max <> &HFFFF Then
                Dim len = r.ReadUInt16()
                Return If(len = &HFFFF, DBNull.Value, CObj(Encoding.Unicode.GetString(r.ReadBytes(len))))
            End If
            ' nvarchar(max) comes in chunks after its total length.
            If r.ReadUInt64() = &HFFFFFFFFFFFFFFFFUL Then Return DBNull.Value
            Dim text As New MemoryStream
            Do
                Dim chunk = r.ReadUInt32()
                If chunk = 0 Then Exit Do
                text.Write(r.ReadBytes(CInt(chunk)), 0, CInt(chunk))
            Loop
            Return Encoding.Unicode.GetString(text.ToArray())
        End If
        ' Parameters of other types, such as bit, decimal or varbinary, end the call with this
        ' error in this stub, while SQL Server accepts them.
        If type <> INTN AndAlso type <> FLTN AndAlso type <> DATETIMN Then Throw New NotSupportedException("TDS type " & type & " is not supported.")
        r.ReadByte()
        Select Case type * 16 + r.ReadByte()
            Case INTN * 16, FLTN * 16, DATETIMN * 16 : Return DBNull.Value
            Case INTN * 16 + 1 : Return CInt(r.ReadByte())
            Case INTN * 16 + 2 : Return CInt(r.ReadInt16())
            Case INTN * 16 + 4 : Return r.ReadInt32()
            Case INTN * 16 + 8 : Return r.ReadInt64()
            Case FLTN * 16 + 4 : Return CDbl(r.ReadSingle())
            Case FLTN * 16 + 8 : Return r.ReadDouble()
            Case DATETIMN * 16 + 4 : Return Day0.AddDays(r.ReadUInt16()).AddMinutes(r.ReadUInt16())
            Case Else : Return Day0.AddDays(r.ReadInt32()).AddMilliseconds(Math.Round(r.ReadInt32() / 0.3))
        End Select
    End Function

    ' The TDS type that a value of type t travels as.
    Private Shared Function TypeOfValue(ByVal t As Type, ByVal v As Object) As Byte
        Select Case System.Type.GetTypeCode(t)
            ' Boolean columns go out as int and Decimal columns as float, so a reader gets an
            ' Int32 or a Double where a bit or decimal column on SQL Server would give a Boolean
            ' or a Decimal.
            Case TypeCode.Boolean, TypeCode.Byte, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64 : Return INTN
            Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal : Return FLTN
            Case TypeCode.DateTime : Return DATETIMN
        End Select
        ' SQLite keeps dates as ISO text, which is how a column of no declared type shows them.
        If TypeOf v Is String AndAlso Regex.IsMatch(CStr(v), "^\d{4}-\d\d-\d\d( \d\d:\d\d(:\d\d(\.\d+)?)?)?$") Then Return DATETIMN
        Return NVARCHAR
    End Function

    ' Writes the column metadata and rows of a result set whose columns have the field types ft,
    ' Nothing for a column of no declared type, which then takes the type of its first value.
    Private Shared Sub WriteRows(ByVal rd As SqliteDataReader, ByVal ft() As Type, ByVal rows As List(Of Object()), ByVal w As BinaryWriter)
        Dim types(rd.FieldCount - 1) As Byte
        w.Write(CByte(&H81))
        w.Write(CUShort(rd.FieldCount))
        For i As Integer = 0 To rd.FieldCount - 1
            If ft(i) Is Nothing Then
                Dim v = rows.Select(Function(row) row(i)).FirstOrDefault(Function(x) Not IsDBNull(x))
                types(i) = TypeOfValue(If(v Is Nothing, GetType(String), v.GetType()), v)
            Else
                types(i) = TypeOfValue(ft(i), Nothing)
            End If
            w.Write(0)
            w.Write(CUShort(1))
            WriteTypeInfo(w, types(i))
            WriteBVarChar(w, rd.GetName(i))
        Next
        For Each row In rows
            w.Write(CByte(&HD1))
            For i As Integer = 0 To row.Length - 1
                WriteValue(w, types(i), row(i))
            Next
        Next
    End Sub

    Private Shared Sub WriteTypeInfo(ByVal w As BinaryWriter, ByVal type As Byte)
        w.Write(type)
        If type = NVARCHAR Then
            ' Every nvarchar column is described with a maximum of 8000 bytes, not the size it was
            ' declared with as on SQL Server.
            w.Write(CUShort(8000))
            w.Write(Collation)
        Else
            w.Write(CByte(If(type = INTN, 4, 8)))
        End If
    End Sub

    Private Shared Sub WriteValue(ByVal w As BinaryWriter, ByVal type As Byte, ByVal v As Object)
        If v Is Nothing OrElse IsDBNull(v) Then
            If type = NVARCHAR Then w.Write(CUShort(&HFFFF)) Else w.Write(CByte(0))
            Return
        End If
        Select Case type
            Case INTN
                w.Write(CByte(4))
                w.Write(Convert.ToInt32(v))
            Case FLTN
                w.Write(CByte(8))
                w.Write(Convert.ToDouble(v))
            Case DATETIMN
                Dim d = Convert.ToDateTime(v, CultureInfo.InvariantCulture)
                w.Write(CByte(8))
                w.Write((d.Date - Day0).Days)
                w.Write(CInt(Math.Min(Math.Round((d - d.Date).TotalMilliseconds * 0.3), 25919999)))
            Case Else
                Dim b = Encoding.Unicode.GetBytes(Convert.ToString(v, CultureInfo.InvariantCulture))
                w.Write(CUShort(b.Length))
                w.Write(b)
        End Select
    End Sub

    Private Shared Sub WriteBVarChar(ByVal w As BinaryWriter, ByVal s As String)
        w.Write(CByte(s.Length))
        w.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    ' Writes a token whose body body writes, behind its length.
    Private Shared Sub WriteToken(ByVal w As BinaryWriter, ByVal token As Byte, ByVal body As Action(Of BinaryWriter))
        Dim buf As New MemoryStream
        body(New BinaryWriter(buf, Encoding.Unicode))
        w.Write(token)
        w.Write(CUShort(buf.Length))
        w.Write(buf.ToArray())
    End Sub

    Private Shared Sub WriteDone(ByVal w As BinaryWriter, ByVal token As Byte, ByVal status As Integer, ByVal count As Long)
        w.Write(token)
        w.Write(CUShort(status))
        w.Write(CUShort(0))
        w.Write(count)
    End Sub

    Private Shared Sub WriteError(ByVal w As BinaryWriter, ByVal message As String)
        WriteToken(w, &HAA, Sub(b)
                                ' Every error goes out as number 50000, state 1 and severity 16,
                                ' carrying SQLite's or this class's message text. A client that
                                ' tests SqlException.Number for a specific SQL Server error number
                                ' therefore never sees that number.
                                b.Write(50000)
                                b.Write(CByte(1))
                                b.Write(CByte(16))
                                b.Write(CUShort(message.Length))
                                b.Write(Encoding.Unicode.GetBytes(message))
                                WriteBVarChar(b, "SqlServer")
                                WriteBVarChar(b, "")
                                b.Write(1)
                            End Sub)
    End Sub

#End Region

End Class
