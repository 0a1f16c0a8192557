' Stand-in for the host ERP program, which can't be had: it loads the plug-in library through
' DefaultPlugin and does the host's part of the imports and exports, and no more.
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFPluginNET
Imports Mellaria.SAF.ServFunctions
Imports Mellaria.SAF.SAFBalanceImpExpNET

Module Program

    Private Const Usage As String = "SAFHost.exe DATABASE types [--lang en|et|ru]" & vbLf &
        "SAFHost.exe DATABASE import CAImport|StoreImport FILE [--lang en|et|ru]" & vbLf &
        "SAFHost.exe DATABASE export CAExport|StoreExport FILE [--ids 1,2|--select TEXT] [--lang en|et|ru]"

    Function Main(Args() As String) As Integer
        Dim language = SAFLanguageEnum.enumLanguageNone
        Dim selection As Object = Nothing
        Dim words As New List(Of String)
        For i = 0 To Args.Length - 1
            If Args(i) = "--lang" AndAlso i < Args.Length - 1 Then
                i += 1
                language = CType(Array.IndexOf({"en", "et", "ru"}, Args(i)) + 1, SAFLanguageEnum)
            ElseIf Args(i) = "--ids" AndAlso i < Args.Length - 1 Then
                i += 1
                selection = Array.ConvertAll(Args(i).Split(","c), AddressOf Integer.Parse)
            ElseIf Args(i) = "--select" AndAlso i < Args.Length - 1 Then
                i += 1
                Dim id As Integer
                selection = If(Integer.TryParse(Args(i), id), CObj(id), Args(i))
            Else
                words.Add(Args(i))
            End If
        Next

        If words.Count = 0 Then
            Console.Error.WriteLine(Usage)
            Return 2
        End If
        ' The host opens its database first; a new one gets its tables.
        Using connect As New SAFConnect(words(0))
            Return Run(connect, words, language, selection)
        End Using
    End Function

    Private Function Run(connect As SAFConnect, words As List(Of String), language As SAFLanguageEnum, selection As Object) As Integer
        Dim library As ISAFPluginNET = New DefaultPlugin
        If words.Count = 2 AndAlso words(1) = "types" Then
            For Each info In library.PluginTypes()
                Dim plugin = library.CreatePlugin(info.ClassName.Substring(info.ClassName.LastIndexOf("."c) + 1), language)
                Dim isImport = info.PluginType = SAFPluginTypeEnum.enumPluginImport
                Console.WriteLine("{0} (replaces {1}): {2} of {3}", info.ClassName, info.ClassToReplace, If(isImport, "import", "export"), String.Join(", ", info.SupportedSAFTypes))
                Console.WriteLine("  " & info.Description(If(language = SAFLanguageEnum.enumLanguageNone, SAFLanguageEnum.enumLanguageEnglish, language)))
                Console.WriteLine("  " & If(isImport, plugin.ImportFileMask, ParamsValue(plugin.Properties, "FileMask")))
            Next
            Return 0
        End If
        If words.Count <> 4 OrElse (words(1) <> "import" AndAlso words(1) <> "export") Then
            Console.Error.WriteLine(Usage)
            Return 2
        End If

        Dim name = words(2), file = words(3)
        Dim chosen = library.CreatePlugin(name, language)
        If chosen Is Nothing Then
            Console.Error.WriteLine("No plug-in " & name)
            Return 2
        End If
        chosen.Callback = New ConsoleCallback
        If words(1) = "import" Then
            chosen.ImportData(connect, file)
        Else
            ' The host's object of the type that the plug-in serves, e.g. CPReport.
            Dim info = library.PluginTypes().First(Function(t) t.ClassName.EndsWith("." & name, StringComparison.OrdinalIgnoreCase))
            Dim hostObject = connect.InitObject(info.SupportedSAFTypes.First())
            If chosen.SetOptions(hostObject, selection) Then chosen.ExportData(hostObject, selection, file)
        End If
        Return 0
    End Function

End Module

''' <summary>The host's progress and message display, on the console.</summary>
Public Class ConsoleCallback
    Implements ISAFCallback

    Private mTotal As Object
    Private mDone As Integer

    Public Sub Notify(ID As Integer, Notify As enuSAFNotifies, Optional Text As String = "", Optional Value As Object = Nothing) Implements ISAFCallback.Notify
        Select Case Notify
            Case enuSAFNotifies.NOTIFY_INIT
                mTotal = Value
            Case enuSAFNotifies.NOTIFY_STEPIT
                mDone += 1
            Case Else
                Console.WriteLine("Progress: {0} of {1}", mDone, mTotal)
        End Select
    End Sub

    Public Function MsgBox(ID As Integer, Prompt As String, Optional Buttons As SAFMsgBoxStyle = SAFMsgBoxStyle.enumOKOnly, Optional Title As String = "", Optional HelpFile As String = "", Optional Context As Integer = 0) As Integer Implements ISAFCallback.MsgBox
        Console.WriteLine(Prompt)
        Return 1
    End Function
End Class
