' A plain stand-in for SQL Server (none can be had here) that forwards to PostgreSQL.
' Usage: SqlServer <port> "<npgsql connection string without Database>"

Module Program
    Sub Main(args As String())
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Dim l As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        l.Start()
        Console.WriteLine("listening on 127.0.0.1:" & args(0))
        Do
            Dim s As New Session(l.AcceptTcpClient(), args(1))
            Dim t As New Thread(AddressOf s.Run) With {.IsBackground = True}
            t.Start()
        Loop
    End Sub
End Module

' One client connection with its own PostgreSQL connection.
Class Session
    ReadOnly c As TcpClient, cs As String
    Dim ns As NetworkStream, pg As NpgsqlConnection, w As TdsWriter
    Dim pkt As Integer = 4096, fmtOnly, browse As Boolean

    Sub New(client As TcpClient, connString As String)
        c = client : cs = connString
    End Sub

    Sub Run()
        Try
            ns = c.GetStream()
            Do
                Dim typ As Byte, reset As Boolean, m = ReadMessage(typ, reset)
                If m Is Nothing Then Exit Do
                w = New TdsWriter
                If reset Then fmtOnly = False : browse = False
                Select Case typ
                    Case &H12 ' PRELOGIN: VERSION, ENCRYPTION = NOT_SUP, INSTOPT, MARS
                        w.Raw({0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF, 11, 0, 0, 0, 0, 0, 2, 0, 0})
                    Case &H10 : Login(m)
                    Case 1 : Batch(m)
                    Case 3 : Rpc(m)
                    Case 6 : w.Done(&HFD, &H20, 0, -1)
                    Case Else
                        w.Err(50000, "TDS message type " & typ & " not supported") : w.Done(&HFD, 2, 0, -1)
                End Select
                w.Send(ns, pkt)
            Loop
        Catch ex As IOException
        Catch ex As Exception
            Console.Error.WriteLine(ex)
        Finally
            pg?.Dispose()
            c.Close()
        End Try
    End Sub

    Function ReadMessage(ByRef typ As Byte, ByRef reset As Boolean) As Byte()
        Dim ms As New MemoryStream, h(7) As Byte, first = True
        Do
            If Not ReadFull(h) Then Return Nothing
            If first Then typ = h(0) : reset = (h(1) And &H18) <> 0 : first = False
            Dim b((CInt(h(2)) << 8 Or h(3)) - 9) As Byte
            If Not ReadFull(b) Then Return Nothing
            ms.Write(b, 0, b.Length)
            If (h(1) And 1) <> 0 Then Return ms.ToArray()
        Loop
    End Function

    Function ReadFull(b As Byte()) As Boolean
        Dim n = 0
        While n < b.Length
            Dim k = ns.Read(b, n, b.Length - n)
            If k = 0 Then Return False
            n += k
        End While
        Return True
    End Function

    Sub Login(m As Byte())
        ' Only the packet size and the database name are read from the login. The user name and
        ' password are ignored, and the PostgreSQL connection string supplies the credentials,
        ' whereas SQL Server checks the login itself.
        Dim p = BitConverter.ToInt32(m, 8)
        Dim db = Encoding.Unicode.GetString(m, BitConverter.ToUInt16(m, 68), 2 * BitConverter.ToUInt16(m, 70))
        Try
            Dim b As New NpgsqlConnectionStringBuilder(cs)
            If db <> "" Then b.Database = db.ToLowerInvariant()
            b.Pooling = False
            pg = New NpgsqlConnection(b.ConnectionString)
            pg.Open()
        Catch ex As Exception
            w.Err(4060, ex.Message) : w.Done(&HFD, 2, 0, -1)
            Return
        End Try
        pkt = If(p >= 512 AndAlso p <= 32767, p, 4096)
        w.LoginAck(db, pkt)
        w.Done(&HFD, 0, 0, -1)
    End Sub

    Sub Batch(m As Byte())
        Dim r As New TdsReader(m)
        r.SkipHeaders()
        RunText(r.Ucs2((m.Length - r.Pos) \ 2), Nothing, &HFD)
    End Sub

    Sub Rpc(m As Byte())
        Dim r As New TdsReader(m)
        r.SkipHeaders()
        Do
            Dim ok As Boolean, f = fmtOnly, br = browse
            Try
                Dim nl = r.U16(), name = If(nl = &HFFFF, "#" & r.U16(), r.Ucs2(nl).Replace("[", "").Replace("]", ""))
                r.U16()
                Dim ps As New List(Of NpgsqlParameter)
                Do Until r.AtEnd OrElse r.Peek >= &HFE
                    Dim pn = r.Ucs2(r.U8())
                    r.U8()
                    ps.Add(r.Param(pn.TrimStart("@"c).ToLowerInvariant()))
                Loop
                If Not r.AtEnd Then r.U8()
                If name.StartsWith("dbo.", StringComparison.OrdinalIgnoreCase) Then name = name.Substring(4)
                If name = "#10" OrElse name.ToLowerInvariant() = "sp_executesql" Then
                    Dim stmt = CStr(ps(0).Value)
                    ps.RemoveRange(0, Math.Min(2, ps.Count))
                    ok = RunText(stmt, ps, &HFF)
                ElseIf name.ToLowerInvariant() = "sp_reset_connection" Then
                    f = False : br = False : ok = True
                Else
                    ok = Exec("SELECT * FROM " & name & "(" & String.Join(", ", ps.Select(Function(p) p.ParameterName & " => @" & p.ParameterName)) & ")", ps, &HFF)
                End If
            Catch ex As Exception
                w.Err(50000, ex.Message)
                r.Pos = Integer.MaxValue
            End Try
            ' The return status is always 0 and no output parameter values are sent, whereas SQL
            ' Server returns the procedure's RETURN value and its output parameters.
            If ok Then w.B(&H79) : w.I32(0)
            w.Done(&HFE, If(ok, 0, 2), 0, -1)
            fmtOnly = f : browse = br ' SET inside a procedure ends with it
        Loop Until r.AtEnd
    End Sub

    ' Runs the statements of a batch one by one; SET statements only switch the flags.
    Function RunText(sql As String, ps As List(Of NpgsqlParameter), tok As Byte) As Boolean
        sql = RegularExpressions.Regex.Replace(sql, "\bSET\s+(FMTONLY|NO_BROWSETABLE)\b", ";$0", RegularExpressions.RegexOptions.IgnoreCase)
        Dim parts As New List(Of String), sb As New StringBuilder, q = ChrW(0)
        For Each ch In sql
            If q <> ChrW(0) Then
                sb.Append(ch)
                If ch = q Then q = ChrW(0)
            ElseIf ch = "'"c OrElse ch = """"c Then
                sb.Append(ch) : q = ch
            ElseIf ch = ";"c Then
                parts.Add(sb.ToString()) : sb.Clear()
            ElseIf ch <> "["c AndAlso ch <> "]"c Then
                sb.Append(ch)
            End If
        Next
        parts.Add(sb.ToString())
        Dim stmts = parts.Select(Function(x) x.Trim()).Where(Function(x) x <> "").ToList()
        If stmts.Count = 0 Then w.Done(tok, 0, 0, -1)
        For Each s In stmts
            Dim wds = s.Split({" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            ' Only FMTONLY and NO_BROWSETABLE change anything here. Every other SET, such as
            ' NOCOUNT, gets a DONE and is otherwise ignored, unlike SQL Server, which applies it.
            If wds(0).ToUpperInvariant() = "SET" Then
                If wds.Length >= 3 Then
                    Dim onOff = wds(2).ToUpperInvariant() = "ON"
                    If wds(1).ToUpperInvariant() = "FMTONLY" Then fmtOnly = onOff
                    If wds(1).ToUpperInvariant() = "NO_BROWSETABLE" Then browse = onOff
                End If
                w.Done(tok, 0, 0, -1)
            ElseIf Not Exec(s, ps, tok) Then
                Return False
            End If
        Next
        Return True
    End Function

    ' Runs one statement in PostgreSQL and writes its result set (if any) and DONE token.
    Function Exec(sql As String, ps As List(Of NpgsqlParameter), tok As Byte) As Boolean
        Using cmd As New NpgsqlCommand(sql, pg)
            Try
                If ps IsNot Nothing Then cmd.Parameters.AddRange(ps.ToArray())
                Dim beh = If(fmtOnly, CommandBehavior.SchemaOnly, CommandBehavior.Default) Or If(browse, CommandBehavior.KeyInfo, CommandBehavior.Default)
                Using rd = cmd.ExecuteReader(beh)
                    Dim n = rd.FieldCount
                    If n > 0 AndAlso Not (n = 1 AndAlso rd.GetDataTypeName(0) = "void") Then
                        Dim rows As New List(Of Object())
                        While rd.Read()
                            Dim v(n - 1) As Object
                            rd.GetValues(v)
                            rows.Add(v)
                        End While
                        w.Result(rd, rows, If(browse, rd.GetColumnSchema(), Nothing))
                        w.Done(tok, 0, &HC1, If(fmtOnly, -1, rows.Count))
                    Else
                        rd.Close()
                        Dim cmdNo = Array.IndexOf({"INSERT", "DELETE", "UPDATE"}, RegularExpressions.Regex.Match(sql, "^\w+").Value.ToUpperInvariant())
                        w.Done(tok, 0, If(cmdNo < 0, 0, &HC3 + cmdNo), If(n = 0, rd.RecordsAffected, -1))
                    End If
                End Using
                Return True
            Catch ex As Exception
                ' Every failure is reported as error 50000 with PostgreSQL's message text, not
                ' with the error number SQL Server would give for that failure.
                w.Err(50000, If(TypeOf ex Is PostgresException, CType(ex, PostgresException).MessageText, ex.Message))
                w.Done(tok, 2, 0, -1)
                Return False
            Finally
                cmd.Parameters.Clear()
            End Try
        End Using
    End Function
End Class
