' Stands in for SQL Server: one client connection speaking the TDS protocol (7.4, no encryption), whose
' SQL batches and sp_executesql calls run on a SQLite database file through Microsoft.Data.Sqlite.
Imports System.Globalization
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports Microsoft.Data.Sqlite

''' <summary>
''' Only SQL logins, plain SQL batches and sp_executesql calls are served. SQL Server also accepts
''' Windows authentication and encrypted connections and runs T-SQL, while the statements here run
''' in SQLite's own SQL dialect.
''' </summary>
Public Class TdsSession

    ' Dates are kept in SQLite as text in this one sortable format, so BETWEEN and ORDER BY work.
    Private Const DateFormat As String = "yyyy-MM-dd HH:mm:ss.fff"
    ' LCID 0x0409, case-insensitive, accent-sensitive (SQL_Latin1_General_CP1_CI_AS).
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared ReadOnly Day0 As New Date(1900, 1, 1)

    Private ReadOnly client As TcpClient
    Private ReadOnly stream As NetworkStream
    Private ReadOnly dbFile, user, password, database As String
    Private db As SqliteConnection
    Private packetSize As Integer = 4096
    Private ReadOnly outBuf As New MemoryStream()
    Private ReadOnly w As New BinaryWriter(outBuf, Encoding.Unicode)

    Public Sub New(client As TcpClient, dbFile As String, user As String, password As String, database As String)
        Me.client = client
        Me.stream = client.GetStream()
        Me.dbFile = dbFile
        Me.user = user
        Me.password = password
        Me.database = database
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Byte
                Dim msg = ReadMessage(type)
                If msg Is Nothing Then Exit Do
                Select Case type
                    Case &H12 ' PRELOGIN
                        SendPrelogin()
                    Case &H10 ' LOGIN7
                        If Not Login(msg) Then Exit Do
                    Case &H1 ' SQL batch, after ALL_HEADERS
                        Dim skip = BitConverter.ToInt32(msg, 0)
                        Execute(Encoding.Unicode.GetString(msg, skip, msg.Length - skip), New Dictionary(Of String, Object), False)
                    Case &H3 ' RPC
                        Rpc(msg)
                    Case &H6 ' ATTENTION: every request is already answered, so only acknowledge it
                        Done(&HFD, &H20, 0, 0)
                        Send()
                    Case Else
                        ' Other request types, such as bulk load or transaction manager requests,
                        ' get error 50000 here rather than being carried out as SQL Server would.
                        WriteError(50000, "Request type " & type & " is not supported.")
                        Done(&HFD, &H2, 0, 0)
                        Send()
                End Select
            Loop
        Catch ex As IOException
            ' The client went away.
        Catch ex As Exception
            Console.Error.WriteLine("connection closed: " & ex.Message)
        Finally
            db?.Dispose()
            client.Close()
        End Try
    End Sub

    ' Reads one message (all packets up to the one with the end-of-message status bit); Nothing at end of stream.
    ' The reset-connection status bits need nothing here: a session has no state to reset.
    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim msg As New MemoryStream()
        Dim header(7) As Byte
        Do
            If stream.ReadAtLeast(header, 8, False) < 8 Then Return Nothing
            type = header(0)
            Dim body((header(2) * 256 + header(3)) - 8 - 1) As Byte
            stream.ReadExactly(body)
            msg.Write(body)
            If (header(1) And 1) <> 0 Then Return msg.ToArray()
        Loop
    End Function

    ' Sends what the token writer holds as one response message, split into packets of the agreed size.
    Private Sub Send()
        w.Flush()
        Dim data = outBuf.ToArray()
        outBuf.SetLength(0)
        Dim offset = 0
        Dim packetId As Byte = 1
        Do
            Dim n = Math.Min(packetSize - 8, data.Length - offset)
            Dim last = (offset + n = data.Length)
            Dim header As Byte() = {4, If(last, 1, 0), CByte((n + 8) >> 8), CByte((n + 8) And &HFF), 0, 0, packetId, 0}
            stream.Write(header)
            stream.Write(data, offset, n)
            offset += n
            packetId = CByte((packetId + 1) And &HFF)
            If last Then Exit Do
        Loop
    End Sub

    Private Sub SendPrelogin()
        ' Options VERSION, ENCRYPTION (ENCRYPT_NOT_SUP), INSTOPT and MARS, then their data.
        Dim options As Byte() = {
            0, 0, 21, 0, 6,
            1, 0, 27, 0, 1,
            2, 0, 28, 0, 1,
            4, 0, 29, 0, 1,
            &HFF,
            16, 0, 0, 0, 0, 0,
            2,
            0,
            0}
        w.Write(options)
        Send()
    End Sub

    Private Function Login(msg As Byte()) As Boolean
        Dim field = Function(offset As Integer) Encoding.Unicode.GetString(msg, BitConverter.ToUInt16(msg, offset), BitConverter.ToUInt16(msg, offset + 2) * 2)
        Dim requested = BitConverter.ToInt32(msg, 8)
        Dim newSize = If(requested >= 512 AndAlso requested <= 32767, requested, packetSize)
        Dim loginUser = field(40)
        Dim loginDb = field(68)
        ' The password is obfuscated: each byte had its nibbles swapped and was then XORed with 0xA5.
        Dim pwd = New Byte(BitConverter.ToUInt16(msg, 46) * 2 - 1) {}
        Array.Copy(msg, BitConverter.ToUInt16(msg, 44), pwd, 0, pwd.Length)
        For i = 0 To pwd.Length - 1
            Dim b = pwd(i) Xor &HA5
            pwd(i) = CByte(((b << 4) And &HF0) Or (b >> 4))
        Next
        ' SQL Server checks logins against its own accounts and lets a login choose any database
        ' it may use. Here only the one configured user, password and database pass, and an empty
        ' database name in the login also passes.
        If loginUser <> user OrElse Encoding.Unicode.GetString(pwd) <> password OrElse
           (loginDb <> "" AndAlso Not String.Equals(loginDb, database, StringComparison.OrdinalIgnoreCase)) Then
            WriteError(18456, "Login failed for user '" & loginUser & "'.", 14)
            Done(&HFD, &H2, 0, 0)
            Send()
            Return False
        End If

        db = New SqliteConnection(New SqliteConnectionStringBuilder With {.DataSource = dbFile}.ToString())
        db.Open()
        EnvChange(1, database, "master")
        w.Write(CByte(&HE3)) ' ENVCHANGE: SQL collation
        w.Write(CUShort(8))
        w.Write(CByte(7))
        w.Write(CByte(5))
        w.Write(Collation)
        w.Write(CByte(0))
        Dim progName = "SQLite TDS stand-in"
        w.Write(CByte(&HAD)) ' LOGINACK: SQL interface, TDS 7.4, program name and version 16.0.1000
        w.Write(CUShort(1 + 4 + 1 + progName.Length * 2 + 4))
        w.Write(CByte(1))
        ' TDS 7.4 is the answer whatever version the client asked for, whereas SQL Server answers
        ' with the highest version both sides support.
        w.Write(New Byte() {&H74, 0, 0, 4})
        WriteBVarchar(progName)
        w.Write(New Byte() {16, 0, 3, &HE8})
        EnvChange(4, newSize.ToString(), packetSize.ToString())
        Done(&HFD, 0, 0, 0)
        Send()
        packetSize = newSize
        Return True
    End Function

    ' An RPC request for sp_executesql: @stmt, @params (the declarations, not needed by SQLite), then the values.
    Private Sub Rpc(msg As Byte())
        Dim r As New BinaryReader(New MemoryStream(msg), Encoding.Unicode)
        r.BaseStream.Position = r.ReadUInt32()
        Dim nameLength = r.ReadUInt16()
        Dim proc As String
        If nameLength = &HFFFF Then
            Dim procId = r.ReadUInt16()
            proc = If(procId = 10, "sp_executesql", "#" & procId)
        Else
            proc = Encoding.Unicode.GetString(r.ReadBytes(nameLength * 2))
        End If
        r.ReadUInt16() ' option flags
        ' Procedures other than sp_executesql, including sp_prepare and sp_execute, are refused
        ' with the not-found error instead of being run as SQL Server runs them.
        If Not proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            WriteError(2812, "Could not find stored procedure '" & proc & "'.")
            Done(&HFE, &H2, 0, 0)
            Send()
            Return
        End If

        Dim sql As String = Nothing
        Dim parameters As New Dictionary(Of String, Object)
        Dim index = 0
        Try
            While r.BaseStream.Position < msg.Length
                Dim name = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
                r.ReadByte() ' status flags
                Dim value = ReadValue(r)
                If index = 0 Then
                    sql = value
                ElseIf index > 1 Then
                    ' Parameter values go to SQLite without their declared types. Output
                    ' parameters get no value back, unlike SQL Server, which returns them after
                    ' the call.
                    parameters(name) = value
                End If
                index += 1
            End While
        Catch ex As NotSupportedException
            WriteError(50000, ex.Message)
            Done(&HFE, &H2, 0, 0)
            Send()
            Return
        End Try
        Execute(sql, parameters, True)
    End Sub

    ' Reads one parameter's TYPE_INFO and value. Dates become text in DateFormat; NULL becomes Nothing.
    Private Function ReadValue(r As BinaryReader) As Object
        Dim type = r.ReadByte()
        Select Case type
            Case &H26, &H68, &H6D, &H6F ' INTN, BITN, FLTN, DATETIMN
                r.ReadByte()
                Dim length = r.ReadByte()
                If length = 0 Then Return Nothing
                Dim b = r.ReadBytes(length)
                Select Case type
                    Case &H26
                        Select Case length
                            Case 1 : Return CLng(b(0))
                            Case 2 : Return CLng(BitConverter.ToInt16(b, 0))
                            Case 4 : Return CLng(BitConverter.ToInt32(b, 0))
                            Case Else : Return BitConverter.ToInt64(b, 0)
                        End Select
                    Case &H68
                        Return CLng(b(0))
                    Case &H6D
                        Return If(length = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
                    Case Else
                        If length = 4 Then ' smalldatetime: days and minutes
                            Return DateText(Day0.AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2)))
                        End If
                        Return DateText(ReadDateTime(b))
                End Select
            Case &H28, &H2A ' DATEN, DATETIME2N: time in 10^-scale seconds (datetime2 only), then days since 0001-01-01
                Dim scale = If(type = &H2A, r.ReadByte(), 0)
                Dim length = r.ReadByte()
                If length = 0 Then Return Nothing
                Dim b = r.ReadBytes(length)
                Dim time As Long = 0
                For i = length - 4 To 0 Step -1
                    time = time * 256 + b(i)
                Next
                Dim days = b(length - 3) Or (CInt(b(length - 2)) << 8) Or (CInt(b(length - 1)) << 16)
                Return DateText(New Date(1, 1, 1).AddDays(days).AddTicks(CLng(time * 10 ^ (7 - scale))))
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD ' NVARCHAR, NCHAR, VARCHAR, CHAR, VARBINARY, BINARY
                Dim maxLength = r.ReadUInt16()
                If type <> &HA5 AndAlso type <> &HAD Then r.ReadBytes(5) ' collation
                Dim b As Byte()
                If maxLength = &HFFFF Then
                    b = ReadPlp(r)
                Else
                    Dim length = r.ReadUInt16()
                    b = If(length = &HFFFF, Nothing, r.ReadBytes(length))
                End If
                If b Is Nothing Then Return Nothing
                If type = &HE7 OrElse type = &HEF Then Return Encoding.Unicode.GetString(b)
                If type = &HA7 OrElse type = &HAF Then Return Encoding.Latin1.GetString(b)
                Return b
            Case Else
                ' Parameters of types such as decimal, money, uniqueidentifier, time and
                ' datetimeoffset fail the whole call here, though SQL Server accepts them.
                Throw New NotSupportedException("Parameter type 0x" & type.ToString("X2") & " is not supported.")
        End Select
    End Function

    ' A partially length-prefixed value: total length, then chunks up to a zero-length one.
    Private Function ReadPlp(r As BinaryReader) As Byte()
        If r.ReadUInt64() = UInt64.MaxValue Then Return Nothing
        Dim data As New MemoryStream()
        Do
            Dim n = r.ReadUInt32()
            If n = 0 Then Return data.ToArray()
            data.Write(r.ReadBytes(CInt(n)))
        Loop
    End Function

    ' Runs the statements on SQLite and answers with a result set per statement that has columns,
    ' then the rows affected. A batch ends with DONE; an RPC with DONEINPROC, RETURNSTATUS and DONEPROC.
    Private Sub Execute(sql As String, parameters As Dictionary(Of String, Object), isRpc As Boolean)
        Dim affected = -1
        Dim status = 0
        Dim changesBefore = SQLitePCL.raw.sqlite3_total_changes(db.Handle)
        Try
            Using cmd = db.CreateCommand()
                cmd.CommandText = sql
                For Each p In parameters
                    cmd.Parameters.AddWithValue(p.Key, If(p.Value, DBNull.Value))
                Next
                Using reader = cmd.ExecuteReader()
                    Do
                        If reader.FieldCount > 0 Then SendResultSet(reader, If(isRpc, &HFF, &HFD))
                    Loop While reader.NextResult()
                    ' RecordsAffected tells whether a statement wrote; its count may include an earlier statement's changes.
                    If reader.RecordsAffected >= 0 Then affected = SQLitePCL.raw.sqlite3_total_changes(db.Handle) - changesBefore
                End Using
            End Using
        Catch ex As Exception
            ' Every failure is sent as error 50000 with SQLite's message, not the number and text
            ' SQL Server would give for the same fault.
            WriteError(50000, ex.Message)
            status = &H2
        End Try
        If isRpc Then
            If affected >= 0 Then Done(&HFF, &H11, 0, affected)
            w.Write(CByte(&H79)) ' RETURNSTATUS
            w.Write(0)
            Done(&HFE, status, 0, 0)
        Else
            Done(&HFD, status Or If(affected >= 0, &H10, 0), 0, Math.Max(affected, 0))
        End If
        Send()
    End Sub

    ' COLMETADATA from the columns' declared types, a ROW per row, and a DONE with the SELECT row count.
    Private Sub SendResultSet(reader As SqliteDataReader, doneToken As Byte)
        Dim count = reader.FieldCount
        Dim kinds(count - 1) As Char
        w.Write(CByte(&H81))
        w.Write(CUShort(count))
        For i = 0 To count - 1
            ' Every text column goes out as nvarchar(max), and every column that matches none of
            ' these checks goes out as float, so DECIMAL and NUMERIC values lose exactness. SQL
            ' Server sends each column's declared type and length.
            Dim decl = reader.GetDataTypeName(i).ToUpperInvariant()
            w.Write(0UI) ' user type
            w.Write(CUShort(1)) ' nullable
            If decl.Contains("CHAR") OrElse decl.Contains("TEXT") OrElse decl.Contains("CLOB") Then
                kinds(i) = "S"c ' nvarchar(max): SQLite does not hold values to a declared length
                w.Write(CByte(&HE7))
                w.Write(UShort.MaxValue)
                w.Write(Collation)
            ElseIf decl.Contains("DATE") OrElse decl.Contains("TIME") Then
                kinds(i) = "D"c
                w.Write(New Byte() {&H6F, 8})
            ElseIf decl = "INTEGER" OrElse decl.Contains("BIGINT") Then
                kinds(i) = "L"c
                w.Write(New Byte() {&H26, 8})
            ElseIf decl.Contains("INT") Then
                kinds(i) = "I"c
                w.Write(New Byte() {&H26, 4})
            ElseIf decl = "BIT" Then
                kinds(i) = "B"c
                w.Write(New Byte() {&H68, 1})
            ElseIf decl.Contains("BLOB") OrElse decl.Contains("BINARY") Then
                kinds(i) = "X"c ' varbinary(max)
                w.Write(CByte(&HA5))
                w.Write(UShort.MaxValue)
            Else
                kinds(i) = "F"c ' REAL, FLOAT, DOUBLE, DECIMAL, NUMERIC
                w.Write(New Byte() {&H6D, 8})
            End If
            WriteBVarchar(reader.GetName(i))
        Next

        Dim rows = 0
        While reader.Read()
            w.Write(CByte(&HD1))
            For i = 0 To count - 1
                Dim isNull = reader.IsDBNull(i)
                Select Case kinds(i)
                    Case "S"c
                        WritePlp(If(isNull, Nothing, Encoding.Unicode.GetBytes(reader.GetString(i))))
                    Case "X"c
                        WritePlp(If(isNull, Nothing, reader.GetFieldValue(Of Byte())(i)))
                    Case Else
                        If isNull Then
                            w.Write(CByte(0))
                            Continue For
                        End If
                        Select Case kinds(i)
                            Case "D"c
                                ' Every date and time column is sent as datetime, rounded to 1/300
                                ' second, whatever date type the column declares. SQL Server keeps
                                ' date and datetime2 columns in their own types.
                                Dim d = Date.Parse(reader.GetString(i), CultureInfo.InvariantCulture)
                                Dim ticks = CLng(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3))
                                w.Write(CByte(8))
                                w.Write(CInt((d.Date - Day0).TotalDays + ticks \ 25920000))
                                w.Write(CInt(ticks Mod 25920000))
                            Case "L"c
                                w.Write(CByte(8))
                                w.Write(reader.GetInt64(i))
                            Case "I"c
                                w.Write(CByte(4))
                                w.Write(CInt(reader.GetInt64(i)))
                            Case "B"c
                                w.Write(CByte(1))
                                w.Write(CByte(If(reader.GetInt64(i) <> 0, 1, 0)))
                            Case Else
                                w.Write(CByte(8))
                                w.Write(reader.GetDouble(i))
                        End Select
                End Select
            Next
            rows += 1
        End While
        Done(doneToken, &H11, &HC1, rows)
    End Sub

    ' datetime: days since 1900-01-01, then 1/300 seconds since midnight.
    Private Shared Function ReadDateTime(b As Byte()) As Date
        Return Day0.AddDays(BitConverter.ToInt32(b, 0)).AddTicks(CLng(Math.Round(BitConverter.ToUInt32(b, 4) * 10000000.0 / 300)))
    End Function

    Private Shared Function DateText(d As Date) As String
        Return d.ToString(DateFormat, CultureInfo.InvariantCulture)
    End Function

    Private Sub WritePlp(data As Byte())
        If data Is Nothing Then
            w.Write(UInt64.MaxValue)
            Return
        End If
        w.Write(CULng(data.Length))
        If data.Length > 0 Then
            w.Write(data.Length)
            w.Write(data)
        End If
        w.Write(0)
    End Sub

    Private Sub WriteBVarchar(s As String)
        w.Write(CByte(s.Length))
        w.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Private Sub EnvChange(type As Byte, newValue As String, oldValue As String)
        w.Write(CByte(&HE3))
        w.Write(CUShort(3 + 2 * (newValue.Length + oldValue.Length)))
        w.Write(type)
        WriteBVarchar(newValue)
        WriteBVarchar(oldValue)
    End Sub

    Private Sub WriteError(number As Integer, message As String, Optional severity As Byte = 16)
        Dim server = Environment.MachineName
        w.Write(CByte(&HAA))
        w.Write(CUShort(4 + 1 + 1 + 2 + message.Length * 2 + 1 + server.Length * 2 + 1 + 4))
        w.Write(number)
        w.Write(CByte(1)) ' state
        w.Write(severity)
        w.Write(CUShort(message.Length))
        w.Write(Encoding.Unicode.GetBytes(message))
        WriteBVarchar(server)
        WriteBVarchar("") ' procedure
        w.Write(1) ' line
    End Sub

    ' DONE (0xFD), DONEPROC (0xFE) or DONEINPROC (0xFF). Status: 0x01 more, 0x02 error, 0x10 count valid, 0x20 attention.
    Private Sub Done(token As Byte, status As Integer, curCmd As Integer, rows As Long)
        w.Write(token)
        w.Write(CUShort(status))
        w.Write(CUShort(curCmd))
        w.Write(CULng(rows))
    End Sub

End Class
