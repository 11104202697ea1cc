''' <summary>
''' Drives TelleLio's PI through TestHost, which opens each data file as a FileStream-backed
''' StreamReader and answers the plug-in's settings and exchange-rate events. The tests then check
''' the dictionary that PreProcessData returns. The two import tests read stock data from an .xlsx
''' workbook and from an XML Spreadsheet and compare the StockBC, Stocks and Transaction2 elements
''' with fixed values. The others check the exception message for a stream that is missing or not a
''' known file type, and for each host answer the import cannot go on without. Every test builds its
''' own TestHost, so a SettingsXml or Rate changed in one never reaches another.
''' </summary>
Public Class ImportTests

    ''' <summary>
    ''' Returns the Item lines of the Transaction2 element, and throws KeyNotFoundException when the
    ''' result has no Transaction2 key.
    ''' </summary>
    Private Shared Function Items(result As Dictionary(Of String, XElement)) As XElement()
        Return result("Transaction2").Element("TransactionLines").Elements("Item").ToArray()
    End Function

    <Fact>
    Public Sub ImportsTheNamedSheetOfAnXlsxFileAfterItsThreeHeaderRows()
        Dim result = New TestHost().Import(TestHost.DataFile("stock.xlsx"))

        Assert.Equal({"6001234567890", "6009876543210", "SPR3"}, result("StockBC").Elements("Row").Select(Function(r) r.Element("SBCCode").Value))
        Assert.Equal({"ABC001", "ABC002", "ABC003"}, result("StockBC").Elements("Row").Select(Function(r) r.Element("SBCStkCode").Value))
        Assert.Equal({"Widget, large, blue, boxed for the tra", "Gadget", "Sprocket"}, result("Stocks").Elements("Row").Select(Function(r) r.Element("StkDesc").Value))
        Assert.Equal("SUP01", result("Transaction2").Element("TransactionHeader").Element("THCSCode").Value)

        Dim lines = Items(result)
        Assert.Equal({"ABC001", "ABC002", "ABC003"}, lines.Select(Function(i) i.Attribute("OrigICDERefCode").Value))
        ' RowNo counts the item lines from 1, padded to four digits.
        Assert.Equal({"0001", "0002", "0003"}, lines.Select(Function(i) i.Element("RowNo").Value))
        Assert.Equal({"MAIN", "MAIN", "MAIN"}, lines.Select(Function(i) i.Element("Location").Value))
        ' Qty = units per pack x packs; Price = cost / units per pack x ratio 1.5 / rate 2.
        Assert.Equal({24D, 18D, 10D}, lines.Select(Function(i) CDec(i.Element("Qty"))))
        ' Each Price is the cost per unit times the settings' ratio, divided by TestHost's rate:
        ' 7.5 comes from 10 × 1.5 / 2.
        Assert.Equal({7.5, 3.825, 3.75}, lines.Select(Function(i) CDbl(i.Element("Price"))))
    End Sub

    <Fact>
    Public Sub ImportsTheNamedWorksheetOfAnXmlSpreadsheetAfterItsTwoHeaderRows()
        ' The first data row stands at ss:Index="3" and the barcode at Cell ss:Index="11".
        Dim result = New TestHost().Import(TestHost.DataFile("stock.xml"))

        Assert.Equal({"6005550001112", "6005550002225"}, result("StockBC").Elements("Row").Select(Function(r) r.Element("SBCCode").Value))
        Assert.Equal({"XML001", "XML002"}, result("Stocks").Elements("Row").Select(Function(r) r.Element("StkCode").Value))

        Dim lines = Items(result)
        Assert.Equal({"0001", "0002"}, lines.Select(Function(i) i.Element("RowNo").Value))
        Assert.Equal({40D, 100D}, lines.Select(Function(i) CDec(i.Element("Qty"))))
        ' As above, 1.875 is 2.5 × 1.5 / 2 and 0.06 is 0.08 × 1.5 / 2.
        Assert.Equal({1.875, 0.06}, lines.Select(Function(i) CDbl(i.Element("Price"))))
        Assert.Equal("SUP01", result("Transaction2").Element("TransactionHeader").Element("THCSCode").Value)
    End Sub

    <Fact>
    Public Sub RefusesWhatIsNotAnXlsxOrXmlFileStream()
        Dim plugin = New TestHost().Plugin
        Assert.Equal("DataStream is empty!", Assert.ThrowsAny(Of Exception)(Function() plugin.PreProcessData(Nothing, Nothing, "SUP01")).Message)

        Using reader As New StreamReader(New MemoryStream())
            ' The message names the type of a stream that is not a FileStream, and below it names
            ' the extension of a file that the plug-in does not import.
            Assert.Contains("MemoryStream", Assert.Throws(Of NotImplementedException)(Function() plugin.PreProcessData(reader, Nothing, "SUP01")).Message)
        End Using

        ' GetTempFileName creates an empty .tmp file, which Finally deletes even when the
        ' assertion fails.
        Dim other = Path.GetTempFileName()
        Try
            Assert.Contains("'.tmp'", Assert.Throws(Of NotImplementedException)(Function() New TestHost().Import(other)).Message)
        Finally
            File.Delete(other)
        End Try
    End Sub

    <Fact>
    Public Sub StopsWhenTheHostDoesNotAnswerWhatTheImportNeeds()
        Dim xlsx = TestHost.DataFile("stock.xlsx")
        ' With no stored XML, the GetValue request is answered with Nothing.
        Dim noSettings As New TestHost With {.SettingsXml = Nothing}
        Assert.Equal("Could not get Settigns for this Plugin!", Assert.ThrowsAny(Of Exception)(Function() noSettings.Import(xlsx)).Message)

        Dim noRate As New TestHost With {.Rate = Nothing}
        Assert.Equal("Did not get Exchange Rate for 'USD'", Assert.ThrowsAny(Of Exception)(Function() noRate.Import(xlsx)).Message)

        Dim noLocation As New TestHost
        ' Replace blanks the location only if data\settings.xml holds this exact element text;
        ' otherwise the import would fail with another message.
        noLocation.SettingsXml = noLocation.SettingsXml.Replace("<LocationCode>MAIN</LocationCode>", "<LocationCode />")
        Assert.Equal("Location Code is not set in the Settings for this Plugin!", Assert.ThrowsAny(Of Exception)(Function() noLocation.Import(xlsx)).Message)

        Using reader As New StreamReader(New FileStream(xlsx, FileMode.Open, FileAccess.Read))
            ' A PI with no handlers joined fails at its settings request.
            Assert.Equal("Event 'SettingsAction' is not handled!", Assert.ThrowsAny(Of Exception)(Function() New TelleLio.PI().PreProcessData(reader, Nothing, "SUP01")).Message)
        End Using
    End Sub

End Class
