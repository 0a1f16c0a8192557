' Stand-in for the host ERP program's record set object, which can't be had: the rows of a query
' on the SQLite database, and new rows added to a table.
Imports Mono.Data.Sqlite
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib

Public Class SAFObject
    Implements ISAFObject

    Private ReadOnly mConnect As SAFConnect
    Private ReadOnly mTable As String
    Private ReadOnly mFields As String
    Private ReadOnly mOrderBy As String
    Private mFilter As String
    Private ReadOnly mNames As New List(Of String)
    Private ReadOnly mRows As New List(Of Object())
    Private mPos As Integer
    Private mNew As Dictionary(Of String, Object)

    Friend Sub New(Connect As SAFConnect, Source As String, Fields As String, Filter As String, OrderBy As String)
        mConnect = Connect
        If Source.TrimStart().StartsWith("SELECT", StringComparison.OrdinalIgnoreCase) Then
            Load(mConnect.Command(Source))
        Else
            mTable = Source
            mFields = Fields
            mOrderBy = OrderBy
            Me.Filter = Filter
        End If
    End Sub

    Private Sub Load(Command As SqliteCommand)
        mNames.Clear()
        mRows.Clear()
        mPos = 0
        Using reader = Command.ExecuteReader()
            For i = 0 To reader.FieldCount - 1
                mNames.Add(reader.GetName(i))
            Next
            While reader.Read()
                Dim row(reader.FieldCount - 1) As Object
                reader.GetValues(row)
                mRows.Add(row)
            End While
        End Using
        Command.Dispose()
    End Sub

    ''' <summary>Setting the filter reads the table again.</summary>
    Public Property Filter As String Implements ISAFObject.Filter
        Get
            Return mFilter
        End Get
        Set(Value As String)
            mFilter = Value
            Load(mConnect.Command("SELECT " & If(mFields = "", "*", mFields) & " FROM " & mTable & If(Value = "", "", " WHERE " & Value) & If(mOrderBy = "", "", " ORDER BY " & mOrderBy)))
        End Set
    End Property

    ''' <summary>The current row's value (a NULL reads as Nothing), or after AddNew the value set.</summary>
    Public Property Field(Name As String) As Object Implements ISAFObject.Field
        Get
            If mNew IsNot Nothing Then Return If(mNew.ContainsKey(Name), mNew(Name), Nothing)
            Dim i = mNames.FindIndex(Function(n) String.Equals(n, Name, StringComparison.OrdinalIgnoreCase))
            If i < 0 Then Throw New ArgumentException("No field " & Name)
            Return If(IsDBNull(mRows(mPos)(i)), Nothing, mRows(mPos)(i))
        End Get
        Set(Value As Object)
            mNew(Name) = Value
        End Set
    End Property

    Public Sub let_Field(Name As String, Value As Object) Implements ISAFObject.let_Field
        Field(Name) = Value
    End Sub

    Public ReadOnly Property Fields As ISAFFields Implements ISAFObject.Fields
        Get
            Return New SAFFields(mNames)
        End Get
    End Property

    Public ReadOnly Property EOF As Boolean Implements ISAFObject.EOF
        Get
            Return mPos >= mRows.Count
        End Get
    End Property

    Public ReadOnly Property Count As Integer Implements ISAFObject.Count
        Get
            Return mRows.Count
        End Get
    End Property

    ''' <summary>True on a stored row, e.g. after an Update that inserted it.</summary>
    Public ReadOnly Property IsValid As Boolean Implements ISAFObject.IsValid
        Get
            Return mNew Is Nothing AndAlso Not EOF
        End Get
    End Property

    Public ReadOnly Property SAFConnect As ISAFConnect Implements ISAFObject.SAFConnect
        Get
            Return mConnect
        End Get
    End Property

    Public Sub AddNew() Implements ISAFObject.AddNew
        mNew = New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    End Sub

    ''' <summary>Inserts the new row with parameters, then reads it back as the current row.</summary>
    Public Sub Update() Implements ISAFObject.Update
        Dim names = mNew.Keys.ToArray()
        Using cmd = mConnect.Command("INSERT INTO " & mTable & " (" & String.Join(", ", names) & ") VALUES (" & String.Join(", ", names.Select(Function(n, i) "@p" & i)) & ")", mNew.Values.ToArray())
            cmd.ExecuteNonQuery()
        End Using
        mNew = Nothing
        Load(mConnect.Command("SELECT * FROM " & mTable & " WHERE ID=last_insert_rowid()"))
    End Sub

    Public Sub NextRec() Implements ISAFObject.NextRec
        mPos += 1
    End Sub

    ''' <summary>The host's own work after a document is made; the stand-in writes it to the log table.</summary>
    Public Function Execute(Method As String, Optional Params As ISAFParams = Nothing, Optional Flags As Integer = 0) As Object Implements ISAFObject.Execute
        mConnect.Log(Method, mTable, Params.Value("ID"), "")
        Return Nothing
    End Function
End Class

Public Class SAFFields
    Implements ISAFFields

    Private ReadOnly mNames As List(Of String)

    Friend Sub New(Names As List(Of String))
        mNames = Names
    End Sub

    Public Function Exists(Name As String) As Boolean Implements ISAFFields.Exists
        Return mNames.Exists(Function(n) String.Equals(n, Name, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mNames.Select(Function(n) New SAFField(n)).GetEnumerator()
    End Function
End Class

Public Class SAFField
    Implements ISAFField

    Public ReadOnly Property Name As String Implements ISAFField.Name

    Friend Sub New(Name As String)
        Me.Name = Name
    End Sub
End Class
