' Stand-in for the host ERP program's connection and application object, which can't be had:
' options, SQL, the audit log and record sets over one SQLite database (for the host's SQL Server).
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.VB6Helper

Public Class SAFConnect
    Implements ISAFConnect, ISAFApplication, IDisposable

    Private ReadOnly mConnection As SqliteConnection

    ''' <summary>Opens the database; a new one gets the tables of Schema.sql.</summary>
    Public Sub New(DatabaseFile As String)
        Dim isNew = Not File.Exists(DatabaseFile)
        SqliteFunction.RegisterFunction(GetType(SQLIsNull))
        mConnection = New SqliteConnection("Data Source=" & DatabaseFile)
        mConnection.Open()
        If isNew Then ExecuteSQL(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Schema.sql")))
    End Sub

    ''' <summary>
    ''' A command with the values as parameters @p0, @p1, ... SQLite lacks two T-SQL forms of the
    ''' given SQL: the hint "with (nolock)" is dropped, and isnull(...) calls SQLIsNull.
    ''' </summary>
    Friend Function Command(SQL As String, ParamArray Values() As Object) As SqliteCommand
        Command = mConnection.CreateCommand()
        SQL = Regex.Replace(SQL, "\s+with\s*\(\s*nolock\s*\)", "", RegexOptions.IgnoreCase)
        Command.CommandText = Regex.Replace(SQL, "\bisnull\s*\(", "SQLIsNull(", RegexOptions.IgnoreCase)
        For i = 0 To Values.Length - 1
            Command.Parameters.Add(New SqliteParameter("@p" & i, If(Values(i), DBNull.Value)))
        Next
    End Function

    ''' <summary>The stand-in runs as user 1.</summary>
    Public ReadOnly Property UserID As Integer Implements ISAFConnect.UserID
        Get
            Return 1
        End Get
    End Property

    Public ReadOnly Property Parent As ISAFApplication Implements ISAFConnect.Parent
        Get
            Return Me
        End Get
    End Property

    ''' <summary>The settings row's value, or Nothing when there is none.</summary>
    Public Function GetOption(IDUser As Integer, Section As String, Name As String) As Object Implements ISAFConnect.GetOption, ISAFConnect.GetUserOption
        Using cmd = Command("SELECT Value FROM SAFSettings WHERE IDUser=@p0 AND Section=@p1 AND Name=@p2", IDUser, Section, Name)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>The audit flags set for Kind and ObjectName (e.g. Document, CDReceipts), within Mask.</summary>
    Public Function GetAudit(IDUser As Integer, Kind As String, ObjectName As String, IDRecord As Integer, Mask As Integer) As Integer Implements ISAFConnect.GetAudit
        Return CInt(If(GetOption(IDUser, Kind, ObjectName), 0)) And Mask
    End Function

    Public Sub WriteLog(Action As LogActionEnum, ObjectName As String, IDRecord As Integer, Text As String, Optional Details As String = "", Optional Flags As Integer = 0) Implements ISAFConnect.WriteLog
        Log(CInt(Action), ObjectName, IDRecord, Text)
    End Sub

    Friend Sub Log(Action As Object, ObjectName As String, IDRecord As Object, Text As String)
        Using cmd = Command("INSERT INTO SAFLog (Action, ObjectName, IDRecord, Text) VALUES (@p0, @p1, @p2, @p3)", Action, ObjectName, IDRecord, Text)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Runs SQL; with SQL_SILENT_ERROR an SQL error is swallowed, else it is raised.</summary>
    Public Function ExecuteSQL(SQL As String, Optional Mode As SQLExecuteEnum = 0) As Integer Implements ISAFConnect.ExecuteSQL
        Try
            Using cmd = Command(SQL)
                Return cmd.ExecuteNonQuery()
            End Using
        Catch ex As SqliteException When (Mode And SQLExecuteEnum.SQL_SILENT_ERROR) <> 0
            Return 0
        End Try
    End Function

    ''' <summary>Source is a SELECT, run as given, or a table name, read with Fields, Filter and OrderBy.</summary>
    Public Function InitObject(Source As String, Optional Fields As String = "", Optional Filter As String = "", Optional OrderBy As String = "", Optional RSType As SAFRecordSetType = SAFRecordSetType.RECORDSET_CURSOR_STATIC) As ISAFObject Implements ISAFApplication.InitObject
        Return New SAFObject(Me, Source, Fields, Filter, OrderBy)
    End Function

    ''' <summary>The stand-in has no translations: the key is the text.</summary>
    Public Function Translate(Key As String) As String Implements ISAFApplication.Translate
        Return Key
    End Function

    Public Function newISAFParams() As ISAFParams Implements ISAFApplication.newISAFParams
        Return CreateParams()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        mConnection.Dispose()
    End Sub
End Class

''' <summary>T-SQL's isnull: isnull(x, y) gives y where x is NULL; ISNULL(x) tells whether x is NULL.</summary>
<SqliteFunction(Name:="SQLIsNull", Arguments:=-1, FuncType:=FunctionType.Scalar)>
Public Class SQLIsNull
    Inherits SqliteFunction

    Public Overrides Function Invoke(Args() As Object) As Object
        If Args.Length = 1 Then Return If(IsDBNull(Args(0)), 1, 0)
        Return If(IsDBNull(Args(0)), Args(1), Args(0))
    End Function
End Class
