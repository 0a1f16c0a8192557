''' <summary>
''' Tests of the CAExport and StoreExport plug-ins, each run on a fresh TestHost whose SQLite tables
''' are filled by plain SQL. CAHost and StoreHost each build two documents of one row. The second
''' row always lacks its linked records and has a double quote in its code, so every test sees both
''' filled and empty fields and the quote doubling. The tests check the exported lines (a header,
''' then one line per row), the messages shown, and which selection forms pick which documents. They
''' also check the error paths, and round trips in which a second host imports the out.txt file that
''' the first host's export wrote into its folder.
''' </summary>
Public Class ExportTests

    ''' <summary>
    ''' Thirty-three quoted names joined by ";". The last name, CRCapitalAssets.U_Location, matches
    ''' the column that CAHost adds to CRCapitalAssets with ALTER TABLE.
    ''' </summary>
    Private Const CAHeader As String = """DepreciationRate"";""ChargeTo"";""DocDate"";""Quantity"";""BasicCost"";""Amount"";""CRCapitalAssets"";""CRCapitalAssets_Name"";""Description"";""AssetsAccount"";""AmortAccount"";""RealExpenseAccount"";""ExpenseAccount"";""BRAccount"";""GRArticle"";""GRCompany"";""GRProject"";""GRDepartment"";""EREmployee"";""DRStore"";""GRUnit"";""GRTax"";""GARegister1"";""GARegister2"";""GARegister3"";""GARegister4"";""GARegister5"";""GBRegister1"";""GBRegister2"";""GBRegister3"";""GBRegister4"";""GBRegister5"";""CRCapitalAssets.U_Location"""
    ''' <summary>
    ''' The Quantity column is filled from DPInventoryBRow.TotalQuantity: StoreHost's TotalQuantity
    ''' 2.5 is written as 2.5000000000.
    ''' </summary>
    Private Const StoreHeader As String = """Quantity"";""AmountBase"";""AmountRef"";""GRArticle"";""GRUnit"";""StoreAccount"";""RealAccount"";""RealExpenseAccount"";""ExpenseAccount"";""DRStore"""

    ''' <summary>Two depreciation reports of one row each; the second row's registers are missing and its asset code holds a quote.</summary>
    Private Shared Function CAHost() As TestHost
        ' Worked row 1: DepreciationRate 12.5 becomes 12.50, Quantity 1.5 becomes 1.5000000000,
        ' and BasicCost 2000 becomes 2000.00. Its accounts 1200 and 1290 come through the asset's
        ' IDAssetsAccount and IDAmortAccount, and G1 comes through CADocRow.IDReceiverGARegister1.
        ' Row 2's NULL ChargeTo is written as an empty unquoted field (";;"), while its missing
        ' text fields are written as "".
        CAHost = New TestHost
        CAHost.Sql("ALTER TABLE CRCapitalAssets ADD COLUMN U_Location TEXT",
            "INSERT INTO BRAccount (Code, Name) VALUES ('1200', 'Assets'), ('1290', 'Amortisation')",
            "INSERT INTO GRUnit (Code, Name) VALUES ('pcs', 'Pieces')",
            "INSERT INTO GRProject (Code, Name) VALUES ('P""1', 'Project')",
            "INSERT INTO GARegister1 (Code, Name) VALUES ('G1', 'Group')",
            "INSERT INTO CRCapitalAssets (Code, Name, Description, IDAssetsAccount, IDAmortAccount, IDGRUnit, U_Location) VALUES ('CA1', 'Lathe', 'Big lathe', 1, 2, 1, 'Hall A'), ('CA""2', 'Drill', NULL, NULL, NULL, NULL, NULL)",
            "INSERT INTO CADocRow (IDGRUnit, IDReceiverGARegister1) VALUES (1, 1), (NULL, NULL)",
            "INSERT INTO CPReport (ID) VALUES (1), (2)",
            "INSERT INTO CPReportRow (IDCPReport, IDCADocRow, IDCRCapitalAssets, IDBRAccount, IDGRCompany, IDGRProject, DepreciationRate, ChargeTo, DocDate, Quantity, BasicCost, Amount) VALUES (1, 1, 1, 1, 1, 1, 12.5, '2026-11-30', '2026-12-16', 1.5, 2000, 1000.5), (2, 2, 2, NULL, NULL, NULL, 0, NULL, '2026-12-01', 2, 10, 10)")
    End Function

    ''' <summary>Two inventories of one row each; the second article has no unit or accounts and a quote in its code.</summary>
    Private Shared Function StoreHost() As TestHost
        ' Article A"2 has no unit or accounts, so those fields come out as "". Its store S2 still
        ' appears, because the store is linked from the inventory row, not from the article.
        StoreHost = New TestHost
        StoreHost.Sql("INSERT INTO GRUnit (Code, Name) VALUES ('pcs', 'Pieces')",
            "INSERT INTO BRAccount (Code, Name) VALUES ('2100', 'Stock'), ('3100', 'Sales')",
            "INSERT INTO GRArticle (Code, Name, IDGRUnit, IDStoreAccount, IDRealAccount) VALUES ('A1', 'Bolt', 1, 1, 2), ('A""2', 'Nut', NULL, NULL, NULL)",
            "INSERT INTO DRStore (Code, Name) VALUES ('MAIN', 'Main'), ('S2', 'Second')",
            "INSERT INTO DPInventoryB (ID) VALUES (1), (2)",
            "INSERT INTO DPInventoryBRow (IDDPInventoryB, IDGRArticle, IDDRStore, TotalQuantity, AmountBase, AmountRef) VALUES (1, 1, 1, 2.5, 10, 11), (2, 2, 2, 1, 3, 3)")
    End Function

    <Fact>
    Sub CAExportWritesTheReportRows()
        Dim host = CAHost()
        Assert.Equal({CAHeader,
            "12.50;30.11.26;16.12.26;1.5000000000;2000.00;1000.50;""CA1"";""Lathe"";""Big lathe"";""1200"";""1290"";"""";"""";""1200"";"""";""OWN"";""P""""1"";"""";"""";"""";""pcs"";"""";""G1"";"""";"""";"""";"""";"""";"""";"""";"""";"""";""Hall A""",
            "0.00;;01.12.26;2.0000000000;10.00;10.00;""CA""""2"";""Drill"";"""";"""";"""";"""";"""";"""";"""";"""";"""";"""";"""";"""";"""";"""";"""";"""";"""";"""";"""";"""";"""";"""";"""";"""";"""""},
            host.Export("CAExport", New Integer() {1, 2}))
        ' One export of two documents gives exactly one message.
        Assert.Equal({"Document exported successfully"}, host.Messages)
    End Sub

    <Fact>
    Sub StoreExportWritesTheInventoryRows()
        Dim host = StoreHost()
        Assert.Equal({StoreHeader,
            "2.5000000000;10.00;11.00;""A1"";""pcs"";""2100"";""3100"";"""";"""";""MAIN""",
            "1.0000000000;3.00;3.00;""A""""2"";"""";"""";"""";"""";"""";""S2"""},
            host.Export("StoreExport", New Integer() {1, 2}))
        Assert.Equal({"Document exported successfully"}, host.Messages)
    End Sub

    <Theory>
    <InlineData("CAExport", """CA""""2""")>
    <InlineData("StoreExport", """A""""2""")>
    Sub SelectionsGiveTheirRows(Name As String, SecondCode As String)
        Dim host = If(Name = "CAExport", CAHost(), StoreHost())
        ' A single Integer, an array holding one ID, and the filter text "ID>1" each pick only
        ' document 2. Each gives the header plus one line, in which the code appears with its
        ' quote doubled between ";" separators.
        For Each selection In {2, New Integer() {2}, CObj("ID>1")}
            Dim lines = host.Export(Name, selection)
            Assert.Equal(2, lines.Length)
            Assert.Contains(";" & SecondCode & ";", lines(1))
        Next
        ' The same host can be exported again: asking for both IDs gives the header plus two
        ' lines.
        Assert.Equal(3, host.Export(Name, New Integer() {1, 2}).Length)
        ' Every item of a filtered object: the items that its filter keeps.
        Dim filtered = host.Export(Name, New Integer() {2}, "ID>1")
        Assert.Equal(2, filtered.Length)
        Assert.Contains(";" & SecondCode & ";", filtered(1))
    End Sub

    <Theory>
    <InlineData("CAExport")>
    <InlineData("StoreExport")>
    Sub ExportWithoutSelectionOrRowsSaysSo(Name As String)
        Dim host As New TestHost
        ' The host has one document of each type but no rows, so both plug-ins find a document but
        ' nothing under it.
        host.Sql("INSERT INTO CPReport (ID) VALUES (1)", "INSERT INTO DPInventoryB (ID) VALUES (1)")
        ' With no selection, Export gives Nothing. The .err file beside out.txt holds the error
        ' text, and the last message is that same text, trimmed.
        Assert.Null(host.Export(Name, Nothing))
        Assert.Contains("Document export error: ", host.ErrText(Path.Combine(host.Folder, "out.txt")))
        Assert.Equal("Document export error:", host.Messages.Last().Trim())
        ' A file in a folder that is not there: its .err file can't be written either.
        host.Plugin(Name).ExportData(host.Connect.InitObject("CPReport"), 1, Path.Combine(host.Folder, "missing", "out.txt"))
        Assert.Contains("missing", host.Messages.Last())

        ' Selecting document 1 gives an empty array rather than Nothing. The message then joins
        ' two lines with vbCrLf, and it is the same for both plug-ins.
        Assert.Equal(New String() {}, host.Export(Name, 1))
        Assert.Equal("Nothing to export!" & vbCrLf & "Article or department missing.", host.Messages.Last())
    End Sub

    <Fact>
    Sub WhatCAExportWritesCAImportReads()
        Dim source = CAHost()
        Dim target As New TestHost
        ' The target gets the same U_Location column as the source, so that the query below can
        ' read the imported location back.
        target.Sql("ALTER TABLE CRCapitalAssets ADD COLUMN U_Location TEXT")
        source.Export("CAExport", New Integer() {1, 2})
        ' Import gives an empty string when it succeeds.
        Assert.Equal("", target.Import("CAImport", Path.Combine(source.Folder, "out.txt")))
        ' Codes are read back through joins on the target's own IDs, so the check is on the link
        ' by code, not on equal IDs. The quote doubled in the file comes back as a single quote.
        Assert.Equal({"CA1|Lathe|Big lathe|1200|1290|pcs|Hall A", "CA""2|Drill|||||"},
            target.Rows("SELECT C.Code, C.Name, Description, A.Code AS A, M.Code AS M, U.Code AS U, U_Location FROM CRCapitalAssets C LEFT JOIN BRAccount A ON A.ID=C.IDAssetsAccount LEFT JOIN BRAccount M ON M.ID=C.IDAmortAccount LEFT JOIN GRUnit U ON U.ID=C.IDGRUnit"))
        ' The file's 1.5000000000 and 2000.00 read back as 1.5 and 2000. Row 2's empty ChargeTo
        ' and missing project and register come back as NULL, which appear as empty parts between
        ' the "|" separators.
        Assert.Equal({"2026-11-30|2026-12-16|1.5|2000|1000.5|12.5|P""1|G1", "|2026-12-01|2|10|10|0||"},
            target.Rows("SELECT date(ChargeTo), date(DocDate), Quantity, BasicCost, Amount, DepreciationRate, P.Code AS P, G.Code AS G FROM CADocRow R LEFT JOIN GRProject P ON P.ID=R.IDReceiverProject LEFT JOIN GARegister1 G ON G.ID=R.IDReceiverGARegister1"))
    End Sub

    <Fact>
    Sub WhatStoreExportWritesStoreImportReads()
        Dim source = StoreHost()
        Dim target As New TestHost
        source.Export("StoreExport", New Integer() {1, 2})
        Assert.Equal("", target.Import("StoreImport", Path.Combine(source.Folder, "out.txt")))
        ' The inner join on DRStore needs every imported DDStoreDRow to have IDReceiverStore set.
        ' The unit and accounts are read from the imported article, not from the row.
        Assert.Equal({"A1|pcs|2100|3100|2.5|10|11|MAIN", "A""2||||1|3|3|S2"},
            target.Rows("SELECT A.Code, U.Code AS U, S.Code AS S, R.Code AS R, Quantity, AmountBase, AmountRef, D.Code AS D FROM DDStoreDRow W JOIN GRArticle A ON A.ID=W.IDGRArticle LEFT JOIN GRUnit U ON U.ID=A.IDGRUnit LEFT JOIN BRAccount S ON S.ID=A.IDStoreAccount LEFT JOIN BRAccount R ON R.ID=A.IDRealAccount JOIN DRStore D ON D.ID=W.IDReceiverStore"))
    End Sub
End Class
