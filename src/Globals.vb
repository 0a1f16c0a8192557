' Shared helpers for the plugin classes: a check for registered record names, a check for whether
' an object exposes a field, and text conversion of field values.
Option Compare Text

Imports Mellaria.SAF.SAFTypeLibNET
Module Globals
    Public Function RegRecord(ByRef RecName As String) As Boolean
        ' Under Option Compare Text the names match case-insensitively, so "grarticle" also
        ' returns True.
        Select Case RecName
            Case "GRCompany"
                RegRecord = True
            Case "GRArticle"
                RegRecord = True
            Case "GRPriceList"
                RegRecord = True
            Case Else
                RegRecord = False
        End Select
    End Function

    Public Function HasField(ByRef ImpObject As ISAFObject, ByRef FieldName As String) As Boolean
        ' The result ends True unless reading the field raises an error, which the handler turns
        ' into False.
        On Error GoTo FieldNotFound
        If FieldName <> "" Then
            If ImpObject.Field(FieldName) = "" Then
                HasField = False
            End If
        End If
        HasField = True
        Exit Function
FieldNotFound:
        HasField = False
    End Function

    Private Function FieldToText(FieldValue As Object) As String
        If IsNothing(FieldValue) Then
            FieldToText = ""
        ElseIf IsDBNull(FieldValue) Then
            FieldToText = ""
        Else
            FieldToText = Trim(FieldValue)
        End If
    End Function
End Module
