' Scores one typed line against its reference line by reading and writing rows of the class's
' dtAnswerWords and dtStudentWords tables, selected by line_number and, in most queries, ex_num.
' check_line_error and check_first_line look at the whole line's text: the length range, the
' five-space indent and trailing blanks. They add to line_errors and adjust strike counts on the
' row passed as ar. check_line_word_error walks the answer words in order, keeping a cursor into
' the student words. It links matched pairs through word_compare and word_compare_s, marks misses
' with a_line "-" on answer rows and b_line "*" on student rows, and finally counts those marks
' into line_word_errors. Marks persist in the shared tables, so later queries in the same pass see
' marks set by earlier iterations.
Imports System.Data.OleDb
Imports DbUtility
Imports ProjUtility
Partial Public Class score_new


#Region "Line length and indent checks"


    ''' <summary>
    ''' Pairs the word rows of the two lines by position. Each pair gets the other's words_number in
    ''' word_compare, stored as a string on the student side and as the raw value on the answer
    ''' side. With 4 answer words and 3 student words, indexes 0 to 2 are cross-linked and answer
    ''' word 3 is left unchanged. Extra student words are also left unchanged.
    ''' </summary>
    Sub set_word_number(ByVal sr As DataRow, ByVal ar As DataRow)
        Dim awr() As DataRow
        Dim stwr() As DataRow
        Dim i As Integer
        awr = dtAnswerWords.Select("line_number=" & ar("line_number").ToString)
        stwr = dtStudentWords.Select("line_number=" & sr("line_number").ToString)
        For i = 0 To awr.Length - 1
            If i <= stwr.Length - 1 Then
                stwr(i)("word_compare") = awr(i)("words_number").ToString
                awr(i)("word_compare") = stwr(i)("words_number")
            End If
        Next
    End Sub

    Sub check_line_error(ByVal sr As DataRow, ByVal ar As DataRow)
        Dim stwr() As DataRow

        Dim line_word As String = ""
        Dim length As Integer
        Dim si As Integer
        Dim space_new As Integer
        '---------------------行長度檢查-------------
        If ar("is_paragrpah_last_line") = 0 Then
            length = sr("line_words").ToString.Length
            If length > 76 Or length < 61 Then
                If length > 76 Then
                    ar("line_extra_data") += "* Line length > 76"
                    ar("line_errors") = Convert.ToInt32(ar("line_errors").ToString) + 1
                Else
                    If sr("is_last_line").ToString <> "1" Then
                        ar("line_extra_data") += "* Line length < 61"
                        ar("line_errors") = Convert.ToInt32(ar("line_errors").ToString) + 1
                    End If
                End If
            End If
        End If
        ' Five leading spaces on the answer line mean an indented line. When the student line
        ' lacks them, the student's word row numbered 1 is tagged with word_compare "100". The
        ' Select result is indexed at 0, so a row numbered 1 must exist for that line.
        If ar("line_words").ToString.StartsWith("     ") Then
            If Not sr("line_words").ToString.StartsWith("     ") Then
                dtStudentWords.Select("ex_num=" & sr("ex_num") & " and line_number=" & sr("line_number") & " and words_number=1")(0)("word_compare") = "100"
                ' Takes the first five characters, or the whole text when the line is shorter than
                ' five.
                If sr("line_words").ToString.Length < 5 Then
                    line_word = sr("line_words").ToString.Substring(0, sr("line_words").ToString.Length)
                Else
                    line_word = sr("line_words").ToString.Substring(0, 5)
                End If
                If check_blank(line_word) = False Then
                End If
            End If
            ' These reductions apply whenever the answer line is indented, whether or not the
            ' student line is.
            ar("line_strikes") -= 3
            ar("get_strikes") -= 5
        End If
        ' Finds the highest word number on the student line, then reads that last word row below.
        si = dtStudentWords.Compute("max(words_number)", "line_number=" & sr("line_number") & " and ex_num=" & sr("ex_num"))
        stwr = dtStudentWords.Select("words_number=" & si & " and line_number=" & sr("line_number") & " and ex_num=" & sr("ex_num"))
        If stwr.Length > 0 Then
            ' Only a last word that both starts and ends with a space is examined. Two or more
            ' surrounding spaces count as one line error. For example, "  " gives 2 minus 0, which
            ' is 2, so an error is added, while " " gives 1 and no error.
            If stwr(0)("words").ToString.EndsWith(" ") And stwr(0)("words").ToString.StartsWith(" ") Then
                space_new = stwr(0)("words").ToString.Length - stwr(0)("words").ToString.Trim.Length
                If stwr(0)("words").ToString.Length - stwr(0)("words").ToString.Trim.Length >= 2 Then
                    ar("line_errors") += 1
                End If
                ' When check_blank accepts the word, get_strikes drops by its length minus one, so
                ' three spaces take off 2.
                If check_blank(stwr(0)("words")) Then
                    ar("get_strikes") -= (stwr(0)("words").ToString.Length - 1)
                End If
            End If
        End If
    End Sub
    Function get_student_lastword() As Integer
        Return 0
    End Function
    ''' <summary>
    ''' Runs only when the answer line begins with the five-space indent. A student line without it
    ''' adds one line error here, while check_line_error only tags the first word. A student line
    ''' that also has it is checked for extra leading blanks before the first real word.
    ''' </summary>
    Public Sub check_first_line(ByVal sr As DataRow, ByVal ar As DataRow)
        Dim line_word As String
        Dim first_word As String = ""
        Dim swr() As DataRow
        Dim i As Integer
        Dim si As Integer
        Dim line_f As Boolean

        '-----------檢查第一行考生可能沒有空白------------
        If ar("line_words").ToString.StartsWith("     ") Then
            If Not sr("line_words").ToString.StartsWith("     ") Then
                swr = dtStudentWords.Select("ex_num=" & sr("ex_num") & " and line_number=" & sr("line_number"))
                ar("line_errors") += 1
                If sr("line_words").ToString.Length < 5 Then
                    line_word = sr("line_words").ToString
                Else
                    line_word = sr("line_words").ToString.Substring(0, 5)
                End If
                If check_blank(line_word) = False Then
                    If line_word.StartsWith(" ") Then

                    End If
                    line_f = False
                    For i = 0 To swr.Length - 1
                        If sr("line_words").ToString.IndexOf(swr(i)("words")) <= 5 And Not (swr(i)("words").ToString.Trim = "") And (swr(i)("word_compare") = "0" Or swr(i)("word_compare") = "101" Or swr(i)("word_compare") = "100") Then
                            If swr(i)("words").ToString.Length + sr("line_words").ToString.IndexOf(swr(i)("words")) <= 5 Then

                            End If
                        End If
                    Next
                End If
            Else
                swr = dtStudentWords.Select("ex_num=" & sr("ex_num") & " and line_number=" & sr("line_number"))
                first_word = ""
                ' Takes the first student word row whose trimmed text is not empty as the line's
                ' first word.
                For i = 0 To swr.Length - 1
                    If swr(i)("words").ToString.Trim <> "" Then
                        first_word = swr(i)("words").ToString
                        Exit For
                    End If
                Next
                ' With no word rows, first_word stays "" and IndexOf returns 0, so no error is added.
                si = sr("line_words").ToString.IndexOf(first_word)
                If si > 5 Then
                    ar("line_errors") += 1
                End If
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' When a_words is Nothing, the answer words are chosen by answer line, student line and
    ''' exercise p. Otherwise the caller's rows are used as given. Student words are always chosen
    ''' by the student line number and p.
    ''' </summary>
    Public Sub check_line_word_error(ByVal sr As DataRow, ByVal ar As DataRow, ByVal a_words() As DataRow, ByVal p As Integer)
        Dim i As Integer
        Dim a_word As String
        Dim a_wordsnew As DataRow()
        Dim s_wordsnew As DataRow()
        Dim awnew() As DataRow
        Dim sc As Integer
        Dim result As String
        Dim awr() As DataRow
        Dim stwr() As DataRow
        Dim line_f As Integer


        Dim s_word As String = ""
        stwr = dtStudentWords.Select("line_number=" & sr("line_number").ToString & " and ex_num=" & p)
        If a_words Is Nothing Then
            awr = dtAnswerWords.Select("line_number=" & ar("line_number").ToString & " and stu_line_number=" & sr("line_number") & " and ex_num=" & p)
        Else
            awr = a_words
        End If
        ' line_f is the cursor into stwr. It only moves at the end of an iteration when s_word is
        ' not empty, or when a search result repositions it.
        line_f = 0
        ' A line with line_compare "-1" leaves the method at once, so none of the final passes run
        ' and line_word_errors is not updated for it.
        If ar("line_compare").ToString = "-1" Then
            Exit Sub
        Else
            For i = 0 To awr.Length - 1
                a_word = awr(i)("words").ToString
                s_word = ""
                ' Once the student words run out, s_word stays "" and each remaining answer word is
                ' compared with an empty word.
                If line_f <= stwr.Length - 1 Then
                    s_word = stwr(line_f)("words").ToString
                End If
                If a_word <> " " Then
                    If ar("line_compare").ToString = "-1" And Not check_blank(a_word) Then
                        If awr(i)("a_line").ToString <> "-" Then
                            awr(i)("a_line") = "-"
                        End If
                        stwr(line_f)("word_compare") = 102
                    Else
                        ' Equal words skip the search and go straight to the position checks
                        ' below, with s_word already holding the student word at the cursor.
                        If (a_word <> s_word) Then
                            sc = 0   '-----search continue word

                            ' The search helper is chosen by the kind of answer word. For an
                            ' ordinary word, get_student_word1 is used when an unmarked answer row
                            ' with the same text exists on this line. That query can match awr(i)
                            ' itself while its a_line is still empty.
                            If Not a_word = "  " And Not a_word = "     " Then
                                a_wordsnew = (From one In dtAnswerWords Where one("a_line").ToString = "" And one("line_number") = ar("line_number") And one("stu_line_number").ToString = sr("line_number").ToString _
                                   And one("words") = a_word And one("ex_num") = p).ToArray
                                If a_wordsnew.Count >= 1 Then
                                    sc = get_student_word1(stwr, a_word, line_f)
                                Else
                                    sc = get_student_word(stwr, a_word, line_f)
                                End If

                            ElseIf a_word = "  " Then
                                ' For a two-space word, the last two characters of the previous
                                ' answer word are passed on. This needs i to be at least 1 and the
                                ' previous word to be at least two characters long, or Substring
                                ' throws.
                                sc = get_student_word2(stwr, a_word, Convert.ToInt32(awr(i)("words_number").ToString), awr(i - 1)("words").ToString.Substring(awr(i - 1)("words").ToString.Length - 2, 2))
                            ElseIf a_word = "     " Then
                                ' When the indent maps to a blank student word of a different
                                ' length, both rows are cross-linked with 102 and "*". Continue
                                ' For then skips the cursor step at the loop's end.
                                sc = get_student_word3(stwr, a_word, line_f)
                                If sc <> -1 Then
                                    If check_blank(stwr(sc)("words")) AndAlso Not a_word.Length = stwr(sc)("words").ToString.Length Then
                                        awr(i)("b_line") = "*"
                                        awr(i)("word_compare") = 102
                                        awr(i)("stu_words_number") = stwr(sc)("words_number")
                                        stwr(sc)("b_line") = "*"
                                        stwr(sc)("word_compare") = 102
                                        awr(i)("word_compare_s") = stwr(sc)("words_number")
                                        Continue For
                                    End If
                                End If

                            Else
                                sc = get_student_word(stwr, a_word, line_f)
                            End If
                            ' A found index moves the cursor there. An index past the end keeps
                            ' the cursor and rereads its word. No match leaves s_word empty, so
                            ' the cursor does not advance this round.
                            If sc <> -1 Then
                                If sc < stwr.Length Then
                                    line_f = sc
                                    s_word = stwr(sc)("words").ToString
                                Else
                                    s_word = stwr(line_f)("words").ToString
                                End If
                            Else
                                s_word = ""
                            End If
                            ' A blank or empty student word skips the case and punctuation test
                            ' and goes to the position checks.
                            If s_word.Trim <> "" Then

                                If (a_word <> " ") Then
                                End If
                                '-------check punctuation----------
                                If Not upper_lower(a_word, s_word) Then
                                    If (a_word <> " " And s_word <> " ") Then
                                        ' Searches for an unmarked answer word equal to the
                                        ' student's word. If there is none, the answer word is
                                        ' marked "-". If that word lies more than one position
                                        ' after the student word, it is also marked "-". For
                                        ' example, student word 4 against answer word 7 gives 3,
                                        ' so the word is marked. Against answer word 5 it gives 1,
                                        ' so both rows are cross-marked with 102 and "*".
                                        a_wordsnew = (From one In dtAnswerWords Where one("a_line").ToString = "" And one("line_number") = ar("line_number") And one("stu_line_number").ToString = sr("line_number").ToString And one("words") = s_word And one("ex_num") = p).ToArray
                                        If a_wordsnew.Count = 0 Then
                                            awr(i)("a_line") = "-"
                                            Console.WriteLine("行號：3465" & "  題目單字：" & a_word & "  題目單字index：" & i & "   考生輸入單字：" & s_word & "  標記：-")
                                        Else
                                            If a_wordsnew(0)("words_number") - stwr(line_f)("words_number") > 1 Then
                                                awr(i)("a_line") = "-"
                                                Console.WriteLine("行號：3469" & "  題目單字：" & a_word & "  題目單字index：" & i & "   考生輸入單字：" & s_word & "  標記：-")
                                            Else
                                                awr(i)("b_line") = "*"
                                                awr(i)("word_compare") = 102
                                                awr(i)("stu_words_number") = stwr(line_f)("words_number")
                                                stwr(line_f)("b_line") = "*"
                                                stwr(line_f)("word_compare") = 102
                                                awr(i)("word_compare_s") = stwr(line_f)("words_number")
                                                Console.WriteLine("行號：3474" & "  題目單字：" & a_word & "  題目單字index：" & i & "   考生輸入單字：" & s_word & "  標記：*")
                                                ' Any answer row aligned to this student word's
                                                ' position has its "-" cleared, since the student
                                                ' word has now been accounted for.
                                                awnew = dtAnswerWords.Select("stu_line_number=" & stwr(line_f)("line_number") & " and words_number=" & stwr(line_f)("words_number") & " and ex_num=" & p)
                                                If awnew.Length > 0 Then
                                                    If Not awnew(0)("a_line").ToString = "" Then
                                                        awnew(0)("a_line") = ""
                                                        Console.WriteLine("行號：3481" & "  題目單字：" & a_word & "  題目單字index：" & i & "   考生輸入單字：" & s_word & "  消除：-")
                                                    End If

                                                End If
                                            End If
                                        End If
                                    End If
                                    ' Continue For skips the cursor step, so the same student word
                                    ' is compared with the next answer word.
                                    Continue For
                                Else    'upper_lower
                                    ' A pair accepted by upper_lower is linked both ways: the
                                    ' student row gets the answer number, and the answer row gets
                                    ' the student number in both compare columns.
                                    stwr(line_f)("word_compare") = awr(i)("words_number").ToString
                                    stwr(line_f)("b_line") = ""
                                    awr(i)("word_compare") = stwr(line_f)("words_number")
                                    awr(i)("word_compare_s") = stwr(line_f)("words_number")
                                    If Not i > awr.Length - 1 Then
                                        sc = check_duplicate(ar, i, line_f, awr, stwr)
                                    End If
                                End If
                            End If
                        End If
                        '-----------------------控制考生位置----------------------
                        If Not upper_lower1(a_word, s_word) Then

                            ' A two-space answer word is handled only while the cursor is before
                            ' the last student word. If no marked answer word with text exists on
                            ' the line, it is marked "-". Otherwise the first marked row gets this
                            ' word's number and a cleared b_line.
                            If a_word = "  " Then
                                If line_f < stwr.Length - 1 Then
                                    a_wordsnew = (From one In dtAnswerWords Where one("a_line").ToString <> "" And one("line_number") = ar("line_number") And one("stu_line_number").ToString = sr("line_number").ToString And one("words") <> "" And one("ex_num") = p).ToArray
                                    If a_wordsnew.Count = 0 Then
                                        awr(i)("a_line") = "-"
                                        Console.WriteLine("行號：3520" & "  題目單字：" & a_word & "  題目單字index：" & i & "   考生輸入單字：" & s_word & "  標記：-")
                                    Else
                                        a_wordsnew(0)("word_compare") = awr(i)("words_number")
                                        a_wordsnew(0)("b_line") = ""
                                        Console.WriteLine("行號：3524" & "  題目單字：" & a_word & "  題目單字index：" & i & "   考生輸入單字：" & s_word & "  消除：*")
                                    End If
                                End If
                            Else
                                If line_f <= stwr.Length - 1 Then
                                    ' This compares with the word at the cursor and uses
                                    ' containment. "cats" against "cat" gives 0, so it is not
                                    ' marked. An empty student word never marks it either.
                                    If awr(i)("words").ToString.IndexOf(stwr(line_f)("words").ToString) = -1 Then
                                        awr(i)("a_line") = "-"
                                        Console.WriteLine("行號：3539" & "  題目單字：" & a_word & "  題目單字index：" & i & "   考生輸入單字：" & s_word & "  標記：-")
                                    End If
                                Else
                                    ' The student words are used up, so the answer word is marked
                                    ' "-".
                                    awr(i)("a_line") = "-"
                                    Console.WriteLine("行號：3543" & "  題目單字：" & a_word & "  題目單字index：" & i & "   考生輸入單字：" & s_word & "  標記：-")
                                End If

                                If s_word <> " " And line_f > stwr.Length Then
                                    stwr(line_f)("word_compare") = 102
                                End If
                                ' The student word at the cursor is marked "*" unless the answer
                                ' word is the indent or the student word is empty or a single
                                ' space.
                                If (line_f <= stwr.Length - 1) Then
                                    If (a_word <> "     ") Then
                                        If (s_word <> "" And s_word <> " ") Then
                                           stwr(line_f)("b_line") = "*"
                                        End If
                                    End If
                                End If
                            End If
                        Else    'student have blank word same answer
                            ' A pair accepted by upper_lower1 is linked and adds the answer word's
                            ' length to get_strikes, so "cat" adds 3.
                            If s_word <> "" Then '   word=""空白亦有再過一次
                                stwr(line_f)("word_compare") = awr(i)("words_number").ToString
                                stwr(line_f)("b_line") = ""
                                awr(i)("word_compare") = stwr(line_f)("words_number")
                                awr(i)("word_compare_s") = stwr(line_f)("words_number")
                                ar("get_strikes") += a_word.Length
                                If i <= awr.Length - 1 Then
                                    sc = check_duplicate(ar, i, line_f, awr, stwr)
                                End If
                            End If
                        End If
                    End If
                Else
                    ' A single-space answer word only gets word_compare 100. The cursor still
                    ' advances if a student word was read.
                    awr(i)("word_compare") = 100
                End If
                If s_word <> "" Then line_f = line_f + 1
            Next
        End If
        check_student_word_compare0(p, sr("line_number").ToString)
        check_student_two(p, sr("line_number").ToString)
        check_compare_not1(ar, awr, stwr)
        ' line_word_errors counts answer rows still marked with a_line plus student rows marked
        ' with b_line. For example, 2 answer marks and 1 student mark give 3.
        a_wordsnew = dtAnswerWords.Select("a_line<>'' and line_number =" & ar("line_number") & " and stu_line_number=" & sr("line_number") & " and ex_num=" & p)
        s_wordsnew = dtStudentWords.Select("b_line<>'' and line_number=" & sr("line_number") & " and ex_num=" & p)
        ar("line_word_errors") = s_wordsnew.Length + a_wordsnew.Length
        ' On the last line, get_strikes grows by the number of single-space student word rows
        ' minus one. Four such rows add 3, and none subtracts 1.
        If ar("is_last_line").ToString = "1" Then
            result = "ex_num=" & p & " and line_number=" & sr("line_number") & " and words=' '"
            ar("get_strikes") += dtStudentWords.Select(result).Count - 1
            Console.WriteLine(sr("line_number").ToString)
            If check_last_word(line_f, sr("line_number").ToString, p) = True Then

            End If
        End If


    End Sub
    Public Function set_student_error(ByVal sr() As DataRow, ByVal ar() As DataRow, ByVal answer As DataRow) As Integer
        Dim i As Integer
        For i = 0 To ar.Length - 1
            If Convert.ToInt32(ar(i)("word_compare_s").ToString) > 0 And Convert.ToInt32(ar(i)("word_compare").ToString) = 0 Then

            End If
        Next
    End Function

   

End Class
