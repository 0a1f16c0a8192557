' Keeps a per-language table of interface messages and a tolerant date parser. LoadSAFStrings
' fills the table through Map_Str, and it must run before SStr, which reads the table. SStr picks
' the text for the current gSAFLanguage, falls back to English, and fills "%s" placeholders with
' the given arguments.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.VB6Helper

Module UIStrings

    ''' <summary>
    ''' Selects the table column that SStr reads. Any value outside the SAFEnglish..SAFRussian range
    ''' makes SStr use English.
    ''' </summary>
    Public gSAFLanguage As SAFLanguageEnum
    ''' <summary>
    ''' str_First and str_Last are bounds only: SStr returns "" for them, and str_Last sizes the
    ''' table, so new IDs must go before str_Last.
    ''' </summary>
    Public Enum safStrings
        str_First = 0
        strCAFileMask
        strStoreFileMask
        str_ImpMessages            'Import messages
        str_ImportOK               'Document imported successfully
        str_ExportOK               'Document exported successfully
        str_ErrInsertHeader        'Error on inserting document header!
        str_ErrDataError           'Document export error: 
        str_ErrDocDate             'Document date is missing or represented in wrong format!
        str_ErrPartnerCode         'Customer code is empty!
        str_ErrArticleCode         'Article code is empty!
        str_ErrAmountIsEmpty
        str_ErrExportCodesNotFound 'Export codes for %s not found
        str_ErrInvalidTableFormat  'Import table in wrong format
        str_ErrInsertRecord        'Error on inserting record!
        str_ErrNoCorrectRows       'Import file does not contain correct records!
        str_ErrExportNothing       'Nothing to export!
        str_ErrArtDepMissing       'Article or department missing.
        str_ErrAdd                 'Can not add 
        str_ErrDocNoMissing        'Document number not given!
        str_ErrDocumentMissing     'Document missing!
        str_ErrDuplicateDocument   'There are more than one document with this number!
        str_ErrOpenFile            'Error on opening import file!
        str_Last
    End Enum


    ''' <summary>
    ''' Rows are indexed by safStrings and columns by SAFLanguageEnum values. Rows never passed to
    ''' Map_Str stay Nothing.
    ''' </summary>
    Private strArray(,) As String

    Public Sub LoadSAFStrings()
        ' Both bounds are inclusive upper bounds, so there are rows 0..str_Last and language
        ' columns 0..5.
        ReDim strArray(safStrings.str_Last, 5)

        Map_Str(safStrings.strCAFileMask, "Capital Assets Balance (*%s.txt;*%s.csv)|*%s.txt;*%s.csv", "Põhivara saldod (*%s.txt;*%s.csv)|*%s.txt;*%s.csv")
        Map_Str(safStrings.strStoreFileMask, "Store Balance (*%s.txt;*%s.csv)|*%s.txt;*%s.csv", "Lao saldod (*%s.txt;*%s.csv)|*%s.txt;*%s.csv")
        Map_Str(safStrings.str_ImpMessages, "Import messages", "Impordi tulemused")
        Map_Str(safStrings.str_ImportOK, "Document imported successfully", "Dokumendi import õnnestus")
        Map_Str(safStrings.str_ExportOK, "Document exported successfully", "Dokumendi eksport õnnestus")
        Map_Str(safStrings.str_ErrInsertHeader, "Error on inserting document header!", "Viga dokumendi päise lisamisel!")
        Map_Str(safStrings.str_ErrDataError, "Document export error: ", "Viga dokumentide ekspordil: ")
        Map_Str(safStrings.str_ErrDocDate, "Document date is missing or represented in wrong format!", "Dokumendi kuupäev on vigane või puudub!")
        Map_Str(safStrings.str_ErrPartnerCode, "Customer code is empty!", "Kliendi kood on tühi!")
        Map_Str(safStrings.str_ErrArticleCode, "Article code is empty!", "Artikli kood on tühi!")
        Map_Str(safStrings.str_ErrAmountIsEmpty, "Amount is empty!", "Summa on täitmata!")
        Map_Str(safStrings.str_ErrExportCodesNotFound, "Export codes for %s not found", "Puuduvad %s koodid")
        Map_Str(safStrings.str_ErrInvalidTableFormat, "Import table in wrong format", "Imporditavad andmed on vale struktuuriga")
        Map_Str(safStrings.str_ErrInsertRecord, "Error on inserting record!", "Viga kirje lisamisel!")
        Map_Str(safStrings.str_ErrNoCorrectRows, "Import file does not contain correct records!", "Imporditav fail ei sisalda õigeid kirjeid!")
        Map_Str(safStrings.str_ErrExportNothing, "Nothing to export!", "Ühtegi rida ei eksporditud!")
        Map_Str(safStrings.str_ErrArtDepMissing, "Article or department missing.", "Artikkel või osakond ridadel puudu!")
        Map_Str(safStrings.str_ErrAdd, "Can not add ", " lisamine ebaõnnestus!")
        Map_Str(safStrings.str_ErrDocNoMissing, "Document number not given!", "Dokumendi numbrit pole antud!")
        Map_Str(safStrings.str_ErrDocumentMissing, "Document missing!", "Sellise numbriga dokument puudub!")
        Map_Str(safStrings.str_ErrDuplicateDocument, "There are more than one document with this number!", "Sellise numbriga on mitu dokumenti!")
        Map_Str(safStrings.str_ErrOpenFile, "Error on opening import file!", "Viga importfaili avamisel!")
    End Sub

    Public Function SStr(sID As safStrings, ParamArray Params() As Object) As String
        Dim i As Integer, j As Integer
        Dim tmp() As String

        SStr = ""
        ' Both bounds are exclusive, so the sentinel IDs and anything beyond them give an empty
        ' string.
        If sID > safStrings.str_First And sID < safStrings.str_Last Then
            If gSAFLanguage >= SAFLanguageEnum.SAFEnglish And gSAFLanguage <= SAFLanguageEnum.SAFRussian Then
                SStr = strArray(sID, gSAFLanguage)
            End If
            ' An empty or unset entry in the chosen language falls back to the English text.
            If Len(SStr) = 0 Then SStr = strArray(sID, SAFLanguageEnum.SAFEnglish)
            ' With no arguments UBound is -1, so the text comes back with any "%s" left in place.
            If (UBound(Params)) >= 0 Then
                ' The text compare also splits on "%S". The pieces and the arguments are
                ' interleaved as piece0, arg0, piece1, arg1 and so on. Extra arguments are
                ' appended at the end, and placeholders without an argument vanish. For example,
                ' strCAFileMask has five pieces. With the single argument "X", only i=0 gets an
                ' argument, giving "Capital Assets Balance (*X.txt;*.csv)|*.txt;*.csv".
                tmp = Split(SStr, "%s", , CompareMethod.Text)
                SStr = ""
                j = UBound(Params)
                If UBound(tmp) > j Then j = UBound(tmp)
                For i = 0 To j
                    If i <= UBound(tmp) Then
                        SStr = SStr & tmp(i)
                    End If
                    If i <= UBound(Params) Then
                        SStr = SStr & CStr(Params(i))
                    End If
                Next i
            End If
        Else
            SStr = ""
        End If
    End Function

    ''' <summary>
    ''' No call passes a Russian text, so that column holds the English text.
    ''' </summary>
    Private Sub Map_Str(ByRef sID As safStrings, ByRef s_Eng As String, ByRef s_Est As String, Optional ByRef s_Rus As String = "")
        strArray(sID, SAFLanguageEnum.SAFEnglish) = s_Eng
        ' An empty translation stores the English text, so only English can come back empty from
        ' the table.
        strArray(sID, SAFLanguageEnum.SAFEstonian) = IIf(Len(s_Est) > 0, s_Est, s_Eng)
        strArray(sID, SAFLanguageEnum.SAFRussian) = IIf(Len(s_Rus) > 0, s_Rus, s_Eng)
    End Sub

    Public Function CSDate(ByRef Text As String) As Date
        Dim tmp() As Object

        On Error GoTo ComplexError

        Const Methodname = "CSDate"

        ' The split uses the separator that Vb6Format gives for the "/" pattern. It only counts
        ' the parts and does not change the text passed to CDate.
        tmp = Split(Text, Mellaria.SAF.VB6Helper.VB6Helper.Vb6Format(0, "/"), , CompareMethod.Text)

        If IsArray(tmp) Then
            ' Text is converted only when it has exactly two separators. Any other count returns
            ' the default Date value.
            If UBound(tmp) = 2 Then
                CSDate = CDate(Text)
            End If
        End If

        Exit Function
' A failing CDate jumps here, and the function returns whatever CSDate holds, which is the default
' Date unless it was already assigned.
ComplexError:
    End Function

End Module
