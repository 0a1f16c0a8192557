Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFPluginNET
Imports Mellaria.SAF.ServFunctions

''' <summary>
''' Checks that DefaultPlugin lists its plug-in types, creates plug-ins by name, and gives them file
''' masks in the chosen language.
''' </summary>
Public Class PluginTests

    <Fact>
    Sub PluginTypesListsTheFourTypes()
        Dim library As ISAFPluginNET = New DefaultPlugin
        ' Each type is flattened to its class name, the class it replaces, its plug-in type, its
        ' SAF types and its descriptions in three languages, joined with "|".
        Dim listed = library.PluginTypes().Select(Function(t) String.Join("|", t.ClassName, t.ClassToReplace, t.PluginType, String.Join(",", t.SupportedSAFTypes),
            t.Description(SAFLanguageEnum.enumLanguageEnglish), t.Description(SAFLanguageEnum.enumLanguageEstonian), t.Description(SAFLanguageEnum.enumLanguageRussian)))
        ' The Russian descriptions repeat the English ones, and each import or export targets
        ' exactly one SAF type.
        Assert.Equal({
            "SAFBalanceImpExpNET.CAImport|SAFBalanceImpExp.CAImport|enumPluginImport|CDReceipts|SAF Capital Assets Balance Import (TXT, CSV)|SAF Põhivara saldo import (TXT, CSV)|SAF Capital Assets Balance Import (TXT, CSV)",
            "SAFBalanceImpExpNET.CAExport|SAFBalanceImpExp.CAExport|enumPluginExport|CPReport|SAF Capital Assets Balance Export (TXT)|SAF Põhivara saldo eksport (TXT)|SAF Capital Assets Balance Export (TXT)",
            "SAFBalanceImpExpNET.StoreImport|SAFBalanceImpExp.StoreImport|enumPluginImport|PDReceiptD|SAF Store Balance Import (TXT, CSV)|SAF Laosaldo import (TXT, CSV)|SAF Store Balance Import (TXT, CSV)",
            "SAFBalanceImpExpNET.StoreExport|SAFBalanceImpExp.StoreExport|enumPluginExport|DPInventoryB|SAF Store Balance Export (TXT)|SAF laosaldo export (TXT)|SAF Store Balance Export (TXT)"}, listed)
    End Sub

    <Fact>
    Sub CreatePluginMakesEachByNameInAnyCase()
        Dim library As ISAFPluginNET = New DefaultPlugin
        ' Names are matched case-insensitively, as "caimport" and "CAEXPORT" show.
        Assert.IsType(Of CAImport)(library.CreatePlugin("caimport"))
        Assert.IsType(Of CAExport)(library.CreatePlugin("CAEXPORT"))
        Assert.IsType(Of StoreImport)(library.CreatePlugin("StoreImport"))
        Assert.IsType(Of StoreExport)(library.CreatePlugin("storeExport"))
        ' A name that only nearly matches, such as "CAImports", gives Nothing.
        Assert.Null(library.CreatePlugin("CAImports"))
    End Sub

    <Theory>
    <InlineData(SAFLanguageEnum.enumLanguageEnglish, "Capital Assets Balance (*.txt;*.csv)|*.txt;*.csv", "Store Balance (*.txt;*.csv)|*.txt;*.csv")>
    <InlineData(SAFLanguageEnum.enumLanguageEstonian, "Põhivara saldod (*.txt;*.csv)|*.txt;*.csv", "Lao saldod (*.txt;*.csv)|*.txt;*.csv")>
    <InlineData(SAFLanguageEnum.enumLanguageNone, "Capital Assets Balance (*.txt;*.csv)|*.txt;*.csv", "Store Balance (*.txt;*.csv)|*.txt;*.csv")>
    Sub FileMasksComeInTheChosenLanguage(Language As SAFLanguageEnum, CAMask As String, StoreMask As String)
        Dim library As ISAFPluginNET = New DefaultPlugin
        Assert.Equal(CAMask, library.CreatePlugin("CAImport", Language).ImportFileMask)
        ' Export plug-ins expose their mask as the "FileMask" entry of Properties, read with
        ' ParamsValue. Import plug-ins use ImportFileMask, and both kinds share the mask text.
        Assert.Equal(CAMask, ParamsValue(library.CreatePlugin("CAExport", Language).Properties, "FileMask"))
        Assert.Equal(StoreMask, library.CreatePlugin("StoreImport", Language).ImportFileMask)
        Assert.Equal(StoreMask, ParamsValue(library.CreatePlugin("StoreExport", Language).Properties, "FileMask"))
    End Sub
End Class
