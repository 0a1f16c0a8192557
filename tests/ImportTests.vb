Imports Mellaria.SAF.SAFTypeLibNET

''' <summary>
''' Each test opens a fresh TestHost database, writes a semicolon-separated file whose first row
''' names the fields, and runs one import plug-in. It then checks the table rows, the messages sent
''' to the callback's MsgBox, and the text of the .err file next to the input.
''' </summary>
Public Class ImportTests

    <Fact>
    Sub CAImportMakesTheDocumentRowsRegistersAndAssetCards()
        Dim host As New TestHost
        host.Sql("ALTER TABLE CRCapitalAssets ADD COLUMN U_Location TEXT", "INSERT INTO GRUnit (Code, Name) VALUES ('pcs', 'Pieces')")
        ' Row one mixes several formats. Doubled quotes become one quote, and semicolons inside
        ' quotes stay in the value, as in "D;1". The number 1,5 is read as 1.5, and 1 000,50 as
        ' 1000.5. The date 16.12.26 becomes 2026-12-16. The blank line adds no row. The last row's
        ' code is CA"2 and its other fields are empty.
        Dim errText = host.Import("CAImport", {
            """CRCapitalAssets"";""CRCapitalAssets_Name"";""Description"";""AssetsAccount"";""GRUnit"";""GRDepartment"";""GRDepartment_Name"";""Quantity"";""Amount"";""DocDate"";""CRCapitalAssets.U_Location"";""DepreciatedCost""",
            """CA1"";""Lathe"";""Big """"red"""" lathe"";""1200"";""pcs"";""D;1"";""Dept; one"";1,5;1 000,50;16.12.26;""Hall A"";900",
            "",
            """CA""""2"";"""";"""";"""";"""";"""";"""";2;10;;"""";10"})
        Assert.Equal("", errText)
        Assert.Equal({"Document imported successfully"}, host.Messages)
        ' The file makes one receipt. Its partner name and address come from the company that the
        ' Owner setting points to.
        Assert.Equal({"1|Own Co|Main St 1|1|1"}, host.Rows("SELECT ID, PartnerName, CompanyAddr, IDPartner, IDGRCompany FROM CDReceipts"))
        ' The second row has no unit, asset account or department, so those IDs stay NULL.
        ' BaseQuantity repeats Quantity in both rows.
        Assert.Equal({"1|CDReceipts|1|1|1|2026-12-16|1.5|1.5|1000.5|900", "1|CDReceipts|2||||2|2|10|10"},
                     host.Rows("SELECT IDCADocument, DocName, IDCRCapitalAssets, IDGRUnit, IDReceiverDepartment, date(DocDate), Quantity, BaseQuantity, Amount, DepreciatedCost FROM CADocRow"))
        ' An empty name takes the asset code, so CA"2 is stored as both Code and Name.
        Assert.Equal({"CA1|Lathe|Big ""red"" lathe|1|1|Hall A", "CA""2|CA""2||||"}, host.Rows("SELECT Code, Name, Description, IDAssetsAccount, IDGRUnit, U_Location FROM CRCapitalAssets"))
        Assert.Equal({"1|pcs|Pieces"}, host.Rows("SELECT * FROM GRUnit"))
        Assert.Equal({"D;1|Dept; one"}, host.Rows("SELECT Code, Name FROM GRDepartment"))
        Assert.Equal({"1200|A"}, host.Rows("SELECT Code, Type FROM BRAccount"))
        ' The second log entry's Text names the source as a balance export file.
        Assert.Equal({"AfterUpdate|CDReceipts|1|", "1|CDReceipts|1|CDReceipts created from: Balance export file"}, host.Rows("SELECT Action, ObjectName, IDRecord, Text FROM SAFLog"))
    End Sub

    <Fact>
    Sub StoreImportMakesTheDocumentRowsArticlesAndReservations()
        Dim host As New TestHost
        host.Sql("INSERT INTO DRStore (Code, Name) VALUES ('MAIN', 'Main store')")
        Dim rows = {
            """GRArticle"";""GRArticle_Name"";""QuantityType"";""DRStore"";""Quantity"";""AmountBase"";""AmountRef"";""GRUnit"";""StoreAccount"";""RealAccount"";""DRStockReserve""",
            """A1"";""Bolt; M8"";""S"";""MAIN"";2,5;10.00;11;""pcs"";""2100"";""3100"";""SN-1""",
            """A2"";"""";"""";""NEW"";1;3;3;"""";"""";"""";"""""}
        Assert.Equal("", host.Import("StoreImport", rows, "in.csv"))
        Assert.Equal({"Document imported successfully"}, host.Messages)
        Assert.Equal({"1|Own Co|1"}, host.Rows("SELECT ID, PartnerName, IDGRCompany FROM PDReceiptD"))
        ' A2 has an empty name, so it takes its code as its name. Its empty QuantityType is stored
        ' as B, and its unit and accounts stay NULL.
        Assert.Equal({"A1|Bolt; M8|S|pcs|2100|3100", "A2|A2|B|||"},
                     host.Rows("SELECT A.Code, A.Name, QuantityType, U.Code AS U, S.Code AS S, R.Code AS R FROM GRArticle A LEFT JOIN GRUnit U ON U.ID=A.IDGRUnit LEFT JOIN BRAccount S ON S.ID=A.IDStoreAccount LEFT JOIN BRAccount R ON R.ID=A.IDRealAccount"))
        Assert.Equal({"MAIN", "NEW"}, host.Rows("SELECT Code FROM DRStore"))
        ' SortNo follows file order. Amount equals AmountBase (10 and 3). IDReceiverStore is 1 for
        ' MAIN and 2 for NEW.
        Assert.Equal({"1|1|Bolt; M8|1|1|2.5|2.5|10|10|11|1", "1|2|A2||2|1|1|3|3|3|2"},
                     host.Rows("SELECT IDGDocument, IDGRArticle, Name, IDGRUnit, SortNo, Quantity, BaseQuantity, Amount, AmountBase, AmountRef, IDReceiverStore FROM DDStoreDRow"))
        ' Only the row with a serial number gets a reservation, and it carries that row's quantity
        ' of 2.5.
        Assert.Equal({"1|1|1|SN-1|2.5"}, host.Rows("SELECT IDDDStoreDRow, IDGRArticle, IDDRStore, SerialNo, Quantity FROM DRStockReserve"))
        Assert.Equal({"1|1|2.5"}, host.Rows("SELECT IDDDStoreDRow, IDDRStockReserve, Quantity FROM DRStockReserveRel"))
        Assert.Equal({"AfterUpdate|PDReceiptD|1", "1|PDReceiptD|1"}, host.Rows("SELECT Action, ObjectName, IDRecord FROM SAFLog"))

        ' A second import of the same serial number links its row to the reservation that exists.
        host.Import("StoreImport", rows.Take(2).ToArray(), "in.csv")
        Assert.Equal({"1"}, host.Rows("SELECT COUNT(*) FROM DRStockReserve"))
        ' The header-plus-A1 import adds document row 3. It links to the existing reservation 1
        ' rather than creating a new one.
        Assert.Equal({"1|1", "3|1"}, host.Rows("SELECT IDDDStoreDRow, IDDRStockReserve FROM DRStockReserveRel"))
    End Sub

    ''' <summary>
    ''' One header holding both article, store and asset fields serves both plug-ins.
    ''' </summary>
    <Theory>
    <InlineData("CAImport")>
    <InlineData("StoreImport")>
    Sub ImportFailuresGoToTheErrFileAndTheMessage(Name As String)
        Dim host As New TestHost
        Dim header = """GRArticle"";""DRStore"";""CRCapitalAssets"";""Quantity"""

        ' With an .xls name the file fails to open. The error is written to the .err file and
        ' shown, and no document header is made.
        Assert.Contains("Error on opening import file!", host.Import(Name, {header}, "in.xls"))
        Assert.Equal("Error on opening import file!", host.Messages.Last().Trim())
        Assert.Equal(New String() {}, host.Rows("SELECT ID FROM CDReceipts UNION SELECT ID FROM PDReceiptD"))

        ' A file in a folder that is not there: its .err file can't be written either.
        host.Import(Name, Path.Combine(host.Folder, "missing", "in.txt"))
        Assert.StartsWith("Error on opening import file!", host.Messages.Last())
        Assert.Contains("missing", host.Messages.Last())

        ' A row that the database refuses is reported; the next, with empty fields past the header, is imported.
        host.Sql("CREATE TRIGGER A BEFORE INSERT ON CADocRow WHEN NEW.Quantity < 0 BEGIN SELECT RAISE(ABORT, 'below zero'); END",
                 "CREATE TRIGGER B BEFORE INSERT ON DDStoreDRow WHEN NEW.Quantity < 0 BEGIN SELECT RAISE(ABORT, 'below zero'); END")
        ' The trigger aborts the row with Quantity -1. The next row, with Quantity 2 and two extra
        ' empty fields, is still imported.
        Dim errText = host.Import(Name, {header, """A1"";""S1"";""CA1"";-1", """A2"";""S2"";""CA2"";2;;"})
        Assert.Contains("Error on inserting record!", errText)
        Assert.StartsWith("Error on inserting record!", host.Messages.Last())
        Assert.Equal({"2"}, host.Rows("SELECT Quantity FROM CADocRow UNION SELECT Quantity FROM DDStoreDRow"))
        ' A failed row leaves no SAFLog entry at all.
        Assert.Equal(New String() {}, host.Rows("SELECT ID FROM SAFLog"))

        host.Sql("DELETE FROM SAFSettings WHERE Section='Owner'")
        ' Without the Owner setting, the import stops with OwnerErr_MustBeAssign.
        Assert.Contains("OwnerErr_MustBeAssign", host.Import(Name, {header, """A1"";""S1"";""CA1"";1"}, "owner.txt"))
        Assert.Equal("OwnerErr_MustBeAssign", host.Messages.Last().Trim())
    End Sub

    <Fact>
    Sub CAImportNeedsDocumentTypeAndSeries()
        Dim host As New TestHost
        host.Sql("DELETE FROM SAFSettings WHERE Name='GRDocSeries'")
        ' With only the series setting gone, the series error is reported.
        Assert.Contains("CDReceipts - Err_DocSeriesMissing", host.Import("CAImport", {"""CRCapitalAssets""", """CA1"""}))
        host.Sql("DELETE FROM SAFSettings WHERE Name='GRDocType'")
        ' With both settings gone, the type error is reported instead. A separate file name gives
        ' this run its own .err file.
        Assert.Contains("CDReceipts - Err_DocTypeMissing", host.Import("CAImport", {"""CRCapitalAssets""", """CA1"""}, "type.csv"))
        Assert.Equal(New String() {}, host.Rows("SELECT ID FROM CDReceipts"))
    End Sub

    <Fact>
    Sub CAImportReportsARegisterThatCanNotBeAddedAndGoesOn()
        Dim host As New TestHost
        host.Sql("DROP TABLE GRTax")
        Dim errText = host.Import("CAImport", {"""CRCapitalAssets"";""GRTax""", """CA1"";""VAT""", """CA2"";"""""})
        ' Dropping GRTax makes adding the tax "VAT" fail. The message holds two spaces after
        ' "add".
        Assert.Contains("Can not add  GRTax: VAT", errText)
        Assert.Equal("Can not add  GRTax: VAT", host.Messages.Last().Trim())
        ' The CA1 row is dropped, but CA2's row is still made and points to asset 2.
        Assert.Equal({"2"}, host.Rows("SELECT IDCRCapitalAssets FROM CADocRow"))
        Assert.Equal(New String() {}, host.Rows("SELECT ID FROM SAFLog"))
    End Sub

    <Fact>
    Sub ImportMessagesComeInTheChosenLanguage()
        Dim host As New TestHost
        host.Import("StoreImport", {"""GRArticle"";""DRStore""", """A1"";""S1"""}, Language:=SAFLanguageEnum.enumLanguageEstonian)
        ' The Estonian language choice changes the success message.
        Assert.Equal({"Dokumendi import õnnestus"}, host.Messages)
    End Sub
End Class
