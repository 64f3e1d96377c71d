' Reconciles a student's last word on a line with the unmatched tail of the paired answer line,
' working entirely through the class's shared DataTables dtStudent, dtStudentWords, dtAnswer and
' dtAnswerWords. check_last_word_onLastLine finds the answer line paired with the student line and
' the last answer word whose word_compare is set. It then picks a position in the remaining answer
' words whose text begins with the student's last word. When one fits, it clears a_line marks from
' there to the line's end, clears the student word's b_line, and lowers line_word_errors (in one
' branch also raising get_strikes) on the matching dtAnswer row. All effects land in those rows,
' the returned value is always False, and the tables must already hold rows for exercise p.
Partial Public Class score_new

    Function check_last_word_onLastLine(ByVal position As Integer, ByVal line_number As Integer, ByVal stu_line_number As Integer, ByVal p As Integer)
        Dim d As DataRow()
        Dim RowStudent As DataRow
        Dim star_column As Integer = 0
        Dim start_line As Integer = 0
        Dim end_line As Integer = 0
        Dim shift_answer As Integer = 0
        Dim shift_student As Integer = 0
        Dim shift_error As Integer = False
        Dim end_column_student As Integer

        Dim end_column_answer As Integer = 0
        Dim drows() As DataRow
        Dim drowsStudent() As DataRow
        Dim str_tmp As String = ""
        Dim result As Boolean = False
        'find lastword in student
        Dim word_compare As Integer = 0
        Dim line_tmp As Integer
        Dim b_row As DataRow()
        Dim a_row As DataRow()
        Dim word_diff_answer As Integer = 0
        Dim word_diff_student As Integer = 0
        Dim diff_a As Integer = 0
        Dim diff_b As Integer = 0
        Dim star_compare As Integer = 0
        Dim update_answer As Boolean = False
        Dim updateA As Boolean = False
        Dim updateB As Boolean = False
        Dim error_lastline As Integer = False
        Dim word As String = ""
        Dim word_b As String = ""
        result = False
        Dim words_number As Integer
        'ตรวจคำสุดท้ายของแต่ละบรรทัดถัดไป
        Dim words As String = ""
        Dim words_b As String = ""

        ' Highest word index on student line stu_line_number; the word at this index on
        ' line_number is later taken as the last word. If that line has no words, Max yields
        ' DBNull and CInt throws.
        words_number = CInt(dtStudentWords.Compute("Max(words_number)", "line_number=" & stu_line_number & " and ex_num=" & p))
        ' The answer line paired with the student line, read from line_compare of the first
        ' matching dtStudent row; Select(...)(0) throws when no row matches.
        start_line = CInt(dtStudent.Select("ex_num=" & p & " and line_number=" & line_number)(0).Item("line_compare"))
        word_compare = 0

        If dtAnswerWords.Compute("Max(words_number)", "line_number=" & start_line & " and ex_num=" & p).ToString() = "" Then
            word_compare = 0
        Else
            word_compare = CInt(dtAnswerWords.Compute("Max(words_number)", "line_number=" & start_line & " and  ex_num=" & p).ToString())
        End If

        ' Summary rows for the answer line whose line_compare points back at stu_line_number; d(0)
        ' is updated in every branch that finds a fit, so a row must exist there.
        d = dtAnswer.Select("line_number=" & start_line & " and line_compare=" & stu_line_number & " and ex_num=" & p)
        line_tmp = 0
        word_compare = 0

        ' word_compare ends as the highest index of a non-blank answer word on start_line with
        ' word_compare above 0, or 0 when there is none; only answer words past it are considered
        ' below.
        If dtAnswerWords.Compute("Max(words_number)", "words <> ' ' and word_compare>0 and line_number=" & start_line & " and ex_num=" & p) Is DBNull.Value Then
        Else
            word_compare = CInt(dtAnswerWords.Compute("Max(words_number)", "words <> ' ' and word_compare>0 and line_number=" & start_line & " and ex_num=" & p).ToString())
            str_tmp = "word_compare=" & word_compare & " and line_number=" & line_number & " and ex_num=" & p

            drows = dtAnswerWords.Select(str_tmp)

            If drows.Length = 0 Then
                line_tmp = 0
            Else
                drowsStudent = dtStudentWords.Select(str_tmp)
                If drowsStudent.Length > 0 Then
                    line_tmp = drowsStudent(0)("words_number")
                Else
                    line_tmp = 0
                End If
            End If

        End If

        'คำผิด
        word_diff_answer = CInt(dtAnswerWords.Compute("Count(words_number)", "words <> ' ' and word_compare=0 and line_number=" & start_line & " and ex_num=" & p & " and words_number>" & word_compare).ToString)


        ' At least one non-blank answer word must lie past word_compare; otherwise nothing in the
        ' tables changes.
        str_tmp = "line_number =" & start_line & " and ex_num=" & p & " and words_number>" & word_compare & " and words<>' '"
        a_row = dtAnswerWords.Select(str_tmp)
        If a_row.Length > 0 Then
            ' The student's last word; b_row(0) throws if line_number has no word at that index.
            b_row = dtStudentWords.Select("line_number=" & line_number & " and ex_num=" & p & " and words_number=" & words_number)
            words = b_row(0)("words")


            Dim start_line_tmp = 0
            ' Start position: with no unmatched answer word (word_compare_s=0), it is the student
            ' word count on the line. Otherwise it is the first unmatched index plus two per
            ' student word after it, e.g. first index 5 and two later student words give 5 + 4 =
            ' 9.
            If dtAnswerWords.Compute("Min(words_number)", "words <> ' ' and words <> '  ' and line_number =" & start_line & " and ex_num=" & p & " and word_compare_s=0") Is DBNull.Value Then
                start_line_tmp = start_line_tmp + dtStudentWords.Select("line_number=" & line_number & " and ex_num=" & p).Length
            Else
                start_line_tmp = Convert.ToInt32(dtAnswerWords.Compute("Min(words_number)", "words <> ' ' and words <> '  ' and line_number =" & start_line & " and ex_num=" & p & " and word_compare_s=0"))
                start_line_tmp = start_line_tmp + dtStudentWords.Select("line_number=" & line_number & " and ex_num=" & p & " and words_number>" & start_line_tmp).Length * 2
            End If

            ' Steps back two places when the answer word there is marked in a_line and begins with
            ' the student's word.
            If dtAnswerWords.Select("line_number =" & start_line & " and ex_num=" & p & " and words_number=" & start_line_tmp - 2 & " and words<>' '").Length > 0 Then
                If dtAnswerWords.Select("line_number =" & start_line & " and ex_num=" & p & " and words_number=" & start_line_tmp - 2 & " and words<>' '")(0)("a_line").ToString <> "" Then
                    If dtAnswerWords.Select("line_number =" & start_line & " and ex_num=" & p & " and words_number=" & start_line_tmp - 2 & " and words<>' '")(0)("words").ToString.StartsWith(words) Then
                        start_line_tmp = start_line_tmp - 2
                    End If
                End If
            End If
            ' Forward offset is two per '-' marked word beyond the first: three marked words give
            ' (3 - 1) * 2 = 4, so from 9 position 13 is tested under the same marked-and-prefix
            ' rule.
            Dim count_a_line = dtAnswerWords.Select("line_number =" & start_line & " and ex_num=" & p & " and words<>'' and a_line='-'").Length - 1
            count_a_line = count_a_line * 2
            If dtAnswerWords.Select("line_number =" & start_line & " and ex_num=" & p & " and words_number=" & start_line_tmp + count_a_line & " and words<>' '").Length > 0 Then
                If dtAnswerWords.Select("line_number =" & start_line & " and ex_num=" & p & " and words_number=" & start_line_tmp + count_a_line & " and words<>' '")(0)("a_line").ToString <> "" Then
                    If dtAnswerWords.Select("line_number =" & start_line & " and ex_num=" & p & " and words_number=" & start_line_tmp + count_a_line & " and words<>' '")(0)("words").ToString.StartsWith(words) Then
                        start_line_tmp = start_line_tmp + count_a_line
                    End If
                End If
            End If
            Dim a_words As String = ""

            ' a_words stays empty when no answer word sits at the chosen position, and then fails
            ' the prefix test for any non-empty student word.
            If dtAnswerWords.Select("line_number =" & start_line & " and ex_num=" & p & " and words_number=" & start_line_tmp).Length > 0 Then
                a_words = dtAnswerWords.Select("line_number =" & start_line & " and ex_num=" & p & " and words_number=" & start_line_tmp)(0)("words")
            End If

            ' Upper bound for the clearing loops; Max cannot be DBNull here because a_row already
            ' found words on start_line.
            end_column_answer = Convert.ToInt32(dtAnswerWords.Compute("Max(words_number)", "line_number =" & start_line & " and ex_num=" & p))
            'a_line ไม่ต่อกัน
            If a_words.StartsWith(words) Then
                drows = d
                ' Adds the student word's character count to get_strikes, e.g. "cat" adds 3.
                drows(0)("get_strikes") += b_row(0)("words").ToString.Length
                b_row(0)("b_line") = ""
                ' Clears marks from the start position to the end of the answer line. Each
                ' non-blank word lowers line_word_errors, never below 0. Double-space entries lose
                ' their mark without changing the count. A position with no row throws and the
                ' Catch skips it.
                For ii As Integer = start_line_tmp To end_column_answer
                    Try
                        If dtAnswerWords.Select("line_number=" & start_line & " and ex_num=" & p & " and words_number=" & ii)(0)("words").ToString.Trim <> "" Then
                            If d(0)("line_word_errors") >= 1 Then
                                drows = d
                                drows(0)("line_word_errors") -= 1
                            End If
                            dtAnswerWords.Select("line_number=" & start_line & " and ex_num=" & p & " and words_number=" & ii)(0)("a_line") = ""
                        Else
                            If dtAnswerWords.Select("line_number=" & start_line & " and ex_num=" & p & " and words_number=" & ii)(0)("words") = "  " Then
                                dtAnswerWords.Select("line_number=" & start_line & " and ex_num=" & p & " and words_number=" & ii)(0)("a_line") = ""
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                Next
            Else
                ' When the only place after word_compare is the line's last word, e.g.
                ' word_compare 6 and end 8, only word 8 is tested. Here line_word_errors is
                ' lowered without the >= 1 check the loops use.
                If word_compare + 2 = end_column_answer Then
                    a_words = dtAnswerWords.Select("line_number =" & start_line & " and ex_num=" & p & " and words_number=" & word_compare + 2)(0)("words")
                    If a_words.StartsWith(words) Then
                        dtAnswerWords.Select("line_number=" & start_line & " and ex_num=" & p & " and words_number=" & word_compare + 2)(0)("a_line") = ""
                        b_row(0)("b_line") = ""
                        drows = d
                        drows(0)("line_word_errors") -= 1
                    End If
                Else
                    ' An exact match just before word_compare moves the start back one place
                    ' before clearing.
                    If word_compare > 1 Then
                        If dtAnswerWords.Select("line_number =" & start_line & " and ex_num=" & p & " and words_number=" & word_compare - 1)(0)("words") = words Then
                            start_line_tmp = start_line_tmp - 1
                        End If
                    End If
                    ' Same clearing pass as in the prefix branch, starting from the possibly
                    ' adjusted position; a missing row at any index is skipped by the Catch.
                    For ii As Integer = start_line_tmp To end_column_answer
                        Try
                            If dtAnswerWords.Select("line_number=" & start_line & " and ex_num=" & p & " and words_number=" & ii)(0)("words").ToString.Trim <> "" Then
                                If d(0)("line_word_errors") >= 1 Then
                                    drows = d
                                    drows(0)("line_word_errors") -= 1
                                End If
                                dtAnswerWords.Select("line_number=" & start_line & " and ex_num=" & p & " and words_number=" & ii)(0)("a_line") = ""
                            Else
                                If dtAnswerWords.Select("line_number=" & start_line & " and ex_num=" & p & " and words_number=" & ii)(0)("words") = "  " Then
                                    dtAnswerWords.Select("line_number=" & start_line & " and ex_num=" & p & " and words_number=" & ii)(0)("a_line") = ""
                                End If
                            End If
                        Catch ex As Exception

                        End Try

                    Next
                End If
            End If

        End If

        ' result is never set to True, so callers see the outcome only through the changed rows.
        Return result
    End Function

    ''' <summary>
    ''' The filter has no ex_num term, so it spans all exercises, and the function returns Nothing
    ''' whatever it selects.
    ''' </summary>
    Function checkEmptyError(ByVal p As Integer)
        Dim words As String = "words='' and a_line='-'"
        Dim d As DataRow() = dtAnswerWords.Select(words)
        Return Nothing
    End Function
End Class
