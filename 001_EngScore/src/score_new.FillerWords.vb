' Blanks common short English function words out of a string array and tests single words against
' the same fixed list, ignoring case.
Imports System.IO.MemoryStream
Partial Public Class score_new


    Private Function filterWord(ByVal aryStr As Array) As Array
        ' The cast fails unless the argument is a String array; it is not a copy, so blanking also
        ' changes the caller's array.
        Dim aryWords As String() = CType(aryStr, String())
        For i As Integer = 0 To aryWords.Length - 1
            ' Only entries without a space are checked, so phrases are kept whole.
            If aryWords(i).ToString.Split(" ").Length = 1 Then
                Dim strWord = aryWords(i).ToString.ToUpper
                Select Case strWord
                    Case "IS", "IT", "IN", "IF", "TO", "THE", "THAT", "THIS", "OR", "ON", "OF", "A", "AS", "AT", "AN", "AND", "OTHER", "HI", "HE"
                        aryWords(i) = ""
                End Select
            End If
        Next
        aryWords = reAdjustcArray(aryWords)
        Return aryWords
    End Function
    Private Function IsUsuallyWord(ByVal strWords As String) As Boolean
        Dim strWord = strWords.ToUpper

        Select Case strWord
            ' This list repeats the one in filterWord, so both must be edited together.
            Case "IS", "IT", "IN", "IF", "TO", "THE", "THAT", "THIS", "OR", "ON", "OF", "A", "AS", "AT", "AN", "AND", "OTHER", "HI", "HE"
                Return True
        End Select

        Return False
    End Function


End Class
