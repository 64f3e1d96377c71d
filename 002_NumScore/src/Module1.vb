''' <summary>
''' Entry point: creates a score_Num and calls its set_data.
''' </summary>
Module Module1

    Sub Main()
        Dim s As New score_Num
        s.set_data()
    End Sub

End Module
