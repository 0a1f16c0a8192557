' Exports the rows of chosen store-balance inventories to a semicolon-separated text file, with
' one header line and then one line per inventory row. ExportData turns the caller's selection
' into a SQL condition on the inventory ID and queries the rows with their article, store, unit
' and account codes. It writes those rows and reports progress and the outcome through the host
' callback when one was set. Every exit after the first null check goes through Err_Export, which
' closes the file, restores the caller's filter and either shows a success or nothing-exported
' message or appends the error to a .err file beside the export.
Option Compare Text

Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFPluginNET
Imports Mellaria.SAF.SAFParamsTypeLib
Imports Mellaria.SAF.VB6Helper
Imports Mellaria.SAF.ServFunctions
Public Class StoreExport
    Implements ISAFImportExportNET

    ''' <summary>
    ''' Host callback for progress and messages. It may stay Nothing, and each use checks for that.
    ''' </summary>
    Private mCallback As ISAFCallback
    Private mProperties As ISAFParams
    Private mSAFConnect As ISAFConnect

    Private WriteOnly Property Callback() As ISAFCallback Implements ISAFImportExportNET.Callback
        Set(value As ISAFCallback)
            mCallback = value
        End Set
    End Property

    Private Property Properties() As ISAFParams Implements ISAFImportExportNET.Properties
        Get
            Return mProperties
        End Get
        Set(value As ISAFParams)
            mProperties = value
        End Set
    End Property

    Private Sub Class_Initialize()
        ' The params object exists from construction, so ExportData can set Refresh on it without
        ' a null check.
        mProperties = VB6Helper.VB6Helper.CreateParams
        ' The file mask is set once at construction, in the language that CreatePlugin set.
        SAFServFunctions.ParamsValue(mProperties, "FileMask") = UIStrings.SStr(UIStrings.safStrings.strStoreFileMask, "", "")
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize()
    End Sub

    Private Sub Class_Terminate()
        mProperties = Nothing
    End Sub

    Public Function ExportData(SAFObject As ISAFObject, Selection As Object, FileName As String) As Object Implements ISAFImportExportNET.ExportData
        Dim Filter As String = ""
        Dim OldFilter As String
        Dim i As Integer
        Dim ValMess As String = ""
        Dim ArrSel() As String
        Dim DPInventoryB As ISAFObject
        Dim IsEmpty As Boolean
        Dim objWriter As System.IO.StreamWriter

        Const sSeparator As String = ";"


        On Error GoTo Err_Export
        ' ValMess starts as the data error text and is cleared only after a full write or an empty
        ' result. Any earlier jump to Err_Export, from a runtime error or a missing selection, is
        ' therefore reported as a failure.
        ValMess = UIStrings.SStr(UIStrings.safStrings.str_ErrDataError)

        If SAFObject Is Nothing Then
            Exit Function
        End If
        ' The caller's own filter, which Err_Export puts back.
        OldFilter = SAFObject.Filter

        ' The .txt extension is added only to a non-blank name that contains a backslash. Under
        ' Option Compare Text the check is case-insensitive, so "D:\x.TXT" stays as is and "D:\x"
        ' becomes "D:\x.txt".
        If Not Trim(FileName) = "" Then
            If InStr(FileName, "\") > 0 Then
                If UCase(Right(FileName, 4)) <> ".txt" Then
                    FileName = FileName & ".txt"
                End If
            End If
        End If

        ' A missing selection goes straight to Err_Export with ValMess still set, so it is logged
        ' and shown as a data error.
        If IsNothing(Selection) Then
            GoTo Err_Export
        Else
            If IsArray(Selection) Then
                ' An array as long as the object's record count is taken to mean all records, so
                ' the object's current filter is used instead of an ID list. An empty filter
                ' leaves Filter blank, and every inventory row is exported.
                If UBound(Selection) + 1 = SAFObject.Count Then
                    ' The object's filter is on the inventories, so it picks the inventories whose
                    ' rows are exported.
                    If SAFObject.Filter <> "" Then Filter = " AND R.IDDPInventoryB IN (SELECT ID FROM DPInventoryB WHERE " & SAFObject.Filter & ")"
                Else
                    ReDim ArrSel(UBound(Selection))
                    For i = LBound(Selection) To UBound(Selection)
                        ' Each element goes through CLng, so the IN list holds whole numbers, and
                        ' a non-numeric element raises an error that lands in Err_Export. For
                        ' Selection {4, 12} the condition is " AND R.IDDPInventoryB IN (4,12)".
                        ArrSel(i) = CStr(CLng(CType(Selection, Array).GetValue(i)))
                    Next i
                    Filter = Join(ArrSel, ",")
                    ' After the loop i equals UBound + 1, so for a zero-based array i = 1 means
                    ' one inventory was selected. That case sets Refresh to RefreshCurrent, as the
                    ' single numeric ID below does.
                    If i = 1 Then
                        SAFServFunctions.ParamsValue(mProperties, "Refresh") = "RefreshCurrent"
                    End If
                    Filter = " AND R.IDDPInventoryB IN (" & Filter & ")"
                End If
            Else
                ' A single number selects one inventory; for example, 7 gives " AND
                ' R.IDDPInventoryB=7".
                If IsNumeric(Selection) Then
                    Filter = " AND R.IDDPInventoryB=" & CStr(CLng(Selection))
                    SAFServFunctions.ParamsValue(mProperties, "Refresh") = "RefreshCurrent"
                Else
                    ' Here the selection is a filter expression. It is applied to the caller's
                    ' object, whose own filter Err_Export later puts back.
                    With SAFObject
                        .Filter = Selection
                        Do Until .EOF
                            Filter = Filter & "," & .Field("ID")
                            .NextRec()
                        Loop
                    End With
                    ' NULL comes before the leading comma. For example, ",5,9" becomes "NULL,5,9", so a
                    ' filter that matches no inventory still gives a valid list.
                    Filter = " AND R.IDDPInventoryB IN (NULL" & Filter & ")"
                End If
            End If
        End If


        If Not mCallback Is Nothing Then
            mCallback.Notify(123, enuSAFNotifies.enumMsgState, "", 1)
        End If

        ' articol, gestiune, unitate de masura, 

        DPInventoryB = SAFObject.SAFConnect.Parent.InitObject("SELECT R.TotalQuantity as Quantity, R.AmountBase, R.AmountRef, A.Code AS DXCGRArticle, S.Code AS DXCDRStore, U.Code AS DXCGRUnit" & vbCrLf &
            vbTab & ", A1.Code AS DXCStoreAccount, A2.Code AS DXCRealAccount, A3.Code AS DXCRealExpenseAccount, A4.Code AS DXCExpenseAccount" & vbCrLf &
            "FROM DPInventoryBRow R with (nolock)" & vbCrLf &
            vbTab & "INNER JOIN GRArticle A with (nolock) ON A.ID=R.IDGRArticle" & vbCrLf &
            vbTab & "INNER JOIN DRStore S with (nolock) ON S.ID=R.IDDRStore" & vbCrLf &
            vbTab & "LEFT JOIN GRUnit U with (nolock) ON U.ID=A.IDGRUnit" & vbCrLf &
            vbTab & "LEFT JOIN BRAccount A1 with (nolock) ON A1.ID=A.IDStoreAccount" & vbCrLf &
            vbTab & "LEFT JOIN BRAccount A2 with (nolock) ON A2.ID=A.IDRealAccount" & vbCrLf &
            vbTab & "LEFT JOIN BRAccount A3 with (nolock) ON A3.ID=A.IDRealExpenseAccount" & vbCrLf &
            vbTab & "LEFT JOIN BRAccount A4 with (nolock) ON A4.ID=A.IDExpenseAccount" & vbCrLf &
            "WHERE 1=1" & Filter, "", "", "", SAFRecordSetType.enumRSReadOnly)

        ' In the query above, the inner joins keep only rows with an existing article and store,
        ' while a missing unit or account comes back empty through the left joins. "WHERE 1=1"
        ' lets Filter always begin with AND. The count reported here is the row count plus one.
        If Not mCallback Is Nothing Then
            mCallback.Notify(123, enuSAFNotifies.enumMsgCount, "", DPInventoryB.Count + 1)
        End If

        Dim ExportRecord As String = ""

        ' Any existing file is deleted and then opened without append, in the platform's default
        ' encoding, with CRLF line ends.
        If System.IO.File.Exists(FileName) = True Then
            System.IO.File.Delete(FileName)
        End If

        objWriter = New System.IO.StreamWriter(FileName, False, System.Text.Encoding.Default)
        objWriter.NewLine = vbCrLf

        With DPInventoryB
            ' With no rows, the empty file is closed without a header and ValMess is cleared.
            ' Err_Export then shows the nothing-exported message rather than an error.
            If .EOF Then
                IsEmpty = True
                objWriter.Close()
                ValMess = ""
                GoTo Err_Export
            Else
                ' The header's column order matches the order in which the loop below writes each
                ' row's fields.
                ExportRecord = Chr(34) & "Quantity" & Chr(34) & sSeparator & Chr(34) & "AmountBase" & Chr(34) & sSeparator & Chr(34) & "AmountRef" & Chr(34) & sSeparator & Chr(34) & "GRArticle" & Chr(34) & sSeparator & Chr(34) & "GRUnit" & Chr(34) & sSeparator & Chr(34) & "StoreAccount" & Chr(34) & sSeparator & Chr(34) & "RealAccount" & Chr(34) & sSeparator & Chr(34) & "RealExpenseAccount" & Chr(34) & sSeparator & Chr(34) & "ExpenseAccount" & Chr(34) & sSeparator & Chr(34) & "DRStore" & Chr(34)
                objWriter.WriteLine(ExportRecord)
                Do Until .EOF
                    ' Numbers are written unquoted with fixed decimals: quantity to ten places and
                    ' amounts to two. Codes are quoted with inner quotes doubled, so ab"c becomes
                    ' "ab""c".
                    ExportRecord = VB6Helper.VB6Helper.Vb6Format(.Field("Quantity"), "0.0000000000")
                    ExportRecord = ExportRecord & sSeparator & VB6Helper.VB6Helper.Vb6Format(.Field("AmountBase"), "0.00")
                    ExportRecord = ExportRecord & sSeparator & VB6Helper.VB6Helper.Vb6Format(.Field("AmountRef"), "0.00")
                    ExportRecord = ExportRecord & sSeparator & Chr(34) & Replace(.Field("DXCGRArticle"), Chr(34), Chr(34) & Chr(34)) & Chr(34)
                    ExportRecord = ExportRecord & sSeparator & Chr(34) & Replace(.Field("DXCGRUnit"), Chr(34), Chr(34) & Chr(34)) & Chr(34)
                    ExportRecord = ExportRecord & sSeparator & Chr(34) & Replace(.Field("DXCStoreAccount"), Chr(34), Chr(34) & Chr(34)) & Chr(34)
                    ExportRecord = ExportRecord & sSeparator & Chr(34) & Replace(.Field("DXCRealAccount"), Chr(34), Chr(34) & Chr(34)) & Chr(34)
                    ExportRecord = ExportRecord & sSeparator & Chr(34) & Replace(.Field("DXCRealExpenseAccount"), Chr(34), Chr(34) & Chr(34)) & Chr(34)
                    ExportRecord = ExportRecord & sSeparator & Chr(34) & Replace(.Field("DXCExpenseAccount"), Chr(34), Chr(34) & Chr(34)) & Chr(34)
                    ExportRecord = ExportRecord & sSeparator & Chr(34) & Replace(.Field("DXCDRStore"), Chr(34), Chr(34) & Chr(34)) & Chr(34)
                    objWriter.WriteLine(ExportRecord)
                    i = i + 1
                    If Not mCallback Is Nothing Then
                        ' One state notification per written row advances the progress count
                        ' reported before the loop.
                        mCallback.Notify(123, enuSAFNotifies.enumMsgState, "", Nothing)
                    End If
                    .NextRec()
                Loop
            End If
        End With

        objWriter.Close()
        ValMess = ""

Err_Export:
        ' The runtime error's text is kept before GoTo -1 ends its handler, so that errors during
        ' cleanup and logging are ignored and the handler itself cannot fail.
        Dim ErrText As String = Err.Description
        On Error GoTo -1
        On Error Resume Next
        ' Closes the export file that a runtime error while writing left open.
        If Not objWriter Is Nothing Then objWriter.Close()
        ' Puts back the caller's own filter, which a filter selection above replaced.
        SAFObject.Filter = OldFilter
        DPInventoryB = Nothing

        ' An empty ValMess covers both a full export and an empty result, and IsEmpty picks which
        ' message is shown.
        If ValMess = "" Then
            If Not mCallback Is Nothing Then
                mCallback.Notify(124, enuSAFNotifies.enumMsgEnd, "", Nothing)
                If IsEmpty Then
                    mCallback.MsgBox(124, UIStrings.SStr(UIStrings.safStrings.str_ErrExportNothing) & vbCrLf & UIStrings.SStr(UIStrings.safStrings.str_ErrArtDepMissing), SAFMsgBoxStyle.enumOKOnly, "", "", 0)
                Else
                    mCallback.MsgBox(124, UIStrings.SStr(UIStrings.safStrings.str_ExportOK), SAFMsgBoxStyle.enumOKOnly, "", "", 0)
                End If
            End If
        Else
            ' The error log sits beside the export with ".txt" replaced by ".err" and is opened
            ' for append. Each failure adds a block stamped with the date and time, followed by
            ' ValMess and the runtime error text.
            objWriter = New System.IO.StreamWriter(Replace(FileName, ".txt", ".err"), True)
            With objWriter
                .Write(vbCrLf & "****** Errors " & Today & " " & TimeOfDay & " ******" & vbCrLf & ValMess & vbCrLf & ErrText)
            End With
            objWriter.Close()
            If Not mCallback Is Nothing Then
                mCallback.Notify(124, enuSAFNotifies.enumMsgEnd, " ", Nothing)
                mCallback.MsgBox(124, ValMess & vbCrLf & ErrText, SAFMsgBoxStyle.enumExclamation, "", "", 0)
            End If
        End If

        ' No return value is assigned anywhere in ExportData, so callers get Nothing.
        Err.Clear()
    End Function

    ''' <summary>
    ''' This class only exports: ImportData does nothing and returns Nothing, and ImportFileMask is
    ''' empty.
    ''' </summary>
    Public Function ImportData(SAFConnect As ISAFConnect, FileName As String) As Object Implements ISAFImportExportNET.ImportData

    End Function

    Public ReadOnly Property ImportFileMask() As String Implements ISAFImportExportNET.ImportFileMask
        Get
            Return ""
        End Get
    End Property

    Public Property IsNETPlugin As Boolean Implements ISAFImportExportNET.IsNETPlugin

    Public Property Mode As String Implements ISAFImportExportNET.Mode

    ''' <summary>
    ''' Returns True without looking at its arguments.
    ''' </summary>
    Public Function SetOptions(SAFObject As ISAFObject, Selection As Object) As Boolean Implements ISAFImportExportNET.SetOptions
        Return True
    End Function
End Class
