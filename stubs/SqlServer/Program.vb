' Stand-in for SQL Server: a small TDS server that hands each statement to SQLite, for local runs and tests only.
' No TLS, no login checking; listens on 127.0.0.1 only.
' Usage: SqlServer <port> <dbfile> [sqlfile ...]
'   If <dbfile> does not exist it is created and the SQL files are run on it in order.
'   Each TDS connection gets its own SQLite connection on ":memory:" with <dbfile> attached AS dbo,
'   so [dbo].[T] and [T] both resolve. Plain batches and sp_executesql RPCs are answered.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Numerics
Imports System.Text
Imports System.Threading
Imports Microsoft.Data.Sqlite

Module Program
    Function Main(args As String()) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: SqlServer <port> <dbfile> [sqlfile ...]")
            Return 2
        End If
        Dim port = Integer.Parse(args(0))
        Dim dbFile = Path.GetFullPath(args(1))
        If Not File.Exists(dbFile) Then
            Try
                Using c As New SqliteConnection(New SqliteConnectionStringBuilder With {.DataSource = dbFile, .Pooling = False}.ToString())
                    c.Open()
                    For Each f In args.Skip(2)
                        Using cmd = c.CreateCommand()
                            cmd.CommandText = File.ReadAllText(f)
                            cmd.ExecuteNonQuery()
                        End Using
                    Next
                End Using
            Catch
                File.Delete(dbFile) ' so that the next start tries again
                Throw
            End Try
        End If
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("listening on 127.0.0.1:" & port)
        Do
            Dim s As New Session(listener.AcceptTcpClient(), dbFile)
            Dim t As New Thread(AddressOf s.Run) With {.IsBackground = True}
            t.Start()
        Loop
    End Function
End Module

''' <summary>One TDS connection, served on its own thread.</summary>
Class Session
    ReadOnly tcp As TcpClient, ns As NetworkStream, dbFile As String
    Dim db As SqliteConnection
    Dim packetSize As Integer = 4096
    Dim packetId As Integer = 1

    Enum Kind
        Int4
        Int8
        Flt
        Bit
        Dt
        NVar
        NMax
    End Enum

    Sub New(client As TcpClient, file As String)
        tcp = client : ns = client.GetStream() : dbFile = file
    End Sub

    Sub Run()
        Try
            Dim type As Integer
            Do
                Dim msg = ReadMessage(type)
                If msg Is Nothing Then Exit Do
                Select Case type
                    Case &H12 : Send(PreloginReply())
                    Case &H10 : Send(LoginReply(msg))
                    Case &H1 : Send(Execute(Encoding.Unicode.GetString(msg, SkipHeaders(msg), msg.Length - SkipHeaders(msg)), Nothing, False))
                    Case &H3 : Send(Rpc(msg))
                    ' Attention is acknowledged at once, but requests are answered in full before
                    ' the next packet is read, so nothing running is cancelled, unlike SQL Server,
                    ' which stops the current batch.
                    Case &H6 : Dim w As New TokenWriter() : w.Done(&HFD, &H20, 0, 0) : Send(w.ToArray())
                    Case Else : Send(ErrorReply("TDS packet type 0x" & type.ToString("X2") & " is not supported by the stand-in", False))
                End Select
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine(ex)
        Finally
            db?.Dispose()
            tcp.Close()
        End Try
    End Sub

    ' ---- packets ----

    ''' <summary>Reads packets up to the one with the EOM bit; Nothing on EOF.</summary>
    Function ReadMessage(ByRef type As Integer) As Byte()
        Dim body As New MemoryStream()
        Dim hdr(7) As Byte
        Do
            If Not ReadExact(hdr) Then Return Nothing
            type = hdr(0)
            Dim data((CInt(hdr(2)) << 8 Or hdr(3)) - 9) As Byte
            If Not ReadExact(data) Then Return Nothing
            body.Write(data, 0, data.Length)
            If (hdr(1) And 1) <> 0 Then Return body.ToArray()
        Loop
    End Function

    Function ReadExact(buf As Byte()) As Boolean
        Dim off = 0
        While off < buf.Length
            Dim n = ns.Read(buf, off, buf.Length - off)
            If n <= 0 Then Return False
            off += n
        End While
        Return True
    End Function

    ''' <summary>Sends a reply (type 0x04), split at the negotiated packet size.</summary>
    Sub Send(payload As Byte())
        Dim off = 0
        Do
            Dim n = Math.Min(packetSize - 8, payload.Length - off)
            Dim last = off + n >= payload.Length
            Dim pkt(n + 7) As Byte
            pkt(0) = 4 : pkt(1) = CByte(If(last, 1, 0))
            pkt(2) = CByte((n + 8) >> 8) : pkt(3) = CByte((n + 8) And &HFF)
            pkt(6) = CByte(packetId) : packetId = (packetId + 1) And &HFF
            Buffer.BlockCopy(payload, off, pkt, 8, n)
            ns.Write(pkt, 0, pkt.Length)
            off += n
            If last Then Exit Sub
        Loop
    End Sub

    ' ---- login ----

    Function PreloginReply() As Byte()
        Dim w As New TokenWriter()
        Dim opts = {(0, 6), (1, 1), (2, 1), (3, 4), (4, 1)} ' VERSION, ENCRYPTION, INSTOPT, THREADID, MARS
        Dim off = opts.Length * 5 + 1
        For Each o In opts
            w.U8(o.Item1) : w.BE16(off) : w.BE16(o.Item2) : off += o.Item2
        Next
        w.U8(&HFF)
        w.Write(New Byte() {16, 0, 3, &HE8, 0, 0, 2, 0, 0, 0, 0, 0, 0}) ' ENCRYPTION = 2: not supported
        Return w.ToArray()
    End Function

    Function LoginReply(msg As Byte()) As Byte()
        Dim requested = BitConverter.ToInt32(msg, 8)
        If requested >= 512 AndAlso requested <= 32767 Then packetSize = requested
        ' The database name from the login is only echoed back in the ENVCHANGE token below, and
        ' every session works on the same attached file whatever name was asked for, whereas SQL
        ' Server switches to that database or fails the login.
        Dim dbName = Encoding.Unicode.GetString(msg, BitConverter.ToUInt16(msg, 68), BitConverter.ToUInt16(msg, 70) * 2)
        If dbName = "" Then dbName = "master"
        db = New SqliteConnection("Data Source=:memory:")
        db.Open()
        Using cmd = db.CreateCommand()
            cmd.CommandText = "ATTACH DATABASE @f AS dbo"
            cmd.Parameters.AddWithValue("@f", dbFile)
            cmd.ExecuteNonQuery()
        End Using
        Dim w As New TokenWriter()
        w.EnvChange(1, dbName, "master")
        w.Sized(&HE3, Sub(b)
                          b.U8(7) : b.U8(5) : b.Write(Collation) : b.U8(0)
                      End Sub)
        w.Sized(&HAD, Sub(b)
                          b.U8(1) : b.Write(New Byte() {&H74, 0, 0, 4}) ' TDS 7.4
                          b.BVar("Microsoft SQL Server") : b.Write(New Byte() {16, 0, 3, &HE8})
                      End Sub)
        w.EnvChange(4, packetSize.ToString(), packetSize.ToString())
        w.Done(&HFD, 0, 0, 0)
        Return w.ToArray()
    End Function

    ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34} ' Latin1_General, CI_AS

    ' ---- requests ----

    ''' <summary>Offset past ALL_HEADERS (always sent by TDS 7.2+ clients).</summary>
    Shared Function SkipHeaders(msg As Byte()) As Integer
        If msg.Length < 4 Then Return 0
        Dim total = BitConverter.ToInt32(msg, 0)
        Return If(total >= 4 AndAlso total <= msg.Length, total, 0)
    End Function

    ''' <summary>sp_executesql: param 1 the statement, 2 the declarations, then the named values.</summary>
    Function Rpc(msg As Byte()) As Byte()
        Dim stmt As String
        Dim ps As New List(Of SqliteParameter)
        Try
            Dim r As New Reader(msg, SkipHeaders(msg))
            Dim nameLen = r.U16()
            Dim proc = If(nameLen = &HFFFF, "#" & r.U16(), r.Str(nameLen))
            If proc <> "#10" AndAlso Not proc.EndsWith("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                Return ErrorReply("the stand-in only runs sp_executesql, not " & proc, True)
            End If
            r.U16() ' option flags
            Dim values As New List(Of (Name As String, Value As Object))
            While Not r.AtEnd
                Dim name = r.Str(r.U8())
                ' The status flags are read and dropped, so output parameters never get a
                ' RETURNVALUE token back, unlike SQL Server, which returns their values after the
                ' call.
                r.U8() ' status flags
                values.Add((name, ParamValue(r)))
            End While
            stmt = CStr(values(0).Value)
            ' The declarations in the second value are skipped, so the declared parameter types
            ' are not enforced and each value binds with the type its TDS encoding carried.
            For Each v In values.Skip(2)
                ps.Add(New SqliteParameter(v.Name, If(v.Value, DBNull.Value)))
            Next
        Catch ex As Exception
            Return ErrorReply("bad RPC request: " & ex.Message, True)
        End Try
        Return Execute(stmt, ps, True)
    End Function

    ''' <summary>Runs SQL and answers with result sets and DONE tokens (DONEINPROC/DONEPROC for RPC).</summary>
    Function Execute(sql As String, ps As List(Of SqliteParameter), rpc As Boolean) As Byte()
        Dim w As New TokenWriter()
        Dim done = If(rpc, &HFF, &HFD)
        Try
            Dim results = 0, affected = 0
            Using cmd = db.CreateCommand()
                cmd.CommandText = sql
                If ps IsNot Nothing Then cmd.Parameters.AddRange(ps)
                Using rd = cmd.ExecuteReader()
                    Do
                        If rd.FieldCount > 0 Then WriteResult(w, rd, done) : results += 1
                    Loop While rd.NextResult()
                    affected = Math.Max(0, rd.RecordsAffected)
                End Using
            End Using
            Dim status = If(affected > 0 OrElse results = 0, &H10, 0)
            If rpc Then
                If status <> 0 Then w.Done(&HFF, status Or 1, 0, affected)
                w.U8(&H79) : w.Write(0) ' RETURNSTATUS 0
                w.Done(&HFE, 0, 0, 0)
            Else
                w.Done(&HFD, status, 0, affected)
            End If
            Return w.ToArray()
        Catch ex As Exception
            w.Write(ErrorReply(ex.Message, rpc)) ' after any result sets already written
            Return w.ToArray()
        End Try
    End Function

    Function ErrorReply(message As String, rpc As Boolean) As Byte()
        Dim w As New TokenWriter()
        w.ErrorToken(message)
        w.Done(If(rpc, &HFE, &HFD), 2, 0, 0)
        Return w.ToArray()
    End Function

    ' ---- result sets ----

    Sub WriteResult(w As TokenWriter, rd As SqliteDataReader, done As Integer)
        Dim n = rd.FieldCount
        Dim decl(n - 1) As String
        Dim rows As New List(Of Object())
        While rd.Read()
            If rows.Count = 0 Then ReadDeclTypes(rd, decl)
            Dim v(n - 1) As Object
            rd.GetValues(v)
            rows.Add(v)
        End While
        If rows.Count = 0 Then ReadDeclTypes(rd, decl)
        ' Column types come from SQLite's declared type and the values actually returned, not from
        ' a fixed schema as in SQL Server, so the same query can change type: an INT column
        ' holding 3000000000 is sent as bigint, and the same query returning only 5 is sent as
        ' int.
        Dim kinds = Enumerable.Range(0, n).Select(Function(i) ColumnKind(decl(i), rows.Select(Function(r) r(i)).Where(Function(v) Not TypeOf v Is DBNull).ToList())).ToArray()

        w.U8(&H81) : w.U16(n) ' COLMETADATA
        For i = 0 To n - 1
            w.Write(0) : w.U16(1) ' user type, flags: nullable
            Select Case kinds(i)
                Case Kind.Int4 : w.U8(&H26) : w.U8(4)
                Case Kind.Int8 : w.U8(&H26) : w.U8(8)
                Case Kind.Flt : w.U8(&H6D) : w.U8(8)
                Case Kind.Bit : w.U8(&H68) : w.U8(1)
                Case Kind.Dt : w.U8(&H6F) : w.U8(8)
                Case Kind.NVar : w.U8(&HE7) : w.U16(8000) : w.Write(Collation)
                Case Kind.NMax : w.U8(&HE7) : w.U16(&HFFFF) : w.Write(Collation)
            End Select
            w.BVar(rd.GetName(i))
        Next

        For Each row In rows
            w.U8(&HD1) ' ROW
            For i = 0 To n - 1
                Dim v = row(i), isNull = TypeOf v Is DBNull
                Select Case kinds(i)
                    Case Kind.Int4, Kind.Int8, Kind.Flt, Kind.Bit, Kind.Dt
                        If isNull Then w.U8(0) : Continue For
                        Select Case kinds(i)
                            Case Kind.Int4 : w.U8(4) : w.Write(CInt(v))
                            Case Kind.Int8 : w.U8(8) : w.Write(CLng(v))
                            Case Kind.Flt : w.U8(8) : w.Write(Convert.ToDouble(v, CultureInfo.InvariantCulture))
                            Case Kind.Bit : w.U8(1) : w.U8(CInt(v))
                            Case Kind.Dt
                                Dim d = ParseDate(CStr(v)).Value
                                Dim ticks = CInt(Math.Min(25919999, Math.Round(d.TimeOfDay.Ticks * 3 / 100000.0))) ' 1/300 s
                                w.U8(8) : w.Write((d.Date - New DateTime(1900, 1, 1)).Days) : w.Write(ticks)
                        End Select
                    Case Kind.NVar
                        If isNull Then w.U16(&HFFFF) Else Dim s = AsText(v) : w.U16(s.Length * 2) : w.Str(s)
                    Case Kind.NMax
                        If isNull Then
                            w.Write(-1L)
                        Else
                            Dim s = AsText(v)
                            w.Write(CLng(s.Length * 2))
                            If s.Length > 0 Then w.Write(s.Length * 2) : w.Str(s)
                            w.Write(0) ' PLP terminator
                        End If
                End Select
            Next
        Next
        w.Done(done, &H11, &HC1, rows.Count) ' MORE | COUNT, SELECT
    End Sub

    Shared Sub ReadDeclTypes(rd As SqliteDataReader, decl As String())
        For i = 0 To decl.Length - 1
            Try
                decl(i) = If(rd.GetDataTypeName(i), "").ToUpperInvariant()
            Catch
                decl(i) = ""
            End Try
        Next
    End Sub

    ''' <summary>TDS type for a column, from its declared type and the values it holds.</summary>
    Shared Function ColumnKind(d As String, vals As List(Of Object)) As Kind
        If (d.Contains("DATE") OrElse d.Contains("TIME")) AndAlso vals.All(Function(v) TypeOf v Is String AndAlso ParseDate(CStr(v)).HasValue) Then Return Kind.Dt
        If (d = "BIT" OrElse d = "BOOLEAN") AndAlso vals.All(Function(v) TypeOf v Is Long AndAlso (CLng(v) = 0 OrElse CLng(v) = 1)) Then Return Kind.Bit
        ' Blobs are sent as nvarchar text decoded as UTF-8, whereas SQL Server sends binary
        ' columns as varbinary.
        If vals.Any(Function(v) TypeOf v Is String OrElse TypeOf v Is Byte()) Then
            Return If(vals.Any(Function(v) AsText(v).Length > 4000), Kind.NMax, Kind.NVar)
        End If
        If vals.Any(Function(v) TypeOf v Is Double) Then Return Kind.Flt
        If vals.Count > 0 Then
            Return If(d.Contains("BIGINT") OrElse vals.Any(Function(v) CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue), Kind.Int8, Kind.Int4)
        End If
        If d.Contains("BIGINT") Then Return Kind.Int8
        If d.Contains("INT") Then Return Kind.Int4
        If d.Contains("REAL") OrElse d.Contains("FLOA") OrElse d.Contains("DOUB") Then Return Kind.Flt
        Return Kind.NVar
    End Function

    Shared Function AsText(v As Object) As String
        If TypeOf v Is Byte() Then Return Encoding.UTF8.GetString(DirectCast(v, Byte()))
        If TypeOf v Is Double Then Return CDbl(v).ToString("R", CultureInfo.InvariantCulture)
        Return Convert.ToString(v, CultureInfo.InvariantCulture)
    End Function

    Shared Function ParseDate(s As String) As DateTime?
        Dim d As DateTime
        If DateTime.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
        Return Nothing
    End Function

    ''' <summary>Stored form of a date parameter, as the stand-in's data holds it.</summary>
    Shared Function DateText(d As DateTime) As String
        Return d.ToString(If(d.Millisecond = 0, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.fff"), CultureInfo.InvariantCulture)
    End Function

    ' ---- RPC parameter values ----

    ''' <summary>Reads TYPE_INFO and value of one RPC parameter; returns a value SQLite can bind, Nothing for NULL.</summary>
    Shared Function ParamValue(r As Reader) As Object
        Dim t = r.U8()
        Select Case t
            Case &H1F : Return Nothing ' NULLTYPE
            Case &H30, &H32, &H34, &H38, &H7F, &H3B, &H3E, &H3D, &H3A, &H3C, &H7A : Return Fixed(t, r)
            Case &H26, &H68, &H6D, &H6F, &H6E, &H24 ' INTN, BITN, FLTN, DATETIMN, MONEYN, GUID
                r.U8()
                Dim len = r.U8()
                If len = 0 Then Return Nothing
                Select Case t
                    Case &H26 : Return Fixed(If(len = 1, &H30, If(len = 2, &H34, If(len = 4, &H38, &H7F))), r)
                    Case &H68 : Return Fixed(&H32, r)
                    Case &H6D : Return Fixed(If(len = 4, &H3B, &H3E), r)
                    Case &H6F : Return Fixed(If(len = 4, &H3A, &H3D), r)
                    Case &H6E : Return Fixed(If(len = 4, &H7A, &H3C), r)
                    Case Else : Return New Guid(r.Bytes(16)).ToString()
                End Select
            Case &H6A, &H6C ' DECIMALN, NUMERICN
                r.U8() : r.U8()
                Dim scale = r.U8(), len = r.U8()
                If len = 0 Then Return Nothing
                Dim sign = r.U8()
                ' DECIMAL and NUMERIC parameters become Double here, so digits beyond Double
                ' precision are lost, whereas SQL Server keeps the exact value.
                Dim v = CType(New BigInteger(r.Bytes(len - 1), isUnsigned:=True), Double) / Math.Pow(10, scale)
                Return If(sign = 1, v, -v)
            Case &H28 ' DATEN
                If r.U8() = 0 Then Return Nothing
                Return DateText(New DateTime(1, 1, 1).AddDays(r.UN(3)))
            Case &H2A ' DATETIME2N
                Dim scale = r.U8(), len = r.U8()
                If len = 0 Then Return Nothing
                Dim ticks = r.UN(len - 3) * CLng(Math.Pow(10, 7 - scale))
                Return DateText(New DateTime(1, 1, 1).AddDays(r.UN(3)).AddTicks(ticks))
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD ' NVARCHAR, NCHAR, VARCHAR, CHAR, VARBINARY, BINARY
                Dim max = r.U16()
                If t <> &HA5 AndAlso t <> &HAD Then r.Bytes(5) ' collation
                Dim data As Byte()
                If max = &HFFFF Then
                    data = r.Plp()
                Else
                    Dim len = r.U16()
                    data = If(len = &HFFFF, Nothing, r.Bytes(len))
                End If
                Return Decode(t, data)
            Case &H63, &H23, &H22 ' NTEXT, TEXT, IMAGE
                r.I32()
                If t <> &H22 Then r.Bytes(5)
                Dim len = r.I32()
                Return Decode(t, If(len = -1, Nothing, r.Bytes(len)))
            Case Else
                Throw New NotSupportedException("parameter type 0x" & t.ToString("X2") & " is not supported by the stand-in")
        End Select
    End Function

    Shared Function Decode(t As Integer, data As Byte()) As Object
        If data Is Nothing Then Return Nothing
        Select Case t
            Case &HE7, &HEF, &H63 : Return Encoding.Unicode.GetString(data)
            Case &HA7, &HAF, &H23 : Return Encoding.Latin1.GetString(data)
            Case Else : Return data
        End Select
    End Function

    Shared Function Fixed(t As Integer, r As Reader) As Object
        Select Case t
            Case &H30 : Return CLng(r.U8())
            Case &H32 : Return If(r.U8() <> 0, 1L, 0L)
            Case &H34 : Return CLng(r.I16())
            Case &H38 : Return CLng(r.I32())
            Case &H7F : Return r.I64()
            Case &H3B : Return CDbl(r.F32())
            Case &H3E : Return r.F64()
            Case &H3D ' DATETIME: days since 1900, 1/300 s since midnight
                Dim days = r.I32(), ticks = r.I32()
                Return DateText(New DateTime(1900, 1, 1).AddDays(days).AddMilliseconds(Math.Round(ticks * 10 / 3.0)))
            Case &H3A ' SMALLDATETIME: days, minutes
                Dim days = r.U16(), mins = r.U16()
                Return DateText(New DateTime(1900, 1, 1).AddDays(days).AddMinutes(mins))
            Case &H3C ' MONEY: high 4 bytes, then low 4 bytes
                Dim hi = CLng(r.I32()), lo = CLng(r.U32())
                Return ((hi << 32) Or lo) / 10000.0
            Case Else : Return r.I32() / 10000.0 ' SMALLMONEY
        End Select
    End Function
End Class
