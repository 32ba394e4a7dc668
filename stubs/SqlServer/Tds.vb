' TDS data types as SqlClient sends them (RPC parameters, table-valued parameter columns) and as
' the stand-in answers them (result columns, output parameters).

''' <summary>The TDS type codes the stand-in reads or writes.</summary>
Enum TdsCode
    Image = &H22
    Text = &H23
    DateN = &H28
    DateTime2N = &H2A
    IntN = &H26
    NText = &H63
    BitN = &H68
    DecimalN = &H6A
    NumericN = &H6C
    FltN = &H6D
    DateTimeN = &H6F
    BigVarBinary = &HA5
    BigVarChar = &HA7
    BigBinary = &HAD
    BigChar = &HAF
    NVarChar = &HE7
    NChar = &HEF
    Tvp = &HF3
End Enum

''' <summary>A TYPE_INFO: Size is the byte length, or &amp;HFFFF for a MAX (PLP) type.</summary>
Class TdsType
    Public Code As TdsCode, Size, Prec, Scale As Integer
    Public Cols As List(Of TdsType)
    Shared ReadOnly Base As New DateTime(1900, 1, 1) ' day 0 of datetime and smalldatetime
    Shared ReadOnly Latin As Encoding = Encoding.GetEncoding(1252)
    Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    Sub New(code As TdsCode, Optional size As Integer = 0)
        Me.Code = code : Me.Size = size
    End Sub

    ''' <summary>The TDS type a MariaDB result column goes back as, from its schema row.</summary>
    Shared Function ForColumn(c As DataRow) As TdsType
        Dim t As Type = c("DataType")
        Select Case Type.GetTypeCode(t)
            Case TypeCode.Boolean : Return New TdsType(TdsCode.BitN, 1)
            Case TypeCode.Byte : Return New TdsType(TdsCode.IntN, 1)
            Case TypeCode.SByte, TypeCode.Int16 : Return New TdsType(TdsCode.IntN, 2)
            Case TypeCode.UInt16, TypeCode.Int32 : Return New TdsType(TdsCode.IntN, 4)
            Case TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64 : Return New TdsType(TdsCode.IntN, 8)
            Case TypeCode.Single : Return New TdsType(TdsCode.FltN, 4)
            Case TypeCode.Double : Return New TdsType(TdsCode.FltN, 8)
            ' Every DateTime column, whether DATE or DATETIME in MariaDB, goes back as datetime,
            ' rounded to 1/300 s; SQL Server answers a date or datetime2 column in its own type.
            Case TypeCode.DateTime : Return New TdsType(TdsCode.DateTimeN, 8)
            Case TypeCode.Decimal
                ' At most 38 digits, keeping the 29 whole digits a .NET Decimal can hold.
                Dim prec As Integer = c("NumericPrecision"), scale As Integer = c("NumericScale"), p = Math.Min(38, prec)
                Return New TdsType(TdsCode.DecimalN, 17) With {.Prec = p, .Scale = Math.Max(0, Math.Min(scale, p - Math.Min(prec - scale, 29)))}
        End Select
        If t Is GetType(Byte()) Then Return New TdsType(TdsCode.BigVarBinary, &HFFFF)
        ' Any other column, a Guid or TimeSpan included, goes back as nvarchar text; SQL Server
        ' keeps uniqueidentifier, time and varchar columns in their own types.
        Return New TdsType(TdsCode.NVarChar, If(c("ColumnSize") > 4000, &HFFFF, 8000))
    End Function

    ReadOnly Property IsBinary As Boolean
        Get
            Return Code = TdsCode.BigVarBinary OrElse Code = TdsCode.BigBinary OrElse Code = TdsCode.Image
        End Get
    End Property

    ''' <summary>The encoding of a character type's bytes.</summary>
    ReadOnly Property Chars As Encoding
        Get
            Return If(Code = TdsCode.NVarChar OrElse Code = TdsCode.NChar OrElse Code = TdsCode.NText, Encoding.Unicode, Latin)
        End Get
    End Property

    ''' <summary>A value as an element of the JSON text that a table-valued parameter becomes:
    ''' numbers as numbers, bits as 0/1, dates as 'yyyy-MM-dd HH:mm:ss', binaries as hex.</summary>
    Shared Function Json(v As Object) As String
        Select Case Type.GetTypeCode(v.GetType())
            Case TypeCode.DBNull : Return "null"
            Case TypeCode.Boolean : Return If(v, "1", "0")
            ' Fractions of a second are dropped here; SQL Server keeps them in a table-valued
            ' parameter's datetime columns.
            Case TypeCode.DateTime : Return """" & CDate(v).ToString("yyyy-MM-dd HH:mm:ss", Inv) & """"
            Case TypeCode.String
                Return """" & Regex.Replace(CStr(v), "[""\\\x00-\x1f]", Function(m) "\u" & AscW(m.Value(0)).ToString("x4")) & """"
            Case TypeCode.Object : Return """" & BitConverter.ToString(v).Replace("-", "") & """"
        End Select
        Return Convert.ToString(v, Inv)
    End Function

    ''' <summary>A datetime (days, 1/300 s) or smalldatetime (days, minutes) value.</summary>
    Shared Function ToDateTime(days As Integer, time As Long, smalldatetime As Boolean) As DateTime
        Return Base.AddDays(days).AddMilliseconds(If(smalldatetime, time * 60000, Math.Floor(time / 0.3 + 0.5)))
    End Function

    Shared Function FromDateTime(d As DateTime, smalldatetime As Boolean) As Long()
        Dim ms = d.TimeOfDay.TotalMilliseconds
        Return New Long() {(d.Date - Base).Days, If(smalldatetime, Math.Floor(ms / 60000), Math.Floor(ms * 0.3 + 0.5))}
    End Function
End Class

''' <summary>Reads the payload of a client message.</summary>
Class TdsReader
    Inherits BinaryReader

    Sub New(data As Byte())
        MyBase.New(New MemoryStream(data))
    End Sub

    Function More() As Boolean
        Return BaseStream.Position < BaseStream.Length
    End Function

    Function BStr() As String
        Return Encoding.Unicode.GetString(ReadBytes(ReadByte() * 2))
    End Function

    Function Num(bytes As Integer) As Long
        Dim v As Long
        For i = 0 To bytes - 1 : v = v Or CLng(ReadByte()) << (8 * i) : Next
        Return v
    End Function

    Function ReadType() As TdsType
        Dim t As New TdsType(ReadByte())
        Select Case t.Code
            Case TdsCode.IntN, TdsCode.BitN, TdsCode.FltN, TdsCode.DateTimeN : t.Size = ReadByte()
            Case TdsCode.DecimalN, TdsCode.NumericN : t.Size = ReadByte() : t.Prec = ReadByte() : t.Scale = ReadByte()
            Case TdsCode.DateTime2N : t.Scale = ReadByte()
            Case TdsCode.DateN
            Case TdsCode.BigVarBinary, TdsCode.BigBinary : t.Size = ReadUInt16()
            ' The five collation bytes are skipped, so a varchar parameter is always decoded as
            ' code page 1252; SQL Server follows the collation that was sent.
            Case TdsCode.BigVarChar, TdsCode.BigChar, TdsCode.NVarChar, TdsCode.NChar : t.Size = ReadUInt16() : ReadBytes(5)
            Case TdsCode.Image : t.Size = ReadInt32()
            Case TdsCode.Text, TdsCode.NText : t.Size = ReadInt32() : ReadBytes(5)
            Case TdsCode.Tvp
                BStr() : BStr() : BStr()
                t.Cols = New List(Of TdsType)
                Dim n As Integer = ReadUInt16()
                For i = 1 To If(n = &HFFFF, 0, n)
                    ReadBytes(6) ' user type, flags
                    t.Cols.Add(ReadType())
                    BStr()
                Next
                Do ' optional TVP_ORDER_UNIQUE and TVP_COLUMN_ORDERING, then TVP_END_TOKEN
                    Select Case ReadByte()
                        Case &H10 : ReadBytes(ReadUInt16() * 3)
                        Case &H11 : ReadBytes(ReadUInt16() * 2)
                        Case Else : Exit Do
                    End Select
                Loop
            ' A parameter of any other type, such as uniqueidentifier, money, time or xml, throws
            ' here and ends the session; SQL Server accepts these types.
            Case Else : Throw New NotSupportedException("TDS type 0x" & Hex(t.Code) & " is not supported")
        End Select
        Return t
    End Function

    ''' <summary>A value: a .NET value, DBNull, or for a table-valued parameter its JSON text.</summary>
    Function ReadValue(t As TdsType) As Object
        Select Case t.Code
            Case TdsCode.Tvp
                Dim rows As New List(Of String)
                Do While ReadByte() = 1 ' TVP_ROW_TOKEN; TVP_END_TOKEN ends
                    rows.Add("[" & String.Join(",", t.Cols.Select(Function(c) TdsType.Json(ReadValue(c))).ToArray()) & "]")
                Loop
                Return "[" & String.Join(",", rows) & "]"
            Case TdsCode.IntN, TdsCode.BitN, TdsCode.FltN, TdsCode.DateTimeN, TdsCode.DecimalN, TdsCode.NumericN, TdsCode.DateN, TdsCode.DateTime2N
            Case Else
                Dim b = ReadBytesOf(t)
                If b Is Nothing Then Return DBNull.Value
                Return If(t.IsBinary, b, CObj(t.Chars.GetString(b)))
        End Select
        Dim n = ReadByte()
        If n = 0 Then Return DBNull.Value
        Select Case t.Code
            Case TdsCode.IntN : Return If(n = 1, ReadByte(), If(n = 2, ReadInt16(), If(n = 4, ReadInt32(), ReadInt64())))
            Case TdsCode.BitN : Return ReadByte() <> 0
            Case TdsCode.FltN : Return If(n = 4, CObj(ReadSingle()), ReadDouble())
            Case TdsCode.DateTimeN
                If n = 4 Then Return TdsType.ToDateTime(ReadUInt16(), ReadUInt16(), True)
                Return TdsType.ToDateTime(ReadInt32(), ReadUInt32(), False)
            Case TdsCode.DateN : Return New DateTime(Num(3) * TimeSpan.TicksPerDay)
            Case TdsCode.DateTime2N
                Dim ticks = Num(n - 3) * CLng(10 ^ (7 - t.Scale))
                Return New DateTime(Num(3) * TimeSpan.TicksPerDay + ticks)
        End Select
        Dim positive = ReadByte() = 1, data(3) As Integer
        For i = 0 To (n - 1) \ 4 - 1 : data(i) = ReadInt32() : Next
        Return New SqlDecimal(t.Prec, t.Scale, positive, data).Value
    End Function

    ''' <summary>The bytes of a character or binary value, Nothing for NULL; MAX types come in PLP chunks.</summary>
    Function ReadBytesOf(t As TdsType) As Byte()
        Dim n As Integer
        If t.Code = TdsCode.Image OrElse t.Code = TdsCode.Text OrElse t.Code = TdsCode.NText Then
            n = ReadInt32()
            Return If(n < 0, Nothing, ReadBytes(n))
        ElseIf t.Size <> &HFFFF Then
            n = ReadUInt16()
            Return If(n = &HFFFF, Nothing, ReadBytes(n))
        End If
        If ReadUInt64() = ULong.MaxValue Then Return Nothing
        Dim m As New MemoryStream
        Do
            n = ReadInt32()
            m.Write(ReadBytes(n), 0, n)
        Loop While n > 0
        Return m.ToArray()
    End Function
End Class

''' <summary>Writes the tokens of a server response.</summary>
Class TdsWriter
    Inherits BinaryWriter
    ''' <summary>
    ''' Every character column is declared with this one collation; SQL Server sends each column's
    ''' own collation.
    ''' </summary>
    Shared ReadOnly Collation As Byte() = {9, 4, &HD0, 0, &H34} ' Latin1_General_CI_AS

    Sub New(s As Stream)
        MyBase.New(s)
    End Sub

    Sub B(v As Integer)
        Write(CByte(v))
    End Sub

    Sub U16(v As Integer)
        Write(CUShort(v))
    End Sub

    Sub BStr(s As String)
        s = Left(s, 255)
        B(s.Length) : Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Sub Num(v As Long, bytes As Integer)
        For i = 0 To bytes - 1 : B((v >> (8 * i)) And 255) : Next
    End Sub

    ''' <summary>DONE (&amp;HFD), DONEPROC (&amp;HFE) or DONEINPROC (&amp;HFF).</summary>
    Sub Done(token As Integer, status As Integer, count As Long, Optional command As Integer = 0)
        B(token) : U16(status) : U16(command) : Write(count)
    End Sub

    Sub [Error](number As Integer, message As String)
        B(&HAA) : U16(14 + 2 * message.Length) : Write(number) : B(1) : B(16)
        U16(message.Length) : Write(Encoding.Unicode.GetBytes(message))
        B(0) : B(0) : Write(0) ' server name, procedure name, line number
    End Sub

    Sub WriteType(t As TdsType)
        B(t.Code)
        Select Case t.Code
            Case TdsCode.IntN, TdsCode.BitN, TdsCode.FltN, TdsCode.DateTimeN : B(t.Size)
            Case TdsCode.DecimalN, TdsCode.NumericN : B(17) : B(t.Prec) : B(t.Scale)
            Case TdsCode.DateTime2N : B(t.Scale)
            Case TdsCode.BigVarBinary, TdsCode.BigBinary : U16(t.Size)
            Case TdsCode.BigVarChar, TdsCode.BigChar, TdsCode.NVarChar, TdsCode.NChar : U16(t.Size) : Write(Collation)
        End Select
    End Sub

    ''' <summary>A value of type t, converted from what MariaDB gave.</summary>
    Sub WriteValue(t As TdsType, v As Object)
        Dim null = IsDBNull(v) OrElse v Is Nothing
        Select Case t.Code
            Case TdsCode.BigVarBinary, TdsCode.BigBinary, TdsCode.BigVarChar, TdsCode.BigChar, TdsCode.NVarChar, TdsCode.NChar
                Dim b As Byte() = Nothing
                If TypeOf v Is Byte() Then
                    b = If(t.IsBinary, v, t.Chars.GetBytes(Encoding.UTF8.GetString(v)))
                ElseIf Not null Then
                    b = If(t.IsBinary, Encoding.UTF8, t.Chars).GetBytes(Convert.ToString(v, CultureInfo.InvariantCulture))
                End If
                If t.Size <> &HFFFF Then
                    U16(If(b Is Nothing, &HFFFF, b.Length))
                ElseIf b Is Nothing Then
                    Write(ULong.MaxValue)
                Else
                    Write(CLng(b.Length))
                    If b.Length > 0 Then Write(b.Length)
                End If
                If b IsNot Nothing Then Write(b)
                If t.Size = &HFFFF AndAlso b IsNot Nothing Then Write(0) ' PLP terminator
                Return
        End Select
        If null Then B(0) : Return
        Select Case t.Code
            Case TdsCode.IntN
                B(t.Size)
                Select Case t.Size
                    Case 1 : Write(Convert.ToByte(v))
                    Case 2 : Write(Convert.ToInt16(v))
                    Case 4 : Write(Convert.ToInt32(v))
                    Case Else : Write(Convert.ToInt64(v))
                End Select
            Case TdsCode.BitN : B(1) : B(If(Convert.ToBoolean(v), 1, 0))
            Case TdsCode.FltN
                B(t.Size)
                If t.Size = 4 Then Write(Convert.ToSingle(v)) Else Write(Convert.ToDouble(v))
            Case TdsCode.DecimalN, TdsCode.NumericN
                Dim d = SqlDecimal.ConvertToPrecScale(New SqlDecimal(Convert.ToDecimal(v)), t.Prec, t.Scale)
                B(17) : B(If(d.IsPositive, 1, 0))
                For Each x In d.Data : Write(x) : Next
            Case Else
                Dim d = Convert.ToDateTime(v, CultureInfo.InvariantCulture), days = d.Ticks \ TimeSpan.TicksPerDay
                Select Case t.Code
                    Case TdsCode.DateN : B(3) : Num(days, 3)
                    Case TdsCode.DateTime2N
                        Dim n = If(t.Scale <= 2, 3, If(t.Scale <= 4, 4, 5))
                        B(n + 3) : Num(d.TimeOfDay.Ticks \ CLng(10 ^ (7 - t.Scale)), n) : Num(days, 3)
                    Case Else
                        Dim dt = TdsType.FromDateTime(d, t.Size = 4)
                        B(t.Size)
                        If t.Size = 4 Then U16(dt(0)) : U16(dt(1)) Else Write(CInt(dt(0))) : Write(CInt(dt(1)))
                End Select
        End Select
    End Sub
End Class
