' Stand-in for the Globe SDK's sales order component (see CSSDKConnect.vb): it validates an order
' against the debtors and items, and writes it into orkrg and orsrg.
Imports CSSDKConnect

Namespace CSSDKOrder

    Public Class SDKSalesOrderHeader
        Public OrderDebtor As String
        Public YourReference As String
        Public ShippingVia As String
        Public DeliveryDate As String
        Public Reference As String
        ''' <summary>Set by WriteRecord.</summary>
        Public SalesOrderNumber As String
        Private ReadOnly CustomFields As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public Property CustomField(ByVal Name As String) As String
            Get
                Dim Value As String = Nothing
                CustomFields.TryGetValue(Name, Value)
                Return Value
            End Get
            Set(ByVal Value As String)
                CustomFields(Name) = Value
            End Set
        End Property
    End Class

    Public Class SDKSalesOrderLine
        Public Itemcode As String
        Public Quantity As Double
        ''' <summary>Unset: the item's SalesPackagePrice.</summary>
        Public Price As Double?
        Public Instruction As String
        ''' <summary>Unset: the price.</summary>
        Public NetPrice As Double?
        Public DiscountPercentage As Double
        Public DeliveryDate As String
    End Class

    Public Class SDKSalesOrder
        Private Connection As SDKConnection
        Private Lines As New List(Of SDKSalesOrderLine)
        Public HeaderData As SDKSalesOrderHeader

        ''' <summary>The line that AddNewLine added last.</summary>
        Public ReadOnly Property LineData As SDKSalesOrderLine
            Get
                Return Lines(Lines.Count - 1)
            End Get
        End Property

        Public Function CreateComponent(ByVal Connection As SDKConnection) As SDKErrorType
            Me.Connection = Connection
            Return Result("", "", Nothing)
        End Function

        Public Sub AddRecord()
            HeaderData = New SDKSalesOrderHeader
            Lines = New List(Of SDKSalesOrderLine)
        End Sub

        Public Sub AddNewLine()
            Lines.Add(New SDKSalesOrderLine)
        End Sub

        ''' <summary>Debtor numbers are stored right-aligned in 6.</summary>
        Private ReadOnly Property Debtor As String
            Get
                Return Right(Space(6) & HeaderData.OrderDebtor, 6)
            End Get
        End Property

        Public Function ValidateHeader(ByRef Errors() As String) As SDKErrorType
            If Connection.FirstRow("SELECT debnr FROM cicmpy WHERE debnr = @p0", Debtor) Is Nothing Then
                Return Result("The order header is not valid.", "Debtor '" & HeaderData.OrderDebtor & "' does not exist.", Errors)
            End If
            Return Result("", "", Errors)
        End Function

        Public Function ValidateLine(ByRef Errors() As String) As SDKErrorType
            If Connection.FirstRow("SELECT ItemCode FROM Items WHERE ItemCode = @p0", LineData.Itemcode) Is Nothing Then
                Return Result("The order line is not valid.", "Item '" & LineData.Itemcode & "' does not exist.", Errors)
            End If
            Return Result("", "", Errors)
        End Function

        Public Function ValidateRecord(ByRef Errors() As String) As SDKErrorType
            If Lines.Count = 0 Then Return Result("The order is not valid.", "The order has no lines.", Errors)
            Return Result("", "", Errors)
        End Function

        ''' <summary>Stores the order under the next order number, right-aligned in 8, and sets SalesOrderNumber.</summary>
        Public Function WriteRecord(ByRef Errors() As String) As SDKErrorType
            Dim Last As Object = Connection.FirstRow("SELECT MAX(ordernr) FROM orkrg")(0)
            Dim Number As Long = If(IsDBNull(Last), 0, CLng(Trim(Last))) + 1
            Dim OrderNumber As String = Right(Space(8) & Number, 8)
            Dim ShippingVia As Object = HeaderData.ShippingVia
            If ShippingVia Is Nothing Then ShippingVia = Connection.FirstRow("SELECT DeliveryMethod FROM cicmpy WHERE debnr = @p0", Debtor)(0)

            Connection.Execute("INSERT INTO orkrg (ordernr, debnr, docnumber, refer, levwijze, orddat, afldat, ord_soort, afgehandld, fiattering, ordbv_afgd, pakbon_afg) " &
                               "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, 'V', 0, 'N', 0, 0)",
                               OrderNumber, Debtor, HeaderData.YourReference, HeaderData.Reference, ShippingVia, Format(Now, "yyyy-MM-dd HH:mm:ss"), HeaderData.DeliveryDate)
            For i As Integer = 0 To Lines.Count - 1
                With Lines(i)
                    Dim Item() As Object = Connection.FirstRow("SELECT Description, SalesPackagePrice FROM Items WHERE ItemCode = @p0", .Itemcode)
                    Dim Price As Double = If(.Price, If(IsDBNull(Item(1)), 0, CDbl(Item(1))))
                    Dim Amount As Double = .Quantity * If(.NetPrice, Price) * (1 - .DiscountPercentage / 100)
                    Connection.Execute("INSERT INTO orsrg (ordernr, regel, artcode, oms45, esr_aantal, prijs_n, bdr_ev_ed_val, ar_soort, aant_gelev, afldat, instruction) " &
                                       "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, 'V', 0, @p7, @p8)",
                                       OrderNumber, i + 1, .Itemcode, Item(0), .Quantity, Price, Amount, .DeliveryDate, .Instruction)
                End With
            Next
            HeaderData.SalesOrderNumber = CStr(Number)
            Return Result("", "", Errors)
        End Function

        Public Function AddNotes(ByVal Notes As String) As SDKErrorType
            Connection.Execute("UPDATE orkrg SET notes = @p0 WHERE ordernr = @p1", Notes, Right(Space(8) & HeaderData.SalesOrderNumber, 8))
            Return Result("", "", Nothing)
        End Function

        Public Sub ReleaseComponent()
            HeaderData = Nothing
            Lines = New List(Of SDKSalesOrderLine)
        End Sub

        ''' <summary>ErrNr 1000 when Description is empty; Errors(0) holds the details.</summary>
        Private Function Result(ByVal Description As String, ByVal Detail As String, ByRef Errors() As String) As SDKErrorType
            Errors = New String() {Detail}
            Return New SDKErrorType With {.ErrNr = If(Description = "", 1000, 1001), .ErrDescr = Description}
        End Function
    End Class

End Namespace
