' Stand-in for the Globe SDK, which can't be had here: only the members that Service1 calls,
' doing their work through System.Data.SqlClient on the SQL Server that the SQLServer setting names.
Imports System.Data.SqlClient

Namespace CSSDKConnect

    Public Structure SDKErrorType
        Public ErrNr As Long
        Public ErrDescr As String
    End Structure

    ''' <summary>The open connection that the queries and components share.</summary>
    Public Class SDKConnection
        Friend Connection As SqlConnection

        ''' <summary>The first row of a query whose parameters @p0, @p1, ... take Values in order; Nothing when it has none.</summary>
        Friend Function FirstRow(ByVal SQL As String, ByVal ParamArray Values() As Object) As Object()
            Using Reader As SqlDataReader = Command(SQL, Values).ExecuteReader()
                If Not Reader.Read() Then Return Nothing
                Dim Row(Reader.FieldCount - 1) As Object
                Reader.GetValues(Row)
                Return Row
            End Using
        End Function

        Friend Function Execute(ByVal SQL As String, ByVal ParamArray Values() As Object) As Integer
            Return Command(SQL, Values).ExecuteNonQuery()
        End Function

        Private Function Command(ByVal SQL As String, ByVal Values() As Object) As SqlCommand
            Dim Result As New SqlCommand(SQL, Connection)
            For i As Integer = 0 To Values.Length - 1
                Result.Parameters.AddWithValue("@p" & i, If(Values(i), DBNull.Value))
            Next
            Return Result
        End Function
    End Class

    Public Class SDKConnect
        ''' <summary>Connects to database Administration on Server; 1000 when connected, else the server's error number.</summary>
        Public Function ConnectDirect(ByVal Server As String, ByVal Administration As String, ByRef Connection As SDKConnection) As Integer
            ' Mono has no Windows authentication, so the SDK logs in with a SQL login.
            Dim Settings As New SqlConnectionStringBuilder With {.DataSource = Server, .InitialCatalog = Administration, .UserID = "sdk", .Password = "sdk"}
            Connection = New SDKConnection With {.Connection = New SqlConnection(Settings.ConnectionString)}
            Try
                Connection.Connection.Open()
                Return 1000
            Catch ex As SqlException
                Return ex.Number
            End Try
        End Function

        Public Sub Disconnect(ByVal Connection As SDKConnection)
            Connection.Connection.Close()
        End Sub
    End Class

End Namespace
