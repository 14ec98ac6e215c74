' Stand-in for the Globe SDK's query functions (see CSSDKConnect.vb).
Imports System.Data.SqlClient
Imports CSSDKConnect

Namespace CSSDKFuncDBQuery

    Public Class SDKDBQuery
        ''' <summary>"" after a query that succeeded, else the server's message.</summary>
        Public ErrorSDKDBQuery As String = ""
        Private Connection As SDKConnection

        Public Sub InitializeSDKConnection(ByVal Connection As SDKConnection)
            Me.Connection = Connection
            ErrorSDKDBQuery = ""
        End Sub

        Public Function ExecuteSQL(ByVal SQL As String) As SDKQuery
            Return Execute(New SqlCommand(SQL))
        End Function

        ''' <summary>Each ? in SQL, in order, takes the value of the name at that place in the comma-separated Names.</summary>
        Public Function ExecuteParamSQL(ByVal SQL As String, ByVal Names As String, ByVal Values() As Object) As SDKQuery
            Dim Command As New SqlCommand
            Dim Parts() As String = SQL.Split("?"c)
            Dim NameList() As String = Names.Split(","c)
            Command.CommandText = Parts(0)
            For i As Integer = 1 To Parts.Length - 1
                Dim Name As String = "@" & NameList(i - 1).Trim()
                Command.CommandText &= Name & Parts(i)
                Command.Parameters.AddWithValue(Name, Values(i - 1))
            Next
            Return Execute(Command)
        End Function

        ''' <summary>The stock of an item in a warehouse; the balances hold no dates, so StockDate changes nothing.</summary>
        Public Function StockPerItemPerWarehousePerDate(ByVal Item As String, ByVal Warehouse As String, ByVal StockDate As Date) As SDKQuery
            Dim Command As New SqlCommand("SELECT SUM(Quantity) AS Stock, 0 AS ToBeDeliverd, 0 AS ToBeReceived FROM StockBalances WHERE ItemCode = @Item AND Warehouse = @Warehouse GROUP BY ItemCode")
            Command.Parameters.AddWithValue("@Item", Item)
            Command.Parameters.AddWithValue("@Warehouse", Warehouse)
            Return Execute(Command)
        End Function

        Private Function Execute(ByVal Command As SqlCommand) As SDKQuery
            Dim Result As New SDKQuery
            ErrorSDKDBQuery = ""
            Try
                Command.Connection = Connection.Connection
                Using Reader As SqlDataReader = Command.ExecuteReader()
                    For i As Integer = 0 To Reader.FieldCount - 1
                        Result.Names.Add(Reader.GetName(i))
                    Next
                    Do While Reader.Read()
                        Dim Row(Reader.FieldCount - 1) As Object
                        Reader.GetValues(Row)
                        Result.Rows.Add(Row)
                    Loop
                End Using
            Catch ex As Exception
                ErrorSDKDBQuery = ex.Message
            End Try
            Return Result
        End Function
    End Class

    ''' <summary>The rows of one result, read one at a time from FetchFirst on.</summary>
    Public Class SDKQuery
        Friend ReadOnly Names As New List(Of String)
        Friend ReadOnly Rows As New List(Of Object())
        Private Position As Integer

        Public Sub FetchFirst()
            Position = 0
        End Sub

        Public Sub FetchNext()
            Position += 1
        End Sub

        Public ReadOnly Property EOF As Boolean
            Get
                Return Position >= Rows.Count
            End Get
        End Property

        Public ReadOnly Property RecordCount As Integer
            Get
                Return Rows.Count
            End Get
        End Property

        ''' <summary>
        ''' The value of a column of the current row, DBNull for NULL or past the last row. A column goes by its
        ''' name in any case, spaces around it ignored, and "table.name" or "alias.name" stands for the result's name.
        ''' </summary>
        Public Function vVar(ByVal Column As String) As Object
            Dim Name As String = Column.Trim()
            Name = Name.Substring(Name.LastIndexOf("."c) + 1)
            Dim Index As Integer = Names.FindIndex(Function(n) String.Equals(n, Name, StringComparison.OrdinalIgnoreCase))
            If Index < 0 Then Throw New ArgumentException("The result has no column " & Column)
            If EOF Then Return DBNull.Value
            Return Rows(Position)(Index)
        End Function

        Public Function sChar(ByVal Column As String) As String
            Dim Value As Object = vVar(Column)
            Return If(IsDBNull(Value), "", CStr(Value))
        End Function

        Public Function dDouble(ByVal Column As String) As Double
            Dim Value As Object = vVar(Column)
            Return If(IsDBNull(Value), 0, CDbl(Value))
        End Function

        Public Function nLong(ByVal Column As String) As Long
            Dim Value As Object = vVar(Column)
            Return If(IsDBNull(Value), 0, CLng(Value))
        End Function

        Public Function sDate(ByVal Column As String) As Date
            Dim Value As Object = vVar(Column)
            Return If(IsDBNull(Value), Nothing, CDate(Value))
        End Function
    End Class

End Namespace
