Partial Public Class score_new

    ''' <summary>
    ''' Gives each non-blank student word of the line that the word loop left unpaired (word_compare
    ''' 0) its verdict, gap by gap between the paired words. Where a gap holds at least as many such
    ''' words as answer words marked '-', the first are the wrong spellings of those answer words:
    ''' each is paired with one and left unmarked, so a wrong word counts once. The rest are extra
    ''' words: b_line '*' and word_compare 101. A gap with fewer words than '-' marks is left to
    ''' check_compare_not1 (two answer words typed as one).
    ''' </summary>
    Sub check_student_word_compare0(ByVal p As Integer, ByVal stu_line_number As Integer)
        Dim stwr() As DataRow = dtStudentWords.Select("line_number=" & stu_line_number & " and ex_num=" & p, "words_number")
        Dim ans_line As String = dtStudent.Select("line_number=" & stu_line_number & " and ex_num=" & p)(0)("line_compare").ToString
        Dim prev_a As Integer = 0
        Dim free As New List(Of DataRow)
        For i As Integer = 0 To stwr.Length
            Dim wc As Integer = 0
            If i < stwr.Length Then wc = stwr(i)("word_compare")
            If i < stwr.Length AndAlso wc = 0 AndAlso stwr(i)("b_line").ToString = "" AndAlso Not check_blank(stwr(i)("words").ToString) Then
                free.Add(stwr(i))
            ElseIf i = stwr.Length Or (wc > 0 And wc < 100) Then
                ' The gap ends at a paired word (or the line's end): the answer words between
                ' prev_a and this word's pair stand opposite the free words.
                Dim gap As String = "a_line='-' and word_compare=0 and line_number=" & ans_line & " and stu_line_number=" & stu_line_number & " and ex_num=" & p & " and words_number>" & prev_a
                If i < stwr.Length Then gap &= " and words_number<" & wc
                Dim missing() As DataRow = dtAnswerWords.Select(gap, "words_number")
                If free.Count >= missing.Length Then
                    For j As Integer = 0 To free.Count - 1
                        If j < missing.Length Then
                            free(j)("word_compare") = missing(j)("words_number")
                        Else
                            free(j)("b_line") = "*"
                            free(j)("word_compare") = 101
                        End If
                    Next
                End If
                free.Clear()
                If i < stwr.Length Then prev_a = wc
            End If
        Next
    End Sub

    ''' <summary>
    ''' The mirror of check_compare_not1: one answer word typed as two student words, as "away"
    ''' typed "a way", is one error. The answer word's '-' is cleared, both student words are paired
    ''' with it and the first is marked '*'.
    ''' </summary>
    Sub check_student_two(ByVal p As Integer, ByVal stu_line_number As Integer)
        Dim stwr() As DataRow = dtStudentWords.Select("line_number=" & stu_line_number & " and ex_num=" & p, "words_number")
        Dim ans_line As String = dtStudent.Select("line_number=" & stu_line_number & " and ex_num=" & p)(0)("line_compare").ToString
        Dim awr() As DataRow = dtAnswerWords.Select("a_line='-' and line_number=" & ans_line & " and stu_line_number=" & stu_line_number & " and ex_num=" & p)
        For Each aw As DataRow In awr
            For j As Integer = 0 To stwr.Length - 3
                If stwr(j)("words") & stwr(j + 2)("words") = aw("words") And stwr(j + 1)("words") = " " Then
                    aw("a_line") = ""
                    aw("word_compare") = stwr(j)("words_number")
                    stwr(j)("word_compare") = aw("words_number")
                    stwr(j + 2)("word_compare") = aw("words_number")
                    stwr(j)("b_line") = "*"
                    stwr(j + 2)("b_line") = ""
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Source lines of exercise p before the last line that no student line was paired with were
    ''' skipped: each is marked "Loss" for write_log, and each of its non-blank words '-'.
    ''' </summary>
    Sub check_line_compare_0(ByVal p As Integer)
        Dim last_line() As DataRow = dtAnswer.Select("is_src=1 and is_last_line=1 and ex_num=" & p)
        If last_line.Length = 0 Then
            Exit Sub
        End If
        Dim dr() As DataRow = dtAnswer.Select("is_src=1 and line_compare=0 and ex_num=" & p & " and line_number<" & last_line(0)("line_number"))
        For i As Integer = 0 To dr.Length - 1
            dr(i)("line_extra_data") = "Loss"
            Dim awr() As DataRow = dtAnswerWords.Select("line_number=" & dr(i)("line_number") & " and ex_num=" & p)
            For Each aw As DataRow In awr
                If Not check_blank(aw("words").ToString) Then
                    aw("a_line") = "-"
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Student lines left with is_use 0 are blank lines and lines typed again: each is one line
    ''' error on the answer row that reports it, the copy row (is_src=0) paired with it, or for a
    ''' blank line the answer line it names.
    ''' </summary>
    Sub check_blank_duplicate_line(ByVal p As Integer)
        Dim dr() As DataRow = dtStudent.Select("is_use=0 and ex_num=" & p)
        For i As Integer = 0 To dr.Length - 1
            Dim ar() As DataRow = dtAnswer.Select("is_src=0 and ex_num=" & p & " and line_compare=" & dr(i)("line_number"))
            If ar.Length = 0 And check_blank(dr(i)("line_words").ToString) Then
                ar = dtAnswer.Select("is_src=1 and ex_num=" & p & " and line_number=" & dr(i)("line_compare"))
            End If
            If ar.Length > 0 Then
                ar(0)("line_errors") += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds the single-space words of each paired line but the last to its get_strikes;
    ''' check_line_word_error adds those of the last line.
    ''' </summary>
    Sub add_blank_strikes(ByVal p As Integer)
        Dim dr() As DataRow = dtAnswer.Select("line_compare>0 and is_last_line=0 and ex_num=" & p)
        For i As Integer = 0 To dr.Length - 1
            dr(i)("get_strikes") += dtStudentWords.Select("words=' ' and line_number=" & dr(i)("line_compare") & " and ex_num=" & p).Length
        Next
    End Sub

End Class
