Imports Xunit
Imports <xmlns="http://services.example/Gate2Globe">

''' <summary>
''' Covers the calls outside orders and read jobs: the greeting and its log line, the connection
''' message, and binary columns returned as base64. The two binary calls are also repeated ten times
''' to check that established connections to the database port do not grow.
''' </summary>
Public Class ServiceTests

    <Fact>
    Public Sub HelloWorldAnswersAndLogs()
        Assert.Equal("Hello World", Post("HelloWorld").Value)
        Assert.Contains("Webservice says: Hello World", LogText)
    End Sub

    <Fact>
    Public Sub ConnectExactConnectsToTheAdministration()
        ' The message repeats the data source and catalog of the "Globe" connection string.
        Assert.Equal("Verbinding met Globe (127.0.0.1,14330/Globe) gerealiseerd.", Post("ConnectExact").Value)
    End Sub

    <Fact>
    Public Sub GetPictureReturnsTheStoredBytes()
        ' A1202 has a NULL picture and an empty filename. Its PictureData is expected to carry no
        ' Picture element.
        Sql("INSERT INTO Items (ItemCode, Description, Picture, PictureFilename) VALUES ('A1201', 'Lamp', @p0, 'lamp.png'), ('A1202', 'Cable', NULL, '')", New Byte() {137, 80, 78, 71, 0, 255})
        Dim Fields As New List(Of String) From {"Article", "A1201", "Article2", "A1202"}
        ' Article3 to Article10 are sent empty, so all ten article fields are present.
        For i As Integer = 3 To 10
            Fields.AddRange({"Article" & i, ""})
        Next
        ' The empty fields add no entries, which leaves exactly the two named items.
        Dim Pictures = Post("GetPicture", Fields.ToArray()).<PictureData>
        Assert.Equal(2, Pictures.Count)
        Dim Lamp = Pictures.Single(Function(p) p.<Artikel>.Value = "A1201")
        Assert.Equal(New Byte() {137, 80, 78, 71, 0, 255}, Convert.FromBase64String(Lamp.<Picture>.Value))
        Assert.Equal("lamp.png", Lamp.<Bestandsnaam>.Value)
        Assert.Empty(Pictures.Single(Function(p) p.<Artikel>.Value = "A1202").<Picture>)

        ' With all ten fields empty the answer still includes A1201.
        Assert.Contains(Post("GetPicture", "Article", "", "Article2", "", "Article3", "", "Article4", "", "Article5", "", "Article6", "",
                             "Article7", "", "Article8", "", "Article9", "", "Article10", "").<PictureData>, Function(p) p.<Artikel>.Value = "A1201")
        ' The check allows "<= 0" because connections may also close between the two counts.
        Assert.True(ConnectionsLeftOpen(10, "GetPicture", Fields.ToArray()) <= 0)
    End Sub

    <Fact>
    Public Sub GetInvoiceReturnsTheDocument()
        ' The invoice's DocAttachmentID links it to the document row by ID.
        Sql("INSERT INTO frhkrg (faknr, debnr, DocAttachmentID) VALUES ('    1101', '  1101', 'DOC-1101')")
        Sql("INSERT INTO BacoDiscussions (ID, Filename, Document) VALUES ('DOC-1101', 'invoice1101.pdf', @p0)", New Byte() {37, 80, 68, 70})
        ' The number is posted unpadded, and Factuurnummer comes back right-aligned in 8.
        Dim Invoice = Post("GetInvoice", "InvoiceNumber", "1101").<FactuurData>.Single()
        Assert.Equal("    1101", Invoice.<Factuurnummer>.Value)
        Assert.Equal("invoice1101.pdf", Invoice.<Filenaam>.Value)
        Assert.Equal(New Byte() {37, 80, 68, 70}, Convert.FromBase64String(Invoice.<Factuur>.Value))

        Assert.Empty(Post("GetInvoice", "InvoiceNumber", "1199").<FactuurData>)
        Assert.True(ConnectionsLeftOpen(10, "GetInvoice", "InvoiceNumber", "1101") <= 0)
    End Sub

End Class
