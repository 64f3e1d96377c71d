Partial Public Class score_new

    ''' <summary>
    '''最后一轮未匹配的学生段落行
    ''' </summary>
    ''' <param name="p">试卷题号</param>
    Public Sub check_student_number(ByVal p As Integer)
        Dim rows_cnt As Integer = 0

        ' rows_cnt is the highest answer line number of exam p. With no answer rows Compute
        ' returns DBNull, rows_cnt stays 0 and the first loop runs no times.
        If dtAnswer.Compute("Max(line_number)", "ex_num=" & p) Is DBNull.Value = False Then
            rows_cnt = Convert.ToInt32(dtAnswer.Compute("Max(line_number)", "ex_num=" & p))
        End If
        Dim sqlstr As String
        'Began loop  
        For x As Integer = 1 To rows_cnt

            Dim errors As Integer = 0

            ' errors is the smallest word_errors among the comparisons of answer line x, and 0
            ' when answer line x has no dtCompare row.
            If System.DBNull.Value.Equals(dtCompare.Compute("Min(word_errors)", "ex_num=" & p & " and ans_line_number=" & x)) Then
                errors = 0
            Else
                errors = Convert.ToInt32(dtCompare.Compute("Min(word_errors)", "ex_num=" & p & " and ans_line_number=" & x))
            End If

            Dim corrects As Integer = 0

            ' With no dtCompare row for answer line x, corrects stays 0 and the pairing block
            ' below is skipped for this line.
            If System.DBNull.Value.Equals(dtCompare.Compute("Max(word_corrects)", "ex_num=" & p & " and ans_line_number=" & x)) Then
                corrects = 0
            Else

                '检查标准段落只能与段落做最后比较
                Dim cnt As Integer = 0
                ' Keeps only comparisons where at least half the words of the line are correct: 4
                ' of 8 passes at 0.5, and 3 of 8 fails at 0.375. If none pass, corrects stays 0
                ' and answer line x is left for the later passes.
                Dim dr() As DataRow = dtCompare.Select("(CONVERT(word_corrects,'System.Double')/CONVERT(line_words,'System.Double'))>=0.5 and ans_line_number=" & x & " and ex_num=" & p)
                If dr.Length > 0 Then
                    Dim lst As New List(Of Integer)
                    For j As Integer = 0 To dr.Length - 1
                        ' A student line that is not a paragraph's last line raises corrects to
                        ' the highest count seen so far. A last line sets corrects only when its
                        ' own number equals x. Both branches assign, so corrects ends as whichever
                        ' branch ran last in row order.
                        Dim drs() As DataRow = dtStudent.Select("line_number=" & dr(j).Item("stu_line_number") & " and is_last_line=1")
                        If drs.Length <= 0 Then
                            lst.Add(dr(j).Item("word_corrects"))
                            lst.Sort()
                            ' lst only gathers counts of non-last lines, so lst.Max is the highest
                            ' of them. Example: non-last counts 5 then 7 leave corrects at 7, but
                            ' if a last line numbered x with count 4 comes after them in dr,
                            ' corrects ends at 4.
                            corrects = lst.Max
                            cnt = cnt + 1
                        Else
                            If dr(j).Item("stu_line_number") = x Then
                                corrects = dr(j).Item("word_corrects")
                            End If
                        End If
                    Next
                End If

            End If

            ' Only a positive count pairs anything. When corrects is 0, for example because no
            ' comparison reached half the words, answer line x waits for the second or final pass.
            If corrects > 0 Then
                ' The filter keeps every student line at or above the chosen count for answer line
                ' x. With corrects 6, rows with 6 and 7 both pass, and how many pass decides
                ' between the single- and multi-candidate branches below.
                sqlstr = "word_corrects>=" & corrects & " and ans_line_number=" & x & " and ex_num=" & p

                Dim drr() As DataRow
                drr = dtCompare.Select(sqlstr)

                ' Setting RowFilter and Sort changes dtCompare.DefaultView itself. The filter
                ' stays in place after this method returns, and anything reading the default view
                ' sees only these rows.
                Dim dvs As DataView = dtCompare.DefaultView
                dvs.RowFilter = sqlstr
                dvs.Sort = "ans_line_number asc"
                Dim stunum As String
                ' Exactly one student line reaches the count. If check_student_compare does not
                ' return True for it, the lower counts are searched instead.
                If dvs.Count = 1 Then

                    stunum = dvs(0)("stu_line_number").ToString
                    ' check_student_compare gets the count and the candidate's student line number
                    ' as a string, and only a True result lets the pairing go ahead.
                    If check_student_compare(corrects, stunum, p) = True Then
                        ' is_use=0 limits the pairing to a student line not yet claimed. An
                        ' already paired line gives an empty dsr and nothing is written.
                        sqlstr = "line_number=" & dvs(0).Item("stu_line_number").ToString & " and ex_num=" & p & " and is_use=0"

                        Dim dsr() As DataRow = dtStudent.Select(sqlstr)
                        If dsr.Length > 0 Then
                            If (x - stunum) > 3 Then
                                dsr(0)("line_compare") = stunum
                                ' dtAnswer must hold an is_src=1 row for the chosen line. drr2(0)
                                ' throws IndexOutOfRangeException when the select is empty, and
                                ' the same holds for the other (0) lookups below.
                                Dim drr2() As DataRow = dtAnswer.Select("is_src=1 and ex_num=" & p & " and line_number=" & stunum)
                                ' dvs(0) is the row stunum was read from, so answer row stunum
                                ' gets its own number as line_compare.
                                drr2(0).Item("line_compare") = dvs(0).Item("stu_line_number").ToString

                                dsr(0)("is_use") = 1

                                ' The words of answer line stunum, not those of x, take the
                                ' student line number, matching the answer row written above.
                                Dim drwr() As DataRow = dtAnswerWords.Select("line_number=" & stunum & " and ex_num=" & p)
                                For i As Integer = 0 To drwr.Length - 1
                                    drwr(i).Item("stu_line_number") = (dvs(0).Item("stu_line_number").ToString)
                                Next
                            Else
                                ' Pairs the student line with answer line x. The answer row chosen
                                ' is the is_src=1 row, so is_src=0 copies added by the
                                ' multi-candidate branch are not touched.
                                dsr(0)("line_compare") = x
                                Dim drr2() As DataRow = dtAnswer.Select("is_src=1 and ex_num=" & p & " and line_number=" & x)
                                drr2(0).Item("line_compare") = dvs(0).Item("stu_line_number").ToString

                                dsr(0)("is_use") = 1

                                Dim drwr() As DataRow = dtAnswerWords.Select("line_number=" & x & " and ex_num=" & p)
                                For i As Integer = 0 To drwr.Length - 1
                                    drwr(i).Item("stu_line_number") = (dvs(0).Item("stu_line_number").ToString)
                                Next
                            End If
                        End If

                    Else
                        '1、如果第一个不符合直接退出，把偏差向下一个调整
                        For j As Integer = corrects - 1 To 1 Step -1
                            ' No line passed check_student_compare at the top count, so lower
                            ' exact counts are tried from corrects-1 down to 1. With corrects=6
                            ' the counts tried are 5, 4, 3, 2, 1. check_student_compare still gets
                            ' the original corrects, not j. The first accepted line more than 5
                            ' lines above x stops the search with nothing paired.
                            sqlstr = "word_corrects=" & j & " and ans_line_number=" & x & " and ex_num=" & p
                            ' Each lower count j looks only for exact matches of j against answer
                            ' line x, and only dvs(0) is tried per count. Other student lines with
                            ' the same count are not considered.
                            drr = dtCompare.Select(sqlstr)
                            ' The same shared default view is refiltered, replacing the filter set
                            ' above. Every row in it has ans_line_number x, so the sort does not
                            ' order them among themselves.
                            dvs = dtCompare.DefaultView
                            dvs.RowFilter = sqlstr
                            dvs.Sort = "ans_line_number asc"
                            If dvs.Count > 0 Then
                                stunum = dvs(0)("stu_line_number").ToString

                                If check_student_compare(corrects, stunum, p) = True Then
                                    sqlstr = "line_number=" & dvs(0).Item("stu_line_number").ToString & " and ex_num=" & p & " and is_use=0"

                                    Dim dsr() As DataRow = dtStudent.Select(sqlstr)
                                    ' If the candidate was rejected by check_student_compare or is
                                    ' already used (empty dsr), nothing is written and the loop
                                    ' moves on to the next lower count.
                                    If dsr.Length > 0 Then
                                        If (x - dvs(0).Item("stu_line_number")) > 5 Then
                                            Exit For
                                        Else
                                            ' An accepted line within 5 lines gets the same three
                                            ' writes as the single-candidate branch: the student
                                            ' row, the is_src=1 answer row of x and the words of
                                            ' x.
                                            dsr(0)("line_compare") = x
                                            dsr(0)("is_use") = 1
                                            sqlstr = "is_src=1 and ex_num=" & p & " and line_number=" & (x)
                                            Dim drr2() As DataRow = dtAnswer.Select(sqlstr)
                                            drr2(0).Item("line_compare") = dvs(0).Item("stu_line_number").ToString
                                            sqlstr = "line_number=" & x & " and ex_num=" & p
                                            Dim drwr() As DataRow = dtAnswerWords.Select(sqlstr)
                                            For i As Integer = 0 To drwr.Length - 1
                                                drwr(i).Item("stu_line_number") = (dvs(0).Item("stu_line_number").ToString)
                                            Next
                                            ' Stops at the first count that produced a pairing, so
                                            ' this search pairs x with at most one student line.
                                            Exit For
                                        End If
                                    End If

                                End If


                            End If


                        Next

                    End If
                    '-----------------判断当同答案行有多个学生行匹配时的处理-----------------------
                ElseIf dvs.Count > 1 Then

                    ' Several student lines reach the count. The first is paired with x; if it
                    ' lies more than 5 lines above x, the loop ends and the rest are not tried.
                    For pp As Integer = 0 To dvs.Count - 1
                        ' Each candidate's dtStudent row is looked up with is_use=0, so a student
                        ' line already paired elsewhere yields an empty dsr and is skipped.
                        sqlstr = "line_number=" & dvs(pp)("stu_line_number").ToString & " and ex_num=" & p & " and is_use=0"
                        Dim dsr() As DataRow = dtStudent.Select(sqlstr)
                        If pp = 0 Then '如果学生行不是1时，第一次判断
                            stunum = dvs(pp)("stu_line_number").ToString
                            ' The first candidate must also pass check_student_compare. If it
                            ' fails, the loop goes on, and a later candidate can then claim the
                            ' answer row itself, because its line_compare is still "0".
                            If check_student_compare(corrects, stunum, p) = True Then
                                If dsr.Length > 0 Then
                                    If (x - dvs(pp).Item("stu_line_number")) > 5 Then
                                        Exit For
                                    Else
                                        dsr(0)("line_compare") = x
                                        dsr(0)("is_use") = 1
                                        Dim drr2() As DataRow = dtAnswer.Select("is_src=1 and ex_num=" & p & " and line_number=" & (x))
                                        ' pp is 0 here, so dvs(0) and dvs(pp) name the same
                                        ' student line.
                                        drr2(0).Item("line_compare") = dvs(0).Item("stu_line_number").ToString
                                        Dim drwr() As DataRow = dtAnswerWords.Select("line_number=" & x & " and ex_num=" & p)
                                        For i As Integer = 0 To drwr.Length - 1
                                            drwr(i).Item("stu_line_number") = (dvs(0).Item("stu_line_number").ToString)
                                        Next
                                    End If
                                End If
                            End If

                        Else '如果学生行不为1时，第二次以后的处理


                            ' Candidates after the first are paired with no distance limit.
                            If check_student_compare(corrects, dvs(pp).Item("stu_line_number").ToString, p) = True Then
                                If dsr.Length > 0 Then
                                    dsr(0)("line_compare") = x
                                    dsr(0)("is_use") = 1
                                    ' Only the first dtAnswer row with this line number is
                                    ' checked, and "0" there means no student line is paired with
                                    ' it yet.
                                    Dim drr2() As DataRow = dtAnswer.Select("line_number=" & x)
                                    If drr2(0).Item("line_compare").ToString = "0" Then
                                        drr2(0)("line_compare") = (dvs(pp).Item("stu_line_number").ToString)
                                        Dim drwr() As DataRow = dtAnswerWords.Select("line_number=" & x & " and ex_num=" & p)
                                        For i As Integer = 0 To drwr.Length - 1
                                            drwr(i).Item("stu_line_number") = (dvs(pp).Item("stu_line_number").ToString)
                                        Next
                                    Else
                                        '新建一行
                                        Dim drr3 As DataRow = dtAnswer.NewRow()
                                        drr3("line_number") = drr2(0).Item("line_number").ToString
                                        drr3("line_words") = drr2(0).Item("line_words").ToString
                                        drr3("line_strikes") = 0
                                        drr3("is_paragrpah_last_line") = drr2(0).Item("is_paragrpah_last_line").ToString
                                        drr3("ex_num") = p
                                        drr3("is_src") = 0
                                        drr3("line_compare") = (dvs(pp).Item("stu_line_number").ToString)
                                        dtAnswer.Rows.Add(drr3)
                                        ' This select has no stu_line_number filter, so word rows
                                        ' copied for an earlier candidate of line x are copied
                                        ' again along with the originals.
                                        Dim drwr() As DataRow = dtAnswerWords.Select("line_number=" & x & " and ex_num=" & p)
                                        For i As Integer = 0 To drwr.Length - 1
                                            Dim dr4 As DataRow = dtAnswerWords.NewRow()
                                            dr4("words") = drwr(i).Item("words")
                                            dr4("words_number") = drwr(i).Item("words_number")
                                            dr4("line_number") = drwr(i).Item("line_number")
                                            dr4("stu_line_number") = (dvs(pp).Item("stu_line_number").ToString)
                                            dr4("ex_num") = p
                                            dtAnswerWords.Rows.Add(dr4)
                                        Next
                                    End If
                                End If

                            End If
                        End If
                    Next

                End If

            End If
            ' Every case calls test(p), so it runs once per answer line whatever x is.
            Select Case x
                Case 3
                    test(p)
                Case 42
                    test(p)
                Case Else
                    test(p)
            End Select

            '多次循环时，如el，dc那几行，第一次不匹配，第二次回以，不匹配，第三次也不匹配，则全部匹配，这种情况会导然段落显示混放一起，实际应平均分配，正对此逻辑在第一次不匹配则停止以后不再处理，(1)应在最后处理分段，(2)第一个不匹用字数多的匹配,
            '警示：student,answer,answerwords

        Next
        '当纠错完成后始，再调用上面匹配一次
        Dim drr4() As DataRow = dtStudent.Select("ex_num=" & p & " and line_compare=0")
        ' Second pass: student lines still at line_compare=0 are matched to the answer lines where
        ' they reach their highest count.
        For x As Integer = 0 To drr4.Length - 1
            Dim err1 As Integer
            Dim cor1 As Integer
            sqlstr = "ex_num=" & p & " and stu_line_number=" & drr4(x)("line_number").ToString
            ' An unmatched student line needs at least one dtCompare row. Min and Max give DBNull
            ' otherwise, and converting DBNull to Integer throws InvalidCastException.
            err1 = dtCompare.Compute("Min(word_errors)", sqlstr)
            cor1 = 0
            sqlstr = "ex_num=" & p & " and stu_line_number=" & drr4(x)("line_number").ToString
            ' cor1 is the highest word_corrects this student line reaches against any answer line
            ' of exam p. A line with no correct word anywhere skips this pass and is left for the
            ' final pass.
            cor1 = Convert.ToInt32(dtCompare.Compute("Max(word_corrects)", sqlstr))

            If cor1 > 0 Then
                sqlstr = "word_corrects=" & cor1 & " and stu_line_number=" & drr4(x)("line_number").ToString & " and ex_num=" & p
                Dim drr() As DataRow = dtCompare.Select(sqlstr)
                ' Every answer line where this student line reaches cor1 is tried in turn, so one
                ' student line can be paired with more than one answer line.
                For j As Integer = 0 To drr.Length - 1
                    ' The answer row is found by line number alone, so drr2 can hold rows of other
                    ' exams and is_src=0 copies; only drr2(0) is read below.
                    sqlstr = "line_number=" & drr(j).Item("ans_line_number").ToString
                    Dim drr2() As DataRow = dtAnswer.Select(sqlstr)
                    ' After the plain pairing below sets is_use=1, later candidates of this
                    ' student line find drr3 empty and do nothing. The copy branch leaves is_use
                    ' at 0, so further answer lines can still be tried.
                    sqlstr = "is_use=0 and line_number=" & drr(j).Item("stu_line_number").ToString & " and ex_num=" & p
                    Dim drr3() As DataRow = dtStudent.Select(sqlstr)
                    If drr3.Length > 0 Then
                        ' is_last_line "0" marks a student line that does not end a paragraph. A
                        ' last line goes to the Else branch further down instead.
                        If drr3(0)("is_last_line").ToString = "0" Then
                            ' A free answer row (line_compare "0") is paired directly, and a taken
                            ' one gets a new copy row for this student line.
                            If drr2(0).Item("line_compare").ToString = "0" Then
                                ' Lines accepted by check_blank are skipped here and stay unpaired
                                ' until the final pass.
                                If check_blank(drr3(0)("line_words")) = True Then
                                    Continue For
                                End If
                                ' A student line more than 5 lines above the answer line is left
                                ' unpaired here, for the final pass.
                                If drr2(0).Item("line_number") - drr3(0).Item("line_number") > 5 Then
                                    Exit For
                                End If

                                drr3(0)("is_use") = 1
                                drr3(0)("line_compare") = drr2(0).Item("line_number").ToString

                                Dim drwr() As DataRow = dtAnswerWords.Select("line_number=" & drr2(0).Item("line_number") & " and ex_num=" & p)
                                For i As Integer = 0 To drwr.Length - 1
                                    drwr(i).Item("stu_line_number") = (drr3(0).Item("line_number").ToString)
                                Next
                                drr2(0).Item("line_compare") = (drr3(0).Item("line_number").ToString)
                            Else

                                ' The student row points at the answer line but keeps is_use=0. A
                                ' new is_src=0 answer row links this student line, and its words
                                ' are rebuilt from line_words rather than copied.
                                drr3(0).Item("line_compare") = drr2(0).Item("line_number")
                                Dim dr2 As DataRow = dtAnswer.NewRow()
                                dr2("line_number") = drr2(0).Item("line_number").ToString
                                dr2("line_words") = drr2(0).Item("line_words").ToString
                                dr2("line_strikes") = 0
                                dr2("ex_num") = p
                                dr2("is_src") = 0
                                dr2("line_compare") = drr(j).Item("stu_line_number").ToString
                                dtAnswer.Rows.Add(dr2)

                                ' The loop splits line_words into dtAnswerWords rows numbered from
                                ' 1. A word ends when a space follows it and a run of spaces ends
                                ' when a non-space follows, and both become rows, so "ab cd" gives
                                ' "ab", " " and "cd" as words 1 to 3. line_words must hold at
                                ' least one character, because Substring(0, 1) throws on an empty
                                ' string.
                                Dim a As Integer = 0
                                Dim wordnum As Integer = 0
                                Dim word_str As String = ""
                                Dim is_english As Boolean = False

                                Dim s As String
                                Do
                                    s = dr2("line_words").Substring(a, 1)
                                    ' is_english is True right after a space, so the first
                                    ' non-space character after spaces stores the space run held
                                    ' in word_str before a new word starts.
                                    If s <> " " Then
                                        If is_english = True Then
                                            wordnum = wordnum + 1
                                            Dim drwr As DataRow = dtAnswerWords.NewRow()
                                            drwr("line_number") = dr2("line_number")
                                            drwr("words") = word_str
                                            drwr("ex_num") = p
                                            drwr("words_number") = wordnum
                                            drwr("stu_line_number") = drr(j).Item("stu_line_number")
                                            dtAnswerWords.Rows.Add(drwr)


                                            word_str = ""
                                            is_english = False
                                        End If
                                        word_str = word_str & s
                                    Else
                                        ' The IndexOf check keeps a space run from being stored
                                        ' here, so consecutive spaces collect in word_str: two
                                        ' spaces become one row holding both.
                                        If word_str <> "" And word_str.IndexOf(" ") = -1 Then
                                            wordnum = wordnum + 1
                                            Dim drwr As DataRow = dtAnswerWords.NewRow()
                                            drwr("line_number") = dr2("line_number")
                                            drwr("words") = word_str
                                            drwr("ex_num") = p
                                            drwr("words_number") = wordnum
                                            drwr("stu_line_number") = drr(j).Item("stu_line_number")
                                            dtAnswerWords.Rows.Add(drwr)
                                            word_str = ""
                                        End If
                                        is_english = True
                                        word_str = word_str & s
                                    End If
                                    a = a + 1
                                    ' a is the index of the next character, and the loop ends once
                                    ' it passes the last index, Length-1.
                                    If a > dr2("line_words").Length - 1 Then
                                        Exit Do
                                    End If

                                Loop
                                ' Stores the last word, which has no space after it to end it.
                                If word_str <> "" Then
                                    wordnum = wordnum + 1
                                    Dim drwr As DataRow = dtAnswerWords.NewRow()
                                    drwr("line_number") = dr2("line_number")
                                    drwr("words") = word_str
                                    drwr("ex_num") = p
                                    drwr("words_number") = wordnum
                                    drwr("stu_line_number") = drr(j).Item("stu_line_number")
                                    dtAnswerWords.Rows.Add(drwr)
                                End If
                            End If

                        Else
                            ' A paragraph's last student line is not paired directly. Answer line
                            ' nextline is instead matched again from its own highest count, in the
                            ' same way as the first pass.
                            Dim nextline As Integer = drr2(0).Item("line_number")
                            ' drr(j) matches this filter, so Max is not DBNull here. cor1 is
                            ' overwritten, but drr was selected before, so the loop over drr is
                            ' unchanged.
                            cor1 = Convert.ToInt32(dtCompare.Compute("Max(word_corrects)", "ex_num=" & p & " and ans_line_number=" & nextline))
                            If cor1 > 0 Then
                                ' cor1 is the maximum, so >= keeps exactly the rows at that
                                ' maximum.
                                sqlstr = "word_corrects>=" & cor1 & " and ans_line_number=" & nextline & " and ex_num=" & p
                                Dim drr5() As DataRow
                                drr5 = dtCompare.Select(sqlstr)

                                Dim dvs As DataView = dtCompare.DefaultView
                                dvs.RowFilter = sqlstr
                                dvs.Sort = "ans_line_number asc"
                                Dim stunum As String
                                ' With one candidate there is no 3-line redirect as in the first
                                ' pass, and the only distance rule is the 5-line limit below.
                                If dvs.Count = 1 Then

                                    stunum = dvs(0)("stu_line_number").ToString
                                    If check_student_compare(cor1, stunum, p) = True Then
                                        sqlstr = "line_number=" & dvs(0).Item("stu_line_number").ToString & " and ex_num=" & p & " and is_use=0"

                                        Dim dsr() As DataRow = dtStudent.Select(sqlstr)
                                        If dsr.Length > 0 Then
                                            ' Exit For here ends the loop over all compare rows of
                                            ' this student line, not only this candidate.
                                            If drr2(0).Item("line_number") - dsr(0)("line_number") > 5 Then
                                                Exit For
                                            End If
                                            ' drr2(0) line_number equals nextline here, matching
                                            ' the dtAnswer and word writes that follow.
                                            dsr(0)("line_compare") = drr2(0).Item("line_number")
                                            dsr(0)("is_use") = 1
                                            Dim drr6() As DataRow = dtAnswer.Select("is_src=1 and ex_num=" & p & " and line_number=" & nextline)
                                            drr6(0).Item("line_compare") = dvs(0).Item("stu_line_number").ToString
                                            Dim drwr() As DataRow = dtAnswerWords.Select("line_number=" & nextline & " and ex_num=" & p)
                                            For i As Integer = 0 To drwr.Length - 1
                                                drwr(i).Item("stu_line_number") = (dvs(0).Item("stu_line_number").ToString)
                                            Next
                                        End If
                                    Else
                                        ' The same downward search as the first pass, with
                                        ' check_student_compare still passed cor1 rather than t.
                                        For t As Integer = cor1 - 1 To 1 Step -1
                                            sqlstr = "word_corrects=" & t & " and ans_line_number=" & nextline & " and ex_num=" & p
                                            drr5 = dtCompare.Select(sqlstr)
                                            dvs = dtCompare.DefaultView
                                            dvs.RowFilter = sqlstr
                                            dvs.Sort = "ans_line_number asc"
                                            If dvs.Count > 0 Then
                                                stunum = dvs(0)("stu_line_number").ToString

                                                If check_student_compare(cor1, stunum, p) = True Then
                                                    sqlstr = "line_number=" & dvs(0).Item("stu_line_number").ToString & " and ex_num=" & p & " and is_use=0"

                                                    Dim dsr() As DataRow = dtStudent.Select(sqlstr)
                                                    If dsr.Length > 0 Then
                                                        If drr2(0).Item("line_number") - dsr(0)("line_number") > 5 Then
                                                            ' Only the search of lower counts ends; the remaining
                                                            ' unmatched lines and the final pass below still run.
                                                            Exit For
                                                        Else
                                                            dsr(0)("line_compare") = nextline
                                                            dsr(0)("is_use") = 1
                                                            sqlstr = "is_src=1 and ex_num=" & p & " and line_number=" & (nextline)
                                                            Dim drr6() As DataRow = dtAnswer.Select(sqlstr)
                                                            drr6(0).Item("line_compare") = dvs(0).Item("stu_line_number").ToString

                                                            sqlstr = "line_number=" & nextline & " and ex_num=" & p
                                                            Dim drwr() As DataRow = dtAnswerWords.Select(sqlstr)
                                                            For i As Integer = 0 To drwr.Length - 1
                                                                drwr(i).Item("stu_line_number") = (dvs(0).Item("stu_line_number").ToString)
                                                            Next
                                                            Exit For
                                                        End If
                                                    End If

                                                End If


                                            End If
                                        Next
                                    End If
                                    '-----------------判断当同答案行有多个学生行匹配时的处理-----------------------
                                ElseIf dvs.Count > 1 Then

                                    For pp As Integer = 0 To dvs.Count - 1
                                        sqlstr = "line_number=" & dvs(pp)("stu_line_number").ToString & " and ex_num=" & p & " and is_use=0"
                                        Dim dsr() As DataRow = dtStudent.Select(sqlstr)
                                        ' Unlike the first pass, the first candidate here is
                                        ' paired without a check_student_compare call, under the
                                        ' 5-line limit alone.
                                        If pp = 0 Then '如果学生行不是1时，第一次判断
                                            If dsr.Length > 0 Then
                                                ' Exit For ends only the candidate loop, so answer
                                                ' line nextline may stay unpaired while the outer
                                                ' loop moves on to the next compare row of the
                                                ' student line.
                                                If nextline - dvs(pp).Item("stu_line_number") > 5 Then
                                                    Exit For
                                                Else
                                                    dsr(0)("line_compare") = nextline
                                                    dsr(0)("is_use") = 1
                                                    Dim drr7() As DataRow = dtAnswer.Select("is_src=1 and ex_num=" & p & " and line_number=" & (nextline))
                                                    drr7(0).Item("line_compare") = dvs(0).Item("stu_line_number").ToString

                                                    Dim drwr() As DataRow = dtAnswerWords.Select("line_number=" & nextline & " and ex_num=" & p)
                                                    For i As Integer = 0 To drwr.Length - 1
                                                        drwr(i).Item("stu_line_number") = (dvs(0).Item("stu_line_number").ToString)
                                                    Next
                                                End If
                                            End If

                                        Else '如果学生行不为1时，第二次以后的处理


                                            If dsr.Length > 0 Then
                                                ' Later candidates also obey the 5-line limit here,
                                                ' unlike the first pass, and one too far away ends
                                                ' the loop over the remaining candidates.
                                                If nextline - dsr(0)("line_number") > 5 Then
                                                    Exit For
                                                End If
                                                dsr(0)("line_compare") = nextline
                                                ' These extra student lines keep is_use=0, so later
                                                ' selects on is_use=0 can still pick them.
                                                dsr(0)("is_use") = 0
                                                ' The select is by line number alone, so drr7 also
                                                ' holds is_src=0 copies made for earlier candidates,
                                                ' and the y count below relies on that.
                                                Dim drr7() As DataRow = dtAnswer.Select("line_number=" & nextline)
                                                ' A free first row takes this student line directly,
                                                ' and no copy is made.
                                                If drr7(0).Item("line_compare").ToString = "0" Then
                                                    drr7(0)("line_compare") = dsr(0)("line_number")
                                                    Dim drwr() As DataRow = dtAnswerWords.Select("line_number=" & nextline & " and ex_num=" & p)
                                                    For i As Integer = 0 To drwr.Length - 1
                                                        drwr(i).Item("stu_line_number") = (dvs(pp).Item("stu_line_number").ToString)
                                                    Next
                                                Else
                                                    ' Counts the dtAnswer rows of this line that already
                                                    ' point at this student line. The copy of the answer
                                                    ' row and its words is therefore added at most once
                                                    ' per student line.
                                                    Dim y As Integer = 0
                                                    For k As Integer = 0 To drr7.Length - 1
                                                        ' Both values are Objects and are compared by late
                                                        ' binding.
                                                        If drr7(k)("line_compare") = dvs(pp)("stu_line_number") Then
                                                            y = y + 1
                                                        End If
                                                    Next
                                                    If y = 0 Then
                                                        '新建一行
                                                        Dim drr8 As DataRow = dtAnswer.NewRow()
                                                        drr8("line_number") = drr7(0).Item("line_number").ToString
                                                        drr8("line_words") = drr7(0).Item("line_words").ToString
                                                        drr8("line_strikes") = 0
                                                        drr8("is_paragrpah_last_line") = drr7(0).Item("is_paragrpah_last_line").ToString
                                                        drr8("ex_num") = p
                                                        drr8("is_src") = 0
                                                        drr8("line_compare") = (dvs(pp).Item("stu_line_number").ToString)
                                                        dtAnswer.Rows.Add(drr8)
                                                        Dim drwr() As DataRow = dtAnswerWords.Select("line_number=" & nextline & " and ex_num=" & p)
                                                        For i As Integer = 0 To drwr.Length - 1
                                                            Dim dr4 As DataRow = dtAnswerWords.NewRow()
                                                            dr4("words") = drwr(i).Item("words")
                                                            dr4("words_number") = drwr(i).Item("words_number")
                                                            dr4("line_number") = drwr(i).Item("line_number")
                                                            dr4("stu_line_number") = (dvs(pp).Item("stu_line_number").ToString)
                                                            dr4("ex_num") = p
                                                            dtAnswerWords.Rows.Add(dr4)
                                                        Next
                                                    End If

                                                End If

                                            End If
                                        End If
                                    Next

                                End If
                            End If
                        End If
                    End If


                Next
            End If
        Next

        ' Final pass: every student line still at line_compare=0, of any ex_num, is given the
        ' answer line where it scores most within 1 to rows_cnt. The answer row takes the student
        ' line only while its own line_compare is still "0".
        Dim drr1() As DataRow = dtStudent.Select("line_compare=0")
        If drr1.Length > 0 Then
            For x As Integer = 0 To drr1.Length - 1

                Dim drr() As DataRow = dtCompare.Select("stu_line_number=" & drr1(x)("line_number") & " and ans_line_number <=" & rows_cnt & " and ex_num=" & p)
                ' maxcnt is the highest count among drr. For example, counts 2, 5 and 5 give 5,
                ' and drr2 below then holds both rows with 5.
                Dim maxcnt As Integer = drr.Max(Function(p1) p1("word_corrects"))


                ' drr2(0) is the first row with that count, so ties are settled by the table's row
                ' order.
                Dim drr2() As DataRow = dtCompare.Select("stu_line_number=" & drr1(x)("line_number") & " and word_corrects=" & maxcnt & " and ex_num=" & p)


                ' The student line is set whether or not the answer line is already taken.
                drr1(x)("line_compare") = drr2(0)("ans_line_number")

                Dim drrr As DataRow()
                ' Unlike drr, drr2 has no rows_cnt bound, so with a tie drr2(0) may name an answer
                ' line above rows_cnt. The answer rows are found by line number alone, across
                ' exams and copies, and only drrr(0) is read.
                drrr = dtAnswer.Select("line_number=" & drr2(0)("ans_line_number"))
                If drrr.Length > 0 Then
                    ' When drrr(0) is already taken, only the student row changes and the answer
                    ' words keep their current student line. This pass never touches is_use.
                    If drrr(0)("line_compare") = "0" Then
                        drrr(0)("line_compare") = drr1(x)("line_number")

                        ' The exam-p words of that answer line now point at this student line,
                        ' matching the answer row just written.
                        Dim drwr() As DataRow = dtAnswerWords.Select("line_number=" & drrr(0)("line_number") & " and ex_num=" & p)
                        For i As Integer = 0 To drwr.Length - 1
                            drwr(i).Item("stu_line_number") = (drr1(x)("line_number").ToString)
                        Next
                    End If

                End If
            Next
        End If
    End Sub
End Class
