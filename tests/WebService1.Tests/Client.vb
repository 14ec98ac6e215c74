Imports System.Collections.Specialized
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml.Linq
Imports Xunit

' The tests share one database and one log file.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Calls the service that test.sh runs, as a client does, and puts rows into the stand-in database.</summary>
Public Module Client
    Public Const Url As String = "http://127.0.0.1:8090/Service1.asmx"
    ''' <summary>web.config's connection string "Globe".</summary>
    Private Const Database As String = "Data Source=127.0.0.1,14330;Initial Catalog=Globe;User ID=test;Password=test"

    ''' <summary>The service's log: web.config's LogBestandsnaam in the folder that test.sh runs the host in.</summary>
    Public ReadOnly Property LogText As String
        Get
            Return File.ReadAllText(Path.Combine(Environment.GetEnvironmentVariable("SERVICE_RUN_DIR"), "Service1.log"))
        End Get
    End Property

    ''' <summary>HTTP POST of the form fields Fields = name, value, name, value, ...; the answer's root element.</summary>
    Public Function Post(ByVal Method As String, ByVal ParamArray Fields() As String) As XElement
        Dim Form As New NameValueCollection
        For i As Integer = 0 To Fields.Length - 1 Step 2
            Form.Add(Fields(i), Fields(i + 1))
        Next
        Using Web As New WebClient
            Return XElement.Parse(Encoding.UTF8.GetString(Web.UploadValues(Url & "/" & Method, Form)))
        End Using
    End Function

    ''' <summary>How many more connections to the stand-in database are open after Method was called Times times with Fields.</summary>
    Public Function ConnectionsLeftOpen(ByVal Times As Integer, ByVal Method As String, ByVal ParamArray Fields() As String) As Integer
        ' In /proc/net/tcp the third column is the remote address as hex IP:PORT (14330 = 37FA), the fourth the state (01 established).
        Dim Open = Function() File.ReadLines("/proc/net/tcp").Select(Function(l) l.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)).
                                  Count(Function(c) c(2).EndsWith(":37FA") AndAlso c(3) = "01")
        Dim Before As Integer = Open()
        For i As Integer = 1 To Times
            Post(Method, Fields)
        Next
        Return Open() - Before
    End Function

    ''' <summary>A SOAP 1.1 call whose body is Request; the method's result element.</summary>
    Public Function Soap(ByVal Request As XElement) As XElement
        Dim Envelope As XElement = <soap:Envelope xmlns:soap="http://schemas.xmlsoap.org/soap/envelope/"><soap:Body><%= Request %></soap:Body></soap:Envelope>
        Using Web As New WebClient
            Web.Headers("Content-Type") = "text/xml; charset=utf-8"
            Web.Headers("SOAPAction") = """" & Request.Name.NamespaceName & "/" & Request.Name.LocalName & """"
            Dim Answer As XElement = XElement.Parse(Web.UploadString(Url, Envelope.ToString()))
            Return Answer.Descendants(Request.Name.Namespace + (Request.Name.LocalName & "Result")).Single()
        End Using
    End Function

    ''' <summary>Runs a statement whose @p0, @p1, ... take Values in order.</summary>
    Public Sub Sql(ByVal Statement As String, ByVal ParamArray Values() As Object)
        Using Connection As New SqlConnection(Database)
            Connection.Open()
            Using Command As New SqlCommand(Statement, Connection)
                For i As Integer = 0 To Values.Length - 1
                    Command.Parameters.AddWithValue("@p" & i, Values(i))
                Next
                Command.ExecuteNonQuery()
            End Using
        End Using
    End Sub
End Module
