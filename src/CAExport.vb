' Exports depreciation report rows for capital assets to a semicolon-separated text file, and
' serves as an import/export plugin that supports export only. ExportData turns the selection into
' an SQL condition on report IDs and reads the names of the asset table's user fields that start
' with U_. It then runs one query that joins report rows to documents, assets and lookup tables,
' and writes a header plus one line per row. Progress and result messages go through the optional
' callback. Apart from the early return when no object is given, every path ends at the Finish
' label, which cleans up and reports success or the error. Option Compare Text makes the string
' comparisons below case-insensitive.
Option Compare Text

Imports Mellaria.SAF.ServFunctions
Imports Mellaria.SAF.VB6Helper
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.SAFPluginNET

Public Class CAExport : Implements ISAFImportExportNET

''' <summary>
''' Optional host callback; every use below checks it for Nothing, so the export still runs without
''' progress or messages.
''' </summary>
Private mCallback As ISAFCallback
''' <summary>
''' Shared parameter bag: the constructor puts a default FileMask in it, and ExportData writes
''' Refresh = RefreshCurrent into it when exactly one report is selected.
''' </summary>
Private mProperties As ISAFParams

Private mSAFConnect As ISAFConnect

Private WriteOnly Property ISAFImportExportNET_Callback() As ISAFCallback Implements ISAFImportExportNET.Callback
    Set(ByVal Value As ISAFCallback)
        mCallback = Value
    End Set
End Property

Private Property ISAFImportExportNET_Properties() As ISAFParams Implements ISAFImportExportNET.Properties
    Get
        ISAFImportExportNET_Properties = mProperties
    End Get
    Set(ByVal Value As ISAFParams)
        mProperties = Value
    End Set
End Property

Private Sub Class_Initialize()
    ' Gives the plugin its own parameter bag as soon as it is constructed, so Properties never
    ' starts as Nothing.
    mProperties = VB6Helper.VB6Helper.CreateParams

    ' Added default parameters
    ServFunctions.SAFServFunctions.ParamsValue(mProperties, "FileMask") = UIStrings.SStr(UIStrings.safStrings.strCAFileMask, "", "")
End Sub

Public Sub New()
    MyBase.New()
    ' The constructor runs the initializer, and Finalize runs the terminator.
    Class_Initialize()
End Sub

Private Sub Class_Terminate()
    mProperties = Nothing
End Sub

Protected Overrides Sub Finalize()
    Class_Terminate()
    MyBase.Finalize()
End Sub

''' <summary>
''' Returns Nothing on every path, because nothing assigns the result except the early return. The
''' outcome reaches the user only through the callback and the files written.
''' </summary>
Public Function ExportData(ByVal SAFObject As ISAFObject, ByVal Selection As Object, ByVal FileName As String) As Object Implements ISAFImportExportNET.ExportData
    Dim strFilter, strFieldName, strOldFilter As String
    Dim lngLine As Integer, blnNothingExported As Boolean
    Dim objCA, objRS As ISAFObject
    Dim strEx As String, strItems As String
    Dim oField As ISAFField, oFields As ISAFFields
    Dim oFile As IO.StreamWriter
    Dim astrCols() As String, strLine As String

    'Init

    strFilter = "" : strEx = ""

    With SAFObject
    ' From here on, any runtime error jumps to Finish. strEx already holds the data-error text by
    ' then, and only the successful paths clear it, so a non-empty strEx at Finish means failure.
    On Error GoTo Finish

    strEx = UIStrings.SStr(UIStrings.safStrings.str_ErrDataError)

        If SAFObject Is Nothing Then
            ' Returns before Finish runs, so no messages are shown and no error file is written.
            ExportData = Nothing
            Exit Function
        End If

        ' The caller's own filter, which Finish puts back.
        strOldFilter = .Filter

        'Managing strings
        If Trim(FileName) <> "" Then
            ' Adds .txt only to names that contain a backslash. Because of Option Compare Text,
            ' names already ending in .TXT are left alone. For example, C:\x\ca becomes
            ' C:\x\ca.txt.
            If InStr(FileName, "\") > 0 Then
                If UCase(Right(FileName, 4)) <> ".txt" Then
                    FileName = FileName + ".txt"
                End If
            End If
        End If

        'Getting the filter
        If IsNothing(Selection) Then
            ' With no selection, strEx still holds the error text, so Finish takes the error
            ' branch.
            GoTo Finish
        Else
            If IsArray(Selection) Then
                ' If the array has as many entries as the object has rows, it counts as all rows.
                ' The object's own filter is then reused instead of listing IDs, and an empty
                ' filter leaves strFilter empty, which exports every report row.
                If (UBound(Selection) + 1) = SAFObject.Count Then
                    ' The object's filter is on the reports, so it picks the reports whose rows
                    ' are exported.
                    If SAFObject.Filter <> "" Then strFilter = " AND P.IDCPReport IN (SELECT ID FROM CPReport WHERE " & SAFObject.Filter & ")"
                Else
                    ' Copies the selected IDs into a string array so they can be joined with
                    ' commas. For example, {4, 7} gives " AND P.IDCPReport IN (4,7)".
                    ReDim astrCols(0 To UBound(Selection))
                    For lngLine = LBound(Selection) To UBound(Selection)
                        astrCols(lngLine) = CType(Selection, Array).GetValue(lngLine)
                    Next

                    strFilter = Join(astrCols, ",")

                    ' After the loop, lngLine is one past UBound. It equals 1 only when a
                    ' zero-based array held a single ID.
                    If lngLine = 1 Then
                        ServFunctions.SAFServFunctions.ParamsValue(mProperties, "Refresh") = "RefreshCurrent"
                    End If

                    strFilter = " AND P.IDCPReport IN (" & strFilter & ")"
                End If
            ElseIf IsNumeric(Selection) Then
                ' A single numeric ID selects one report, so only the current item is flagged for
                ' refresh.
                strFilter = " AND P.IDCPReport=" & Selection
                ServFunctions.SAFServFunctions.ParamsValue(mProperties, "Refresh") = "RefreshCurrent"
            Else
                ' A string selection is used as a filter on the caller's object. The IDs of the
                ' rows it yields are then collected into a comma-prefixed list.
                With SAFObject
                    ' This changes the caller's object; Finish puts its own filter back.
                    .Filter = Selection

                    Do While Not .EOF
                        strFilter = strFilter & "," & .Field("ID")
                        .NextRec()
                    Loop
                End With

                ' NULL comes before the leading comma, e.g. ",5,9" becomes "NULL,5,9", so a filter that
                ' matches no report still gives a valid list.
                strFilter = " AND P.IDCPReport IN (NULL" & strFilter & ")"
            End If
        End If

        strItems = ""

        With SAFObject.SAFConnect.Parent
            ' The 1=0 condition returns no rows. The recordset is opened only to enumerate the
            ' asset table's fields.
            objCA = .InitObject("CRCapitalAssets", "", "1=0", "", SAFRecordSetType.RECORDSET_CURSOR_STATIC)

            oFields = objCA.Fields

            ' Slot 0 is left unused, so user fields occupy 1 to UBound. The heading loop and the
            ' row loop both start at 1 for this reason.
            ReDim astrCols(0 To 0)

            For Each oField In oFields
                strFieldName = oField.Name

                ' For example, fields U_Color and U_Size give strItems ", CA.U_Color, CA.U_Size"
                ' and astrCols {"", "U_Color", "U_Size"}. The query then returns them under their
                ' own names.
                If Left(strFieldName, 2) = "U_" Then
                    strItems = strItems & ", CA." & strFieldName
                    ReDim Preserve astrCols(0 To UBound(astrCols) + 1)
                    astrCols(UBound(astrCols)) = strFieldName
                End If
            Next

            objCA = Nothing
        End With

        If Not (mCallback Is Nothing) Then
            ' Reports one finished step for the schema read. This is the extra step counted in the
            ' total below.
            mCallback.Notify(123, enuSAFNotifies.SAFNotify_ItemDone, "", 1)
        End If

        With SAFObject.SAFConnect.Parent
            ' The inner joins drop report rows that have no document row or no asset. The left
            ' joins keep a row whose lookups are missing and return NULL codes for them. Register
            ' codes come from correlated subqueries on the document row's receiver IDs. WHERE 1=1
            ' lets strFilter always start with " AND", or be empty.
            objRS = .InitObject("SELECT P.ID, P.DepreciationRate, P.ChargeTo, P.DocDate, P.Quantity, P.BasicCost, P.Amount" & vbNewLine & _
                vbTab & ", CA.Code AS DXCCRCapitalAssets, CA.Name AS CapitalAssetsName, A.Code AS DXCBRAccount, Art.Code AS DXCGRArticle, C.Code AS DXCGRCompany, CA.Description" & vbNewLine & _
                vbTab & ", PR.Code AS DXCGRProject, D.Code AS DXCGRDepartment, S.Code AS DXCDRStore, E.Code AS DXCEREmployee, U.Code AS DXCGRUnit, T.Code AS DXCGRTax" & vbNewLine & _
                vbTab & ", (SELECT AR1.Code FROM GARegister1 AR1 WHERE AR1.ID=R.IDReceiverGARegister1) AS DXCGARegister1, (SELECT AR2.Code FROM GARegister2 AR2 WHERE AR2.ID=R.IDReceiverGARegister2) AS DXCGARegister2, (SELECT AR3.Code FROM GARegister3 AR3 WHERE AR3.ID=R.IDReceiverGARegister3) AS DXCGARegister3, (SELECT AR4.Code FROM GARegister4 AR4 WHERE AR4.ID=R.IDReceiverGARegister4) AS DXCGARegister4, (SELECT AR5.Code FROM GARegister5 AR5 WHERE AR5.ID=R.IDReceiverGARegister5) AS DXCGARegister5" & vbNewLine & _
                vbTab & ", (SELECT BR1.Code FROM GBRegister1 BR1 WHERE BR1.ID=R.IDReceiverGBRegister1) AS DXCGBRegister1, (SELECT BR2.Code FROM GBRegister2 BR2 WHERE BR2.ID=R.IDReceiverGBRegister2) AS DXCGBRegister2, (SELECT BR3.Code FROM GBRegister3 BR3 WHERE BR3.ID=R.IDReceiverGBRegister3) AS DXCGBRegister3, (SELECT BR4.Code FROM GBRegister4 BR4 WHERE BR4.ID=R.IDReceiverGBRegister4) AS DXCGBRegister4, (SELECT BR5.Code FROM GBRegister5 BR5 WHERE BR5.ID=R.IDReceiverGBRegister5) AS DXCGBRegister5" & vbNewLine & _
                vbTab & ", CA1.Code AS DXCAssetsAccount, CA2.Code AS DXCAmortAccount, CA3.Code AS DXCRealExpenseAccount, CA4.Code AS DXCExpenseAccount" & _
                strItems & vbNewLine & _
                "FROM CPReportRow P INNER JOIN CADocRow R ON R.ID=P.IDCADocRow" & vbNewLine & _
                vbTab & "INNER JOIN CRCapitalAssets CA ON CA.ID=P.IDCRCapitalAssets" & vbNewLine & _
                vbTab & "LEFT JOIN BRAccount A ON A.ID=P.IDBRAccount" & vbNewLine & _
                vbTab & "LEFT JOIN GRCompany C ON C.ID=P.IDGRCompany" & vbNewLine & _
                vbTab & "LEFT JOIN GRArticle Art ON Art.ID=P.IDGRArticle" & vbNewLine & _
                vbTab & "LEFT JOIN GRProject PR ON PR.ID=P.IDGRProject" & vbNewLine & _
                vbTab & "LEFT JOIN GRDepartment D ON D.ID=P.IDGRDepartment" & vbNewLine & _
                vbTab & "LEFT JOIN DRStore S ON S.ID=P.IDDRStore" & vbNewLine & _
                vbTab & "LEFT JOIN EREmployee E ON E.ID=P.IDEREmployee" & vbNewLine & _
                vbTab & "LEFT JOIN GRUnit U ON U.ID=R.IDGRUnit" & vbNewLine & _
                vbTab & "LEFT JOIN GRTax T ON T.ID=R.IDGRTax" & vbNewLine & _
                vbTab & "LEFT JOIN BRAccount CA1 ON CA1.ID=CA.IDAssetsAccount" & vbNewLine & _
                vbTab & "LEFT JOIN BRAccount CA2 ON CA2.ID=CA.IDAmortAccount" & vbNewLine & _
                vbTab & "LEFT JOIN BRAccount CA3 ON CA3.ID=CA.IDRealExpenseAccount" & vbNewLine & _
                vbTab & "LEFT JOIN BRAccount CA4 ON CA4.ID=CA.IDExpenseAccount" & vbNewLine & _
                "WHERE 1=1" & strFilter, "", "", "", SAFRecordSetType.enumRSReadOnly)
        End With

        If Not (mCallback Is Nothing) Then
            ' The total is the row count plus one, so that the schema step and one step per row
            ' add up to it.
            mCallback.Notify(123, enuSAFNotifies.SAFNotify_TotalItems, "", objRS.Count + 1)
        End If

        'Checks if the file exists delete it
        If IO.File.Exists(FileName) Then
            IO.File.Delete(FileName)
        End If

        'Checks new data
        oFile = New IO.StreamWriter(FileName, False, System.Text.Encoding.Default)
        oFile.NewLine = vbCrLf
        With objRS
            ' An empty result leaves an empty file, clears strEx and sets blnNothingExported, so
            ' Finish reports "nothing exported" rather than an error.
            If .EOF Then
                ' An empty result leaves a zero-length file, because it is closed before the
                ' header is written.
                blnNothingExported = True
                oFile.Close()
                strEx = ""
                GoTo Finish
            End If

            'Export found items
            strLine = """DepreciationRate"";""ChargeTo"";""DocDate"";""Quantity"";""BasicCost"";""Amount"";""CRCapitalAssets"";""CRCapitalAssets_Name"";""Description"";""AssetsAccount"";""AmortAccount"";""RealExpenseAccount"";""ExpenseAccount"";""BRAccount"";""GRArticle"";""GRCompany"";""GRProject"";""GRDepartment"";""EREmployee"";""DRStore"";""GRUnit"";""GRTax"";""GARegister1"";""GARegister2"";""GARegister3"";""GARegister4"";""GARegister5"";""GBRegister1"";""GBRegister2"";""GBRegister3"";""GBRegister4"";""GBRegister5"""

            'Setup UDF headings
            For lngLine = 1 To UBound(astrCols)
                ' User-field headings carry the table prefix, for example
                ' "CRCapitalAssets.U_Color".
                strLine = strLine + ";""CRCapitalAssets." & astrCols(lngLine) & """"
            Next
            oFile.WriteLine(strLine)

            Do While Not .EOF
                ' Numbers use fixed decimals: two for money and rates, ten for quantity. Dates are
                ' written as day.month with a two-digit year.
                strLine = VB6Helper.VB6Helper.Vb6Format(.Field("DepreciationRate"), "0.00")

                strLine = strLine & ";" & VB6Helper.VB6Helper.Vb6Format(.Field("ChargeTo"), "dd.mm.yy")
                strLine = strLine & ";" & VB6Helper.VB6Helper.Vb6Format(.Field("DocDate"), "dd.mm.yy")
                strLine = strLine & ";" & VB6Helper.VB6Helper.Vb6Format(.Field("Quantity"), "0.0000000000")
                strLine = strLine & ";" & VB6Helper.VB6Helper.Vb6Format(.Field("BasicCost"), "0.00")
                strLine = strLine & ";" & VB6Helper.VB6Helper.Vb6Format(.Field("Amount"), "0.00")
                ' Text fields are quoted, and any embedded quote is doubled. For example, 12"x is
                ' written as "12""x".
                strLine = strLine & ";""" & Replace(.Field("DXCCRCapitalAssets"), """", """""") & """"
                strLine = strLine & ";""" & Replace(.Field("CapitalAssetsName"), """", """""") & """"
                ' Line breaks in the description become spaces, so that each record stays on a
                ' single line of the file.
                strLine = strLine & ";""" & Replace(Replace(.Field("Description"), vbNewLine, " "), """", """""") & """"
                strLine = strLine & ";""" & Replace(.Field("DXCAssetsAccount"), """", """""") & """"
                strLine = strLine & ";""" & Replace(.Field("DXCAmortAccount"), """", """""") & """"
                strLine = strLine & ";""" & Replace(.Field("DXCRealExpenseAccount"), """", """""") & """"
                strLine = strLine & ";""" & Replace(.Field("DXCExpenseAccount"), """", """""") & """"
                strLine = strLine & ";""" & Replace(.Field("DXCBRAccount"), """", """""") & """"
                strLine = strLine & ";""" & Replace(.Field("DXCGRArticle"), """", """""") & """"
                strLine = strLine & ";""" & Replace(.Field("DXCGRCompany"), """", """""") & """"
                strLine = strLine & ";""" & Replace(.Field("DXCGRProject"), """", """""") & """"
                strLine = strLine & ";""" & Replace(.Field("DXCGRDepartment"), """", """""") & """"
                strLine = strLine & ";""" & Replace(.Field("DXCEREmployee"), """", """""") & """"
                strLine = strLine & ";""" & Replace(.Field("DXCDRStore"), """", """""") & """"
                strLine = strLine & ";""" & Replace(.Field("DXCGRUnit"), """", """""") & """"
                strLine = strLine & ";""" & Replace(.Field("DXCGRTax"), """", """""") & """"

                strLine = strLine & ";""" & Replace(.Field("DXCGARegister1"), """", """""") & """"
                strLine = strLine & ";""" & Replace(.Field("DXCGARegister2"), """", """""") & """"
                strLine = strLine & ";""" & Replace(.Field("DXCGARegister3"), """", """""") & """"
                strLine = strLine & ";""" & Replace(.Field("DXCGARegister4"), """", """""") & """"
                strLine = strLine & ";""" & Replace(.Field("DXCGARegister5"), """", """""") & """"

                strLine = strLine & ";""" & Replace(.Field("DXCGBRegister1"), """", """""") & """"
                strLine = strLine & ";""" & Replace(.Field("DXCGBRegister2"), """", """""") & """"
                strLine = strLine & ";""" & Replace(.Field("DXCGBRegister3"), """", """""") & """"
                strLine = strLine & ";""" & Replace(.Field("DXCGBRegister4"), """", """""") & """"
                strLine = strLine & ";""" & Replace(.Field("DXCGBRegister5"), """", """""") & """"

                For lngLine = 1 To UBound(astrCols)
                    ' User fields are written in the same order as their headings, which is the
                    ' order of astrCols.
                    strLine = strLine & ";""" & Replace(.Field(astrCols(lngLine)), """", """""") & """"
                Next

                oFile.WriteLine(strLine)

                If Not (mCallback Is Nothing) Then
                    ' Advances the host's progress by one for each row written.
                    mCallback.Notify(123, enuSAFNotifies.SAFNotify_ItemDone, "", Nothing)
                End If

                .NextRec()
            Loop
        End With

        ' Clearing strEx after a complete write is what makes Finish take the success branch.
        oFile.Close()

        strEx = ""
Finish:
        ' The runtime error's text is kept before GoTo -1 ends its handler, so that cleanup runs to
        ' the end even if one of its steps fails.
        Dim strErrText As String = Err.Description
        ' GoTo -1 ends the active error handler. Resume Next then lets each cleanup step run even
        ' if an earlier step fails.
        On Error GoTo -1
        On Error Resume Next

        ' Closes the output file that a runtime error while writing left open.
        If Not (oFile Is Nothing) Then oFile.Close()
        ' Puts back the caller's own filter, which a string selection replaced.
        .Filter = strOldFilter
        ' Releases the result recordset on every path through Finish.
        objRS = Nothing

        ' An empty strEx means either a full export or an empty result. blnNothingExported tells
        ' the two apart, so the user sees "nothing exported" instead of "export OK".
        If strEx = "" Then
            If Not (mCallback Is Nothing) Then
                mCallback.Notify(124, enuSAFNotifies.SAFNotify_Finished, "", Nothing)
                If blnNothingExported Then
                    mCallback.MsgBox(124, UIStrings.SStr(UIStrings.safStrings.str_ErrExportNothing) _
                        & vbNewLine & UIStrings.SStr(UIStrings.safStrings.str_ErrArtDepMissing), SAFMsgBoxStyle.enumOKOnly, "", "", 0)
                Else
                    mCallback.MsgBox(124, UIStrings.SStr(UIStrings.safStrings.str_ExportOK), SAFMsgBoxStyle.enumOKOnly, "", "", 0)
                End If
            End If
        Else
            ' Appends to a log beside the output file, with every .txt in the path changed to
            ' .err, for example ca.txt becomes ca.err. Each failure adds a timestamped block that
            ' holds the generic error text and the runtime error's description.
            oFile = New IO.StreamWriter(Replace(FileName, ".txt", ".err"), True)
            oFile.Write(vbNewLine & "****** Errors " & Today() & " " & TimeOfDay() & " ******" & vbNewLine _
                & strEx & vbNewLine & strErrText)
            oFile.Close()

            If Not (mCallback Is Nothing) Then
                mCallback.Notify(124, enuSAFNotifies.SAFNotify_Finished, " ", Nothing)
                ' Shows the same text that was logged, using the error style.
                mCallback.MsgBox(124, strEx & vbNewLine & strErrText, SAFMsgBoxStyle.SAFMsgBox_Error, "", "", 0)
            End If
        End If

        ' Clears the error state so that nothing left over from the export reaches the caller.
        Err.Clear()
    End With
End Function

Public Function ImportData(ByVal SAFConnect As ISAFConnect, ByVal FileName As String) As Object Implements ISAFImportExportNET.ImportData
    ' Import is not provided: the function returns Nothing without reading the file.
    ImportData = Nothing
End Function

Public ReadOnly Property ImportFileMask() As String Implements ISAFImportExportNET.ImportFileMask
    Get
        ' An empty mask matches the lack of import support.
        ImportFileMask = ""
    End Get
End Property

Public Property IsNETPlugin() As Boolean Implements ISAFImportExportNET.IsNETPlugin

Public Property Mode() As String Implements ISAFImportExportNET.Mode

Public Function SetOptions(ByVal SAFObject As ISAFObject, ByVal Selection As Object) As Boolean Implements ISAFImportExportNET.SetOptions
    ' Accepts every selection without showing any options, so the host goes straight on to
    ' ExportData.
    SetOptions = True
End Function
End Class
