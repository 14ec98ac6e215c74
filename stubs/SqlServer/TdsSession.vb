' One client connection of the SQL Server stand-in (see Program.vb): PRELOGIN, LOGIN7, SQL batches and
' sp_executesql calls, answered with COLMETADATA, ROW, DONE and ERROR tokens.
Imports System.Globalization
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Class TdsSession
    Private Const PRELOGIN As Byte = &H12, LOGIN7 As Byte = &H10, SQLBATCH As Byte = &H1, RPC As Byte = &H3, ATTENTION As Byte = &H6
    Private Const DONE As Byte = &HFD, DONEPROC As Byte = &HFE, DONEINPROC As Byte = &HFF
    Private Const DONE_MORE As UShort = &H1, DONE_ERROR As UShort = &H2, DONE_COUNT As UShort = &H10, DONE_ATTN As UShort = &H20
    Private Const SP_EXECUTESQL As UShort = 10
    ''' <summary>Latin1_General_CI_AS, code page 1252.</summary>
    Private Shared ReadOnly Collation() As Byte = {&H9, &H4, &HD0, &H0, &H34}

    Private Enum Kind
        None
        [Integer]
        Float
        Text
        Bytes
    End Enum

    Private ReadOnly Client As TcpClient
    Private ReadOnly Stream As NetworkStream
    Private ReadOnly DataFolder As String
    Private Database As SqliteConnection

    Public Sub New(ByVal Client As TcpClient, ByVal DataFolder As String)
        Me.Client = Client
        Stream = Client.GetStream()
        Me.DataFolder = DataFolder
    End Sub

    Public Sub Run()
        Try
            Dim Type As Byte
            Dim Message() As Byte = ReadMessage(Type)
            Do Until Message Is Nothing
                ' A message of any other type, such as a transaction manager request, is dropped
                ' here without any reply, whereas SQL Server answers such requests.
                Select Case Type
                    Case PRELOGIN
                        ' VERSION 15.0, ENCRYPTION 2 (not supported: the whole connection stays in clear text),
                        ' INSTOPT 0, THREADID, MARS 0; each option as token, offset and length, then 0xFF.
                        Send(New Byte() {0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 4, 4, 0, 38, 0, 1, &HFF,
                                         15, 0, 0, 0, 0, 0, 2, 0, 0, 0, 0, 0, 0})
                    Case LOGIN7
                        If Not Login(Message) Then Exit Do
                    Case SQLBATCH
                        Dim Headers As Integer = BitConverter.ToInt32(Message, 0)
                        Execute(Encoding.Unicode.GetString(Message, Headers, Message.Length - Headers), New Dictionary(Of String, Object), False)
                    Case RPC
                        ExecuteRpc(Message)
                    Case ATTENTION
                        Dim Tokens As New BinaryWriter(New MemoryStream)
                        WriteDone(Tokens, DONE, DONE_ATTN, 0)
                        Send(Tokens)
                End Select
                Message = ReadMessage(Type)
            Loop
        Catch ex As IOException
            ' The client went away.
        Finally
            If Database IsNot Nothing Then Database.Dispose()
            Client.Close()
        End Try
    End Sub

    ''' <summary>The payload of the client's next message, its packets joined; Nothing when the connection closed.</summary>
    Private Function ReadMessage(ByRef Type As Byte) As Byte()
        Dim Message As New MemoryStream
        Dim Header(7) As Byte
        Do
            If Not ReadFully(Header) Then Return Nothing
            Type = Header(0)
            Dim Payload((Header(2) * 256 + Header(3)) - 9) As Byte
            If Not ReadFully(Payload) Then Return Nothing
            Message.Write(Payload, 0, Payload.Length)
        Loop Until (Header(1) And 1) = 1
        Return Message.ToArray()
    End Function

    Private Function ReadFully(ByVal Buffer() As Byte) As Boolean
        Dim Count As Integer = 0
        Do While Count < Buffer.Length
            Dim Read As Integer = Stream.Read(Buffer, Count, Buffer.Length - Count)
            If Read = 0 Then Return False
            Count += Read
        Loop
        Return True
    End Function

    Private Sub Send(ByVal Tokens As BinaryWriter)
        Send(CType(Tokens.BaseStream, MemoryStream).ToArray())
    End Sub

    ''' <summary>Sends a tabular result in packets of at most 4096 bytes.</summary>
    Private Sub Send(ByVal Payload() As Byte)
        Dim Offset As Integer = 0
        Dim PacketId As Byte = 1
        Do
            ' Packets here never exceed 4096 bytes, and no packet size change is announced at
            ' login; SQL Server uses the packet size that the client asks for in LOGIN7 and
            ' confirms it in an ENVCHANGE token.
            Dim Size As Integer = Math.Min(4088, Payload.Length - Offset)
            Dim Last As Boolean = Offset + Size = Payload.Length
            Dim Packet(Size + 7) As Byte
            Packet(0) = 4
            Packet(1) = If(Last, CByte(1), CByte(0))
            Packet(2) = CByte((Size + 8) >> 8)
            Packet(3) = CByte((Size + 8) And &HFF)
            Packet(6) = PacketId
            Array.Copy(Payload, Offset, Packet, 8, Size)
            Stream.Write(Packet, 0, Packet.Length)
            Offset += Size
            PacketId = CByte((PacketId + 1) And &HFF)
            If Last Then Exit Do
        Loop
    End Sub

    ''' <summary>Opens the database that LOGIN7 names; a database without a file is refused, as SQL Server does.</summary>
    Private Function Login(ByVal Message() As Byte) As Boolean
        ' Only the database name is read from LOGIN7, and the user name and password are ignored
        ' here; SQL Server checks them and refuses a bad login with error 18456.
        Dim Name As String = Encoding.Unicode.GetString(Message, BitConverter.ToUInt16(Message, 68), BitConverter.ToUInt16(Message, 70) * 2)
        Dim File As String = Path.Combine(DataFolder, Name & ".db")
        If Not IO.File.Exists(File) Then
            SendError(4060, 11, "Cannot open database """ & Name & """ requested by the login. The login failed.")
            Return False
        End If
        Database = New SqliteConnection("Data Source=" & File)
        Database.Open()

        Dim Tokens As New BinaryWriter(New MemoryStream)
        Dim Change As New BinaryWriter(New MemoryStream)
        Change.Write(CByte(1))
        WriteBVarChar(Change, Name)
        WriteBVarChar(Change, "master")
        WriteToken(Tokens, &HE3, Change)

        Change = New BinaryWriter(New MemoryStream)
        Change.Write(CByte(7))
        Change.Write(CByte(Collation.Length))
        Change.Write(Collation)
        Change.Write(CByte(0))
        WriteToken(Tokens, &HE3, Change)

        ' LOGINACK always reports TDS 7.4 here, whatever version the client's LOGIN7 asks for; SQL
        ' Server answers with the version it agrees to use.
        Dim Ack As New BinaryWriter(New MemoryStream)
        Ack.Write(CByte(1))
        Ack.Write(New Byte() {&H74, 0, 0, 4}) ' TDS 7.4
        WriteBVarChar(Ack, "SQL Server stand-in")
        Ack.Write(New Byte() {15, 0, 0, 0})
        WriteToken(Tokens, &HAD, Ack)

        WriteDone(Tokens, DONE, 0, 0)
        Send(Tokens)
        Return True
    End Function

    ''' <summary>sp_executesql: the statement, the parameters' declarations, then the parameters by name.</summary>
    Private Sub ExecuteRpc(ByVal Message() As Byte)
        Dim Position As Integer = BitConverter.ToInt32(Message, 0)
        Dim NameLength As UShort = BitConverter.ToUInt16(Message, Position)
        Dim Procedure As UShort = BitConverter.ToUInt16(Message, Position + 2)
        Position += 6
        If NameLength <> &HFFFF OrElse Procedure <> SP_EXECUTESQL Then
            SendError(2812, 16, "The stand-in runs no stored procedure but sp_executesql.")
            Return
        End If
        Dim Sql As String = Nothing
        Dim Parameters As New Dictionary(Of String, Object)
        Dim Index As Integer = 0
        Try
            Do While Position < Message.Length
                Dim Name As String = Encoding.Unicode.GetString(Message, Position + 1, Message(Position) * 2)
                Position += 2 + Message(Position) * 2
                Dim Value As Object = ReadValue(Message, Position)
                If Index = 0 Then Sql = CStr(Value) Else If Index > 1 Then Parameters(Name) = Value
                Index += 1
            Loop
        Catch ex As NotSupportedException
            SendError(8016, 16, ex.Message)
            Return
        End Try
        Execute(Sql, Parameters, True)
    End Sub

    ''' <summary>A parameter's value from its TYPE_INFO on, for the types that SqlClient sends for strings, numbers and bytes.</summary>
    Private Function ReadValue(ByVal Message() As Byte, ByRef Position As Integer) As Object
        Dim Type As Byte = Message(Position)
        Select Case Type
            Case &H26, &H68, &H6D ' INTN, BITN, FLTN: maximum length, then length and little-endian value
                Dim Length As Integer = Message(Position + 2)
                Position += 3 + Length
                Select Case Length
                    Case 0 : Return DBNull.Value
                    Case 1 : Return CLng(Message(Position - 1))
                    Case 2 : Return CLng(BitConverter.ToInt16(Message, Position - 2))
                    Case 4 : Return If(Type = &H6D, CDbl(BitConverter.ToSingle(Message, Position - 4)), CLng(BitConverter.ToInt32(Message, Position - 4)))
                    Case Else : Return If(Type = &H6D, CObj(BitConverter.ToDouble(Message, Position - 8)), BitConverter.ToInt64(Message, Position - 8))
                End Select
            Case &HE7, &HA5 ' NVARCHAR (with a collation), BIGVARBINARY; a maximum length of 0xFFFF means PLP
                Dim MaximumLength As UShort = BitConverter.ToUInt16(Message, Position + 1)
                Position += If(Type = &HE7, 8, 3)
                Dim Data As New MemoryStream
                If MaximumLength = &HFFFF Then
                    If BitConverter.ToUInt64(Message, Position) = ULong.MaxValue Then
                        Position += 8
                        Return DBNull.Value
                    End If
                    Position += 8
                    Dim Chunk As Integer = BitConverter.ToInt32(Message, Position)
                    Do While Chunk > 0
                        Data.Write(Message, Position + 4, Chunk)
                        Position += 4 + Chunk
                        Chunk = BitConverter.ToInt32(Message, Position)
                    Loop
                    Position += 4
                Else
                    Dim Length As UShort = BitConverter.ToUInt16(Message, Position)
                    Position += 2
                    If Length = &HFFFF Then Return DBNull.Value
                    Data.Write(Message, Position, Length)
                    Position += Length
                End If
                Return If(Type = &HE7, CObj(Encoding.Unicode.GetString(Data.ToArray())), Data.ToArray())
            Case Else
                Throw New NotSupportedException("The stand-in takes no parameter of TDS type 0x" & Hex(Type) & ".")
        End Select
    End Function

    ''' <summary>Runs a batch on SQLite and sends its results, or an ERROR token with SQLite's message.</summary>
    Private Sub Execute(ByVal Sql As String, ByVal Parameters As Dictionary(Of String, Object), ByVal IsRpc As Boolean)
        Dim Tokens As New BinaryWriter(New MemoryStream)
        Dim DoneToken As Byte = If(IsRpc, DONEINPROC, DONE)
        Try
            Using Command As New SqliteCommand(Translate(Sql), Database)
                For Each Parameter As KeyValuePair(Of String, Object) In Parameters
                    Command.Parameters.AddWithValue(Parameter.Key, Parameter.Value)
                Next
                Using Reader As SqliteDataReader = Command.ExecuteReader()
                    Do
                        If Reader.FieldCount > 0 Then WriteResult(Tokens, Reader, DoneToken)
                    Loop While Reader.NextResult()
                    WriteDone(Tokens, DoneToken, DONE_COUNT, Math.Max(Reader.RecordsAffected, 0))
                End Using
            End Using
        Catch ex As Exception
            Tokens = New BinaryWriter(New MemoryStream)
            ' Every failure goes out here as error 50000 with severity 16 and SQLite's own message
            ' text; SQL Server sends the number, severity and wording of the specific error, so
            ' code that tests error numbers never sees them here.
            WriteError(Tokens, 50000, 16, ex.Message)
            WriteDone(Tokens, DoneToken, DONE_ERROR, 0)
        End Try
        If IsRpc Then
            Tokens.Write(CByte(&H79)) ' RETURNSTATUS
            Tokens.Write(0)
            WriteDone(Tokens, DONEPROC, 0, 0)
        End If
        Send(Tokens)
    End Sub

    ''' <summary>
    ''' The T-SQL that the service's queries use and SQLite lacks: table hints WITH (NOLOCK), ISNULL and
    ''' CONVERT(DATETIME, 'text', 102). SQLite takes [bracketed] names as they are.
    ''' </summary>
    Private Shared Function Translate(ByVal Sql As String) As String
        Sql = Regex.Replace(Sql, "\bWITH\s*\(\s*NOLOCK\s*\)", "", RegexOptions.IgnoreCase)
        Sql = Regex.Replace(Sql, "\bISNULL\s*\(", "IFNULL(", RegexOptions.IgnoreCase)
        Return Regex.Replace(Sql, "\bCONVERT\s*\(\s*DATETIME\s*,\s*'([^']*)'\s*,\s*102\s*\)", AddressOf DateText, RegexOptions.IgnoreCase)
    End Function

    ''' <summary>Style 102 is yyyy.mm.dd; dates are stored as text 'yyyy-MM-dd HH:mm:ss'.</summary>
    Private Shared Function DateText(ByVal Match As Match) As String
        Dim Value As Date
        If Not Date.TryParse(Match.Groups(1).Value.Replace("."c, "-"c), CultureInfo.InvariantCulture, DateTimeStyles.None, Value) Then
            Throw New FormatException("Conversion failed when converting date and/or time from character string.")
        End If
        Return "'" & Value.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
    End Function

    ''' <summary>
    ''' COLMETADATA, the rows and DONE. A column's kind follows its values: integers as INTN(8), floating numbers
    ''' as FLTN(8), bytes as VARBINARY(max), the rest (dates as 'yyyy-MM-dd HH:mm:ss') as NVARCHAR(max).
    ''' </summary>
    Private Shared Sub WriteResult(ByVal Tokens As BinaryWriter, ByVal Reader As SqliteDataReader, ByVal DoneToken As Byte)
        Dim Rows As New List(Of Object())
        Dim Kinds(Reader.FieldCount - 1) As Kind
        Do While Reader.Read()
            Dim Row(Reader.FieldCount - 1) As Object
            Reader.GetValues(Row)
            For i As Integer = 0 To Row.Length - 1
                Dim Value As Kind = KindOf(Row(i))
                If Kinds(i) = Kind.None Then
                    Kinds(i) = Value
                ElseIf Value <> Kind.None AndAlso Value <> Kinds(i) Then
                    Kinds(i) = If(Kinds(i) < Kind.Text AndAlso Value < Kind.Text, Kind.Float, Kind.Text)
                End If
            Next
            Rows.Add(Row)
        Loop

        Tokens.Write(CByte(&H81))
        Tokens.Write(CUShort(Kinds.Length))
        For i As Integer = 0 To Kinds.Length - 1
            ' A column that held only NULLs, or that belongs to a result with no rows, goes out as
            ' nullable NVARCHAR(max), and every column is flagged nullable; SQL Server describes
            ' each column by its declared type and nullability even when no row comes back.
            If Kinds(i) = Kind.None Then Kinds(i) = Kind.Text
            Tokens.Write(0) ' user type
            Tokens.Write(CUShort(1)) ' nullable
            Select Case Kinds(i)
                Case Kind.Integer : Tokens.Write(New Byte() {&H26, 8})
                Case Kind.Float : Tokens.Write(New Byte() {&H6D, 8})
                Case Kind.Bytes : Tokens.Write(New Byte() {&HA5, &HFF, &HFF})
                Case Kind.Text
                    Tokens.Write(New Byte() {&HE7, &HFF, &HFF})
                    Tokens.Write(Collation)
            End Select
            WriteBVarChar(Tokens, Reader.GetName(i))
        Next

        For Each Row As Object() In Rows
            Tokens.Write(CByte(&HD1))
            For i As Integer = 0 To Row.Length - 1
                If IsDBNull(Row(i)) Then
                    If Kinds(i) < Kind.Text Then Tokens.Write(CByte(0)) Else Tokens.Write(ULong.MaxValue)
                    Continue For
                End If
                Select Case Kinds(i)
                    Case Kind.Integer
                        Tokens.Write(CByte(8))
                        Tokens.Write(Convert.ToInt64(Row(i)))
                    Case Kind.Float
                        Tokens.Write(CByte(8))
                        Tokens.Write(Convert.ToDouble(Row(i)))
                    Case Else
                        Dim Data() As Byte
                        If Kinds(i) = Kind.Bytes Then
                            Data = CType(Row(i), Byte())
                        ElseIf TypeOf Row(i) Is Date Then
                            Data = Encoding.Unicode.GetBytes(CDate(Row(i)).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture))
                        Else
                            Data = Encoding.Unicode.GetBytes(Convert.ToString(Row(i), CultureInfo.InvariantCulture))
                        End If
                        Tokens.Write(CULng(Data.Length))
                        If Data.Length > 0 Then
                            Tokens.Write(Data.Length)
                            Tokens.Write(Data)
                        End If
                        Tokens.Write(0)
                End Select
            Next
        Next
        WriteDone(Tokens, DoneToken, DONE_MORE Or DONE_COUNT, Rows.Count, &HC1)
    End Sub

    Private Shared Function KindOf(ByVal Value As Object) As Kind
        If IsDBNull(Value) Then Return Kind.None
        If TypeOf Value Is Byte() Then Return Kind.Bytes
        Select Case Type.GetTypeCode(Value.GetType())
            Case TypeCode.Boolean, TypeCode.Byte, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64 : Return Kind.Integer
            Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal : Return Kind.Float
            Case Else : Return Kind.Text
        End Select
    End Function

    Private Shared Sub WriteDone(ByVal Tokens As BinaryWriter, ByVal Token As Byte, ByVal Status As UShort, ByVal Count As Long, Optional ByVal Command As UShort = 0)
        Tokens.Write(Token)
        Tokens.Write(Status)
        Tokens.Write(Command)
        Tokens.Write(Count)
    End Sub

    Private Sub SendError(ByVal Number As Integer, ByVal Severity As Byte, ByVal Message As String)
        Dim Tokens As New BinaryWriter(New MemoryStream)
        WriteError(Tokens, Number, Severity, Message)
        WriteDone(Tokens, DONE, DONE_ERROR, 0)
        Send(Tokens)
    End Sub

    Private Shared Sub WriteError(ByVal Tokens As BinaryWriter, ByVal Number As Integer, ByVal Severity As Byte, ByVal Message As String)
        Dim Body As New BinaryWriter(New MemoryStream)
        Body.Write(Number)
        Body.Write(CByte(1)) ' state
        Body.Write(Severity)
        Body.Write(CUShort(Message.Length))
        Body.Write(Encoding.Unicode.GetBytes(Message))
        WriteBVarChar(Body, "127.0.0.1")
        WriteBVarChar(Body, "")
        Body.Write(1) ' line number
        WriteToken(Tokens, &HAA, Body)
    End Sub

    ''' <summary>A token whose body follows its length in two bytes.</summary>
    Private Shared Sub WriteToken(ByVal Tokens As BinaryWriter, ByVal Token As Byte, ByVal Body As BinaryWriter)
        Dim Data() As Byte = CType(Body.BaseStream, MemoryStream).ToArray()
        Tokens.Write(Token)
        Tokens.Write(CUShort(Data.Length))
        Tokens.Write(Data)
    End Sub

    Private Shared Sub WriteBVarChar(ByVal Tokens As BinaryWriter, ByVal Text As String)
        Tokens.Write(CByte(Text.Length))
        Tokens.Write(Encoding.Unicode.GetBytes(Text))
    End Sub

End Class
