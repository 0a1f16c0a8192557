Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFPluginNET

' The message language is global to the plug-in library, so tests that create plug-ins run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A new database in a folder of its own, opened by the stand-in host, with the owner company and
''' the settings rows; runs plug-ins as the host does and keeps the messages that they show.
''' </summary>
Public Class TestHost
    Implements ISAFCallback

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
    Public ReadOnly Connect As SAFHost.SAFConnect
    Public ReadOnly Messages As New List(Of String)

    Public Sub New()
        Directory.CreateDirectory(Folder)
        Connect = New SAFHost.SAFConnect(Path.Combine(Folder, "test.db"))
        Sql("INSERT INTO GRCompany (Code, Name, LocationAddr) VALUES ('OWN', 'Own Co', 'Main St 1')",
            "INSERT INTO SAFSettings VALUES (0, 'Owner', 'GRCompany', '1'), (1, 'CDReceipts', 'GRDocType', '3'), (1, 'CDReceipts', 'GRDocSeries', '4'), (0, 'Document', 'CDReceipts', '8'), (0, 'Document', 'PDReceiptD', '8')")
    End Sub

    Public Sub Sql(ParamArray Statements() As String)
        For Each s In Statements
            Connect.ExecuteSQL(s)
        Next
    End Sub

    ''' <summary>Each row of the query as its values joined with "|", a NULL as "".</summary>
    Public Function Rows(Query As String) As String()
        Dim result As New List(Of String)
        Dim o = Connect.InitObject(Query)
        Dim names = o.Fields.Cast(Of ISAFField).Select(Function(f) f.Name).ToArray()
        Do While Not o.EOF
            result.Add(String.Join("|", names.Select(Function(n) CStr(o.Field(n)))))
            o.NextRec()
        Loop
        Return result.ToArray()
    End Function

    Public Function Plugin(Name As String, Optional Language As SAFLanguageEnum = SAFLanguageEnum.enumLanguageEnglish) As ISAFImportExportNET
        Plugin = CType(New DefaultPlugin, ISAFPluginNET).CreatePlugin(Name, Language)
        Plugin.Callback = Me
    End Function

    ''' <summary>Writes the file (CR LF rows) and imports it; gives the .err file's text or "".</summary>
    Public Function Import(Name As String, Rows() As String, Optional FileName As String = "in.txt", Optional Language As SAFLanguageEnum = SAFLanguageEnum.enumLanguageEnglish) As String
        File.WriteAllText(Path.Combine(Folder, FileName), String.Join(vbCrLf, Rows) & vbCrLf)
        Return Import(Name, Path.Combine(Folder, FileName), Language)
    End Function

    Public Function Import(Name As String, FilePath As String, Optional Language As SAFLanguageEnum = SAFLanguageEnum.enumLanguageEnglish) As String
        Plugin(Name, Language).ImportData(Connect, FilePath)
        Return ErrText(FilePath)
    End Function

    ''' <summary>Exports from the host object that the plug-in serves, with its filter; gives the file's lines.</summary>
    Public Function Export(Name As String, Selection As Object, Optional Filter As String = "") As String()
        Dim target = Path.Combine(Folder, "out.txt")
        File.Delete(target)
        Dim hostObject = Connect.InitObject(If(Name = "CAExport", "CPReport", "DPInventoryB"), , Filter)
        Dim p = Plugin(Name)
        If p.SetOptions(hostObject, Selection) Then p.ExportData(hostObject, Selection, target)
        If Not File.Exists(target) Then Return Nothing
        Dim text = File.ReadAllText(target)
        Return If(text = "", New String() {}, Split(text.Substring(0, text.Length - 2), vbCrLf))
    End Function

    Public Function ErrText(FilePath As String) As String
        Dim errFile = Path.ChangeExtension(FilePath, ".err")
        Return If(File.Exists(errFile), File.ReadAllText(errFile), "")
    End Function

    Public Sub Notify(ID As Integer, Notify As enuSAFNotifies, Optional Text As String = "", Optional Value As Object = Nothing) Implements ISAFCallback.Notify
    End Sub

    Public Function MsgBox(ID As Integer, Prompt As String, Optional Buttons As SAFMsgBoxStyle = SAFMsgBoxStyle.enumOKOnly, Optional Title As String = "", Optional HelpFile As String = "", Optional Context As Integer = 0) As Integer Implements ISAFCallback.MsgBox
        Messages.Add(Prompt)
        Return 1
    End Function
End Class
