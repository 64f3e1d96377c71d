' Compares a student's typed lines with the answer lines of one exercise p, using the tables
' dtAnswer, dtStudent, dtAnswerWords and dtStudentWords, and records errors and strike counts in
' their columns. compare_words_from_answer pairs each answer line with the student line named in
' its line_compare column and passes each pair to check_line_word_error and check_line_error. For
' is_src=1 lines it also writes the answer line number back into the student row's line_compare,
' which check_last_word reads to find its answer line. check_last_line flags one answer line with
' is_last_line=1. check_last_word handles the student's final word: when the student stopped
' partway through the line, answer words from the last matched position onward lose their a_line
' miss marks, and the line's error counts are rebuilt from the marks that remain.
Partial Public Class score_new

    ''' <summary>
    ''' Works on student line line_number of exercise p; the position argument is not read. All
    ''' changes are written into rows of the shared tables, and nothing is computed into the return
    ''' value.
    ''' </summary>
    Public Function check_last_word(ByVal position As Integer, ByVal line_number As Integer, ByVal p As Integer)
        Dim sql As String
        Dim correct_line_exist() As DataRow
        Dim line_compare As Integer
        Dim word_compare As Integer = 0
        Dim sp As Integer = 0
        Dim find_word_max_order As Integer
        Dim a_word_compare As Integer = 0
        Dim find_b_line As Boolean = 0
        sql = ""
        find_b_line = False
        '' find last word number
        ' A line of blank words has no last word to check.
        If dtStudentWords.Compute("Max(words_number)", "line_number=" & line_number & " and ex_num=" & p & " and words <>' '") Is DBNull.Value Then
            Return find_b_line
        End If
        find_word_max_order = dtStudentWords.Compute("Max(words_number)", "line_number=" & line_number & " and ex_num=" & p & " and words <>' '")

        ' line_compare is the answer line linked to this student line; the (0) index needs exactly
        ' such a student row to exist.
        line_compare = dtStudent.Select("ex_num=" & p & " and line_number=" & line_number)(0)("line_compare")

        a_word_compare = 0
        If Not dtAnswerWords.Compute("Max(words_number)", "line_number=" & line_compare & " and ex_num=" & p).ToString = "" Then
            a_word_compare = dtAnswerWords.Compute("Max(words_number)", "line_number=" & line_compare & " and ex_num=" & p).ToString
        End If
        correct_line_exist = dtAnswer.Select("line_number=" & line_compare & " and ex_num=" & p)
        word_compare = 0
        sp = 0

        ' word_compare becomes the highest non-blank answer word number already matched
        ' (word_compare>0) on the linked line, e.g. 4 if words 1 to 4 matched, and stays 0 when
        ' nothing matched.
        If Not dtAnswerWords.Compute("Max(words_number)", "words <> ' ' and word_compare>0 and line_number=" & line_compare & " and ex_num=" & p) Is DBNull.Value Then
            word_compare = dtAnswerWords.Compute("Max(words_number)", "words <> ' ' and word_compare>0 and line_number=" & line_compare & " and ex_num=" & p).ToString
            sql = "word_compare=" & word_compare & " and line_number=" & line_number & " and ex_num=" & p
            Dim a_b() As DataRow = dtAnswerWords.Select(sql)
            If a_b.Length = 0 Then
                sp = 0
            Else

                Dim sp_() As DataRow = dtStudentWords.Select(sql)

                If sp_.Length > 0 Then
                    sp = sp_(0)("words_number")
                Else
                    sp = 0
                End If

            End If

        End If

        Dim find_mistake As Integer = dtAnswerWords.Compute("Count(words_number)", "words <> ' ' and word_compare=0 and line_number=" & line_compare & " and ex_num=" & p & " and words_number>" & word_compare).ToString

        ' Non-blank answer words at or after the last match; if there are none, the student
        ' reached the end of the line and no marks are changed.
        sql = "line_number =" & line_compare & " and ex_num=" & p & " and words_number>=" & word_compare & " and words<>' '"
        Dim find_word_exist() As DataRow = dtAnswerWords.Select(sql)
        If find_word_exist.Length > 0 Then
            ' find_word_max_order is the number of the student's last non-blank word.
            Dim last_word() As DataRow = dtStudentWords.Select("line_number=" & line_number & " and ex_num=" & p & " and words_number=" & find_word_max_order)
            Dim st_last_word As String = last_word(0)("words")

            Dim start_num As Integer = 0
            Dim a_last_word As String = String.Empty
            ' ex_num is read as a String here, so p is compared through ToString; a student's last
            ' word "comp" picks answer words such as "computer" or "compare".
            Dim get_right_word = (From r In dtAnswerWords Where r.Field(Of String)("ex_num") = p.ToString And r.Field(Of Integer)("line_number") = line_compare And r.Field(Of String)("words").StartsWith(st_last_word) Select r)
            If get_right_word.Count > 0 Then
                ' Every candidate already starts with st_last_word, so the first one decides. It
                ' wins if its number equals the student's last word number or is less than three
                ' past it. Otherwise the last candidate is used. Example: last student word is
                ' number 5. A candidate at 7 is taken (7-5=2), and so is one at 3. If the first
                ' candidate is at 9, the last candidate is taken instead.
                For i As Integer = 0 To get_right_word.Count - 1
                    If get_right_word(i)("words").ToString.StartsWith(st_last_word) Then
                        If get_right_word(i)("words_number") = find_word_max_order Then
                            a_last_word = get_right_word(i)("words")
                            Exit For
                        End If
                        If get_right_word(i)("words_number") - find_word_max_order < 3 Or get_right_word(i)("words_number") - find_word_max_order < -3 Then
                            a_last_word = get_right_word(i)("words")
                            Exit For
                        End If
                        a_last_word = get_right_word(get_right_word.Count - 1)("words")
                        Exit For
                    End If
                Next
            End If

            ' start_num is the number of the last matched answer word, so it equals word_compare,
            ' and that answer row must exist.
            start_num = Convert.ToInt32(dtAnswerWords.Select("line_number =" & line_compare & " and ex_num=" & p & " and words_number=" & word_compare)(0)("words_number"))
            If a_last_word = String.Empty Then
                If dtAnswerWords.Select("line_number =" & line_compare & " and ex_num=" & p & " and words_number=" & start_num).Length > 0 Then
                    a_last_word = dtAnswerWords.Select("line_number =" & line_compare & " and ex_num=" & p & " and words_number=" & start_num)(0)("words")
                End If

            End If
            ' max_num is the highest word number on the linked answer line, the end of the
            ' clearing loops below.
            Dim max_num As Integer = Convert.ToInt32(dtAnswerWords.Compute("Max(words_number)", "line_number =" & line_compare & " and ex_num=" & p))
            ' The chosen answer word continues the student's last word, meaning the student
            ' stopped inside that word.
            If a_last_word.StartsWith(st_last_word) Then
                For i As Integer = start_num To max_num Step 1
                    ' Numbers with no answer row make the (0) index throw; the empty Catch skips
                    ' that number and the loop goes on.
                    Try

                        Dim r As String = dtAnswerWords.Select("line_number=" & line_compare & " and ex_num=" & p & " and words_number=" & i)(0)("words")
                        ' Each non-blank answer word takes one off line_word_errors, which never
                        ' goes below 0, and loses its a_line mark, so words past the stopping
                        ' point are not counted as missed. Entries of exactly two spaces also lose
                        ' the mark, while one-space and five-space entries keep it.
                        If Not r = " " And Not r = "     " And Not r = "  " Then
                            If correct_line_exist(0)("line_word_errors") >= 1 Then
                                correct_line_exist(0)("line_word_errors") = correct_line_exist(0)("line_word_errors") - 1
                            End If

                            dtAnswerWords.Select("line_number=" & line_compare & " and ex_num=" & p & " and words_number=" & i)(0)("a_line") = ""
                        Else

                            If dtAnswerWords.Select("line_number=" & line_compare & " and ex_num=" & p & " and words_number=" & i)(0)("words") = "  " Then
                                dtAnswerWords.Select("line_number=" & line_compare & " and ex_num=" & p & " and words_number=" & i)(0)("a_line") = ""
                            End If
                        End If
                    Catch ex As Exception

                    End Try
                Next
                ' get_strikes grows by the full length of the student's last word, including any
                ' spaces.
                correct_line_exist(0)("get_strikes") = correct_line_exist(0)("get_strikes") + last_word(0)("words").ToString.Length
                ' An empty b_line means the student word is accepted; "*" keeps it marked as
                ' wrong. The test uses the trimmed word, so trailing spaces do not matter.
                If a_last_word.IndexOf(st_last_word.Trim) <> -1 Then
                    last_word(0)("b_line") = ""
                Else
                    last_word(0)("b_line") = "*"
                End If
                ' line_word_errors is replaced, not adjusted: it becomes the count of answer words
                ' still marked a_line for this student line plus student words still marked
                ' b_line.
                Dim word_fixed() As DataRow = dtAnswerWords.Select("a_line<>'' and line_number =" & line_compare & " and stu_line_number=" & line_number & " and ex_num=" & p)
                Dim word_fixed_by_stu() As DataRow = dtStudentWords.Select("b_line<>'' and line_number=" & line_number & " and ex_num=" & p)

                correct_line_exist(0)("line_word_errors") = word_fixed_by_stu.Length() + word_fixed.Length
                correct_line_exist(0)("line_errors") = 0
            Else
                ' The chosen answer word does not continue the student's word; last_line is the
                ' student row flagged is_last_line=1, and one must exist.
                Dim last_line() As DataRow = dtStudent.Select("is_last_line=1")

                Dim a_line() As DataRow = dtAnswerWords.Select("line_number=" & line_compare & " and ex_num=" & p)

                ' When the last answer word is shorter than the student's last word, line_strikes
                ' is lowered. Example: a student word of 8 characters against an answer word of 5
                ' gives -8+5+1 = -2.
                If a_line(a_line.Length - 1)("words").ToString.Length < st_last_word.Length Then
                    last_line(0)("line_strikes") = last_line(0)("line_strikes") - st_last_word.Length + a_line(a_line.Length - 1)("words").ToString.Length + 1
                End If

                ' When the line ends two words after the last match (word_compare 4, max_num 6),
                ' only word 6 is checked. If it continues the student's word, its a_line and the
                ' student word's b_line are cleared and one error is removed.
                If word_compare + 2 = max_num Then
                    a_last_word = dtAnswerWords.Select("line_number =" & line_compare & " and ex_num=" & p & " and words_number=" & word_compare + 2)(0)("words")
                    If a_last_word.StartsWith(st_last_word) Then
                        Dim tp() As DataRow = dtAnswerWords.Select("line_number=" & line_compare & " and ex_num=" & p & " and words_number=" & word_compare + 2)
                        If tp.Length <> 0 Then
                            tp(0)("a_line") = ""
                        End If

                        Dim tp_body() As DataRow = dtStudentWords.Select("line_number=" & line_number & " and ex_num=" & p & " and words_number=" & find_word_max_order)
                        If tp_body.Length > 0 Then
                            tp_body(0)("b_line") = ""
                            correct_line_exist(0)("line_word_errors") = correct_line_exist(0)("line_word_errors") - 1
                        End If

                    End If
                Else

                    ' If the answer word just before the last match equals the student's last word
                    ' exactly, clearing starts one word earlier. Example: word_compare 5, and
                    ' answer word 4 equals the student's word, so start_num becomes 4.
                    If word_compare > 1 Then
                        If dtAnswerWords.Select("line_number =" & line_compare & " and ex_num=" & p & " and words_number=" & word_compare - 1)(0)("words") = st_last_word Then
                            start_num = start_num - 1
                        End If
                    End If


                    ' Clears a_line on every answer word from start_num to max_num except
                    ' single-space entries; numbers with no row are skipped by the Catch.
                    For i As Integer = start_num To max_num Step 1
                        Try
                            If dtAnswerWords.Select("line_number=" & line_compare & " and ex_num=" & p & " and words_number=" & i)(0)("words") <> " " Then
                                dtAnswerWords.Select("line_number=" & line_compare & " and ex_num=" & p & " and words_number=" & i)(0)("a_line") = ""
                            Else
                                If dtAnswerWords.Select("line_number=" & line_compare & " and ex_num=" & p & " and words_number=" & i)(0)("words") = "  " Then
                                    dtAnswerWords.Select("line_number=" & line_compare & " and ex_num=" & p & " and words_number=" & i)(0)("a_line") = ""

                                End If
                            End If
                        Catch ex As Exception

                        End Try
                    Next
                    ' Same recount as in the other branch: errors are the marks left on both
                    ' sides, and line_errors is reset to 0.
                    Dim word_fixed() As DataRow = dtAnswerWords.Select("a_line<>'' and line_number =" & line_compare & " and stu_line_number=" & line_number & " and ex_num=" & p)
                    Dim word_fixed_by_stu() As DataRow = dtStudentWords.Select("b_line<>'' and line_number=" & line_number & " and ex_num=" & p)
                    correct_line_exist(0)("line_word_errors") = word_fixed_by_stu.Length + word_fixed.Length
                    correct_line_exist(0)("line_errors") = 0
                End If
            End If
        End If
        Return find_b_line

    End Function
    Public Sub check_last_line(ByVal p As Integer)
        Dim sql As String
        Dim max_line As Integer
        Dim last_line() As DataRow
        sql = "ex_num=" & p & " and line_compare>0 and line_extra_data is Null"
        If DBNull.Value.Equals(dtAnswer.Compute("Max(line_number)", sql)) Then

            max_line = 1
        Else
            max_line = Convert.ToInt32(dtAnswer.Compute("Max(line_number)", sql))
        End If
        last_line = dtAnswer.Select("ex_num=" & p & " and line_number=" & max_line)
        last_line(0)("is_last_line") = 1


    End Sub

    Public Sub compare_words_from_answer(ByVal p As Integer)
        Dim select_b_dv As DataView
        Dim select_a_dv As DataView
        select_a_dv = dtAnswer.DefaultView
        ' DefaultView is the table's own view, so this filter and sort stay on dtAnswer after the
        ' Sub returns.
        select_a_dv.RowFilter = "is_src=1 and ex_num=" & p
        select_a_dv.Sort = "line_number"
        For i As Integer = 0 To select_a_dv.Count - 1

            Dim sql As String

            sql = "line_number=" & select_a_dv(i)("line_compare").ToString & " and ex_num=" & p

            Dim find_line_in_student() As DataRow = dtStudent.Select(sql)
            If find_line_in_student.Length > 0 Then
                ' Back-link from the student line to its answer line; check_last_word reads it to
                ' find the answer line.
                find_line_in_student(0)("line_compare") = select_a_dv(i)("line_number").ToString
                ' stu_line_number restricts the answer words to those tied to this particular
                ' student line.
                sql = "stu_line_number=" & find_line_in_student(0)("line_number") & " and line_number=" & select_a_dv(i)("line_number").ToString & " and ex_num=" & p
                Dim answer_words() As DataRow = dtAnswerWords.Select(sql)
                sql = "line_number=" & find_line_in_student(0)("line_number").ToString & " and ex_num=" & p
                Dim student_words() As DataRow = dtStudentWords.Select(sql)

                check_line_word_error(find_line_in_student(0), select_a_dv(i).Row, answer_words, p)
                check_line_error(find_line_in_student(0), select_a_dv(i).Row)
            End If
        Next

        select_b_dv = dtAnswer.DefaultView

        ' select_b_dv is the same DataView object as select_a_dv, so this filter also changes
        ' select_a_dv. As a result, select_a_dv(i) on the next lines returns the same row as
        ' select_b_dv(i).
        select_b_dv.RowFilter = "is_src=0 and ex_num=" & p
        select_b_dv.Sort = "line_number"
        For i As Integer = 0 To select_b_dv.Count - 1
            ' In this pass the student row's line_compare is not rewritten; the answer words are
            ' matched by stu_line_number, as in the first pass.
            Dim find_line_in_student() As DataRow = dtStudent.Select("line_number=" & select_b_dv(i)("line_compare").ToString & " and ex_num=" & p)
            If find_line_in_student.Length > 0 Then
                Dim answer_words() As DataRow = dtAnswerWords.Select("stu_line_number=" & find_line_in_student(0)("line_number") & " and line_number=" & select_b_dv(i)("line_number").ToString & " and ex_num=" & p)

                check_line_word_error(find_line_in_student(0), select_b_dv(i).Row, answer_words, p)
                check_line_error(find_line_in_student(0), select_a_dv(i).Row)
            End If
        Next
    End Sub
End Class
