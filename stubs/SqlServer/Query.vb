' Stand-in for SQL Server, speaking TDS on loopback over SQLite: runs one SQL batch.
' The T-SQL the programs send is rewritten for SQLite (outside string literals):
'   [db].[dbo].t, db.dbo.t, [dbo].t, dbo.t  ->  t        SELECT TOP n ...  ->  SELECT ... LIMIT n
'   datalength(x)  ->  length(x)                         exec sp_setapprole ...  ->  no-op, success
' Brackets are left alone (SQLite reads [name]); text compares without case through the schema's
' COLLATE NOCASE and SQLite's LIKE. Result columns are typed from their declared SQL Server types,
' computed ones from their values; failures come back as ERROR tokens of class 16.
Module Query
    Private ReadOnly Literal As New Regex("'(?:[^']|'')*'")
    Private ReadOnly DbPrefix As New Regex("(?:(?:\[[^\]]*\]|\w+)\s*\.\s*)?(?:\[dbo\]|\bdbo)\s*\.\s*", RegexOptions.IgnoreCase)
    Private ReadOnly DataLength As New Regex("\bdatalength\s*\(", RegexOptions.IgnoreCase)
    Private ReadOnly Top As New Regex("^(\s*select\s+)top\s*\(?\s*(\d+)\s*\)?\s+", RegexOptions.IgnoreCase)
    Private ReadOnly AppRole As New Regex("^\s*exec(ute)?\s+sp_setapprole\b", RegexOptions.IgnoreCase)

    Function Translate(sql As String) As String
        Dim sb As New StringBuilder()
        Dim pos = 0
        For Each m As Match In Literal.Matches(sql)
            sb.Append(Rewrite(sql.Substring(pos, m.Index - pos))).Append(m.Value)
            pos = m.Index + m.Length
        Next
        sb.Append(Rewrite(sql.Substring(pos)))
        Dim s = sb.ToString().Trim().TrimEnd(";"c)
        Dim t = Top.Match(s)
        ' Only a TOP directly after the batch's first SELECT becomes LIMIT. SQL Server also takes
        ' TOP in subqueries, later statements, UPDATE and DELETE, and those reach SQLite
        ' unchanged.
        If t.Success Then s = t.Groups(1).Value & s.Substring(t.Length) & " LIMIT " & t.Groups(2).Value
        Return s
    End Function

    Private Function Rewrite(code As String) As String
        Return DataLength.Replace(DbPrefix.Replace(code, ""), "length(")
    End Function

    Function Run(db As SqliteConnection, sql As String) As Byte()
        Dim t As New TokenWriter()
        ' Here sp_setapprole only gets a successful DONE. SQL Server would check the role's
        ' password and activate the role. Nothing else in a batch that starts with it is run.
        If AppRole.IsMatch(sql) Then
            t.Done(0, &HE0, 0)
            Return t.ToArray()
        End If
        Try
            Using cmd As New SqliteCommand(Translate(sql), db)
                Using r = cmd.ExecuteReader()
                    Dim any = False
                    Dim more As Boolean
                    Do
                        Dim rows = -1
                        If r.FieldCount > 0 Then rows = WriteResult(t, r) : any = True
                        more = r.NextResult()
                        If rows >= 0 Then t.Done(&H10 Or If(more, 1, 0), &HC1, rows)
                    Loop While more
                    If Not any Then t.Done(&H10, &HC3, Math.Max(r.RecordsAffected, 0))
                End Using
            End Using
        Catch ex As Exception
            Dim text = ex.Message.Replace(vbCr, " ").Replace(vbLf, " ")
            ' Every failure other than a missing table or column goes out as error 102, with
            ' SQLite's message as its text. SQL Server uses 102 only for syntax errors.
            Dim number = 102
            Dim m = Regex.Match(text, "no such (table|column): (\S+)")
            If m.Success Then
                number = If(m.Groups(1).Value = "table", 208, 207)
                text = If(number = 208, "Invalid object name '", "Invalid column name '") & m.Groups(2).Value & "'."
            End If
            t = New TokenWriter()
            t.ErrorToken(number, 1, 16, text)
            t.Done(&H2, 0, 0)
        End Try
        Return t.ToArray()
    End Function

    ' Wire kinds of a result column.
    Private Enum Kind
        Int4
        Int8
        Bit
        DateTime8
        Float8
        Binary
        Text
    End Enum

    Private Function KindOf(decl As String) As Kind
        decl = decl.ToLowerInvariant()
        If decl.Contains("bigint") Then Return Kind.Int8
        If decl.Contains("int") Then Return Kind.Int4
        If decl.StartsWith("bit") Then Return Kind.Bit
        ' Every date or time declaration, including date and datetime2, is sent as the 8-byte
        ' datetime. SQL Server keeps those types, and here the time is rounded to 1/300 second.
        If decl.Contains("date") OrElse decl.Contains("time") Then Return Kind.DateTime8
        If decl.Contains("binary") OrElse decl.Contains("image") OrElse decl.Contains("blob") Then Return Kind.Binary
        ' Columns declared numeric or decimal go out as float (0x6D) rather than as SQL Server's
        ' decimal type, so the client reads a Double.
        If decl.Contains("float") OrElse decl.Contains("real") OrElse decl.Contains("double") OrElse decl.Contains("numeric") OrElse decl.Contains("decimal") Then Return Kind.Float8
        Return Kind.Text
    End Function

    ' Computed column: typed from its first non-null value (int becomes bigint when a value needs it).
    Private Function KindOfValues(col As Integer, rows As List(Of Object())) As Kind
        Dim k = Kind.Text
        For Each row In rows
            Dim v = row(col)
            If TypeOf v Is Long OrElse TypeOf v Is Integer Then
                If CLng(v) > Integer.MaxValue OrElse CLng(v) < Integer.MinValue Then Return Kind.Int8
                k = Kind.Int4
            ElseIf v Is DBNull.Value Then
                Continue For
            ElseIf TypeOf v Is Double Then : Return Kind.Float8
            ElseIf TypeOf v Is Byte() Then : Return Kind.Binary
            ElseIf TypeOf v Is Boolean Then : Return Kind.Bit
            ElseIf TypeOf v Is Date Then : Return Kind.DateTime8
            Else : Return Kind.Text
            End If
        Next
        Return k
    End Function

    ' Writes COLMETADATA and ROW tokens; returns the row count.
    Private Function WriteResult(t As TokenWriter, r As SqliteDataReader) As Integer
        Dim n = r.FieldCount
        Dim rows As New List(Of Object())
        While r.Read()
            Dim row(n - 1) As Object
            For i = 0 To n - 1
                Try
                    row(i) = r.GetValue(i)
                Catch ex As Exception
                    row(i) = DBNull.Value
                End Try
            Next
            rows.Add(row)
        End While
        Dim kinds(n - 1) As Kind
        Dim plp(n - 1) As Boolean
        For i = 0 To n - 1
            Dim decl = If(r.GetDataTypeName(i), "")
            kinds(i) = If(decl = "", KindOfValues(i, rows), KindOf(decl))
            plp(i) = kinds(i) = Kind.Binary
            If kinds(i) = Kind.Text Then
                For Each row In rows
                    If row(i) IsNot DBNull.Value AndAlso Convert.ToString(row(i), CultureInfo.InvariantCulture).Length > 4000 Then plp(i) = True
                Next
            End If
        Next
        ' COLMETADATA
        Dim w = t.W
        w.Write(CByte(&H81)) : w.Write(CUShort(n))
        For i = 0 To n - 1
            w.Write(0) : w.Write(CUShort(1))
            Select Case kinds(i)
                Case Kind.Int4 : w.Write(New Byte() {&H26, 4})
                Case Kind.Int8 : w.Write(New Byte() {&H26, 8})
                Case Kind.Bit : w.Write(New Byte() {&H68, 1})
                Case Kind.DateTime8 : w.Write(New Byte() {&H6F, 8})
                Case Kind.Float8 : w.Write(New Byte() {&H6D, 8})
                Case Kind.Binary : w.Write(CByte(&HA5)) : w.Write(UShort.MaxValue)
                Case Else : w.Write(CByte(&HE7)) : w.Write(If(plp(i), UShort.MaxValue, CUShort(8000))) : w.Write(Session.Collation)
            End Select
            w.Write(t.BVarChar(r.GetName(i)))
        Next
        For Each row In rows
            w.Write(CByte(&HD1))
            For i = 0 To n - 1
                WriteValue(w, kinds(i), plp(i), ToKind(kinds(i), row(i)))
            Next
        Next
        Return rows.Count
    End Function

    ' Converts a SQLite value to the column's kind; anything that does not convert is NULL.
    Private Function ToKind(k As Kind, v As Object) As Object
        If v Is DBNull.Value Then Return Nothing
        Try
            Select Case k
                Case Kind.Int4 : Return Convert.ToInt32(v)
                Case Kind.Int8 : Return Convert.ToInt64(v)
                Case Kind.Bit : Return If(TypeOf v Is String, CStr(v) <> "0" AndAlso CStr(v).ToLowerInvariant() <> "false", Convert.ToBoolean(v))
                Case Kind.Float8 : Return Convert.ToDouble(v, CultureInfo.InvariantCulture)
                Case Kind.DateTime8 : Return If(TypeOf v Is Date, v, Date.Parse(CStr(v), CultureInfo.InvariantCulture))
                Case Kind.Binary : Return If(TypeOf v Is Byte(), v, Encoding.UTF8.GetBytes(CStr(v)))
                Case Else
                    If TypeOf v Is Date Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff")
                    If TypeOf v Is Byte() Then Return Encoding.UTF8.GetString(CType(v, Byte()))
                    Return Convert.ToString(v, CultureInfo.InvariantCulture)
            End Select
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Sub WriteValue(w As BinaryWriter, k As Kind, plp As Boolean, v As Object)
        Dim bytes As Byte() = Nothing
        Select Case k
            Case Kind.Int4, Kind.Int8, Kind.Bit, Kind.DateTime8, Kind.Float8
                If v Is Nothing Then w.Write(CByte(0)) : Return
                Select Case k
                    Case Kind.Int4 : bytes = BitConverter.GetBytes(CInt(v))
                    Case Kind.Int8 : bytes = BitConverter.GetBytes(CLng(v))
                    Case Kind.Bit : bytes = {CByte(If(CBool(v), 1, 0))}
                    Case Kind.Float8 : bytes = BitConverter.GetBytes(CDbl(v))
                    Case Else
                        ' datetime: days since 1900-01-01, then 1/300 seconds since midnight.
                        Dim d = CDate(v)
                        Dim days = CInt((d.Date - New Date(1900, 1, 1)).TotalDays)
                        Dim ticks = CInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3))
                        bytes = New Byte(7) {}
                        BitConverter.GetBytes(days).CopyTo(bytes, 0)
                        BitConverter.GetBytes(ticks).CopyTo(bytes, 4)
                End Select
                w.Write(CByte(bytes.Length)) : w.Write(bytes)
                Return
            Case Kind.Binary : bytes = CType(v, Byte())
            Case Else : If v IsNot Nothing Then bytes = Encoding.Unicode.GetBytes(CStr(v))
        End Select
        If Not plp Then
            If bytes Is Nothing Then w.Write(UShort.MaxValue) Else w.Write(CUShort(bytes.Length)) : w.Write(bytes)
        ElseIf bytes Is Nothing Then
            w.Write(ULong.MaxValue)
        Else
            ' PLP: total length, one chunk, terminator.
            w.Write(CLng(bytes.Length))
            If bytes.Length > 0 Then w.Write(bytes.Length) : w.Write(bytes)
            w.Write(0)
        End If
    End Sub
End Module
