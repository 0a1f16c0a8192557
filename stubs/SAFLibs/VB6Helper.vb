' Stand-in for the host ERP program's VB6 compatibility helpers (Mellaria.SAF.VB6Helper), which
' can't be had: VB6's Format and a new parameter set.
Imports Mellaria.SAF.SAFParamsTypeLib

Namespace Mellaria.SAF.VB6Helper

    Public Module VB6Helper

        ''' <summary>
        ''' VB6's Format: hands on to VB's Format. For a date, VB6 reads "mm" as the month unless
        ''' the format has hours, so "dd.mm.yy" gives 16.12.26. Nothing and DBNull give "".
        ''' </summary>
        Public Function Vb6Format(Value As Object, Format As String) As String
            If Value Is Nothing OrElse IsDBNull(Value) Then Return ""
            If TypeOf Value Is Date AndAlso InStr(Format, "h", CompareMethod.Text) = 0 Then Format = Replace(Format, "mm", "MM")
            Return Strings.Format(Value, Format)
        End Function

        Public Function CreateParams() As ISAFParams
            Return New SAFParams
        End Function

    End Module

End Namespace
