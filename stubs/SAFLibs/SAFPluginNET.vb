' Stand-in for the host ERP program's plug-in interfaces (Mellaria.SAF.SAFPluginNET), which can't
' be had: what a plug-in library offers and how the host runs its plug-ins.
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib

Namespace Mellaria.SAF.SAFPluginNET

    ''' <summary>The entry point that the host loads: a registry and a factory of plug-ins.</summary>
    Public Interface ISAFPluginNET
        Function CreatePlugin(Name As String, Optional Language As SAFLanguageEnum = SAFLanguageEnum.enumLanguageEnglish) As ISAFImportExportNET
        Function PluginTypes() As HashSet(Of IPluginTypeInfoNET)
    End Interface

    Public Interface ISAFImportExportNET
        WriteOnly Property Callback As ISAFCallback
        ReadOnly Property ImportFileMask As String
        Property Properties As ISAFParams
        Property IsNETPlugin As Boolean
        Property Mode As String
        Function ImportData(SAFConnect As ISAFConnect, FileName As String) As Object
        Function ExportData(SAFObject As ISAFObject, Selection As Object, FileName As String) As Object
        Function SetOptions(SAFObject As ISAFObject, Selection As Object) As Boolean
    End Interface

    Public Interface IPluginTypeInfoNET
        Property ClassName As String
        Property ClassToReplace As String
        Property PluginType As SAFPluginTypeEnum
        Property SupportedSAFTypes As HashSet(Of String)
        Property Description As Dictionary(Of SAFLanguageEnum, String)
    End Interface

    Public Class PluginTypeInfoNET
        Implements IPluginTypeInfoNET
        Public Property ClassName As String Implements IPluginTypeInfoNET.ClassName
        Public Property ClassToReplace As String Implements IPluginTypeInfoNET.ClassToReplace
        Public Property PluginType As SAFPluginTypeEnum Implements IPluginTypeInfoNET.PluginType
        Public Property SupportedSAFTypes As HashSet(Of String) Implements IPluginTypeInfoNET.SupportedSAFTypes
        Public Property Description As Dictionary(Of SAFLanguageEnum, String) Implements IPluginTypeInfoNET.Description
    End Class

End Namespace
