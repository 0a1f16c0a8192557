' Stand-in for the host ERP program's service functions (Mellaria.SAF.ServFunctions), which can't
' be had: named parameters and SQL literals.
Imports System.Globalization
Imports Mellaria.SAF.SAFParamsTypeLib

Namespace Mellaria.SAF.ServFunctions

    Public Module SAFServFunctions

        ''' <summary>Reads or writes the named value of a parameter set; Kind is the caller's type hint.</summary>
        Public Property ParamsValue(Params As ISAFParams, Name As String, Optional Kind As String = "") As Object
            Get
                Return Params.Value(Name)
            End Get
            Set(Value As Object)
                Params.Value(Name) = Value
            End Set
        End Property

        ''' <summary>A number literal for SQL, with a "." decimal point, from text with "." or ",".</summary>
        Public Function SQLDouble(Text As String) As String
            Return Double.Parse(Replace(Text, ",", "."), NumberStyles.Float, CultureInfo.InvariantCulture).ToString("R", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' An ISO date literal for SQL, between Quote, from a Date or from text; text as the
        ''' exports write it (dd.mm.yy) is read day first.
        ''' </summary>
        Public Function SQLDate(Value As Object, Optional Quote As String = "'", Optional WithTime As Boolean = False) As String
            Dim d As Date
            If TypeOf Value Is Date Then
                d = Value
            ElseIf Not Date.TryParseExact(CStr(Value), {"d.M.yy", "d.M.yyyy"}, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then
                d = CDate(Value)
            End If
            Return Quote & d.ToString(If(WithTime, "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd"), CultureInfo.InvariantCulture) & Quote
        End Function

    End Module

End Namespace
