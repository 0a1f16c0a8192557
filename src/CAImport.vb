' Imports a semicolon-separated .txt or .csv file as one CDReceipts document with one CADocRow per
' data line. ImportData reads the file and takes its first line as the column names in
' mFieldNames. It creates the header record, keeps its ID in mIDCADocument, then sets mFileRow to
' each later line and calls SaveRecord, which parses that line, resolves code columns to register
' IDs through GetRegisterID and inserts the row. Row errors are gathered; at the end either the
' document's AfterUpdate runs or the messages go to a .err file beside the input and to the
' callback. Option Compare Text makes every string comparison here case-insensitive, including the
' extension and column-name checks.
Option Compare Text
Option Explicit On

Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.VB6Helper.VB6Helper
Imports Mellaria.SAF.ServFunctions.SAFServFunctions
Imports Mellaria.SAF.SAFPluginNET
Imports System.IO
Imports System.Text

Public Class CAImport
    Implements SAFPluginNET.ISAFImportExportNET

    ''' <summary>
    ''' Optional progress and message sink; each use is guarded by a Nothing check, so an import
    ''' runs without one.
    ''' </summary>
    Private mCallback As ISAFCallback
    Private mProperties As ISAFParams
    Private mSAFConnect As ISAFConnect

    ''' <summary>
    ''' Current trimmed line, set by ImportData before each SaveRecord call, which reads it instead
    ''' of taking a parameter.
    ''' </summary>
    Private mFileRow As String
    ''' <summary>
    ''' Filled from the user's CDReceipts options; ImportData stops with a message when either this
    ''' or mDocSeriesID is zero.
    ''' </summary>
    Private mDocTypeID As Integer
    Private mDocSeriesID As Integer
    ''' <summary>
    ''' ID of the header created by ImportData; every row SaveRecord inserts is linked to it.
    ''' </summary>
    Private mIDCADocument As Integer
    Private mSAFObject As ISAFObject
    ''' <summary>
    ''' Raw header cells, which may still carry surrounding quotes; SaveRecord strips them when it
    ''' compares names.
    ''' </summary>
    Private mFieldNames() As String

    '-- ISAFImportExportNET (C.A. Import) -----------------------------------------------------------------------
    Private WriteOnly Property ISAFImportExportNET_Callback As ISAFCallback Implements SAFPluginNET.ISAFImportExportNET.Callback
        Set
            mCallback = Value
        End Set
    End Property

    Private ReadOnly Property ISAFImportExportNET_ImportFileMask As String Implements SAFPluginNET.ISAFImportExportNET.ImportFileMask
        Get
            ' The mask offered when the import file is chosen, taken from the UI string table.
            Return UIStrings.SStr(UIStrings.safStrings.strCAFileMask, "", "")
        End Get
    End Property

    Private Property ISAFImportExportNET_Properties As ISAFParams Implements SAFPluginNET.ISAFImportExportNET.Properties
        Get
            Return mProperties
        End Get

        Set
            mProperties = Value
        End Set
    End Property

    ''' <summary>
    ''' Called from New, so Properties holds a params object from construction on.
    ''' </summary>
    Private Sub Class_Initialize()
        mProperties = CreateParams
    End Sub

    Public Sub New()
        Class_Initialize()
    End Sub

    Private Sub Class_Terminate()
        mProperties = Nothing
    End Sub

    ''' <summary>
    ''' Results reach the user only through the callback and the .err file; the function's own
    ''' return value is never set.
    ''' </summary>
    Private Function ISAFImportExportNET_ImportData(SAFConnect As ISAFConnect, FileName As String) As Object Implements SAFPluginNET.ISAFImportExportNET.ImportData
        Dim intI As Integer
        Dim objS As StreamReader
        Dim strText As String
        Dim strFileRows() As String
        Dim strMsg As String
        Dim strErrMsg As String
        Dim strResult As String

        strMsg = ""
        strErrMsg = ""
        intI = 0

        On Error GoTo fail
        mSAFConnect = SAFConnect

        If mSAFConnect Is Nothing Then
            Exit Function
        End If

        strText = ""
        ' Preloaded so that a runtime error while reading the file is reported under the open-file
        ' message.
        strMsg = UIStrings.SStr(UIStrings.safStrings.str_ErrOpenFile)

        ' Because of Option Compare Text, ".TXT" and ".CSV" match as well; any other extension
        ' goes straight to fail with the open-file message.
        If Right(FileName, 4) = ".txt" Or Right(FileName, 4) = ".csv" Then
            ' With BOM detection on, a byte order mark overrides Encoding.Default.
            objS = New StreamReader(FileName, Encoding.Default, True)
            strText = objS.ReadToEnd()
            objS.Close()

            ' Rows are separated by CR LF, or by LF in a file that has no CR LF. Each resulting
            ' element is treated as one row.
            strFileRows = Split(strText, If(InStr(strText, vbCrLf) > 0, vbCrLf, vbLf))

            ' Example: a header plus three data lines ending in CR LF splits into five elements,
            ' so intI is 4.
            intI = UBound(strFileRows)

        Else
            GoTo fail
        End If

        mDocTypeID = mSAFConnect.GetUserOption(mSAFConnect.UserID, "CDReceipts", "GRDocType")
        mDocSeriesID = mSAFConnect.GetUserOption(mSAFConnect.UserID, "CDReceipts", "GRDocSeries")

        If mDocTypeID = 0 Then
            strMsg = mSAFConnect.Parent.Translate("CDReceipts") & " - " & mSAFConnect.Parent.Translate("Err_DocTypeMissing")
            GoTo fail
        ElseIf mDocSeriesID = 0 Then
            strMsg = mSAFConnect.Parent.Translate("CDReceipts") & " - " & mSAFConnect.Parent.Translate("Err_DocSeriesMissing")
            GoTo fail
        End If

        If Not mCallback Is Nothing Then
            ' INIT announces intI + 1 steps, and the header's step here plus one per later element
            ' gives the same total (1 + 4 = 5 in the example above).
            mCallback.Notify(124, enuSAFNotifies.NOTIFY_INIT, , intI + 1)
            mCallback.Notify(124, enuSAFNotifies.NOTIFY_STEPIT)
        End If

        strResult = ""

        ' Element 0 is always the header; an empty file gives one empty column name.
        mFileRow = Trim$(strFileRows(0))

        mFieldNames = Split(mFileRow, ";")

        Dim lngIDCompany As Integer
        lngIDCompany = mSAFConnect.GetOption(0, "Owner", "GRCompany")

        If lngIDCompany = 0 Then
            strMsg = mSAFConnect.Parent.Translate("Owner") & mSAFConnect.Parent.Translate("Err_MustBeAssign")
            GoTo fail
        End If

        Dim objCompany As ISAFObject
        Dim objCADoc As ISAFObject

        ' Name and address of the owner company fill both the partner and the company fields of
        ' the new document.
        objCompany = mSAFConnect.Parent.InitObject("SELECT Name, LocationAddr FROM GRCompany WHERE ID=" & lngIDCompany)
        ' The "0=1" filter opens an empty static record set, used only to add the single header
        ' record.
        objCADoc = mSAFConnect.Parent.InitObject("CDReceipts", , "0=1", , SAFRecordSetType.RECORDSET_CURSOR_STATIC)

        With objCADoc
            .AddNew()
            .Field("DocDate") = Today
            .Field("DealDate") = Today

            .Field("IDPartner") = lngIDCompany
            .Field("IDGRCompany") = lngIDCompany

            .Field("PartnerName") = objCompany.Field("Name")
            .Field("PartnerAddr") = objCompany.Field("LocationAddr")
            .Field("CompanyName") = objCompany.Field("Name")
            .Field("CompanyAddr") = objCompany.Field("LocationAddr")

            .Update()
            ' The ID is read back after Update; zero means the header was not stored.
            mIDCADocument = .Field("ID")
        End With

        objCompany = Nothing

        If mIDCADocument = 0 Then
            strMsg = UIStrings.SStr(UIStrings.safStrings.str_ErrInsertHeader)
            GoTo fail
        Else
            ' From here on any runtime error, including one raised inside SaveRecord before its
            ' own handler, ends the import under the insert-record message.
            strMsg = UIStrings.SStr(UIStrings.safStrings.str_ErrInsertRecord)
        End If

        For intI = 1 To UBound(strFileRows)
            mFileRow = Trim$(strFileRows(intI))

            ' Blank lines, such as the one after a trailing line break, are skipped but still step
            ' the progress.
            If Not mFileRow = "" Then
                strResult = SaveRecord()
                If Not strResult = "OK!" Then
                    ' Messages are joined with line breaks, the first without a leading one.
                    strErrMsg = If(Trim(strErrMsg) = "", "", strErrMsg & vbCrLf) & strResult
                End If
            End If

            If Not mCallback Is Nothing Then
                mCallback.Notify(124, enuSAFNotifies.NOTIFY_STEPIT)
            End If
        Next

        Dim objParamsFinish As ISAFParams

        objParamsFinish = mSAFConnect.Parent.newISAFParams
        ParamsValue(objParamsFinish, "ID", "1") = mIDCADocument
        ParamsValue(objParamsFinish, "IsCreated") = True

        ' AfterUpdate runs only when every row saved. Otherwise the joined row messages go to
        ' fail, and nothing here removes the header or the rows already inserted.
        If strErrMsg = "" Then
            objCADoc.Execute("AfterUpdate", objParamsFinish)
        Else
            strMsg = strErrMsg
            GoTo fail
        End If

        ' The log entry is written only when GetAudit returns 8 for these arguments.
        If mSAFConnect.GetAudit(0, "Document", "CDReceipts", 0, 8) = 8 Then
            mSAFConnect.WriteLog(LogActionEnum.LOG_CREATE, "CDReceipts", mIDCADocument, "CDReceipts created from: Balance export file")
        End If

        ' An empty strMsg at fail is the success signal.
        strMsg = ""

fail:
        ' Success and failure both end here. The runtime error's text is kept before GoTo -1 ends
        ' its handler, so that Resume Next keeps an error while writing the log from raising again.
        Dim strErrText As String = Err.Description
        On Error GoTo -1
        On Error Resume Next

        Dim strFileErr As String
        Dim objErrFile As StreamWriter

        If strMsg = "" Then
            If Not mCallback Is Nothing Then
                mCallback.Notify(124, enuSAFNotifies.NOTIFY_END, " ")
                mCallback.MsgBox(124, UIStrings.SStr(UIStrings.safStrings.str_ImportOK))
            End If
        Else
            ' Same path and name as the input with the extension replaced; True appends, so
            ' earlier runs stay in the file.
            strFileErr = Path.ChangeExtension(FileName, ".err")
            objErrFile = New StreamWriter(strFileErr, True)
            ' strErrText is empty when the jump came from a GoTo rather than from a runtime error.
            objErrFile.Write(vbCrLf & "****** Errors " & Today & " " & TimeOfDay & " ******" & vbCrLf & strMsg & vbCrLf & strErrText)
            objErrFile.Close()

            If Not mCallback Is Nothing Then
                mCallback.Notify(124, enuSAFNotifies.NOTIFY_END, " ")
                mCallback.MsgBox(124, strMsg & vbCrLf & strErrText, SAFMsgBoxStyle.MSG_ERROR)
            End If
        End If

        objParamsFinish = Nothing
        objCADoc = Nothing

        ' Clears the error so that nothing raised during the import or the reporting reaches the
        ' caller.
        Err.Clear()
    End Function

    ''' <summary>
    ''' Returns "OK!" or a message for the row. Parsing follows the header's column order, and every
    ''' value lands in its header column by index. Register codes become IDs, found or created. The
    ''' row is inserted into CADocRow with the matching column list, and asset attributes go to
    ''' CRCapitalAssets.
    ''' </summary>
    Private Function SaveRecord() As String

        Dim intJ As Integer
        Dim intI As Integer
        Dim intRecPos As Integer
        Dim blnQuote As Boolean
        Dim strFieldValues() As String

        Dim strSQL As String
        Dim strField As String
        Dim strValues As String
        Dim strSQLU As String
        Dim strResult As String
        Dim lngIDReg As Integer
        Dim lngIDAsset As Integer
        Dim strUpdateDetail As String

        strSQL = ""
        strField = ""
        strValues = ""
        lngIDAsset = 0
        strUpdateDetail = ""
        strSQLU = ""
        Dim lngIDUnit As Integer

        ' Values past the header's last column, such as trailing empty fields, have no name and
        ' are not read.
        ReDim strFieldValues(UBound(mFieldNames))

        intRecPos = 1
        ' Example for A;"x;y";;5: A ends at the ';' at 2. The quoted field runs from 3 to the ';'
        ' at 8, giving "x;y". The ';' at 9 is an empty field, and 5 has no ';' after it, so it
        ' takes the rest.
        While intRecPos <= Len(mFileRow) And intJ <= UBound(strFieldValues)
            intI = 0

            If Mid(mFileRow, intRecPos, 1) = ";" Then  'Empty field
                strFieldValues(intJ) = ""
                intRecPos = intRecPos + 1
            Else
                ' Inside a quoted field the first quote after the opening one sets blnQuote and a
                ' doubled quote clears it again, so only a ';' after an odd number of quotes ends
                ' the field.
                If Mid(mFileRow, intRecPos, 1) = Chr(34) Then
                    blnQuote = False
                    intI = intRecPos + 1

                    While intI <= Len(mFileRow)
                        If Mid(mFileRow, intI, 1) = Chr(34) Then
                            blnQuote = Not blnQuote
                        ElseIf Mid(mFileRow, intI, 1) = ";" And blnQuote = True Then
                            Exit While
                        End If
                        intI = intI + 1
                    End While

                    If intI = 1 Then intI = Len(mFileRow) + 1
                Else
                    intI = InStr(intRecPos, mFileRow, ";")
                End If

                ' InStr returns 0 for the last field, which then takes the remainder of the line.
                If intI < 1 Then
                    strFieldValues(intJ) = Trim$(Mid$(mFileRow, intRecPos))
                    intRecPos = Len(mFileRow) + 1
                Else
                    strFieldValues(intJ) = Trim$(Mid$(mFileRow, intRecPos, intI - intRecPos))
                    intRecPos = intI + 1
                End If

                ' One pair of surrounding quotes is removed; doubled quotes inside stay until a
                ' later Replace.
                If Left(strFieldValues(intJ), 1) = Chr(34) And Right(strFieldValues(intJ), 1) = Chr(34) Then
                    strFieldValues(intJ) = Mid(strFieldValues(intJ), 2, Len(strFieldValues(intJ)) - 2)
                End If
            End If

            intJ = intJ + 1
        End While

        For intJ = 0 To UBound(mFieldNames)

            strField = If(Left(Trim(mFieldNames(intJ)), 1) = Chr(34) And _
                           Right(Trim(mFieldNames(intJ)), 1) = Chr(34), _
                    Mid(Trim(mFieldNames(intJ)), 2, Len(Trim(mFieldNames(intJ))) - 2), _
                    Trim(mFieldNames(intJ)))
            strValues = Trim(strFieldValues(intJ))
            strResult = ""

            ' A value that is empty or just "" leaves its column out of the insert.
            If Not (strValues = "") And Not (strValues = Chr(34) & Chr(34)) Then
                If strField = "CRCapitalAssets" Or strField = "CRCapitalAssetsCat" _
                Or strField = "BRAccount" _
                Or strField = "GRArticle" Or strField = "GRCompany" Or strField = "GRProject" Or strField = "GRDepartment" _
                Or strField = "EREmployee" _
                Or strField = "DRStore" _
                Or strField = "GRUnit" Or strField = "GRTax" _
                Or strField = "GARegister1" Or strField = "GARegister2" Or strField = "GARegister3" _
                Or strField = "GARegister4" Or strField = "GARegister5" _
                Or strField = "GBRegister1" Or strField = "GBRegister2" Or strField = "GBRegister3" _
                Or strField = "GBRegister4" Or strField = "GBRegister5" Then

                    ' Doubled quotes collapse to one only in values longer than two characters.
                    If Len(strValues) > 2 Then strValues = Replace(strValues, Chr(34) & Chr(34), Chr(34))

                    For intI = 0 To UBound(mFieldNames)
                        ' A companion column named like GRTax_Name supplies the name for a
                        ' register entry created below; only the first such column is used.
                        If Replace(Trim(mFieldNames(intI)), Chr(34), "") = strField & "_Name" Then
                            If Not Trim(strFieldValues(intI)) = Chr(34) & Chr(34) Then
                                strResult = Replace(strFieldValues(intI), Chr(34) & Chr(34), Chr(34))
                            End If
                            Exit For
                        End If
                    Next

                    ' The lookup is by Code, and a missing code is added. strResult carries the
                    ' companion name in and is reused below as the row's error text.
                    lngIDReg = GetRegisterID(strField, strValues, , False, strResult)

                    ' The asset and unit IDs are kept for the CRCapitalAssets and article updates
                    ' after the insert.
                    If strField = "CRCapitalAssets" And lngIDReg <> 0 Then lngIDAsset = lngIDReg
                    If strField = "GRUnit" And lngIDReg <> 0 Then lngIDUnit = lngIDReg

                    ' Column mapping examples: GRTax gives IDGRTax, CRCapitalAssetsCat gives
                    ' IDReceiverCACat, GRProject gives IDReceiverProject (Mid from 3 drops two
                    ' letters), and GARegister1 gives IDReceiverGARegister1.
                    If strField = "CRCapitalAssets" Or strField = "BRAccount" _
                        Or strField = "GRCompany" Or strField = "GRTax" Or strField = "GRUnit" Then

                        strUpdateDetail = strUpdateDetail & ", ID" & strField

                    ElseIf strField = "CRCapitalAssetsCat" Then

                        strUpdateDetail = strUpdateDetail & ", IDReceiverCACat"

                    ElseIf strField = "EREmployee" Then

                        strUpdateDetail = strUpdateDetail & ", IDReceiverWorker"

                    ElseIf strField = "GRProject" Or strField = "GRDepartment" Or strField = "DRStore" _
                    Or strField = "GRArticle" Then

                        strUpdateDetail = strUpdateDetail & ", IDReceiver" & Mid(strField, 3)

                    Else
                        strUpdateDetail = strUpdateDetail & ", IDReceiver" & strField
                    End If

                    ' A code that could be neither found nor added fails the row before anything
                    ' is inserted.
                    If lngIDReg = 0 Then
                        strResult = UIStrings.SStr(UIStrings.safStrings.str_ErrAdd) & " " & mSAFConnect.Parent.Translate(strField) & ": " & strValues
                        GoTo fail
                    Else
                        strSQLU = strSQLU & ", " & lngIDReg
                    End If
                Else
                    ' Outside the register list all quotes are removed, and a column matching none
                    ' of the names below adds nothing to the insert.
                    strValues = Replace(Trim(strValues), Chr(34), "")
                    If strField = "ChargeTo" Or strField = "DocDate" Then
                        strUpdateDetail = strUpdateDetail & ", " & strField
                        strSQLU = strSQLU & ", " & SQLDate(strValues)
                    ElseIf strField = "Quantity" Then
                        strValues = Replace(strValues, " ", "")
                        strUpdateDetail = strUpdateDetail & ", Quantity, BaseQuantity"
                        ' Spaces are removed first, so "1 000" becomes "1000", and the one value
                        ' fills both Quantity and BaseQuantity.
                        strSQLU = strSQLU & ", " & SQLDouble(strValues) & ", " & SQLDouble(strValues)
                    ElseIf strField = "Amount" Then
                        strValues = Replace(strValues, " ", "")
                        ' Amount fills DepreciatedCost too, unless the file has a DepreciatedCost
                        ' column of its own.
                        If Array.Exists(mFieldNames, Function(strName) Replace(Trim(strName), Chr(34), "") = "DepreciatedCost") Then
                            strUpdateDetail = strUpdateDetail & ", " & strField
                            strSQLU = strSQLU & ", " & SQLDouble(strValues)
                        Else
                            strUpdateDetail = strUpdateDetail & ", " & strField & ", DepreciatedCost"
                            strSQLU = strSQLU & ", " & SQLDouble(strValues) & ", " & SQLDouble(strValues)
                        End If
                    ElseIf strField = "DepreciationRate" Or strField = "BasicCost" Or strField = "DepreciatedCost" Then
                        strValues = Replace(strValues, " ", "")
                        strUpdateDetail = strUpdateDetail & ", " & strField
                        strSQLU = strSQLU & ", " & SQLDouble(strValues)
                    ElseIf strField = "Explanation" Or strField = "DepreciationBegin" Then
                        strUpdateDetail = strUpdateDetail & ", " & strField
                        ' Text values are quoted, with single quotes doubled for SQL.
                        strSQLU = strSQLU & ", '" & Replace(strValues, "'", "''") & "'"
                    End If
                End If
            End If
        Next

        Dim strAssetUpdate As String
        Dim objRecDetail As ISAFObject

        strAssetUpdate = ""

        ' Opened empty only so that Fields.Exists can check the user-field columns below.
        objRecDetail = mSAFConnect.Parent.InitObject("CRCapitalAssets", "", "1=0", "", SAFRecordSetType.RECORDSET_CURSOR_STATIC)

        For intJ = 0 To UBound(mFieldNames)
            ' This second pass strips every quote from the name, unlike the first, which strips
            ' only surrounding ones.
            strField = Replace(Trim(mFieldNames(intJ)), Chr(34), "")
            strValues = Trim(strFieldValues(intJ))

            If Not (strValues = "") And Not (strValues = Chr(34) & Chr(34)) Then
                ' Account columns are resolved in BRAccount and the unit in GRUnit, both by Code
                ' and created if missing; a zero ID is skipped here without failing the row.
                If strField = "AssetsAccount" Or strField = "ExpenseAccount" Or strField = "RealExpenseAccount" _
                    Or strField = "AmortAccount" Or strField = "GRUnit" Then

                    If Len(strValues) > 2 Then strValues = Replace(strValues, Chr(34) & Chr(34), Chr(34))
                    If strField = "GRUnit" Then
                        lngIDReg = GetRegisterID(strField, strValues, , False, "")
                    Else
                        lngIDReg = GetRegisterID("BRAccount", strValues, , False, "")
                    End If
                    If Not lngIDReg = 0 Then
                        If strField = "GRUnit" Then
                            ' isnull keeps a unit the asset already has and sets this one only
                            ' where none is set.
                            strAssetUpdate = strAssetUpdate & ", ID" & strField & "=isnull(ID" & strField & "," & lngIDReg & ")"
                        Else
                            strAssetUpdate = strAssetUpdate & ", ID" & strField & "=" & lngIDReg
                        End If
                    End If

                ElseIf strField = "Description" Then
                    ' Descriptions of two characters or fewer are not written.
                    If Len(strValues) > 2 Then
                        strValues = Replace(strValues, Chr(34) & Chr(34), Chr(34))
                        strAssetUpdate = strAssetUpdate & ", " & strField & "='" & Replace(strValues, "'", "''") & "'"
                    End If
                ElseIf Left(strField, 18) = "CRCapitalAssets.U_" Then
                    strField = Replace(strField, "CRCapitalAssets.", "")
                    If Len(strValues) > 2 Then
                        If objRecDetail.Fields.Exists(strField) Then
                            strValues = Replace(strValues, Chr(34) & Chr(34), Chr(34))
                            strAssetUpdate = strAssetUpdate & ", " & strField & "='" & Replace(strValues, "'", "''") & "'"
                        End If
                    End If
                End If
            End If
        Next

        ' The update targets lngIDAsset, which is 0 when the row had no asset code, so the WHERE
        ' then matches ID=0.
        If strAssetUpdate <> "" Then
            ' Mid from 3 removes the leading ", ". The results of this and the unit update below
            ' are not checked, so the row still returns "OK!".
            mSAFConnect.ExecuteSQL("UPDATE CRCapitalAssets SET " & Mid(strAssetUpdate, 3) & " WHERE ID=" & lngIDAsset, SQLExecuteEnum.SQL_SILENT_ERROR)
        End If
        ' Example: header DocDate;GRTax;Amount gives INSERT INTO CADocRow (IDCADocument, DocName,
        ' DocDate, IDGRTax, Amount, DepreciatedCost), with values in the same order.
        strSQL = "INSERT INTO CADocRow (IDCADocument, DocName" & strUpdateDetail & ")" & vbCrLf & "VALUES (" & mIDCADocument & ", 'CDReceipts'" & strSQLU & ")"

        ' A row that the database refuses raises an error, and fail reports the row.
        strResult = ""
        On Error GoTo fail
        mSAFConnect.ExecuteSQL(strSQL)

        ' Sets the unit on every article referenced by any row of this document that still has
        ' none, not only on this row's article.
        If lngIDUnit <> 0 Then
            mSAFConnect.ExecuteSQL("update A" & vbCrLf & _
                                   "set A.IDGRUnit=" & lngIDUnit & vbCrLf & _
                                   "from CADocRow R, GRArticle A" & vbCrLf & _
                                   "where A.ID=R.IDReceiverArticle and R.IDCADocument=" & mIDCADocument & _
                                   " AND A.IDGRUnit IS NULL", SQLExecuteEnum.SQL_SILENT_ERROR)
        End If

        strResult = "OK!"

        GoTo over

' Reached from an unresolved register code with strResult already set, or from an error in the
' insert with strResult still empty.
fail:
        objRecDetail = Nothing

        If strResult = "" Then strResult = UIStrings.SStr(UIStrings.safStrings.str_ErrInsertRecord)


over:

        SaveRecord = strResult

    End Function

    ''' <summary>
    ''' Returns the ID of the RegName record whose Code (or FieldName) equals FieldValue, adding one
    ''' when none exists unless NotAdd is True. New records get the value as code and, unless
    ''' NameValue is given, as name (SurName for EREmployee). A failed add or any runtime error
    ''' leaves the result at 0.
    ''' </summary>
    Private Function GetRegisterID(ByVal RegName As String, ByVal FieldValue As String, Optional ByVal FieldName As String = "", Optional ByVal NotAdd As Boolean = False, Optional ByVal NameValue As String = "") As Integer

        Dim objReg As ISAFObject
        Dim strField As String

        strField = ""

        If FieldName = "" Then
            strField = "Code"
        Else
            strField = FieldName
        End If

        On Error GoTo fail2

        ' RegName and the field name go into the SQL as given; only the value's single quotes are
        ' doubled.
        objReg = mSAFConnect.Parent.InitObject("select ID from " & RegName & " where " & strField & "='" & Replace(FieldValue, "'", "''") & "'")

        If objReg.EOF Then
            If NotAdd = True Then
                GetRegisterID = 0
            Else
                objReg = mSAFConnect.Parent.InitObject(RegName, , "0=1", , SAFRecordSetType.RECORDSET_CURSOR_STATIC)

                With objReg
                    .AddNew()
                    .let_Field(strField, FieldValue)
                    .Field("code") = FieldValue

                    If strField = "ExportCode" Then
                        .Field("ExportCode") = FieldValue
                    End If

                    ' Type defaults for new records: articles get QuantityType B and accounts get
                    ' Type A.
                    If RegName = "GRArticle" Then
                        .Field("QuantityType") = "B"
                    ElseIf RegName = "BRAccount" Then
                        .Field("Type") = "A"
                    End If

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
                    ' The new ID is returned only when the record reports itself valid after
                    ' Update.
                    If .IsValid Then GetRegisterID = .Field("ID")
                End With
            End If

        Else
            GetRegisterID = objReg.Field("ID")
        End If


fail2:
        ' Reached on success and on error; the function value stays as set, or 0.
        objReg = Nothing

    End Function

    Public Function ExportData(SAFObject As ISAFObject, Selection As Object, FileName As String) As Object Implements SAFPluginNET.ISAFImportExportNET.ExportData

    End Function

    Public Property IsNETPlugin As Boolean Implements ISAFImportExportNET.IsNETPlugin

    Public Property Mode As String Implements ISAFImportExportNET.Mode

    Public Function SetOptions(SAFObject As ISAFObject, Selection As Object) As Boolean Implements ISAFImportExportNET.SetOptions

    End Function
End Class
