' Acts as the plugin's entry point to the host: it describes four import and export types and
' builds the matching object on request. Construction loads the UI strings. CreatePlugin then sets
' the shared language global before it creates CAImport, CAExport, StoreImport or StoreExport, so
' the new object reads its strings in that language. PluginTypes returns the metadata the host can
' show and match against: class names, the class each one replaces, the import or export kind, the
' SAF record type it handles and a description per language. Option Compare Text makes the string
' matches in this file case-insensitive.
Option Compare Text

Imports Mellaria.SAF.ServFunctions
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.SAFPluginNET
Public Class DefaultPlugin
    Implements ISAFPluginNET

    ''' <summary>
    ''' Loads the UI string tables on each construction, before CreatePlugin sets the language those
    ''' strings are read in.
    ''' </summary>
    Private Sub Class_Initialize()
        UIStrings.LoadSAFStrings()
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize()
    End Sub

    Private Function CreatePlugin(Name As String, Optional Language As SAFTypeLibNET.SAFLanguageEnum = SAFTypeLibNET.SAFLanguageEnum.enumLanguageEnglish) As ISAFImportExportNET Implements ISAFPluginNET.CreatePlugin
        ' enumLanguageNone falls back to English, and any other value, including the optional
        ' English default, is stored as given. The language lives in UIStrings as a global, so it
        ' holds for every plugin object created afterwards, not only the one returned here.
        If Language = SAFTypeLibNET.SAFLanguageEnum.enumLanguageNone Then
            UIStrings.gSAFLanguage = SAFTypeLibNET.SAFLanguageEnum.enumLanguageEnglish
        Else
            UIStrings.gSAFLanguage = Language
        End If
        ' Under Option Compare Text the name matches case-insensitively, so "storeexport" also
        ' returns a StoreExport. A name that matches no case falls through and returns Nothing.
        Select Case Name
            Case "CAImport"
                Return New CAImport
            Case "CAExport"
                Return New CAExport
            Case "StoreImport"
                Return New StoreImport
            Case "StoreExport"
                Return New StoreExport
        End Select
        Return Nothing
    End Function

    Private Function PluginTypes() As System.Collections.Generic.HashSet(Of IPluginTypeInfoNET) Implements ISAFPluginNET.PluginTypes
        ' A new set with new entries is built on each call, so changes a caller makes to one
        ' result do not carry into the next call.
        Dim aPluginTypes As New HashSet(Of IPluginTypeInfoNET)
        Dim aPluginType As IPluginTypeInfoNET

        '' ------------------------------- SAFBalanceImpExp.CAImport
        aPluginType = New PluginTypeInfoNET
        With aPluginType
            ' The part of ClassName after its last dot is the Name that CreatePlugin accepts for
            ' the same object. ClassToReplace differs only in lacking the NET suffix on the
            ' namespace.
            .ClassName = "SAFBalanceImpExpNET.CAImport"
            .ClassToReplace = "SAFBalanceImpExp.CAImport"
            .PluginType = SAFTypeLibNET.SAFPluginTypeEnum.enumPluginImport
            ' SupportedSAFTypes names the SAF record type the plugin serves, and each entry in
            ' this method lists exactly one.
            .SupportedSAFTypes = New HashSet(Of String)
            .SupportedSAFTypes.Add("CDReceipts")
            '' ------------------------------- Description
            .Description = New Dictionary(Of SAFTypeLibNET.SAFLanguageEnum, String)
            ' Descriptions are keyed by language, and the Russian entry repeats the English text.
            .Description.Add(SAFTypeLibNET.SAFLanguageEnum.enumLanguageEnglish, "SAF Capital Assets Balance Import (TXT, CSV)")
            .Description.Add(SAFTypeLibNET.SAFLanguageEnum.enumLanguageEstonian, "SAF Põhivara saldo import (TXT, CSV)")
            .Description.Add(SAFTypeLibNET.SAFLanguageEnum.enumLanguageRussian, "SAF Capital Assets Balance Import (TXT, CSV)")
            '' -------------------------------
        End With
        aPluginTypes.Add(aPluginType)

        ' ------------------------------- SAFBalanceImpExp.CAExport
        aPluginType = New PluginTypeInfoNET
        With aPluginType
            .ClassName = "SAFBalanceImpExpNET.CAExport"
            .ClassToReplace = "SAFBalanceImpExp.CAExport"
            .PluginType = SAFTypeLibNET.SAFPluginTypeEnum.enumPluginExport
            .SupportedSAFTypes = New HashSet(Of String)
            .SupportedSAFTypes.Add("CPReport")
            '' ------------------------------- Description
            .Description = New Dictionary(Of SAFTypeLibNET.SAFLanguageEnum, String)
            .Description.Add(SAFTypeLibNET.SAFLanguageEnum.enumLanguageEnglish, "SAF Capital Assets Balance Export (TXT)")
            .Description.Add(SAFTypeLibNET.SAFLanguageEnum.enumLanguageEstonian, "SAF Põhivara saldo eksport (TXT)")
            .Description.Add(SAFTypeLibNET.SAFLanguageEnum.enumLanguageRussian, "SAF Capital Assets Balance Export (TXT)")
            '' -------------------------------
        End With
        aPluginTypes.Add(aPluginType)

        ' ------------------------------- SAFBalanceImpExp.StoreImport
        aPluginType = New PluginTypeInfoNET
        With aPluginType
            .ClassName = "SAFBalanceImpExpNET.StoreImport"
            .ClassToReplace = "SAFBalanceImpExp.StoreImport"
            ' StoreImport and StoreExport serve different record types: PDReceiptD for import and
            ' DPInventoryB for export, the inventory table whose rows StoreExport reads.
            .PluginType = SAFTypeLibNET.SAFPluginTypeEnum.enumPluginImport
            .SupportedSAFTypes = New HashSet(Of String)
            .SupportedSAFTypes.Add("PDReceiptD")
            '' ------------------------------- Description
            .Description = New Dictionary(Of SAFTypeLibNET.SAFLanguageEnum, String)
            .Description.Add(SAFTypeLibNET.SAFLanguageEnum.enumLanguageEnglish, "SAF Store Balance Import (TXT, CSV)")
            .Description.Add(SAFTypeLibNET.SAFLanguageEnum.enumLanguageEstonian, "SAF Laosaldo import (TXT, CSV)")
            .Description.Add(SAFTypeLibNET.SAFLanguageEnum.enumLanguageRussian, "SAF Store Balance Import (TXT, CSV)")
            '' -------------------------------
        End With
        aPluginTypes.Add(aPluginType)

        ' ------------------------------- SAFBalanceImpExp.StoreExport
        aPluginType = New PluginTypeInfoNET
        With aPluginType
            .ClassName = "SAFBalanceImpExpNET.StoreExport"
            .ClassToReplace = "SAFBalanceImpExp.StoreExport"
            .PluginType = SAFTypeLibNET.SAFPluginTypeEnum.enumPluginExport
            .SupportedSAFTypes = New HashSet(Of String)
            .SupportedSAFTypes.Add("DPInventoryB")
            '' ------------------------------- Description
            .Description = New Dictionary(Of SAFTypeLibNET.SAFLanguageEnum, String)
            .Description.Add(SAFTypeLibNET.SAFLanguageEnum.enumLanguageEnglish, "SAF Store Balance Export (TXT)")
            .Description.Add(SAFTypeLibNET.SAFLanguageEnum.enumLanguageEstonian, "SAF laosaldo export (TXT)")
            .Description.Add(SAFTypeLibNET.SAFLanguageEnum.enumLanguageRussian, "SAF Store Balance Export (TXT)")
            '' -------------------------------
        End With
        aPluginTypes.Add(aPluginType)


        Return aPluginTypes
    End Function
End Class
