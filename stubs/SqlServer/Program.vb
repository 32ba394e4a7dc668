' A stand-in for SQL Server, for machines where SQL Server cannot be had: a TDS 7.4 front on
' loopback (pre-login without encryption, login, SQL batch, RPC, attention) that hands every call
' to MariaDB through MySqlConnector. Nothing of the business logic lives here: tables, procedures
' and GetDate() are the database's (db/); this program only carries calls and results across.

Module Program
    Sub Main()
        Dim port = If(Environment.GetEnvironmentVariable("SQLSERVER_PORT"), ConfigurationManager.AppSettings("Port"))
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(port))
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & port)
        Do
            Dim s As New Session(listener.AcceptTcpClient())
            Call New Thread(AddressOf s.Run) With {.IsBackground = True}.Start()
        Loop
    End Sub

    ''' <summary>The T-SQL forms the project's own SQL uses, in MariaDB's words; quoted strings are left alone.</summary>
    Function Rewrite(sql As String) As String
        Dim m = Regex.Match(sql, "^\s*(?:exec(?:ute)?\s+)?sys\.sp_detach_db\s+N?'([^']*)'\s*;?\s*$", RegexOptions.IgnoreCase)
        If m.Success Then Return "DROP DATABASE `" & m.Groups(1).Value & "`"
        Return Regex.Replace(sql, "sys\.procedures\s+WHERE\s+object_id\s*=\s*OBJECT_ID\s*\(\s*N?'(?:\[?dbo\]?\.)?\[?([^'\]]*)\]?'\s*\)" &
            "|'(?:[^']|'')*'|(?:\[?GAINW\]?\.)?\[?\bdbo\]?\.|\[([^\]]*)\]|WITH\s*\(\s*NOLOCK\s*\)|\bISNULL\s*\(|\bCONVERT\s*\(\s*bit\s*,\s*([^()]*?)\s*\)",
            Function(x)
                If x.Groups(1).Success Then Return "information_schema.ROUTINES WHERE ROUTINE_SCHEMA=DATABASE() AND ROUTINE_TYPE='PROCEDURE' AND ROUTINE_NAME='" & x.Groups(1).Value & "'"
                If x.Groups(2).Success Then Return "`" & x.Groups(2).Value & "`"
                If x.Groups(3).Success Then Return x.Groups(3).Value
                If x.Value.StartsWith("'") Then Return x.Value
                Return If(x.Value.StartsWith("ISNULL", StringComparison.OrdinalIgnoreCase), "IFNULL(", "")
            End Function, RegexOptions.IgnoreCase)
    End Function

    ''' <summary>A text read as a date the way SQL Server reads it under us_english (DATEFORMAT mdy): month/day/year
    ''' with / - or . between, year first (yyyy-MM-dd), yyyyMMdd, or a month's name ("May 6 2024"), each with an
    ''' optional time; a blank text is 1900-01-01. Nothing where the text is no date.</summary>
    Function SqlDate(text As String) As Object
        text = text.Trim()
        If text = "" Then Return New DateTime(1900, 1, 1)
        Dim result As DateTime
        If DateTime.TryParseExact(text, DateForms, UsEnglish, DateTimeStyles.AllowWhiteSpaces, result) Then Return result
        Return Nothing
    End Function

    ''' <summary>The forms SqlDate reads: each form of the day, alone or with a time.</summary>
    ReadOnly DateForms As String() = (
        From d In {"M/d/yyyy", "M-d-yyyy", "M.d.yyyy", "M/d/yy", "M-d-yy", "M.d.yy", "yyyy-M-d", "yyyy/M/d", "yyyy.M.d", "yyyyMMdd",
                   "MMM d yyyy", "MMMM d yyyy", "MMM d, yyyy", "MMMM d, yyyy", "d MMM yyyy", "d MMMM yyyy", "yyyy-MM-ddTHH:mm:ss.FFFFFFF"}
        From t In {"", " H:mm", " H:mm:ss.FFFFFFF", " h:mmtt", " h:mm:ss.FFFFFFFtt", " h:mm tt", " h:mm:ss.FFFFFFF tt"}
        Select d & t).ToArray()

    ''' <summary>Invariant names of months, two-digit years up to 2049 as on SQL Server.</summary>
    ReadOnly UsEnglish As CultureInfo = MakeUsEnglish()

    Function MakeUsEnglish() As CultureInfo
        Dim c = CType(CultureInfo.InvariantCulture.Clone(), CultureInfo)
        c.DateTimeFormat.Calendar.TwoDigitYearMax = 2049
        Return c
    End Function
End Module

''' <summary>A parameter of an RPC: Var is the MariaDB user variable it is bound to.</summary>
Class Param
    Public Name, Var As String, Ordinal As Integer, Output As Boolean, Type As TdsType, Value As Object
End Class

''' <summary>One client connection, with its own MariaDB connection to the database named at login.</summary>
Class Session
    ReadOnly client As TcpClient, net As NetworkStream
    ReadOnly buf As New MemoryStream, w As New TdsWriter(buf)
    Dim db As MySqlConnection, packetSize As Integer = 4096

    Sub New(c As TcpClient)
        client = c : net = c.GetStream()
    End Sub

    Sub Run()
        Try
            Dim type, status As Integer, msg As Byte() = Nothing
            Do While Receive(type, status, msg)
                Select Case type
                    Case 18 : w.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 16, 0, 0, 0, 0, 0, 2}) ' version 16, encryption not supported
                    Case 16 : Login(msg)
                    Case 6 : w.Done(&HFD, &H20, 0) ' attention acknowledged
                    Case 1, 3
                        Dim r As New TdsReader(msg)
                        r.BaseStream.Position = r.ReadInt32() ' past ALL_HEADERS
                        If (status And &H18) <> 0 Then ' reset connection, as a pooled connection asks
                            db.ResetConnectionAsync().AsTask().Wait()
                            w.Write(New Byte() {&HE3, 3, 0, 18, 0, 0})
                        End If
                        If type = 1 Then Execute(Rewrite(Encoding.Unicode.GetString(r.ReadBytes(msg.Length))), New List(Of Param), False) Else Rpc(r)
                    Case Else : w.Error(50000, "TDS message type " & type & " is not supported") : w.Done(&HFD, 2, 0)
                End Select
                Send()
            Loop
        Catch ex As Exception
            Console.WriteLine(ex)
        Finally
            db?.Dispose()
            client.Close()
        End Try
    End Sub

    ''' <summary>Reads one message, its packets joined; False at the end of the stream.</summary>
    Function Receive(ByRef type As Integer, ByRef status As Integer, ByRef msg As Byte()) As Boolean
        Dim m As New MemoryStream, h(7) As Byte
        Do
            If Not Fill(h) Then Return False
            If m.Length = 0 Then type = h(0) : status = h(1)
            Dim body(h(2) * 256 + h(3) - 9) As Byte
            If Not Fill(body) Then Return False
            m.Write(body, 0, body.Length)
        Loop Until (h(1) And 1) = 1
        msg = m.ToArray()
        Return True
    End Function

    Function Fill(a As Byte()) As Boolean
        Dim n = 0
        Do While n < a.Length
            Dim k = net.Read(a, n, a.Length - n)
            If k = 0 Then Return False
            n += k
        Loop
        Return True
    End Function

    ''' <summary>Sends the tokens written so far as one response, in packets of the negotiated size.</summary>
    Sub Send()
        Dim data = buf.ToArray(), pos = 0, id = 1
        buf.SetLength(0)
        Do
            Dim n = Math.Min(packetSize - 8, data.Length - pos), last = pos + n = data.Length
            net.Write(New Byte() {4, If(last, 1, 0), (n + 8) >> 8, (n + 8) And 255, 0, 0, id And 255, 0}, 0, 8)
            net.Write(data, pos, n)
            pos += n : id += 1
        Loop Until pos = data.Length
    End Sub

    Sub Login(m As Byte())
        Dim size = BitConverter.ToInt32(m, 8), name = Encoding.Unicode.GetString(m, BitConverter.ToUInt16(m, 68), BitConverter.ToUInt16(m, 70) * 2)
        Try
            Dim cs As New MySqlConnectionStringBuilder(ConfigurationManager.AppSettings("MariaDB")) With {
                .Database = name, .AllowUserVariables = True, .ConvertZeroDateTime = True, .GuidFormat = MySqlGuidFormat.None}
            db = New MySqlConnection(cs.ConnectionString)
            db.Open()
        Catch ex As MySqlException
            w.Error(18456, "Login failed: " & ex.Message) : w.Done(&HFD, 2, 0)
            Return
        End Try
        If size > 0 Then packetSize = size
        w.B(&HE3) : w.U16(3 + 2 * (name.Length + 6)) : w.B(1) : w.BStr(name) : w.BStr("master")
        w.Write(New Byte() {&HE3, 8, 0, 7, 5, 9, 4, &HD0, 0, &H34, 0}) ' collation Latin1_General_CI_AS
        Const prog = "Microsoft SQL Server"
        w.B(&HAD) : w.U16(10 + 2 * prog.Length) : w.B(1) : w.Write(New Byte() {&H74, 0, 0, 4}) : w.BStr(prog) : w.Write(New Byte() {16, 0, 0, 0})
        Dim ps = packetSize.ToString()
        w.B(&HE3) : w.U16(3 + 2 * (ps.Length + 4)) : w.B(4) : w.BStr(ps) : w.BStr("4096")
        w.Done(&HFD, 0, 0)
    End Sub

    ''' <summary>An RPC: sp_executesql (ProcID 10 or by name) runs its text, any other name is a procedure.</summary>
    Sub Rpc(r As TdsReader)
        Dim n As Integer = r.ReadUInt16(), name As String
        If n = &HFFFF Then name = If(r.ReadUInt16() = 10, "sp_executesql", "") Else name = Encoding.Unicode.GetString(r.ReadBytes(n * 2))
        r.ReadUInt16() ' option flags
        Dim ps As New List(Of Param)
        Do While r.More()
            Dim p As New Param With {.Name = r.BStr(), .Ordinal = ps.Count, .Output = (r.ReadByte() And 1) = 1, .Type = r.ReadType()}
            p.Var = "@" & p.Name.TrimStart("@"c, " "c).TrimEnd()
            p.Value = r.ReadValue(p.Type)
            ps.Add(p)
        Loop
        If name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            Execute(Rewrite(ps(0).Value), ps.Skip(2).ToList(), True)
            Return
        End If
        ' Procedure X with a parameter @Name: MariaDB procedure X with p_Name; one not sent gets NULL.
        name = Regex.Replace(name, "^.*\.|[\[\]]", "")
        Dim formal As New List(Of String), dates As New List(Of String)
        Using rd = Command("SELECT PARAMETER_NAME, DATA_TYPE FROM information_schema.PARAMETERS WHERE SPECIFIC_SCHEMA=DATABASE() " &
                           "AND SPECIFIC_NAME=@_0 AND ROUTINE_TYPE='PROCEDURE' ORDER BY ORDINAL_POSITION", name).ExecuteReader()
            Do While rd.Read()
                formal.Add(rd.GetString(0))
                If rd.GetString(1) Like "date*" OrElse rd.GetString(1) = "timestamp" Then dates.Add(rd.GetString(0))
            Loop
        End Using
        Dim key As Func(Of Param, String) = Function(p) "p_" & p.Var.Substring(1)
        Dim lacking = ps.Find(Function(p) formal.Count > 0 AndAlso Not formal.Contains(key(p), StringComparer.OrdinalIgnoreCase))
        If lacking IsNot Nothing Then
            w.Error(8145, "Procedure " & name & " has no parameter named " & lacking.Var & ".") : w.Done(&HFE, 2, 0)
            Return
        End If
        ' A text sent to a date parameter is read as SQL Server reads it, not as MariaDB would.
        For Each p In ps.FindAll(Function(x) TypeOf x.Value Is String AndAlso dates.Contains(key(x), StringComparer.OrdinalIgnoreCase))
            p.Value = SqlDate(p.Value)
            If p.Value Is Nothing Then
                w.Error(241, "Conversion failed when converting date and/or time from character string.") : w.Done(&HFE, 2, 0)
                Return
            End If
        Next
        Dim args = formal.Select(Function(f) If(ps.Find(Function(p) key(p).Equals(f, StringComparison.OrdinalIgnoreCase))?.Var, "NULL"))
        Execute("CALL `" & name & "`(" & String.Join(",", args) & ")", ps, True)
    End Sub

    Function Command(sql As String, ParamArray values() As Object) As MySqlCommand
        Command = New MySqlCommand(sql, db)
        For i = 0 To values.Length - 1 : Command.Parameters.AddWithValue("@_" & i, values(i)) : Next
    End Function

    ''' <summary>Binds each parameter to its user variable, runs sql and answers with every result set;
    ''' an RPC then gets its return status, its output parameters and DONEPROC.</summary>
    Sub Execute(sql As String, ps As List(Of Param), rpc As Boolean)
        Dim final = If(rpc, &HFE, &HFD), mark = buf.Length ' mark: the end of the last whole token
        Try
            Dim bind As Func(Of Param, Integer, String) = Function(p, i) p.Var & "=" & If(TypeOf p.Value Is DateTime, "CAST(@_" & i & " AS DATETIME(6))", "@_" & i)
            If ps.Count > 0 Then Command("SET " & String.Join(",", ps.Select(bind)), ps.Select(Function(p) p.Value).ToArray()).ExecuteNonQuery()
            Dim affected As Long
            Using rd = Command(sql).ExecuteReader()
                Do
                    If rd.FieldCount = 0 Then Continue Do
                    Dim cols = rd.GetSchemaTable().Rows.Cast(Of DataRow)().Select(AddressOf TdsType.ForColumn).ToArray(), count = 0L
                    w.B(&H81) : w.U16(cols.Length)
                    For i = 0 To cols.Length - 1
                        w.Write(0) : w.U16(1) : w.WriteType(cols(i)) : w.BStr(rd.GetName(i)) ' user type, nullable
                    Next
                    mark = buf.Length
                    Do While rd.Read()
                        w.B(&HD1)
                        For i = 0 To cols.Length - 1 : w.WriteValue(cols(i), rd.GetValue(i)) : Next
                        count += 1 : mark = buf.Length
                    Loop
                    w.Done(If(rpc, &HFF, &HFD), &H11, count, &HC1) : mark = buf.Length ' more, count; SELECT
                Loop While rd.NextResult()
                affected = rd.RecordsAffected
            End Using
            If rpc Then
                w.B(&H79) : w.Write(0) : mark = buf.Length ' return status 0
                Dim outs = ps.FindAll(Function(p) p.Output)
                If outs.Count > 0 Then
                    Using rd = Command("SELECT " & String.Join(",", outs.Select(Function(p) p.Var))).ExecuteReader()
                        rd.Read()
                        For i = 0 To outs.Count - 1 : ReturnValue(outs(i), rd.GetValue(i)) : mark = buf.Length : Next
                    End Using
                End If
            End If
            w.Done(final, If(affected >= 0, &H10, 0), Math.Max(affected, 0))
        Catch ex As Exception
            buf.SetLength(mark) ' drops a token that a failed conversion left half written
            Dim number = If(TryCast(ex, MySqlException)?.Number, 0)
            w.Error(If(number > 0, number, 50000), ex.Message) : w.Done(final, 2, 0)
        End Try
    End Sub

    ''' <summary>An output parameter in the type it was sent as; a decimal keeps the scale it came back with.</summary>
    Sub ReturnValue(p As Param, v As Object)
        Dim t = p.Type
        If (t.Code = TdsCode.DecimalN OrElse t.Code = TdsCode.NumericN) AndAlso Not IsDBNull(v) Then
            t = New TdsType(t.Code, 17) With {.Prec = 38, .Scale = New SqlDecimal(Convert.ToDecimal(v)).Scale}
        End If
        w.B(&HAC) : w.U16(p.Ordinal) : w.BStr(p.Name) : w.B(1) : w.Write(0) : w.U16(1) : w.WriteType(t) : w.WriteValue(t, v)
    End Sub
End Class
