' Stand-in for the host ERP program's parameter library (Mellaria.SAF.SAFParamsTypeLib), which
' can't be had: a set of named values.
Namespace Mellaria.SAF.SAFParamsTypeLib

    Public Interface ISAFParams
        Property Value(Name As String) As Object
    End Interface

    ''' <summary>Named values; names match case-insensitively, and a missing name reads as Nothing.</summary>
    Public Class SAFParams
        Implements ISAFParams

        Private ReadOnly mValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Public Property Value(Name As String) As Object Implements ISAFParams.Value
            Get
                Dim v As Object = Nothing
                mValues.TryGetValue(Name, v)
                Return v
            End Get
            Set(v As Object)
                mValues(Name) = v
            End Set
        End Property
    End Class

End Namespace
