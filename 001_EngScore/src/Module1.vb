''' <summary>
''' Main fills a score_new with set_data, and reAdjustcArray squeezes empty or Nothing entries out
''' of an array.
''' </summary>
Module Module1

    Sub Main()
        Dim s As New score_new
        s.set_data()
    End Sub

    ''' <summary>
    ''' Keeps non-empty entries in order, e.g. {"a","","b"} gives {"a","b"}; an all-empty input
    ''' gives a zero-length array.
    ''' </summary>
    Function reAdjustcArray(ByVal aryArray As Array) As Array
        Dim t As Integer = 0
        Dim oArray(t) As String
        For i As Integer = 0 To aryArray.Length - 1
            If aryArray(i) IsNot Nothing And aryArray(i) <> "" Then
                oArray(t) = aryArray(i)
                t += 1
                ReDim Preserve oArray(t)

            End If

        Next
        If oArray(t) Is Nothing Or oArray(t) = "" Then
            ReDim Preserve oArray(t - 1)
        End If

        Return oArray
    End Function

End Module
