' Imports a semicolon-separated .txt or .csv file of stock lines into a new PDReceiptD store
' receipt. ImportData reads the whole file, creates the document header for the configured owner
' company, takes the first line as column names, and passes each later non-empty line to
' SaveRecord through the shared mFileRow and mFieldNames fields. SaveRecord splits the line with
' quote handling and resolves codes through GetRegisterID, which adds register records that are
' missing. It then updates the article's accounts and unit, inserts the document row and, when a
' serial number is given, a stock reserve. Row errors are collected: if there are any, or any step
' fails, the message is appended to a .err file beside the input, otherwise the document's
' AfterUpdate runs. Progress and messages go through the callback only when one was set before
' ImportData.
Option Compare Text

Imports System.IO
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFPluginNET
Imports Mellaria.SAF.VB6Helper
Imports Mellaria.SAF.ServFunctions

''' <summary>
''' Import plugin: only ImportData does work, while ExportData and SetOptions return fixed values.
''' </summary>
Public Class StoreImport
    Implements ISAFImportExportNET

    Private mCallback As ISAFCallback
    Private mProperties As ISAFParams
    Private mSAFConnect As ISAFConnect

    ''' <summary>
    ''' Current file line, written by ImportData before each SaveRecord call and read there, so the
    ''' two must run in that order.
    ''' </summary>
    Private mFileRow As String
    Private mDocDate As Date
    ''' <summary>
    ''' Raw header names from the first file line, possibly still quoted, and shared by every
    ''' SaveRecord call of one import.
    ''' </summary>
    Private mFieldNames() As String
    ''' <summary>
    ''' ID of the receipt header created by ImportData; every row insert and stock reserve query
    ''' links to it.
    ''' </summary>
    Private mIDDocument As Integer

    Private Sub Class_Initialize()
        mProperties = CreateParams()
    End Sub

    ''' <summary>
    ''' Runs Class_Initialize so Properties holds a new parameter object before the host reads it.
    ''' </summary>
    Public Sub New()
        Class_Initialize()
    End Sub

    Private Sub Class_Terminate()
        mProperties = Nothing
    End Sub

    Private WriteOnly Property ISAFImportExportNET_Callback() As ISAFCallback Implements ISAFImportExportNET.Callback
        Set
            mCallback = Value
        End Set
    End Property

    Private ReadOnly Property ISAFImportExportNET_ImportFileMask() As String Implements ISAFImportExportNET.ImportFileMask
        Get
            ' The open-dialog file mask comes from the string table, not from a literal.
            Return SStr(safStrings.strStoreFileMask, "", "")
        End Get
    End Property

    Private Property ISAFImportExportNET_Properties() As ISAFParams Implements ISAFImportExportNET.Properties
        Get
            Return mProperties
        End Get
        Set
            mProperties = Value
        End Set
    End Property

    ''' <summary>
    ''' Errors are reported inside this function, and the returned value is never assigned.
    ''' </summary>
    Private Function ISAFImportExportNET_ImportData(ByVal SAFConnect As ISAFConnect, ByVal FileName As String) As Object Implements ISAFImportExportNET.ImportData
        Dim StrReader As StreamReader
        Dim strAll As String
        Dim strFileContent() As String
        Dim i, UBr As Integer
        Dim strErr, strRes, strErrF As String

        ' strRes doubles as a stage marker: it holds the message for the current stage, so a
        ' runtime error that jumps to Finish reports that stage's text together with the error
        ' description.
        On Error GoTo Finish
        mSAFConnect = SAFConnect
        ' Without a connection the function returns Nothing with no message and no .err file.
        If mSAFConnect Is Nothing Then Exit Function
        strErr = ""
        strErrF = ""
        strRes = SStr(safStrings.str_ErrOpenFile)

        ' Option Compare Text makes this extension check case-insensitive. Other extensions end
        ' with the open-file error. Rows end with CR LF, or with LF in a file that has no CR LF.
        If Right(FileName, 4) = ".txt" Or Right(FileName, 4) = ".csv" Then
            StrReader = New StreamReader(FileName, System.Text.Encoding.Default, True)
            strAll = StrReader.ReadToEnd
            StrReader.Close()
            strFileContent = Split(strAll, If(InStr(strAll, vbCrLf) > 0, vbCrLf, vbLf))
            ' UBr is the last line index; a file ending with a line break gives an empty last
            ' element, which the row loop skips.
            UBr = UBound(strFileContent)
        Else
            GoTo Finish
        End If


        If Not mCallback Is Nothing Then
            ' Sets the progress maximum to UBr + 2 and advances one step here and one per file
            ' line after the header. For a header plus 3 data rows, UBr is 3, the maximum is 5 and
            ' the bar advances 4 times.
            mCallback.Notify(124, enuSAFNotifies.varValue, "", UBr + 2)
            mCallback.Notify(124, enuSAFNotifies.varAddit, "")
        End If

        Dim OwnerCompanyID As Integer
        ' The owner company serves as both partner and company on the receipt, so an import
        ' without it stops before anything is written.
        OwnerCompanyID = mSAFConnect.GetOption(0, "Owner", "GRCompany")
        If OwnerCompanyID = 0 Then
            strRes = mSAFConnect.Parent.Translate("Owner") & mSAFConnect.Parent.Translate("Err_MustBeAssign")
            GoTo Finish
        End If

        Dim objCompany As ISAFObject
        objCompany = mSAFConnect.Parent.InitObject("SELECT Name, LocationAddr FROM GRCompany WHERE ID=" & OwnerCompanyID)
        Dim oDocument As ISAFObject
        ' The "0=1" filter opens an empty record set that is used only to add the header record.
        oDocument = mSAFConnect.Parent.InitObject("PDReceiptD", , "0=1", , SAFRecordSetType.wdSkipValuesRS)
        With oDocument
            .AddNew()
            .Field("DocDate") = Today()
            .Field("DealDate") = Today()
            .Field("IDPartner") = OwnerCompanyID
            .Field("IDGRCompany") = OwnerCompanyID
            .Field("PartnerName") = objCompany.Field("Name")
            .Field("PartnerAddr") = objCompany.Field("LocationAddr")
            .Field("CompanyName") = objCompany.Field("Name")
            .Field("CompanyAddr") = objCompany.Field("LocationAddr")
            .Update()
            ' The ID is read after Update; 0 means the header was not stored and no rows are
            ' attempted.
            mIDDocument = .Field("ID")
        End With
        If mIDDocument = 0 Then
            strRes = SStr(safStrings.str_ErrInsertHeader)
            GoTo Finish
        End If

        ' Header names are split on every semicolon here, and SaveRecord trims and unquotes them
        ' as it uses them.
        mFileRow = Trim(strFileContent(0))
        mFieldNames = Split(mFileRow, ";")

        strRes = SStr(safStrings.str_ErrInsertRecord)
        For i = 1 To UBr
            mFileRow = Trim(strFileContent(i))
            If Not mFileRow = "" Then
                strErr = Me.SaveRecord(i)
                If Not strErr = "OK!" Then
                    ' Row messages are joined with line breaks, so one import can report several
                    ' failed rows together.
                    strErrF = IIf(Trim(strErrF) = "", "", strErrF & vbCrLf) & strErr
                End If
            End If
            If Not mCallback Is Nothing Then
                mCallback.Notify(124, enuSAFNotifies.varAddit, "")
            End If
        Next

        Dim objParams As ISAFParams
        objParams = mSAFConnect.Parent.newISAFParams
        ' The new document ID and the IsCreated flag are the parameters for the document's
        ' AfterUpdate action, which runs only when no row failed.
        ParamsValue(objParams, "ID", "1") = mIDDocument
        ParamsValue(objParams, "IsCreated") = True
        If strErrF = "" Then
            oDocument.Execute("AfterUpdate", objParams, 0)
        Else
            strRes = strErrF
            GoTo Finish
        End If

        ' A log entry for the created document is written only when GetAudit returns 8.
        If mSAFConnect.GetAudit(0, "Document", "PDReceiptD", 0, 8) = 8 Then
            mSAFConnect.WriteLog(LogActionEnum.actInsert, "PDReceiptD", mIDDocument, "PDReceiptD created from: Balance export file", "", 0)
        End If
        ' Clearing strRes is what marks success at Finish.
        strRes = ""
Finish:
        ' The runtime error's text is kept before GoTo -1 ends its handler, so that failures while
        ' reporting do not raise again from the error path.
        Dim strErrText As String = Err.Description
        On Error GoTo -1
        On Error Resume Next
        ' An empty strRes means every stage finished; any other text is both written to the error
        ' file and shown.
        If strRes = "" Then
            If Not mCallback Is Nothing Then
                mCallback.Notify(124, enuSAFNotifies.varText, " ")
                mCallback.MsgBox(124, SStr(safStrings.str_ImportOK))
            End If
        Else
            Dim ErrFile As StreamWriter
            ' The error file shares the input's name, so stock.csv gets stock.err, and it is
            ' opened in append mode so each failed run adds a new block.
            ErrFile = New StreamWriter(Path.ChangeExtension(FileName, ".err"), True)
            ErrFile.Write(vbCrLf & "****** Errors " & Today() & " " & TimeOfDay() & " ******" & vbCrLf & strRes & vbCrLf & strErrText)
            ErrFile.Close()
            If Not mCallback Is Nothing Then
                mCallback.Notify(124, enuSAFNotifies.varText, " ")
                mCallback.MsgBox(124, strRes & vbCrLf & strErrText, vbExclamation)
            End If
        End If
        oDocument = Nothing
        Err.Clear()
    End Function



    ''' <summary>
    ''' Returns "OK!" when the current mFileRow was stored, or an error message that ImportData
    ''' collects. RowNo is the line index in the file and becomes the row's SortNo.
    ''' </summary>
    Private Function SaveRecord(ByVal RowNo As Integer) As String

        Dim i, j, DotPos, MemPos As Integer
        Dim FieldValues() As String
        Dim strField, strRes, strtext As String

        Dim DQuotes As Boolean

        Dim RegisterName As String
        Dim QuantityType As String
        Dim strSerialNo As String
        Dim lngID As Integer
        Dim lngGRArticleID As Integer

        Dim ListAdd As String
        Dim ListValues As String
        Dim ArticleUpdate As String

        Dim ExecStr As String


        strRes = ""
        strtext = ""
        ListAdd = ""
        strSerialNo = ""
        ListValues = ""
        ArticleUpdate = ""

        MemPos = 0
        DotPos = 0

        ' FieldValues has one slot per header name. i starts at 0 because an Integer is
        ' initialised to 0. Values past the header's last column, such as trailing empty fields,
        ' have no name and are not read.
        ReDim FieldValues(UBound(mFieldNames))

        MemPos = 1
        ' Walks the row one field at a time. A field that starts with a quote ends at the first
        ' semicolon after a closing quote, so "a;b";5 gives the values a;b and 5. Any other field
        ' ends at the next semicolon.
        While MemPos <= Len(mFileRow) And i <= UBound(FieldValues)
            DotPos = 0
            If Mid(mFileRow, MemPos, 1) = ";" Then
                FieldValues(i) = ""
                MemPos = MemPos + 1
            Else
                If Mid(mFileRow, MemPos, 1) = """" Then
                    DQuotes = False
                    DotPos = MemPos + 1
                    While DotPos <= Len(mFileRow)
                        If Mid(mFileRow, DotPos, 1) = """" Then
                            ' A doubled quote flips the flag twice and leaves it unchanged, so the
                            ' field does not end at a semicolon that is still inside the quotes.
                            DQuotes = Not DQuotes
                        ElseIf Mid(mFileRow, DotPos, 1) = ";" And DQuotes Then
                            Exit While
                        End If
                        DotPos = DotPos + 1
                    End While
                    If DotPos = 1 Then
                        DotPos = Len(mFileRow) + 1
                    End If
                Else
                    DotPos = InStr(MemPos, mFileRow, ";")
                End If
                ' No further semicolon means the field runs to the end of the line, and the loop
                ' finishes.
                If DotPos < 1 Then
                    FieldValues(i) = Trim(Mid(mFileRow, MemPos))
                    MemPos = Len(mFileRow) + 1
                Else
                    FieldValues(i) = Trim(Mid(mFileRow, MemPos, DotPos - MemPos))
                    MemPos = DotPos + 1
                End If
                ' Only the surrounding quotes are removed here; doubled inner quotes are collapsed
                ' later, and only for register codes and names.
                If Left(FieldValues(i), 1) = """" And Right(FieldValues(i), 1) = """" Then
                    FieldValues(i) = Mid(FieldValues(i), 2, Len(FieldValues(i)) - 2)
                End If
            End If
            i = i + 1
        End While

        For i = 0 To UBound(mFieldNames)
            strField = IIf(Left(Trim(mFieldNames(i)), 1) = """" And Right(Trim(mFieldNames(i)), 1) = """", Mid(Trim(mFieldNames(i)), 2, Len(Trim(mFieldNames(i))) - 2), Trim(mFieldNames(i)))
            strtext = FieldValues(i)
            RegisterName = ""

            ' Empty values and a bare pair of quotes are skipped, so those columns add nothing to
            ' the INSERT.
            If Not strtext = "" And Not strtext = """""" Then

                If strField = "GRArticle" Or strField = "DRStore" Then

                    strtext = Replace(strtext, """""", """")
                    For j = 0 To UBound(mFieldNames)
                        ' The first column named <field>_Name gives the name for a register record
                        ' that has to be created; without one, GetRegisterID uses the code as the
                        ' name.
                        If mFieldNames(j) = strField & "_Name" Or mFieldNames(j) = """" & strField & "_Name""" Then
                            If FieldValues(j) <> """""" Then
                                RegisterName = Replace(FieldValues(j), """""", """")
                            End If
                            Exit For
                        End If
                    Next
                    QuantityType = ""
                    For j = 0 To UBound(mFieldNames)
                        If Trim(mFieldNames(j)) = "QuantityType" Or Trim(mFieldNames(j)) = """QuantityType""" Then
                            If FieldValues(j) <> """""" Then
                                ' Only the first character of QuantityType is kept. GetRegisterID
                                ' accepts S or P for a new article and uses B for anything else.
                                QuantityType = Left(FieldValues(j), 1)
                            End If
                            Exit For
                        End If
                    Next

                    ' The code is looked up in the register's Code field; a missing record is
                    ' created rather than rejected.
                    lngID = Me.GetRegisterID(strField, strtext, , False, RegisterName, QuantityType)
                    ' The rename makes the INSERT column IDReceiverStore, which the stock reserve
                    ' queries read as the store.
                    If strField = "DRStore" Then strField = "ReceiverStore"

                    If lngID = 0 Then
                        strRes = SStr(safStrings.str_ErrAdd) & " " & mSAFConnect.Parent.Translate(strField) _
                                    & ": " & strtext
                        GoTo fail
                    End If

                    ' The article ID is kept apart because the INSERT selects the article itself
                    ' instead of listing the ID as a column.
                    If strField = "GRArticle" Then
                        lngGRArticleID = lngID
                    Else
                        ListAdd = ListAdd & ", ID" & strField
                        ListValues = ListValues & ", " & lngID
                    End If

                ElseIf strField = "Quantity" Then
                    ' The single Quantity value fills both Quantity and BaseQuantity; AmountBase
                    ' likewise fills Amount and AmountBase.
                    ListAdd = ListAdd & ", Quantity, BaseQuantity"
                    ListValues = ListValues & ", " & SQLDouble(strtext) & ", " & SQLDouble(strtext)
                ElseIf strField = "AltQuantity" Then
                    ListAdd = ListAdd & ", AltQuantity"
                    ListValues = ListValues & ", " & SQLDouble(strtext)
                ElseIf strField = "AmountBase" Then
                    ListAdd = ListAdd & ", Amount, AmountBase"
                    ListValues = ListValues & ", " & SQLDouble(strtext) & ", " & SQLDouble(strtext)
                ElseIf strField = "AmountRef" Then
                    ListAdd = ListAdd & ", AmountRef"
                    ListValues = ListValues & ", " & SQLDouble(strtext)
                ElseIf strField = "DRStockReserve" Then
                    ' The DRStockReserve column gives the serial number used after the row insert,
                    ' not a column of the row itself.
                    strSerialNo = strtext
                End If


            End If

        Next

        ' This is a second pass because the UPDATE needs lngGRArticleID, and the GRArticle column
        ' may come after the account or unit columns. Header names are trimmed and unquoted as in
        ' the first pass.
        ArticleUpdate = ""
        For i = 0 To UBound(mFieldNames)
            strField = IIf(Left(Trim(mFieldNames(i)), 1) = """" And Right(Trim(mFieldNames(i)), 1) = """", Mid(Trim(mFieldNames(i)), 2, Len(Trim(mFieldNames(i))) - 2), Trim(mFieldNames(i)))
            strtext = FieldValues(i)
            If Not strtext = "" And Not strtext = """""" Then
                ' All four account columns are resolved in the BRAccount register, and GRUnit in
                ' its own register.
                If strField = "StoreAccount" Or strField = "RealAccount" Or strField = "RealExpenseAccount" Or strField = "ExpenseAccount" Or strField = "GRUnit" Then

                    strtext = Replace(strtext, """""", """")
                    If strField = "GRUnit" Then
                        lngID = Me.GetRegisterID(strField, strtext, , False)
                    Else
                        lngID = Me.GetRegisterID("BRAccount", strtext, , False)
                    End If
                    If Not lngID = 0 Then
                        If strField = "GRUnit" Then
                            ' The unit is set only when the article has none, while account IDs
                            ' replace the current values.
                            ArticleUpdate = ArticleUpdate & ", ID" & strField & "=IIF(ISNULL(ID" & strField & ")," & lngID & ",ID" & strField & ")"
                        Else
                            ArticleUpdate = ArticleUpdate & ", ID" & strField & "=" & lngID
                        End If
                    End If
                End If
            End If
        Next

        ' Mid from position 3 drops the leading ", "; for example ", IDStoreAccount=5,
        ' IDGRUnit=..." becomes "IDStoreAccount=5, IDGRUnit=...". Errors from this update are
        ' passed as silent.
        If Not ArticleUpdate = "" Then
            mSAFConnect.ExecuteSQL("UPDATE GRArticle SET " & Mid(ArticleUpdate, 3) & " WHERE ID=" & lngGRArticleID, SQLExecuteEnum.SQL_SILENT_ERROR)
        End If


        ' Name, unit and article type are copied from the GRArticle record, and SortNo records the
        ' file line, so the first data row gets 1.
        ExecStr = "INSERT INTO DDStoreDRow (IDGDocument, IDGRArticle, Name, IDGRUnit, ArticleType, SortNo" _
                    & ListAdd & ")" & vbCrLf _
                    & "SELECT " & mIDDocument & ", A.ID, A.Name, A.IDGRUnit, A.ArticleType, " & RowNo & ListValues & vbCrLf _
                    & "FROM GRArticle A" & vbCrLf _
                    & "WHERE A.ID=" & lngGRArticleID
        ' A row that the database refuses raises an error, and fail reports the row.
        On Error GoTo fail
        mSAFConnect.ExecuteSQL(ExecStr, 0)
        ' From here on, an error raised by the reserve inserts is not handled in this function and
        ' passes to ImportData's handler, which goes to Finish.
        On Error GoTo 0

        If Not strSerialNo = "" Then
            ' The reserve is added only when none exists yet for the same article, receiving store
            ' and serial number, so repeated serials reuse the existing record. Quotes in the
            ' serial are doubled for the SQL literal.
            ExecStr = "INSERT INTO DRStockReserve (IDDDStoreDRow, IDGRArticle, IDDRStore, SerialNo, DXCode, TS, Quantity, AltQuantity)" & vbCrLf _
                & "SELECT ID, IDGRArticle, IDReceiverStore, '" & Replace(strSerialNo, "'", "''") _
                            & "', '" & System.Guid.NewGuid.ToString() & "', " & SQLDate(Today(), , True) & ", BaseQuantity, AltQuantity" & vbCrLf _
                & "FROM DDStoreDRow" & vbCrLf _
                & "WHERE IDGDocument=" & mIDDocument & " AND IDGRArticle=" & lngGRArticleID & " AND SortNo=" & RowNo & vbCrLf _
                & "   AND NOT EXISTS (SELECT * FROM DRStockReserve X WHERE X.IDGRArticle=" & lngGRArticleID & " and X.IDDRStore=DDStoreDRow.IDReceiverStore AND X.SerialNo='" & Replace(strSerialNo, "'", "''") & "')"

            mSAFConnect.ExecuteSQL(ExecStr, 0)

            ' Links the new document row to the reserve with the same key, whether it was just
            ' created or already existed.
            ExecStr = "INSERT INTO DRStockReserveRel (IDDDStoreDRow, IDDRStockReserve, Quantity, AltQuantity)" & vbCrLf _
                            & "SELECT R.ID, S.ID, R.BaseQuantity, R.AltQuantity" & vbCrLf _
                            & "FROM DDStoreDRow R, DRStockReserve S" & vbCrLf _
                            & "WHERE R.IDGDocument=" & mIDDocument & " AND R.IDGRArticle=" & lngGRArticleID & " AND R.SortNo=" & RowNo & vbCrLf _
                            & "   AND S.IDGRArticle=" & lngGRArticleID & " and S.IDDRStore=R.IDReceiverStore and S.SerialNo='" & Replace(strSerialNo, "'", "''") & "'"

            mSAFConnect.ExecuteSQL(ExecStr, SQLExecuteEnum.SQL_SILENT_ERROR)

        End If

        ' "OK!" is the exact success value that ImportData compares against.
        SaveRecord = "OK!"
        Exit Function
fail:
        ' The generic insert message is used when fail was reached by a runtime error rather than
        ' by an unresolved code.
        If strRes = "" Then strRes = SStr(safStrings.str_ErrInsertRecord)
        SaveRecord = strRes
    End Function

    ''' <summary>
    ''' Returns the ID of the RegName record whose FieldName (or Code by default) equals FieldValue.
    ''' When there is no match, it adds one unless NotAdd is set. It returns 0 when nothing is found
    ''' and NotAdd is set, when the new record is not valid, or on any runtime error.
    ''' </summary>
    Private Function GetRegisterID(ByVal RegName As String, _
                                   ByVal FieldValue As String, _
                                   Optional ByVal FieldName As String = "", _
                                   Optional ByVal NotAdd As Boolean = False, _
                                   Optional ByVal NameValue As String = "", _
                                   Optional ByVal QuantityType As String = "") As Integer


        Dim objReg As ISAFObject
        Dim strField As String
        If FieldName = "" Then
            strField = "Code"
        Else
            strField = FieldName
        End If

        On Error GoTo fail

        ' Single quotes in the value are doubled so they stay inside the SQL literal.
        objReg = mSAFConnect.Parent.InitObject("select ID from " & RegName & " where " & strField & "='" & Replace(FieldValue, "'", "''") & "'")

        If objReg.EOF Then
            If NotAdd Then
                GetRegisterID = 0
            Else
                objReg = mSAFConnect.Parent.InitObject(RegName, , "0=1", , SAFRecordSetType.wdSkipValuesRS)
                With objReg
                    .AddNew()
                    .Field(strField) = FieldValue
                    ' A new record always gets its code, even when the lookup used another field.
                    .Field("code") = FieldValue
                    If strField = "ExportCode" Then
                        .Field("ExportCode") = FieldValue
                    End If

                    If RegName = "GRArticle" Then
                        If QuantityType = "S" Or QuantityType = "P" Then
                            .Field("QuantityType") = QuantityType
                        Else
                            .Field("QuantityType") = "B"
                        End If
                    ElseIf RegName = "BRAccount" Then
                        .Field("Type") = "A"
                    End If

                    ' EREmployee keeps the display name in SurName; other registers use Name. Both
                    ' fall back to the code when no name was given.
                    If RegName = "EREmployee" Then
                        If NameValue = "" Then
                            .Field("SurName") = FieldValue
                        Else
                            .Field("SurName") = NameValue
                        End If
                    Else
                        If NameValue = "" Then
                            .Field("Name") = FieldValue
                        Else
                            .Field("Name") = NameValue
                        End If
                    End If

                    .Update()
                    ' The ID is returned only for a valid record; otherwise the result stays 0,
                    ' which SaveRecord reports as a failed add.
                    If .IsValid Then GetRegisterID = .Field("ID")
                End With
            End If

        Else
            GetRegisterID = objReg.Field("ID")
        End If
' Reached both after normal completion and after an error; on an error the result keeps its
' default of 0.
fail:
        objReg = Nothing
    End Function

    ''' <summary>
    ''' Export is not done by this plugin, and the call returns Nothing.
    ''' </summary>
    Public Function ExportData(ByVal SAFObject As ISAFObject, ByVal Selection As Object, ByVal FileName As String) As Object Implements ISAFImportExportNET.ExportData
        Return Nothing
    End Function

    Public Property IsNETPlugin As Boolean Implements ISAFImportExportNET.IsNETPlugin


    Public Property Mode As String Implements ISAFImportExportNET.Mode


    ''' <summary>
    ''' No options dialog is shown; the call always returns False.
    ''' </summary>
    Public Function SetOptions(ByVal SAFObject As ISAFObject, ByVal Selection As Object) As Boolean Implements ISAFImportExportNET.SetOptions
        Return False
    End Function
End Class
