' Stand-in for the Globe SDK's order processes (see CSSDKConnect.vb): authorizing a sales order.
Imports CSSDKConnect

Namespace CSSDKFuncProcess

    Public Class SDKSalesOrder
        ''' <summary>Why Prepare or Process failed.</summary>
        Public ErrorMessages() As String = {""}
        Private Connection As SDKConnection
        Private OrderNumber As String

        Public Sub Initialize(ByVal Connection As SDKConnection)
            Me.Connection = Connection
        End Sub

        Public ReadOnly Property Authorize As SDKSalesOrder
            Get
                Return Me
            End Get
        End Property

        ''' <summary>True when the order exists and is not authorized yet.</summary>
        Public Function Prepare(ByVal Ordernr As String) As Boolean
            OrderNumber = Right(Space(8) & Ordernr, 8)
            Dim Order() As Object = Connection.FirstRow("SELECT fiattering FROM orkrg WHERE ordernr = @p0", OrderNumber)
            If Order Is Nothing Then
                ErrorMessages = {"Order " & Ordernr & " does not exist."}
            ElseIf Order(0).Equals("J") Then
                ErrorMessages = {"Order " & Ordernr & " is authorized already."}
            Else
                Return True
            End If
            Return False
        End Function

        Public Function Process() As Boolean
            If Connection.Execute("UPDATE orkrg SET fiattering = 'J' WHERE ordernr = @p0", OrderNumber) = 1 Then Return True
            ErrorMessages = {"Order " & Trim(OrderNumber) & " could not be authorized."}
            Return False
        End Function

        Public Sub Terminate()
            Connection = Nothing
        End Sub
    End Class

End Namespace
