Imports Xunit
Imports <xmlns="http://services.example/Gate2Globe">

''' <summary>The read jobs, each on rows of its own; debtor numbers are stored right-aligned in 6, order and invoice numbers in 8.</summary>
Public Class ReadJobTests

    <Fact>
    Public Sub DebiteurGegevensListsDebtorsChangedSinceModified()
        ' Debtor 301 was modified after the Modified date posted below and debtor 302 before it,
        ' so only 301 should come back. Both numbers are padded to six.
        Sql("INSERT INTO cicmpy (debnr, cmp_wwn, cmp_name, cnt_id, DeliveryMethod, CreditLine, sysmodified) VALUES " &
            "('   301', 'W301', 'Acme', 'C301', 'POST', 1500.5, '2026-03-01 00:00:00'), ('   302', 'W302', 'Old BV', 'C302', 'POST', 0, '2020-01-01 00:00:00')")
        ' C301 and C303 both hang off W301, the cmp_wwn of debtor 301. C303 is inactive, yet the
        ' contact list checked below expects both names. C302 belongs to the excluded debtor.
        Sql("INSERT INTO cicntp (cnt_id, cmp_wwn, FullName, active_y) VALUES ('C301', 'W301', 'Jan Jansen', 1), ('C303', 'W301', 'Piet Pieters', 0), ('C302', 'W302', 'Oud', 1)")
        ' W301 gets one DEL and one INV address. Only the DEL line, 'Dock 5', is expected under
        ' Afleveradressen.
        Sql("INSERT INTO Addresses (Account, ContactPerson, Type, AddressLine1, City) VALUES ('W301', 'C301', 'DEL', 'Dock 5', 'Rotterdam'), ('W301', 'C301', 'INV', 'Box 1', 'Delft')")

        Dim Debtors = Post("DebiteurGegevens", "Modified", "2026-01-01").<DebGeg>
        Assert.DoesNotContain(Debtors, Function(d) d.<Debiteurnummer>.Value = "   302")
        Dim Acme = Debtors.Single(Function(d) d.<Debiteurnummer>.Value = "   301")
        Assert.Equal("Acme", Acme.<Debiteurnaam>.Value)
        ' The main contact is the person whose cnt_id (C301) sits on the debtor row, not the other
        ' active contacts.
        Assert.Equal("Jan Jansen", Acme.<Hoofdcontactpersoon>.Value)
        Assert.Equal("1500.5", Acme.<Kredietlimiet>.Value)
        Assert.Equal({"Dock 5"}, Acme.<Afleveradressen>.<Afleveradres>.<Adres>.Select(Function(a) a.Value))
        ' The names are sorted before comparing because the test does not rely on the order the
        ' service lists contacts in.
        Assert.Equal({"Jan Jansen", "Piet Pieters"}, Acme.<Contactpersonenen>.<Contactpersonen>.<Contactpersoon>.Select(Function(c) c.Value).OrderBy(Function(n) n))
    End Sub

    <Fact>
    Public Sub MedewerkerGegevensListsEmployeesOnly()
        ' Only emp_type 'E' counts as an employee, so 401 appears and 402 does not. No sysmodified
        ' is set, and an empty Modified still returns 401.
        Sql("INSERT INTO humres (res_id, fullname, emp_type, job_title, telnr_werk, telnr_werk2) VALUES (401, 'Els de Vries', 'E', 'Sales', '010-1', '010-2'), (402, 'Extern', 'X', 'Guest', NULL, NULL)")
        Dim Employees = Post("MedewerkerGegevens", "Modified", "").<MedGeg>
        Dim Els = Employees.Single(Function(m) m.<Medewerkernummer>.Value = "401")
        Assert.Equal("Sales", Els.<Functieomschrijving>.Value)
        Assert.Equal("010-1", Els.<Telefoonnummer>.Value)
        Assert.Equal("010-2", Els.<Telefoonnummer2>.Value)
        Assert.DoesNotContain(Employees, Function(m) m.<Medewerkernummer>.Value = "402")
    End Sub

    <Fact>
    Public Sub ArtikelGegevensListsItemsUnderTheCriteria()
        Sql("INSERT INTO ItemAssortment (Assortment, Description) VALUES ('G501', 'Tools')")
        Sql("INSERT INTO btwtrs (btwtrans, btwper, exclus) VALUES ('V501', 21, 'N')")
        ' Condition 'A' versus 'B' decides inclusion: A501 is listed and A502 is left out.
        Sql("INSERT INTO Items (ItemCode, Description, Condition, Assortment, SalesVatCode, SalesPackagePrice) VALUES " &
            "('A501', 'Hammer', 'A', 'G501', 'V501', 12.95), ('A502', 'Old hammer', 'B', 'G501', 'V501', 1)")
        ' The rows go in as E2 then E1, yet the assertion below expects "Heavy" before "Steel"
        ' without sorting, so the order comes from the service.
        Sql("INSERT INTO artext (artcode, ex_artcode, tekst) VALUES ('A501', 'E2', 'Steel'), ('A501', 'E1', 'Heavy')")

        Dim Items = Post("ArtikelGegevens", "Modified", "").<ArtData>
        Assert.DoesNotContain(Items, Function(i) i.<Artikel>.Value = "A502")
        Dim Hammer = Items.Single(Function(i) i.<Artikel>.Value = "A501")
        Assert.Equal("Tools", Hammer.<Artikelgroepomschrijving>.Value)
        Assert.Equal("12.95", Hammer.<Verkoopprijs>.Value)
        ' The VAT percentage is reached through the item's SalesVatCode V501 to btwtrs.btwper.
        Assert.Equal("21", Hammer.<BtwPercentage>.Value)
        Assert.Equal({"Heavy", "Steel"}, Hammer.<ExtraOmschrijvingen>.<ExtraOmschrijving>.<Omschrijving>.Select(Function(e) e.Value))
    End Sub

    <Fact>
    Public Sub AssortimentGegevensListsTheItemClasses()
        ' ClassID 6 is inserted with the code C601. The answer matches on Code, which carries
        ' ItemClassCode, and returns Description as Omschrijving.
        Sql("INSERT INTO ItemClasses (ClassID, ItemClassCode, Description) VALUES (6, 'C601', 'Colour')")
        Dim Classes = Post("AssortimentGegevens").<Assortments>
        Assert.Equal("Colour", Classes.Single(Function(c) c.<Code>.Value = "C601").<Omschrijving>.Value)
    End Sub

    <Fact>
    Public Sub ArtikelgroepenListsTheAssortments()
        ' The answer's element for the assortment is spelled Artkelgroep, and the test matches on
        ' that name.
        Sql("INSERT INTO ItemAssortment (Assortment, Code, Description_0) VALUES ('G602', 'GARDEN', 'Tuin')")
        Dim Groups = Post("Artikelgroepen").<Artgroepen>
        Assert.Equal("Tuin", Groups.Single(Function(g) g.<Artkelgroep>.Value = "G602").<Description_0>.Value)
    End Sub

    ''' <summary>Price list P70x with an item line, and a group line (group in position 21 of artcode) that ended in 2025.</summary>
    Private Shared Sub AddPriceList(ByVal PriceList As String)
        Sql("INSERT INTO stfoms (prijslijst, oms30_0) VALUES (@p0, 'Retail')", PriceList)
        Sql("INSERT INTO Items (ItemCode, Description, SalesPackagePrice) VALUES (@p0, 'Priced', 12.5)", "A" & PriceList)
        ' Space(20) & "G" & PriceList puts the group code at position 21 of artcode, e.g. 20
        ' spaces then "GP701". The group line has no validfrom and ended on 2025-06-30, while the
        ' item line runs through 2026.
        Sql("INSERT INTO staffl (prijslijst, artcode, linetype, kort_pbn, aantal1, bedr1, validfrom, validto) VALUES " &
            "(@p0, @p1, 1, 'P', 1, 10, '2026-01-01 00:00:00', '2026-12-31 00:00:00'), (@p0, @p2, 2, 'K', 1, 5, NULL, '2025-06-30 00:00:00')",
            PriceList, "A" & PriceList, Space(20) & "G" & PriceList)
    End Sub

    <Fact>
    Public Sub PrijslijstenAndPrijslijstShowTheLines()
        AddPriceList("P701")
        Assert.Equal("Retail", Post("Prijslijsten").<PrijslijstenDat>.Single(Function(p) p.<Prijslijst>.Value = "P701").<Omschrijving>.Value)

        Dim Lines = Post("Prijslijst", "PrsLst", "P701").<PrijslijstenData>.Single().<Arikelen>.<ArtPrijsData>
        Assert.Equal(2, Lines.Count)
        Dim ItemLine = Lines.Single(Function(l) l.<artcode>.Value = "AP701")
        ' Verkoopprijs is the item's SalesPackagePrice 12.5, while Prijs1 is the line's bedr1 of
        ' 10.
        Assert.Equal("12.5", ItemLine.<Verkoopprijs>.Value)
        Assert.Equal("10", ItemLine.<Prijs1>.Value)
        Assert.Equal("2026-01-01T00:00:00", ItemLine.<Startdatum>.Value)
        ' For the group line the artcode comes back empty, and the code taken from position 21
        ' comes back as Artikelgroep.
        Dim GroupLine = Lines.Single(Function(l) l.<artcode>.Value = "")
        Assert.Equal("GP701", GroupLine.<Artikelgroep>.Value)
        ' The NULL validfrom of the group line is reported as 1900-01-01.
        Assert.Equal("1900-01-01T00:00:00", GroupLine.<Startdatum>.Value)
    End Sub

    <Fact>
    Public Sub PrijslijstValidLeavesOutLinesThatEndedBeforeVandatum()
        AddPriceList("P702")
        ' The group line ended 2025-06-30, before Vandatum 2026-01-01, so only the item line AP702
        ' remains.
        Dim Lines = Post("PrijslijstValid", "PrsLst", "P702", "Vandatum", "2026-01-01", "Totdatum", "2026-06-30").<PrijslijstenData>.<Arikelen>.<ArtPrijsData>
        Assert.Equal({"AP702"}, Lines.<artcode>.Select(Function(a) a.Value))
    End Sub

    <Fact>
    Public Sub VoorraadDataAddsUpTheStock()
        Sql("INSERT INTO Items (ItemCode, Condition, Type) VALUES ('A801', 'A', 'S')")
        ' Stock across two warehouses adds up: 5 + 2.5 = 7.5.
        Sql("INSERT INTO StockBalances (ItemCode, Warehouse, Quantity) VALUES ('A801', '1', 5), ('A801', '2', 2.5)")
        Assert.Equal("7.5", Post("VoorraadData", "Article", "A801").<VrdData>.Single().<Voorraad>.Value)
        ' An empty Article returns every item, so the row is picked out by item code.
        Assert.Equal("7.5", Post("VoorraadData", "Article", "").<VrdData>.Single(Function(v) v.<Artikel>.Value = "A801").<Voorraad>.Value)
    End Sub

    <Fact>
    Public Sub VoorraadDataExtendShowsStockShelfAndOrders()
        Sql("INSERT INTO Items (ItemCode, Condition, Type) VALUES ('A802', 'A', 'S')")
        Sql("INSERT INTO CSSDKSTOCK (Itemcode, Stock, Plank, InOrder, InBestelling) VALUES ('A802', 4, 3, 2, 1)")
        For Each Stock In {Post("VoorraadDataExtend", "Article", "A802").<VrdDataExtend>.Single(),
                           Post("VoorraadDataExtend", "Article", "").<VrdDataExtend>.Single(Function(v) v.<Artikel>.Value = "A802")}
            ' The expected order differs from the insert: InBestelling was inserted as 1 and
            ' InOrder as 2.
            Assert.Equal({"4", "3", "1", "2"}, {Stock.<Voorraad>.Value, Stock.<Plank>.Value, Stock.<InBestelling>.Value, Stock.<Inorder>.Value})
        Next
    End Sub

    ''' <summary>Order 9xx of debtor 9xx: two open lines of item A9xx and a delivered one, sent by courier.</summary>
    Private Shared Sub AddOpenOrder(ByVal Number As String)
        ' Order numbers are padded to 8 and debtor numbers to 6, e.g. "901" becomes "     901" and
        ' "   901".
        Dim Order As String = Right(Space(8) & Number, 8), Item As String = "A" & Number
        Sql("INSERT INTO ordlev (levwijze, oms40_0) VALUES (@p0, 'Courier')", "L" & Number)
        Sql("INSERT INTO Items (ItemCode, Description, TextDescription) VALUES (@p0, 'Bolt', 'Bolt M8, zinc')", Item)
        ' The tests expect StatusOrder to report Gefiatteerd Nee, Bevestigd Ja and Geleverd Nee
        ' for these header flags.
        Sql("INSERT INTO orkrg (ordernr, debnr, docnumber, refer, levwijze, orddat, ord_soort, afgehandld, fiattering, ordbv_afgd, pakbon_afg) " &
            "VALUES (@p0, @p1, @p2, 'WEBORDER', @p3, '2026-04-01 00:00:00', 'V', 0, 'N', 1, 0)", Order, Right(Space(6) & Number, 6), "REF" & Number, "L" & Number)
        Sql("INSERT INTO orsrg (ordernr, regel, artcode, oms45, esr_aantal, prijs_n, bdr_ev_ed_val, ar_soort, aant_gelev) VALUES " &
            "(@p0, 1, @p1, 'Bolt', 4, 2.5, 10, 'V', 0), (@p0, 2, @p1, 'Bolt', 2, 2.5, 5, 'V', 0), (@p0, 3, @p1, 'Bolt', 1, 2.5, 2.5, 'V', 1)", Order, Item)
    End Sub

    <Fact>
    Public Sub OpenstaandeOrdersListsTheOpenLines()
        AddOpenOrder("901")
        Dim Lines = Post("OpenstaandeOrders", "Debiteur", "901").<OpenOrderLine>
        Assert.Equal({5.0, 10.0}, Lines.<PrijsRegel>.Select(Function(p) CDbl(p.Value)).OrderBy(Function(p) p))
        Assert.All(Lines, Sub(l) Assert.Equal("REF901", l.<Referentie>.Value))
    End Sub

    <Fact>
    Public Sub OpenstaandeArtikelTotalsTheOpenLinesPerItem()
        AddOpenOrder("902")
        Dim Item = Post("OpenstaandeArtikel", "Debiteur", "902").<OpenOrdersArt>.Single()
        ' The per-item totals are 4 + 2 = 6 pieces and 10 + 5 = 15. The description comes from the
        ' item's TextDescription, not from oms45.
        Assert.Equal({"A902", "Bolt M8, zinc", "6", "2.5", "15", "1"},
                     {Item.<Artikel>.Value, Item.<Omschrijving>.Value, Item.<Aantal>.Value, Item.<PrijsPS>.Value, Item.<PrijsRegel>.Value, Item.<Geleverd>.Value})
    End Sub

    <Fact>
    Public Sub OpenstaandeOrdersArtikelListsTheOrdersOfAnItem()
        AddOpenOrder("903")
        Dim Orders = Post("OpenstaandeOrdersArtikel", "Debiteur", "903", "Artikel", "A903").<OpenOrdersVoorArt>
        Assert.Equal(2, Orders.Count)
        ' The order date 2026-04-01 is formatted day-month-year, and the delivery method's
        ' description is given in place of its code.
        Assert.All(Orders, Sub(o) Assert.Equal({"01-04-2026", "Courier"}, {o.<Orddat>.Value, o.<Leverwijze>.Value}))
        Assert.Empty(Post("OpenstaandeOrdersArtikel", "Debiteur", "903", "Artikel", "A999").<OpenOrdersVoorArt>)
    End Sub

    <Fact>
    Public Sub StatusOrderShowsTheOrdersState()
        AddOpenOrder("904")
        ' An invoice header pointing at order "     904" makes Gefactureerd "Ja".
        Sql("INSERT INTO frhkrg (faknr, debnr, ordernr) VALUES ('    1904', '   904', '     904')")
        Dim Status = Post("StatusOrder", "Ordernummer", "904").<OrderStatus>.Single()
        Assert.Equal({"Nee", "Ja", "Nee", "Ja"}, {Status.<Gefiatteerd>.Value, Status.<Bevestigd>.Value, Status.<Geleverd>.Value, Status.<Gefactureerd>.Value})
    End Sub

    <Fact>
    Public Sub GetInvoicesShowsAmountsAndPaymentsFromInvoiceDate()
        Sql("INSERT INTO frhkrg (faknr, debnr, fakdat, refer, docnumber) VALUES ('    1001', '  1001', '2026-03-01 00:00:00', 'March', 'D1'), ('    1002', '  1001', '2025-01-01 00:00:00', 'Old', 'D2')")
        ' Invoice 1001 has a 'K' entry of 121 and a 'B' entry of -50. Invoice 1002 has 80.
        Sql("INSERT INTO BankTransactions (Type, Status, EntryNumber, TransactionType, DebtorNumber, InvoiceNumber, AmountDC, DueDate) VALUES " &
            "('W', 'C', 'E1', 'K', '  1001', '    1001', 121, '2026-03-31 00:00:00'), ('W', 'C', 'E2', 'B', '  1001', '    1001', -50, '2026-03-31 00:00:00'), " &
            "('W', 'C', 'E3', 'K', '  1001', '    1002', 80, '2025-01-31 00:00:00')")

        Dim Invoices = Post("GetInvoices", "Debiteur", "1001", "InvoiceDate", "").<Facturen>
        Assert.Equal({"    1001", "    1002"}, Invoices.<Factuurnummer>.Select(Function(f) f.Value))
        ' The payment of -50 is reported as a positive BetaaldBedrag of 50.
        Assert.Equal({"121", "50", "March"}, {Invoices(0).<Factuurbedrag>.Value, Invoices(0).<BetaaldBedrag>.Value, Invoices(0).<Omschrijving>.Value})
        ' The date filter keeps invoice 1001, dated 2026, and drops 1002, dated 2025-01-01.
        Assert.Equal({"    1001"}, Post("GetInvoices", "Debiteur", "1001", "InvoiceDate", "2026-01-01").<Facturen>.<Factuurnummer>.Select(Function(f) f.Value))

        ' A query that fails is logged and gives no rows.
        Assert.Empty(Post("GetInvoices", "Debiteur", "1001", "InvoiceDate", "someday").<Facturen>)
        ' The expected text is SQL Server's date conversion error, so "someday" reaches the query
        ' and the failure is written to the service log.
        Assert.Contains("Conversion failed when converting date and/or time from character string.", LogText)
    End Sub

End Class
