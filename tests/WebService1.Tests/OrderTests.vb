Imports System.Xml.Linq
Imports Xunit
Imports <xmlns="http://services.example/Gate2Globe">

''' <summary>PostOrder through SOAP 1.1; web.config has PrijsInOrderRegel and FiatOrder at "1".</summary>
Public Class OrderTests

    ''' <summary>Debtor Number with delivery method L, and item A at 4.00 a piece.</summary>
    Private Shared Sub AddDebtorAndItem(ByVal Number As String)
        ' Delivery method L plus the number, described as 'Van'. The debtor below points at it,
        ' and the first test reads 'Van' back as Leverwijze.
        Sql("INSERT INTO ordlev (levwijze, oms40_0) VALUES (@p0, 'Van')", "L" & Number)
        ' Right(Space(6) & Number, 6) pads on the left to six characters, so "1301" is stored as "
        ' 1301", the right-aligned form debnr is kept in.
        Sql("INSERT INTO cicmpy (debnr, cmp_name, DeliveryMethod) VALUES (@p0, 'Buyer', @p1)", Right(Space(6) & Number, 6), "L" & Number)
        ' The stored price of 4 differs from the 3 that the first test sends, so the PrijsPS of
        ' "3" it expects shows that the order line's own price was kept.
        Sql("INSERT INTO Items (ItemCode, Description, SalesPackagePrice) VALUES (@p0, 'Nut', 4)", "A" & Number)
    End Sub

    ''' <summary>
    ''' Wraps one SOAP PostOrder call: a header with the debtor, the reference REF plus the debtor
    ''' and a remark, then the given OrderRegel lines.
    ''' </summary>
    Private Shared Function PostOrder(ByVal Debtor As String, ByVal ParamArray Lines() As XElement) As XElement
        Return Soap(<PostOrder>
                        <SOH><Debiteurnummer><%= Debtor %></Debiteurnummer><Referentie>REF<%= Debtor %></Referentie><Opmerkingen>Ring twice</Opmerkingen></SOH>
                        <SOL><%= Lines %></SOL>
                    </PostOrder>)
    End Function

    Private Shared Function Line(ByVal Item As String, ByVal Quantity As Double, ByVal Price As Double, Optional ByVal NoStock As Integer = 0) As XElement
        Return <OrderRegel><Artikel><%= Item %></Artikel><Aantal><%= Quantity %></Aantal><Prijs><%= Price %></Prijs><VplVariantArtikel>0</VplVariantArtikel><NoStock><%= NoStock %></NoStock></OrderRegel>
    End Function

    <Fact>
    Public Sub PostOrderWritesAndAuthorizesTheOrder()
        AddDebtorAndItem("1301")
        ' Two lines of the same item at price 3 give 2 × 3 = 6 and 5 × 3 = 15, the PrijsRegel
        ' values checked below. Only the second line sets NoStock.
        Dim Answer = PostOrder("1301", Line("A1301", 2, 3), Line("A1301", 5, 3, NoStock:=1))
        Assert.Equal("ALL_OK", Answer.<Message>.Value)

        ' Open order lines carry the order number right-aligned in 8, so the answer's Ordernummer
        ' is padded the same way before comparing.
        Dim Lines = Post("OpenstaandeOrders", "Debiteur", "1301").<OpenOrderLine>
        Assert.All(Lines, Sub(l) Assert.Equal({Right(Space(8) & Answer.<Ordernummer>.Value, 8), "REF1301", "Nut", "3"},
                                              {l.<Ordernr>.Value, l.<Referentie>.Value, l.<Omschrijving>.Value, l.<PrijsPS>.Value}))
        Assert.Equal({6.0, 15.0}, Lines.<PrijsRegel>.Select(Function(p) CDbl(p.Value)).OrderBy(Function(p) p))
        Assert.Equal("Van", Post("OpenstaandeOrdersArtikel", "Debiteur", "1301", "Artikel", "A1301").<OpenOrdersVoorArt>.First().<Leverwijze>.Value)
        Assert.Equal("Ja", Post("StatusOrder", "Ordernummer", Answer.<Ordernummer>.Value).<OrderStatus>.Single().<Gefiatteerd>.Value)
    End Sub

    <Fact>
    Public Sub PostOrderRefusesAnUnknownItemOrDebtorAndWritesNothing()
        AddDebtorAndItem("1302")
        Dim Answer = PostOrder("1302", Line("A1302", 1, 4), Line("NOSUCHITEM", 1, 4))
        Assert.StartsWith("Fout bij het valideren van de orderregel 2: ", Answer.<Message>.Value)
        Assert.Contains("NOSUCHITEM", Answer.<Message>.Value)
        Assert.Equal("", Answer.<Ordernummer>.Value)
        Assert.Empty(Post("OpenstaandeOrders", "Debiteur", "1302").<OpenOrderLine>)

        ' Debtor 1399 was never inserted, so validation fails on the header instead of on a line.
        Answer = PostOrder("1399", Line("A1302", 1, 4))
        Assert.StartsWith("Fout bij het valideren van de orderkopregel: ", Answer.<Message>.Value)
        Assert.Empty(Post("OpenstaandeOrders", "Debiteur", "1399").<OpenOrderLine>)
    End Sub

End Class
