' Stand-in for SQL Server for runs and tests: TDS data types — RPC parameter decoding and result-set encoding.

''' <summary>Decodes RPC parameters (TYPE_INFO + value) into values SQLite can bind.</summary>
Friend Module ParamCodec
    Private ReadOnly Ansi As Encoding = GetAnsi()
    Private ReadOnly Day0 As New DateTime(1900, 1, 1)

    Private Function GetAnsi() As Encoding
        Try
            Return Encoding.GetEncoding(1252)
        Catch
            Return Encoding.GetEncoding(28591)
        End Try
    End Function

    ''' <summary>Text form used for dates stored in SQLite (sortable, parses back).</summary>
    Function DateText(dt As DateTime) As String
        Return dt.ToString(If(dt.Ticks Mod 10000 = 0, "yyyy-MM-dd HH:mm:ss.fff", "yyyy-MM-dd HH:mm:ss.fffffff"), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Reads TYPE_INFO and value; returns Long, Double, String, Byte() or DBNull.</summary>
    Function ReadParam(r As TdsReader) As Object
        Dim t = r.B()
        Select Case t
            Case &H1F : Return DBNull.Value
            Case &H30, &H32 : Return Fixed(t, 1, r)
            Case &H34 : Return Fixed(t, 2, r)
            Case &H38, &H3A, &H3B, &H7A : Return Fixed(t, 4, r)
            Case &H3C, &H3D, &H3E, &H7F : Return Fixed(t, 8, r)
            Case &H24, &H26, &H68, &H6D, &H6E, &H6F ' GUID, INTN, BITN, FLTN, MONEYN, DATETIMN
                r.B()
                Dim n = r.B()
                Return If(n = 0, DBNull.Value, Fixed(t, n, r))
            Case &H6A, &H6C ' DECIMALN, NUMERICN
                r.B() : r.B()
                Dim scale = r.B(), n = r.B()
                If n = 0 Then Return DBNull.Value
                Dim positive = r.B() = 1
                Dim mag = r.Bytes(n - 1)
                Dim v As Double = 0
                For i = mag.Length - 1 To 0 Step -1
                    v = v * 256 + mag(i)
                Next
                ' The magnitude is summed into a Double, so a DECIMAL or NUMERIC parameter keeps
                ' only about 15 to 17 significant digits in this stub, while SQL Server keeps
                ' every digit of its declared precision, up to 38.
                v /= Math.Pow(10, scale)
                Return If(positive, v, -v)
            Case &H28, &H29, &H2A, &H2B ' DATEN, TIMEN, DATETIME2N, DATETIMEOFFSETN
                Dim scale = If(t = &H28, 0, r.B())
                Dim n = r.B()
                If n = 0 Then Return DBNull.Value
                Dim tlen = n - If(t = &H28, 3, If(t = &H29, 0, If(t = &H2A, 3, 5)))
                Dim time = TimeSpan.FromTicks(If(tlen > 0, r.UIntN(tlen) * CLng(Math.Pow(10, 7 - scale)), 0))
                ' TIME parameters come back here as text, and the other date types as DateText
                ' strings, unlike SQL Server, which keeps them as typed date and time values.
                If t = &H29 Then Return time.ToString("c", CultureInfo.InvariantCulture)
                Dim dt = DateTime.MinValue.AddDays(r.UIntN(3)).Add(time)
                If t = &H2B Then dt = dt.AddMinutes(CShort(r.UIntN(2)))
                Return DateText(dt)
            Case &HA7, &HAF, &HE7, &HEF, &HA5, &HAD ' (N)VARCHAR/(N)CHAR, VARBINARY/BINARY, incl. (MAX)
                Dim maxLen = r.U16()
                Dim isText = t <> &HA5 AndAlso t <> &HAD
                If isText Then r.Bytes(5)
                Dim b As Byte()
                If maxLen = &HFFFF Then
                    b = Plp(r)
                Else
                    Dim n = r.U16()
                    b = If(n = &HFFFF, Nothing, r.Bytes(n))
                End If
                If b Is Nothing Then Return DBNull.Value
                If Not isText Then Return b
                Return If(t = &HE7 OrElse t = &HEF, Encoding.Unicode.GetString(b), Ansi.GetString(b))
            Case &H22, &H23, &H63 ' IMAGE, TEXT, NTEXT
                r.I32()
                If t <> &H22 Then r.Bytes(5)
                Dim n = r.I32()
                If n = -1 Then Return DBNull.Value
                Dim b = r.Bytes(n)
                Return If(t = &H22, CObj(b), If(t = &H63, Encoding.Unicode.GetString(b), Ansi.GetString(b)))
            Case Else
                ' Any type code not listed above is refused with NotSupportedException, while SQL
                ' Server also accepts other parameter types, such as xml and sql_variant.
                Throw New NotSupportedException(String.Format("Parameter type 0x{0:X2} is not supported by the stand-in.", t))
        End Select
    End Function

    Private Function Fixed(t As Integer, n As Integer, r As TdsReader) As Object
        Select Case t
            Case &H24 : Return New Guid(r.Bytes(16)).ToString()
            Case &H32, &H68 : Return CLng(If(r.B() <> 0, 1, 0))
            Case &H3B, &H3E, &H6D : Return If(n = 4, CDbl(BitConverter.ToSingle(r.Bytes(4), 0)), BitConverter.ToDouble(r.Bytes(8), 0))
            Case &H3C, &H7A, &H6E ' money: 8 bytes are high dword then low dword
                If n = 4 Then Return r.I32() / 10000.0
                Dim hi As Long = r.I32(), lo = r.UIntN(4)
                Return ((hi << 32) Or lo) / 10000.0
            Case &H3A, &H3D, &H6F ' smalldatetime / datetime
                If n = 4 Then Return DateText(Day0.AddDays(r.UIntN(2)).AddMinutes(r.UIntN(2)))
                Dim days = r.I32(), t300 As Long = r.I32()
                Return DateText(Day0.AddDays(days).AddTicks((t300 * 100000 + 1) \ 3))
            Case Else ' integers
                Select Case n
                    Case 1 : Return CLng(r.B())
                    Case 2 : Return CLng(BitConverter.ToInt16(r.Bytes(2), 0))
                    Case 4 : Return CLng(r.I32())
                    Case Else : Return r.I64()
                End Select
        End Select
    End Function

    Private Function Plp(r As TdsReader) As Byte()
        If r.I64() = -1 Then Return Nothing
        Dim ms As New MemoryStream()
        Do
            Dim n = r.I32()
            If n = 0 Then Exit Do
            ms.Write(r.D, r.Pos, n) : r.Pos += n
        Loop
        Return ms.ToArray()
    End Function
End Module

''' <summary>One result column: name and the TDS type chosen for it.</summary>
Friend Class ResultColumn
    Public Name As String
    Public Kind As Char ' i=INTN b=BITN f=FLTN d=DECIMALN t=DATETIMN s=NVARCHAR(MAX) x=VARBINARY(MAX)
    Public Size As Integer = 4
    Public Scale As Integer

    Private Shared ReadOnly IsoDate As New Regex("^\d{4}-\d{2}-\d{2}([ T]\d{2}:\d{2}(:\d{2}(\.\d+)?)?)?$")
    Private Shared ReadOnly DeclScale As New Regex("\(\s*\d+\s*,\s*(\d+)\s*\)")

    ''' <summary>Picks the type from the declared type if it fits the values, else from the values.</summary>
    Shared Function Choose(name As String, decl As String, rows As List(Of Object()), i As Integer) As ResultColumn
        Dim c As New ResultColumn With {.Name = name, .Kind = "s"c}
        Dim nInt = 0, nFlt = 0, nStr = 0, nBin = 0, nDate = 0, nIso = 0, minL = 0L, maxL = 0L, dt As DateTime
        For Each row In rows
            Dim v = row(i)
            If TypeOf v Is Long Then
                If nInt = 0 Then minL = CLng(v) : maxL = CLng(v)
                nInt += 1 : minL = Math.Min(minL, CLng(v)) : maxL = Math.Max(maxL, CLng(v))
            ElseIf TypeOf v Is Double Then
                nFlt += 1
            ElseIf TypeOf v Is String Then
                nStr += 1
                If TryDate(v, dt) Then nDate += 1
                If IsoDate.IsMatch(CStr(v)) Then nIso += 1
            ElseIf v IsNot Nothing Then
                nBin += 1
            End If
        Next
        Dim d = If(decl, "").ToUpperInvariant(), numbersOnly = nStr + nBin = 0
        Dim need = If(minL >= 0 AndAlso maxL <= 255, 1, If(minL >= Short.MinValue AndAlso maxL <= Short.MaxValue, 2, If(minL >= Integer.MinValue AndAlso maxL <= Integer.MaxValue, 4, 8)))
        If d.Contains("DATE") OrElse (d.Contains("TIME") AndAlso Not d.Contains("TIMESTAMP")) Then
            If nDate = nStr AndAlso nInt + nFlt + nBin = 0 Then c.Kind = "t"c : Return c
        ElseIf d.Contains("INT") Then
            If numbersOnly AndAlso nFlt = 0 Then
                c.Kind = "i"c : c.Size = Math.Max(If(d.Contains("BIG"), 8, If(d.Contains("SMALL"), 2, If(d.Contains("TINY"), 1, 4))), need)
                Return c
            End If
        ElseIf d.Contains("BIT") OrElse d.Contains("BOOL") Then
            If numbersOnly AndAlso nFlt = 0 AndAlso minL >= 0 AndAlso maxL <= 1 Then c.Kind = "b"c : c.Size = 1 : Return c
        ElseIf d.Contains("DEC") OrElse d.Contains("NUMERIC") OrElse d.Contains("MONEY") Then
            If numbersOnly Then
                Dim m = DeclScale.Match(d)
                c.Kind = "d"c : c.Scale = If(m.Success, Math.Min(CInt(m.Groups(1).Value), 18), If(d.Contains("MONEY"), 4, 0))
                If Not m.Success Then
                    For Each row In rows
                        If TypeOf row(i) Is Double Then c.Scale = Math.Max(c.Scale, Math.Min(18, (Decimal.GetBits(CDec(row(i)))(3) >> 16) And &HFF))
                    Next
                End If
                Try
                    For Each row In rows
                        If row(i) IsNot Nothing Then Mantissa(row(i), c.Scale)
                    Next
                    Return c
                Catch ex As OverflowException
                End Try
            End If
        ElseIf d.Contains("CHAR") OrElse d.Contains("TEXT") OrElse d.Contains("CLOB") Then
            Return c
        ElseIf d.Contains("BLOB") OrElse d.Contains("BINARY") OrElse d.Contains("IMAGE") Then
            If nInt + nFlt + nStr = 0 Then c.Kind = "x"c : Return c
        End If
        If nStr > 0 OrElse (nBin > 0 AndAlso nInt + nFlt > 0) Then
            If d = "" AndAlso nIso = nStr AndAlso nInt + nFlt + nBin = 0 AndAlso nDate = nStr Then c.Kind = "t"c
        ElseIf nBin > 0 Then
            c.Kind = "x"c
        ElseIf nFlt > 0 Then
            c.Kind = "f"c
        ElseIf nInt > 0 OrElse d.Contains("REAL") OrElse d.Contains("FLOA") OrElse d.Contains("DOUB") Then
            c.Kind = If(nInt > 0, "i"c, "f"c) : c.Size = Math.Max(4, need)
        End If
        Return c
    End Function

    Private Shared Function TryDate(v As Object, ByRef dt As DateTime) As Boolean
        Return DateTime.TryParse(CStr(v), CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, dt) AndAlso dt.Year >= 1753
    End Function

    Private Shared Function Mantissa(v As Object, scale As Integer) As Integer()
        Dim m = Decimal.Truncate(Math.Abs(Math.Round(Convert.ToDecimal(v, CultureInfo.InvariantCulture), scale, MidpointRounding.AwayFromZero)) * CDec(Math.Pow(10, scale)))
        Return Decimal.GetBits(m)
    End Function

    Private Shared Function AsText(v As Object) As String
        If TypeOf v Is Double Then Return CDbl(v).ToString("R", CultureInfo.InvariantCulture)
        If TypeOf v Is Byte() Then Return Encoding.UTF8.GetString(CType(v, Byte()))
        Return Convert.ToString(v, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Writes COLMETADATA for the columns.</summary>
    Shared Sub WriteMetadata(w As TdsWriter, cols As List(Of ResultColumn))
        w.B(&H81) : w.U16(cols.Count)
        For Each c In cols
            ' Every column is flagged nullable here, even one declared NOT NULL, which SQL Server
            ' would report as not nullable.
            w.I32(0) : w.U16(1) ' user type, flags: nullable
            Select Case c.Kind
                Case "i"c : w.B(&H26) : w.B(c.Size)
                Case "b"c : w.B(&H68) : w.B(1)
                Case "f"c : w.B(&H6D) : w.B(8)
                ' Decimals are always described with precision 38 and byte length 17, not with the
                ' declared precision that SQL Server sends.
                Case "d"c : w.B(&H6A) : w.B(17) : w.B(38) : w.B(c.Scale)
                Case "t"c : w.B(&H6F) : w.B(8)
                ' Binary and text columns are always sent as (MAX) types, whatever length they
                ' were declared with, unlike SQL Server.
                Case "x"c : w.B(&HA5) : w.U16(&HFFFF)
                Case Else : w.B(&HE7) : w.U16(&HFFFF) : w.Bytes(TdsWriter.Collation)
            End Select
            w.BVarChar(If(c.Name, ""))
        Next
    End Sub

    ''' <summary>Writes one value of a ROW token.</summary>
    Sub WriteValue(w As TdsWriter, v As Object)
        If Kind = "s"c OrElse Kind = "x"c Then
            If v Is Nothing Then w.I64(-1) : Return
            Dim b = If(Kind = "x"c AndAlso TypeOf v Is Byte(), CType(v, Byte()),
                       If(Kind = "x"c, Encoding.UTF8.GetBytes(AsText(v)), Encoding.Unicode.GetBytes(AsText(v))))
            w.I64(b.Length)
            If b.Length > 0 Then w.I32(b.Length) : w.Bytes(b)
            w.I32(0)
            Return
        End If
        If v Is Nothing Then w.B(0) : Return
        Select Case Kind
            Case "i"c
                w.B(Size)
                Dim l = CLng(v)
                Select Case Size
                    Case 1 : w.B(CInt(l))
                    Case 2 : w.U16(CInt(l))
                    Case 4 : w.I32(CInt(l))
                    Case Else : w.I64(l)
                End Select
            Case "b"c : w.B(1) : w.B(If(CLng(v) <> 0, 1, 0))
            Case "f"c : w.B(8) : w.Bytes(BitConverter.GetBytes(CDbl(v)))
            Case "d"c
                Dim bits = Mantissa(v, Scale)
                w.B(17) : w.B(If(CDbl(v) < 0, 0, 1)) : w.I32(bits(0)) : w.I32(bits(1)) : w.I32(bits(2)) : w.I32(0)
            Case "t"c
                Dim dt As DateTime
                TryDate(v, dt)
                Dim days = CInt((dt.Date - New DateTime(1900, 1, 1)).TotalDays)
                Dim t300 = CLng(Math.Round(dt.TimeOfDay.Ticks * 3.0 / 100000.0))
                If t300 >= 25920000 Then days += 1 : t300 = 0
                w.B(8) : w.I32(days) : w.I32(CInt(t300))
        End Select
    End Sub
End Class
