' Stand-in for the host ERP program's type library (Mellaria.SAF.SAFTypeLibNET), which can't be had.
' Only the enums and interfaces that src/ uses. Where the callers use several names for one value,
' each name is declared with that value.
Namespace Mellaria.SAF.SAFTypeLibNET

    Public Enum SAFLanguageEnum
        enumLanguageNone = 0
        enumLanguageEnglish = 1
        SAFEnglish = 1
        enumLanguageEstonian = 2
        SAFEstonian = 2
        enumLanguageRussian = 3
        SAFRussian = 3
    End Enum

    Public Enum SAFPluginTypeEnum
        enumPluginImport = 1
        enumPluginExport = 2
    End Enum

    Public Enum SAFRecordSetType
        enumRSReadOnly = 1
        RECORDSET_CURSOR_STATIC = 4
        wdSkipValuesRS = 4
    End Enum

    ''' <summary>Progress notifications: the total, one step done, the end.</summary>
    Public Enum enuSAFNotifies
        NOTIFY_INIT = 1
        SAFNotify_TotalItems = 1
        varValue = 1
        enumMsgCount = 1
        NOTIFY_STEPIT = 2
        SAFNotify_ItemDone = 2
        varAddit = 2
        enumMsgState = 2
        NOTIFY_END = 3
        SAFNotify_Finished = 3
        varText = 3
        enumMsgEnd = 3
    End Enum

    ''' <summary>Message box styles, with VB's MsgBoxStyle values.</summary>
    Public Enum SAFMsgBoxStyle
        enumOKOnly = 0
        MSG_ERROR = 16
        SAFMsgBox_Error = 16
        enumExclamation = 48
    End Enum

    Public Enum LogActionEnum
        LOG_CREATE = 1
        actInsert = 1
    End Enum

    ''' <summary>With SQL_SILENT_ERROR an SQL error is swallowed; without it, it is raised.</summary>
    Public Enum SQLExecuteEnum
        SQL_SILENT_ERROR = 4
    End Enum

    ''' <summary>The host's progress and message display.</summary>
    Public Interface ISAFCallback
        Sub Notify(ID As Integer, Notify As enuSAFNotifies, Optional Text As String = "", Optional Value As Object = Nothing)
        Function MsgBox(ID As Integer, Prompt As String, Optional Buttons As SAFMsgBoxStyle = SAFMsgBoxStyle.enumOKOnly, Optional Title As String = "", Optional HelpFile As String = "", Optional Context As Integer = 0) As Integer
    End Interface

    ''' <summary>The host's connection: options, SQL and the audit log.</summary>
    Public Interface ISAFConnect
        ReadOnly Property UserID As Integer
        ReadOnly Property Parent As ISAFApplication
        Function GetOption(IDUser As Integer, Section As String, Name As String) As Object
        Function GetUserOption(IDUser As Integer, Section As String, Name As String) As Object
        Function GetAudit(IDUser As Integer, Kind As String, ObjectName As String, IDRecord As Integer, Mask As Integer) As Integer
        Sub WriteLog(Action As LogActionEnum, ObjectName As String, IDRecord As Integer, Text As String, Optional Details As String = "", Optional Flags As Integer = 0)
        Function ExecuteSQL(SQL As String, Optional Mode As SQLExecuteEnum = 0) As Integer
    End Interface

    ''' <summary>The host application object behind ISAFConnect.Parent.</summary>
    Public Interface ISAFApplication
        Function InitObject(Source As String, Optional Fields As String = "", Optional Filter As String = "", Optional OrderBy As String = "", Optional RSType As SAFRecordSetType = SAFRecordSetType.RECORDSET_CURSOR_STATIC) As ISAFObject
        Function Translate(Key As String) As String
        Function newISAFParams() As SAFParamsTypeLib.ISAFParams
    End Interface

    ''' <summary>A record set: rows of a query or a table.</summary>
    Public Interface ISAFObject
        Property Field(Name As String) As Object
        Sub let_Field(Name As String, Value As Object)
        ReadOnly Property Fields As ISAFFields
        ReadOnly Property EOF As Boolean
        ReadOnly Property Count As Integer
        ReadOnly Property IsValid As Boolean
        Property Filter As String
        ReadOnly Property SAFConnect As ISAFConnect
        Sub AddNew()
        Sub Update()
        Sub NextRec()
        Function Execute(Method As String, Optional Params As SAFParamsTypeLib.ISAFParams = Nothing, Optional Flags As Integer = 0) As Object
    End Interface

    Public Interface ISAFFields
        Inherits IEnumerable
        Function Exists(Name As String) As Boolean
    End Interface

    Public Interface ISAFField
        ReadOnly Property Name As String
    End Interface

End Namespace
