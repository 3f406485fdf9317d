' Stand-in for SQL Server used here (TDS front end on SQLite): TDS token writing and value reading.
Imports System.IO
Imports System.Text
Imports System.Globalization


    ' Result of one statement: a row count, a result set or an error.
    Public Class Outcome
        Public Kind As Integer          ' 0 = count, 1 = rows, 2 = error
        Public Cmd As Integer           ' DONE curcmd (0xC1 select, 0xC3 insert, 0xC4 delete, 0xC5 update)
        Public Count As Long = -1       ' -1: no count
        Public Rows As ResultSet
        Public Message As String
    End Class

    Public Class ResultSet
        Public Names As New List(Of String)
        Public Kinds As New List(Of Integer)       ' 4 int, 8 bigint, 2 float, 3 nvarchar(4000), 5 nvarchar(max)
        Public Identity As New List(Of Boolean)
        Public Rows As New List(Of Object())
    End Class

    ' A column's type as the client describes it (RPC parameters, bulk-load metadata).
    Public Class TypeInfo
        Public Type As Byte
        Public Size As Integer          ' fixed size, length-prefix size or max length
        Public Scale As Byte
        Public Plp As Boolean
        Public LenBytes As Integer      ' 0 fixed, 1 byte, 2 ushort, 4 long
        Public Name As String
    End Class

    Public Class TdsWriter
        Public ReadOnly Ms As New MemoryStream()
        ''' <summary>
        ''' Every nvarchar column in the column metadata carries this one fixed collation, whereas
        ''' SQL Server sends each column's own collation.
        ''' </summary>
        Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

        Public Sub U8(b As Integer)
            Ms.WriteByte(CByte(b And &HFF))
        End Sub
        Public Sub U16(v As Integer)
            U8(v) : U8(v >> 8)
        End Sub
        Public Sub U32(v As Long)
            U16(CInt(v And &HFFFF)) : U16(CInt((v >> 16) And &HFFFF))
        End Sub
        Public Sub I64(v As Long)
            Bytes(BitConverter.GetBytes(v))
        End Sub
        Public Sub Bytes(b As Byte())
            Ms.Write(b, 0, b.Length)
        End Sub
        Public Sub BVarChar(s As String)
            U8(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
        End Sub
        Public Sub UsVarChar(s As String)
            U16(s.Length) : Bytes(Encoding.Unicode.GetBytes(s))
        End Sub
        Public Function ToArray() As Byte()
            Return Ms.ToArray()
        End Function

        ' A token with a ushort length after its type byte.
        Public Sub Token(type As Integer, body As TdsWriter)
            Dim b = body.ToArray()
            U8(type) : U16(b.Length) : Bytes(b)
        End Sub

        Public Sub EnvChange(kind As Integer, newValue As String, oldValue As String)
            Dim t As New TdsWriter()
            t.U8(kind) : t.BVarChar(newValue) : t.BVarChar(oldValue)
            Token(&HE3, t)
        End Sub

        Public Sub EnvChangeBytes(kind As Integer, newValue As Byte())
            Dim t As New TdsWriter()
            t.U8(kind) : t.U8(newValue.Length) : t.Bytes(newValue) : t.U8(0)
            Token(&HE3, t)
        End Sub

        Public Sub Done(token As Integer, status As Integer, cmd As Integer, count As Long)
            U8(token) : U16(status) : U16(cmd) : I64(Math.Max(count, 0))
        End Sub

        Public Sub ErrorToken(number As Integer, message As String)
            Dim t As New TdsWriter()
            ' State is always 1, class 16, server name "sqlserver", procedure empty and line
            ' number 1 whatever the error, whereas SQL Server fills these from the actual error
            ' and the batch that raised it.
            t.U32(number) : t.U8(1) : t.U8(16) : t.UsVarChar(message) : t.BVarChar("sqlserver") : t.BVarChar("") : t.U32(1)
            Token(&HAA, t)
        End Sub

        ''' <summary>
        ''' Every column is described as int, bigint, float or nvarchar (4000 or max), whereas SQL
        ''' Server describes each column by its declared type. So varchar, decimal, date and other
        ''' columns reach the client here as one of these types.
        ''' </summary>
        Public Sub ColMetadata(rs As ResultSet)
            U8(&H81) : U16(rs.Names.Count)
            For i = 0 To rs.Names.Count - 1
                U32(0)
                U16(If(rs.Identity(i), &H19, &H9))
                Select Case rs.Kinds(i)
                    Case 4, 8 : U8(&H26) : U8(rs.Kinds(i))
                    Case 2 : U8(&H6D) : U8(8)
                    Case 5 : U8(&HE7) : U16(&HFFFF) : Bytes(Collation)
                    Case Else : U8(&HE7) : U16(8000) : Bytes(Collation)
                End Select
                BVarChar(rs.Names(i))
            Next
        End Sub

        Public Sub Row(rs As ResultSet, values As Object())
            U8(&HD1)
            For i = 0 To values.Length - 1
                Dim v = values(i)
                Dim isNull = v Is Nothing OrElse TypeOf v Is DBNull
                Select Case rs.Kinds(i)
                    Case 4
                        If isNull Then U8(0) Else U8(4) : U32(CInt(v))
                    Case 8
                        If isNull Then U8(0) Else U8(8) : I64(CLng(v))
                    Case 2
                        If isNull Then U8(0) Else U8(8) : Bytes(BitConverter.GetBytes(CDbl(v)))
                    Case 5
                        If isNull Then
                            I64(-1)
                        Else
                            Dim b = Encoding.Unicode.GetBytes(CStr(v))
                            I64(b.Length)
                            If b.Length > 0 Then U32(b.Length) : Bytes(b)
                            U32(0)
                        End If
                    Case Else
                        If isNull Then
                            U16(&HFFFF)
                        Else
                            Dim b = Encoding.Unicode.GetBytes(CStr(v))
                            U16(b.Length) : Bytes(b)
                        End If
                End Select
            Next
        End Sub
    End Class

    ' Reads the client's data: RPC parameters, bulk-load metadata and rows.
    Public Class TdsReader
        Public Data As Byte()
        Public Pos As Integer
        Private Shared ReadOnly Ansi As Encoding = GetAnsi()

        Public Sub New(d As Byte(), start As Integer)
            Data = d : Pos = start
        End Sub

        Private Shared Function GetAnsi() As Encoding
            Try
                ' Varchar, char and text values are always decoded with code page 1252 (Latin-1 if
                ' that is unavailable), whereas SQL Server uses the code page of the collation
                ' that comes with the type info. Here those collation bytes are skipped unread.
                Return Encoding.GetEncoding(1252)
            Catch
                Return Encoding.GetEncoding(28591)
            End Try
        End Function

        Public ReadOnly Property AtEnd As Boolean
            Get
                Return Pos >= Data.Length
            End Get
        End Property
        Public Function U8() As Integer
            Pos += 1 : Return Data(Pos - 1)
        End Function
        Public Function U16() As Integer
            Pos += 2 : Return BitConverter.ToUInt16(Data, Pos - 2)
        End Function
        Public Function I32() As Integer
            Pos += 4 : Return BitConverter.ToInt32(Data, Pos - 4)
        End Function
        Public Function I64() As Long
            Pos += 8 : Return BitConverter.ToInt64(Data, Pos - 8)
        End Function
        Public Function Take(n As Integer) As Byte()
            Dim b(n - 1) As Byte
            Array.Copy(Data, Pos, b, 0, n) : Pos += n
            Return b
        End Function
        Public Function Chars(n As Integer) As String
            Dim s = Encoding.Unicode.GetString(Data, Pos, n * 2)
            Pos += n * 2 : Return s
        End Function
        Public Function BVarChar() As String
            Return Chars(U8())
        End Function
        Public Function UsVarChar() As String
            Return Chars(U16())
        End Function

        Public Function ReadTypeInfo() As TypeInfo
            Dim t As New TypeInfo With {.Type = CByte(U8())}
            Select Case t.Type
                Case &H1F : t.LenBytes = 0 : t.Size = 0                        ' NULL
                Case &H30, &H32 : t.Size = 1                                    ' tinyint, bit
                Case &H34 : t.Size = 2
                Case &H38, &H3B, &H7A, &H3A : t.Size = 4                        ' int, real, smallmoney, smalldatetime
                Case &H7F, &H3E, &H3C, &H3D : t.Size = 8                        ' bigint, float, money, datetime
                Case &H26, &H68, &H6D, &H6E, &H6F, &H24                         ' INTN BITN FLTN MONEYN DATETIMN GUID
                    t.LenBytes = 1 : t.Size = U8()
                Case &H6A, &H6C, &H37, &H3F                                     ' decimal, numeric
                    t.LenBytes = 1 : t.Size = U8() : U8() : t.Scale = CByte(U8())
                Case &H28 : t.LenBytes = 1                                      ' date
                Case &H29, &H2A, &H2B : t.LenBytes = 1 : t.Scale = CByte(U8())  ' time, datetime2, datetimeoffset
                Case &HA7, &HAF, &HE7, &HEF                                     ' varchar, char, nvarchar, nchar
                    t.LenBytes = 2 : t.Size = U16() : Pos += 5
                    t.Plp = (t.Size = &HFFFF)
                Case &HA5, &HAD                                                 ' varbinary, binary
                    t.LenBytes = 2 : t.Size = U16()
                    t.Plp = (t.Size = &HFFFF)
                Case &H23, &H63                                                 ' text, ntext
                    t.LenBytes = 4 : t.Size = I32() : Pos += 5
                Case &H22 : t.LenBytes = 4 : t.Size = I32()                     ' image
                Case Else
                    Throw New NotSupportedException("TDS type 0x" & t.Type.ToString("X2"))
            End Select
            Return t
        End Function

        ' One value of the given type; DBNull for NULL. Dates become text, decimals and money doubles.
        Public Function ReadValue(t As TypeInfo) As Object
            Dim len As Integer
            If t.Plp Then
                Dim total = I64()
                If total = -1 Then Return DBNull.Value
                Dim ms As New MemoryStream()
                Do
                    Dim chunk = I32()
                    If chunk = 0 Then Exit Do
                    ms.Write(Data, Pos, chunk) : Pos += chunk
                Loop
                Return Decode(t, ms.ToArray())
            End If
            Select Case t.LenBytes
                Case 0 : len = t.Size
                Case 1 : len = U8() : If len = 0 Then Return DBNull.Value
                Case 2 : len = U16() : If len = &HFFFF Then Return DBNull.Value
                Case 4 : len = I32() : If len = -1 Then Return DBNull.Value
            End Select
            If t.Type = &H1F Then Return DBNull.Value
            Return Decode(t, Take(len))
        End Function

        Private Function Decode(t As TypeInfo, b As Byte()) As Object
            Select Case t.Type
                Case &HA7, &HAF, &H23 : Return Ansi.GetString(b)
                Case &HE7, &HEF, &H63 : Return Encoding.Unicode.GetString(b)
                Case &HA5, &HAD, &H22 : Return b
                Case &H24 : Return New Guid(b).ToString()
                Case &H30 : Return CLng(b(0))
                Case &H32, &H68 : Return CLng(If(b(0) <> 0, 1, 0))
                Case &H34, &H38, &H7F, &H26
                    Select Case b.Length
                        Case 1 : Return CLng(b(0))
                        Case 2 : Return CLng(BitConverter.ToInt16(b, 0))
                        Case 4 : Return CLng(BitConverter.ToInt32(b, 0))
                        Case Else : Return BitConverter.ToInt64(b, 0)
                    End Select
                Case &H3B, &H3E, &H6D
                    If b.Length = 4 Then Return CDbl(BitConverter.ToSingle(b, 0))
                    Return BitConverter.ToDouble(b, 0)
                Case &H3C, &H7A, &H6E
                    If b.Length = 4 Then Return BitConverter.ToInt32(b, 0) / 10000.0
                    Dim v = (CLng(BitConverter.ToInt32(b, 0)) << 32) Or CLng(BitConverter.ToUInt32(b, 4))
                    Return CDbl(CDec(v) / 10000D)
                Case &H3D, &H3A, &H6F
                    Dim d As DateTime
                    If b.Length = 4 Then
                        d = New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                    Else
                        d = New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) * 10 / 3.0))
                    End If
                    Return DateText(d)
                Case &H6A, &H6C, &H37, &H3F
                    Dim lo = If(b.Length > 1, ToInt(b, 1), 0)
                    Dim mid = If(b.Length > 5, ToInt(b, 5), 0)
                    Dim hi = If(b.Length > 9, ToInt(b, 9), 0)
                    Return CDbl(New Decimal(lo, mid, hi, b(0) = 0, t.Scale))
                Case &H28
                    Return New DateTime(1, 1, 1).AddDays(Days3(b, 0)).ToString("yyyy-MM-dd")
                Case &H29, &H2A, &H2B
                    Dim tl = If(t.Scale <= 2, 3, If(t.Scale <= 4, 4, 5))
                    Dim ticks As Long = 0
                    For i = tl - 1 To 0 Step -1
                        ticks = (ticks << 8) Or b(i)
                    Next
                    For i = t.Scale To 6
                        ticks *= 10
                    Next
                    If t.Type = &H29 Then Return New DateTime(ticks).ToString("HH:mm:ss.fffffff")
                    Return DateText(New DateTime(1, 1, 1).AddDays(Days3(b, tl)).AddTicks(ticks))
            End Select
            Return Nothing
        End Function

        Private Shared Function ToInt(b As Byte(), i As Integer) As Integer
            If i + 4 <= b.Length Then Return BitConverter.ToInt32(b, i)
            Dim v = 0
            For k = b.Length - 1 To i Step -1
                v = (v << 8) Or b(k)
            Next
            Return v
        End Function

        Private Shared Function Days3(b As Byte(), i As Integer) As Integer
            Return b(i) Or (CInt(b(i + 1)) << 8) Or (CInt(b(i + 2)) << 16)
        End Function

        Public Shared Function DateText(d As DateTime) As String
            Return d.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
        End Function
    End Class

