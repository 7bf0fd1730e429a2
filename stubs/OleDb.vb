' Stand-in for the Jet dBase IV OLE DB provider (Provider=Microsoft.Jet.OLEDB.4.0, a Windows DLL),
' compiled into the program where Mono has no OleDb. It reads the .dbf tables itself, with only the
' members and the statements that glowna uses: "select [top N] * from TABLE [where col='value'];".
Namespace Global.System.Data.OleDb
    Friend Class OleDbConnection
        Friend folder As String = ""

        Public Sub New(ByVal connectionString As String)
            For Each part As String In connectionString.Split(";"c)
                If part.Trim.StartsWith("Data Source=", StringComparison.OrdinalIgnoreCase) Then folder = part.Substring(part.IndexOf("=") + 1).Trim
            Next
        End Sub

        ''' <summary>
        ''' Open does nothing here, unlike OleDbConnection, which contacts the provider and throws
        ''' when it cannot, so a wrong folder only fails later, when ExecuteReader reads the .dbf
        ''' file.
        ''' </summary>
        Public Sub Open()
        End Sub

        Public Sub Close()
        End Sub
    End Class

    Friend Class OleDbCommand
        Private sql As String
        Private connection As OleDbConnection

        Public Sub New(ByVal sql As String, ByVal connection As OleDbConnection)
            Me.sql = sql
            Me.connection = connection
        End Sub

        ''' <summary>
        ''' This runs whether or not Open was called, unlike OleDbCommand, which throws
        ''' InvalidOperationException when its connection is not open.
        ''' </summary>
        Public Function ExecuteReader() As OleDbDataReader
            Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(sql, "^\s*select\s+(?:top\s+(\d+)\s+)?\*\s+from\s+(?:`([^`]+)`|(\S+))(?:\s+where\s+(\w+)\s*=\s*'([^']*)')?\s*;?\s*$", Text.RegularExpressions.RegexOptions.IgnoreCase)
            If Not m.Success Then Throw New InvalidOperationException("Unsupported statement: " & sql)
            Dim table As String = If(m.Groups(2).Success, m.Groups(2).Value, m.Groups(3).Value)
            If Not IO.Path.IsPathRooted(table) Then table = IO.Path.Combine(connection.folder, table)
            Dim reader As New OleDbDataReader(IO.File.ReadAllBytes(table & ".dbf"))
            If m.Groups(4).Success Then
                Dim column As Integer = reader.GetOrdinal(m.Groups(4).Value)
                reader.rows.RemoveAll(Function(row) Not (TypeOf row(column) Is String AndAlso CStr(row(column)).Trim = m.Groups(5).Value))
            End If
            If m.Groups(1).Success Then reader.rows = reader.rows.Take(CInt(m.Groups(1).Value)).ToList
            Return reader
        End Function
    End Class

    Friend Class OleDbDataReader
        Friend names As New List(Of String)
        Friend rows As New List(Of Object())
        Private current As Integer = -1

        ' dBase III/IV: a 32-byte header, 32-byte field descriptors ending in 0x0D, then fixed-width
        ' records whose first byte is "*" where the record is deleted.
        Friend Sub New(ByVal data As Byte())
            Dim count As Integer = BitConverter.ToInt32(data, 4)
            Dim headerLength As Integer = BitConverter.ToInt16(data, 8)
            Dim recordLength As Integer = BitConverter.ToInt16(data, 10)
            Dim types As New List(Of Char), lengths As New List(Of Integer)
            Dim pos As Integer = 32
            While data(pos) <> &HD
                names.Add(Text.Encoding.ASCII.GetString(data, pos, 11).Split(ChrW(0))(0))
                types.Add(ChrW(data(pos + 11)))
                lengths.Add(data(pos + 16))
                pos += 32
            End While
            For record As Integer = 0 To count - 1
                pos = headerLength + record * recordLength
                If data(pos) = AscW("*"c) Then Continue For
                pos += 1
                Dim row(names.Count - 1) As Object
                For field As Integer = 0 To names.Count - 1
                    Dim value As String = Text.Encoding.Default.GetString(data, pos, lengths(field))
                    Select Case types(field)
                        Case "N"c, "F"c
                            row(field) = If(value.Trim = "", CObj(DBNull.Value), Double.Parse(value, Globalization.CultureInfo.InvariantCulture))
                        Case "D"c
                            row(field) = If(value.Trim = "", CObj(DBNull.Value), Date.ParseExact(value, "yyyyMMdd", Globalization.CultureInfo.InvariantCulture))
                        Case "L"c
                            row(field) = "TtYy".Contains(value)
                        Case Else
                            row(field) = value.TrimEnd
                    End Select
                    pos += lengths(field)
                Next
                rows.Add(row)
            Next
        End Sub

        Public Function Read() As Boolean
            current += 1
            Return current < rows.Count
        End Function

        Public Function GetOrdinal(ByVal name As String) As Integer
            Dim index As Integer = names.FindIndex(Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase))
            If index < 0 Then Throw New IndexOutOfRangeException(name)
            Return index
        End Function

        Public Function GetValue(ByVal ordinal As Integer) As Object
            Return rows(current)(ordinal)
        End Function

        Public Sub Close()
        End Sub
    End Class
End Namespace
