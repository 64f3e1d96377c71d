' Loads an answer text and a student's typed text into line and word DataTables, and supplies the
' lookup and comparison helpers that align the two. write_to_table fills dtStudent and dtAnswer
' line by line and hands each line it keeps to write_to_words, which splits the line into
' alternating word and space-run tokens. The matching helpers then walk those token arrays by
' index, reading and writing the shared columns word_compare, a_line, b_line, line_errors and
' line_word_errors. The searches treat word_compare 0, the range 1 to 99, and 101 or 102 as
' distinct states. The remaining helpers read the source files, compare single words, and run SQL
' through db_connection.
Imports System.Data.OleDb
Imports System.IO
Partial Public Class score_new

    ''' <summary>
    ''' 取得下一行， 空白行標示 0
    ''' </summary>
    ''' <param name="r"></param>
    ''' <param name="ans"></param>
    ''' <param name="start"></param>
    ''' <returns>下一行 行數</returns>
    ''' <remarks></remarks>
    Public Function find_next_student_line(ByVal r As DataRow, ByVal ans As String, ByVal start As Integer, ByVal p As Integer) As Integer
        ' fd is never assigned, so when every remaining row is blank or already used the function
        ' returns 0, distinct from the -1 returned when nothing passes the filter.
        Dim fd As Integer
        Dim is_find_blank As Boolean = False
        Dim row As DataRow() = dtStudent.Select("line_number>=" & start & " and line_compare=0 and ex_num=" & p)
        Dim dv As DataView
        ' The filter and sort are set on the table's shared DefaultView and stay in place after
        ' this returns, so any other reader of dtStudent.DefaultView sees only these rows.
        dv = dtStudent.DefaultView
        dv.RowFilter = "line_number>=" & start & " and line_compare=0 and ex_num=" & p
        dv.Sort = "line_number asc"
        If dv.Count = 0 Then
            Return -1
        End If
        For x As Integer = 0 To dv.Count - 1
            If dv.Item(x)("line_words").ToString.Trim = "" And dv.Item(x)("is_use").ToString = "0" Then
                ' student 的空白行
                If is_find_blank = False Then
                    ' = 計算 answer 空白行數
                    r.Item("line_errors") = Convert.ToInt32(r.Item("line_errors").ToString()) + 1
                    is_find_blank = True
                End If
            ElseIf dv.Item(x)("line_words").ToString.Trim <> "" And dv.Item(x)("is_use").ToString = "0" Then
                Return Convert.ToInt32(dv.Item(x)("line_number").ToString())
            End If
        Next
        Return fd
    End Function

    ''' <summary>
    ''' Handles a word the student typed more times than the answer has it. It looks ahead in the
    ''' answer for the next real word that differs from the key, then marks each further student
    ''' copy of the key with b_line '*' until a different word appears. Example: answer [the, ' ',
    ''' cat] and student [the, ' ', the, ' ', cat] with both indexes 0: at K=2 'cat' is reached,
    ''' student index 2 is marked, index 4 stops the scan, and 3 is returned.
    ''' </summary>
    Public Function check_duplicate(ByVal ans As DataRow, ByVal a_index As Integer, ByVal s_index As Integer, ByVal answer_words() As DataRow, ByVal student_words() As DataRow)
        Dim K As Integer
        Dim a_word_key As String = answer_words(a_index).Item("words")
        Dim e As Boolean
        ' A single-space separator token is never used as a key.
        If a_word_key = " " Then
            Return -1
        End If
        K = 0
        e = False
        Do
            K += 1
            ' Returns -1 once either array runs out at offset K; this is the only exit that does
            ' not come from the inner scan.
            If a_index + K <= answer_words.Length - 1 And s_index + K <= student_words.Length - 1 Then
                If answer_words(a_index + K).Item("words").ToString() <> " " And answer_words(a_index + K).Item("words").ToString() <> a_word_key Then
                    ' If this scan ends without meeting a differing word, the Do loop moves to the
                    ' next K and scans again from s_index+1.
                    For I As Integer = s_index + 1 To student_words.Length - 1
                        If student_words(I).Item("words").ToString() <> " " Then
                            ' A copy already marked '*' is neither marked again nor treated as a
                            ' different word; the scan simply passes it.
                            If student_words(I).Item("words").ToString() = a_word_key And student_words(I).Item("b_line").ToString() <> "*" Then
                                student_words(I).Item("b_line") = "*"
                                e = True
                            ElseIf student_words(I).Item("words").ToString() <> " " And student_words(I).Item("words").ToString() <> a_word_key Then
                                ' Returns -1 when the differing word comes before any copy was
                                ' marked; otherwise it returns the index just before that word.
                                If e = False Then
                                    Return -1
                                Else
                                    Return I - 1
                                End If
                            End If
                        End If
                    Next
                End If
            Else
                Return -1
            End If
        Loop
    End Function

    ''' <summary>
    ''' Counts one error for each answer token still at word_compare 0 that is not the single-space
    ''' separator, plus any number held in its error column. Example: two unmatched words and one
    ''' token with error 2 give 4. The result overwrites ans's line_word_errors.
    ''' </summary>
    Public Sub count_word_errors(ByVal ans As DataRow, ByVal answer_words() As DataRow, ByVal student_words() As DataRow)
        '計算 doube word error
        Dim word_errors As Integer = 0
        For i As Integer = 0 To answer_words.Length - 1
            If answer_words(i).Item("word_compare").ToString() = "0" And answer_words(i).Item("words") <> " " Then
                word_errors += 1
            End If
            If answer_words(i).Item("error").ToString() <> "0" Then
                word_errors += Convert.ToInt32(answer_words(i).Item("error").ToString())
            End If
        Next
        ans.Item("line_word_errors") = word_errors
    End Sub


    ''' <summary>
    ''' Finds two unmatched answer words one token apart whose concatenation appears as one student
    ''' token in state 0, 101 or 102, for example answer 'some', ' ', 'thing' against student
    ''' 'something'. It always returns -1; its whole effect is in the rows it edits.
    ''' </summary>
    Public Function check_compare_not1(ByVal r As DataRow, ByVal ar As DataRow(), ByVal sr As DataRow()) As Integer
        For i As Integer = 0 To ar.Length - 1
            If ar(i).Item("word_compare").ToString() = "0" And i > 1 Then
                Dim word As String
                ' Only the answer word two tokens back is checked, so the two words must be
                ' separated by exactly one token.
                If ar(i - 2).Item("word_compare").ToString() = "0" Then
                    ' 檢查 1 與 word_compare 大於 100 的關係
                    word = ar(i - 2).Item("words") & ar(i).Item("words") '連續兩個
                    For j As Integer = 0 To sr.Length - 1
                        If (sr(j).Item("word_compare").ToString() = "0" Or sr(j).Item("word_compare").ToString() = "101" Or sr(j).Item("word_compare").ToString() = "102") And sr(j).Item("words") = word Then
                            '判斷 前一個是否空白
                            If ar(i - 1).Item("words") = "  " Or ar(i - 1).Item("words") = " " Then
                                ' Subtracts from whatever line_word_errors already holds, so a
                                ' count such as the one count_word_errors writes must already be
                                ' there.
                                r.Item("line_word_errors") -= 1
                                ar(i - 1).Item("a_line") = ""
                            End If
                            ' From index 4 on, the joined student token and the first answer word
                            ' take the word_compare of the token three places before i, both
                            ' answer words lose their a_line mark, and the student token gets
                            ' b_line '*'. At indexes 2 and 3 both are simply set to 1.
                            If i > 3 Then
                                sr(j).Item("word_compare") = ar(i - 3).Item("word_compare")
                                ar(i - 2).Item("word_compare") = ar(i - 3).Item("word_compare")
                                ar(i).Item("a_line") = ""
                                ar(i - 2).Item("a_line") = ""
                                sr(j).Item("b_line") = "*"
                            Else
                                ar(i - 2).Item("word_compare") = 1
                                sr(j).Item("word_compare") = 1
                            End If
                        End If
                    Next
                End If
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Flags answer words that look swapped with a later word by comparing word_compare values two
    ''' tokens apart. wc1 defaults to 111 and takes the next word's value only when it lies between
    ''' 1 and 99. Example: wc 5 with a next value of 3 gives 2 and qualifies, while a next value of
    ''' 0 or above 99 needs a wc of 113 or more. A qualifying word at index 3 or above gets a_line
    ''' '-'.
    ''' </summary>
    Public Sub check_reverse(ByVal ar As DataRow, ByVal ar_words As DataRow(), ByVal sr_words As DataRow())
        Dim wc As Integer
        Dim wc1 As Integer
        Dim w As String
        Dim w1 As String
        Dim ww As String
        Dim w1w As String
        Dim k As Integer = 0
        For i As Integer = 0 To ar_words.Length - 1
            If ar_words(i).Item("words").ToString() <> " " Then
                ' Both arrays are bounded at i+2, so the last two answer tokens are never checked,
                ' and neither is any answer token beyond the student array's length minus 2.
                If i + 2 <= ar_words.Length - 1 And i + 2 <= sr_words.Length - 1 Then
                    w = ar_words(i).Item("words").ToString()
                    w1 = ar_words(i + 2).Item("words").ToString()
                    ww = ""
                    w1w = ""
                    wc = ar_words(i).Item("word_compare")
                    wc1 = 111
                    If ar_words(i + 2).Item("word_compare") > 0 And ar_words(i + 2).Item("word_compare") < 100 Then
                        wc1 = ar_words(i + 2).Item("word_compare")
                    End If
                    If wc - wc1 >= 2 Then
                        If i - 2 > 0 And i + 2 < ar_words.Length Then
                            If i + 2 < sr_words.Length Then
                                ' The comparison is by position, so it assumes the student tokens
                                ' line up index for index with the answer tokens around i.
                                If sr_words(i - 2).Item("words") <> ar_words(i - 2).Item("words") Or sr_words(i + 2).Item("words") <> ar_words(i + 2).Item("words") Then
                                    ar_words(i).Item("a_line") = "-"
                                    Console.WriteLine("行號：3652  顛倒標註-")
                                End If
                            End If
                        End If
                    End If
                    If i >= ar_words.Length - 1 Then
                        Exit Sub
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Looks only at the token right after start, or at the one after that when the next token is a
    ''' single space, and ignores case and word_compare. Example: student [I, ' ', am], start 0 and
    ''' str 'AM' skip the space and return 2.
    ''' </summary>
    Public Function get_next_correct_student_word(ByVal sr() As DataRow, ByVal str As String, ByVal start As Integer) As Integer
        '大小寫不管
        Dim fd As Integer = -1
        If start + 1 <= sr.Length - 1 Then
            If sr(start + 1).Item("words").ToString().ToLower = str.ToLower Then
                Return start + 1
            ElseIf sr(start + 1).Item("words").ToString() = " " And start + 2 <= sr.Length - 1 Then
                If sr(start + 2).Item("words").ToString().ToLower = str.ToLower Then
                    Return start + 2
                End If
            End If
        End If
        Return fd
    End Function

    ''' <summary>
    ''' 從student_words 裏找到所相對的words  範圍 +- 3
    ''' </summary>
    ''' <param name="sr"></param>
    ''' <param name="str"></param>
    ''' <param name="start"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function get_student_word1(ByVal sr() As DataRow, ByVal str As String, ByVal start As Integer) As Integer
        Dim fd As Integer = -1
        Dim w As Integer = 0
        ' 檢查前一個word 是否有符合並且 word_compare=0
        If start - 1 > sr.Length - 1 Then
            Return -1
        End If
        ' The previous token wins first when its state is 0 or 101 and it equals str ignoring
        ' case.
        If start > 0 Then
            If (sr(start - 1).Item("word_compare").ToString() = "0" Or sr(start - 1).Item("word_compare").ToString() = "101") And sr(start - 1).Item("words").ToString().ToLower = str.ToLower Then
                Return start - 1
            End If
        End If
        w = start
        ' Searches the window from start-3 to start+3 and stops at the array end. Negative
        ' positions collapse to 0 because x is reset and then incremented, so start 1 scans 0 to
        ' 4. A single-space str never matches here.
        For x As Integer = w - 3 To w + 3
            If x > sr.Length - 1 Then
                Exit For
            End If
            If x < 0 Then
                x = 0
            End If
            If str <> " " Then
                If (sr(x).Item("word_compare").ToString() = "0" Or sr(x).Item("word_compare").ToString() = "101" Or sr(x).Item("word_compare").ToString() = "102") And sr(x).Item("words").ToString().ToLower = str.ToLower Then
                    Return x
                End If
            End If
        Next

        ' When nothing is found, start itself is returned whenever a token exists after it, so -1
        ' comes back only near the end of the array.
        If start + 1 <= sr.Length - 1 Then
            Return start
        End If
        Return -1
        '找不到
    End Function

    ''' <summary>
    ''' Ignores str and start: it returns 0 when the first student token is all spaces, or is empty,
    ''' since check_blank passes an empty string, and -1 otherwise.
    ''' </summary>
    Public Function get_student_word3(ByVal sr() As DataRow, ByVal str As String, ByVal start As Integer) As Integer
        If check_blank(sr(0).Item("words").ToString()) Then
            Return 0
        End If
        Return -1
    End Function
    ''' <summary>
    ''' 從student_words 裏找到所相對的words  範圍 +- 3   word_compare <> blank
    ''' </summary>
    ''' <param name="sr"></param>
    ''' <param name="str"></param>
    ''' <param name="start"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function get_student_word2(ByVal sr() As DataRow, ByVal str As String, ByVal start As Integer, ByVal lastword As String) As Integer
        ' Scans only backward, from start-3 up to start inclusive: negative positions are skipped,
        ' and the first index past the end ends the search with -1. Example: start 5 checks 2, 3,
        ' 4, 5 in that order.
        Dim fd As Integer = -1
        Dim w As Integer = 0
        w = start - 3
        For x As Integer = w To w + 3
            If x > sr.Length - 1 Then
                Return -1
            End If
            If x < 0 Then
                Continue For
            End If
            '檢查 word_compare=0 的空白行
            If str <> " " Then
                ' Containment, not equality, so 'cat' also finds an unmatched 'cats'; a
                ' single-space str instead takes the first unmatched all-space token.
                If sr(x)("word_compare").ToString() = "0" And sr(x).Item("words").ToString().ToLower.IndexOf(str.ToLower) > -1 Then
                    Return x
                End If
            Else
                If sr(x)("word_compare").ToString() = "0" And sr(x)("word_compare").ToString() <> "-1" Then
                    If check_blank(sr(x).Item("words").ToString.ToLower()) Then
                        Return x
                    End If
                End If
            End If
        Next

        Return -1
    End Function
    ''' <summary>
    ''' Tries four passes in turn and returns the first hit. start_j is the last index whose
    ''' word_compare lies between 1 and 99, or 0 if there is none. IndexOf combined with an equal
    ''' length amounts to equality ignoring case.
    ''' </summary>
    Public Function get_student_word(ByVal sr() As DataRow, ByVal str As String, ByVal start As Integer) As Integer
        Dim fd As Integer = -1
        Dim w As Integer = 0
        Dim start_j As Integer = 0
        Dim end_j As Integer = 0
        end_j = sr.Length - 1 '起始及結束權值
        For j As Integer = end_j To 0 Step -1
            If sr(j)("word_compare") > 0 And sr(j)("word_compare") < 100 Then
                start_j = j
                Exit For
            End If
        Next
        w = 0
        '找前後 +-3
        For x As Integer = 0 To end_j
            ' The first pass covers the whole array for an unmatched token. A hit four or more
            ' positions from start still returns start rather than the hit and ends the search.
            ' Example: start 2 with a match at 7 returns 2, and a match at 4 returns 4.
            If str <> " " Then
                If sr(x)("word_compare").ToString() = "0" And sr(x).Item("words").ToString().ToLower.IndexOf(str.ToLower) > -1 And sr(x).Item("words").ToString().Length = str.Length Then
                    If x - start >= 4 Or start - x >= 4 Then
                        Return start
                    Else
                        Return x
                    End If

                End If
            Else
                If sr(x)("word_compare").ToString() = "0" And sr(x)("word_compare").ToString() <> "-1" Then
                    If check_blank(sr(x).Item("words").ToString.ToLower()) Then
                        Return x
                    End If
                End If
            End If
        Next
        '找權值 101 or 102
        For x As Integer = start_j To end_j
            ' The second pass runs from the last matched token onward, accepts only tokens in
            ' state 101 or 102, and skips index 0.
            If x <= sr.Length - 1 And x > 0 Then
                If sr(x).Item("words").ToString().ToLower.IndexOf(str.ToLower) > -1 And sr(x).Item("words").ToString().Length = str.Length And (sr(x).Item("word_compare").ToString() = "102" Or sr(x).Item("word_compare").ToString() = "101") Then
                    Return x
                End If
            End If
        Next
        '找 word_compare = 0
        For x As Integer = start_j To end_j
            ' The third pass covers the same range and accepts unmatched tokens.
            If x <= sr.Length - 1 And x > 0 Then
                If sr(x).Item("words").ToString().ToLower.IndexOf(str.ToLower) > -1 And sr(x).Item("words").ToString().Length = str.Length And sr(x).Item("word_compare").ToString() = "0" Then
                    Return x
                End If
            End If
        Next

        '檢查 word_compare=0 的空白行
        For x As Integer = start To start + 2
            ' The last resort covers start to start+2 and returns the first unmatched
            ' non-separator token whatever its text. For a double-space str it returns an
            ' unmatched single space instead. It returns -1 as soon as the window passes the end.
            If x > sr.Length - 1 Then
                Return -1
            End If
            If str = "  " Then
                If sr(x).Item("word_compare").ToString() = "0" And sr(x).Item("words").ToString() = " " Then
                    Return x
                End If
            End If
            If sr(x).Item("word_compare").ToString() = "0" And sr(x).Item("words").ToString() <> " " Then
                Return x
            End If
        Next
        Return fd
    End Function
    ''' <summary>
    ''' 寫入 table
    ''' </summary>
    ''' <param name="answer_data">answer data , 每行以vbcrlf分隔</param>
    ''' <param name="student_file">student file 名稱</param>
    ''' <param name="p">題號</param>
    ''' <remarks></remarks>
    Public Sub write_to_table(ByVal answer_data As String, ByVal student_file As String, ByVal p As Integer)
        Dim line_row() As DataRow
        ' The answer text is round-tripped through a file named tmp in the startup folder so it
        ' can be read back line by line. TrimEnd first drops trailing spaces and line breaks, so
        ' the answer ends without an empty line.
        Dim ans_data As StreamWriter = New StreamWriter(Application.StartupPath & "\tmp")
        ans_data.Write(answer_data.TrimEnd)
        ans_data.Close()

        Dim ans As StreamReader = New StreamReader(Application.StartupPath & "\tmp")
        Dim str_data As StreamReader = New StreamReader(student_file)

        Dim i As Integer = 1
        Dim row As DataRow
        '清空 student table
        Try
            dtStudent.Rows.Clear()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
        ' Drops a last student line that is blank or has fewer than four non-space characters, and
        ' right-trims the kept last line. Empty lines are skipped without using a number, so
        ' line_number has no gaps. Lines of only spaces are kept and become the blank lines
        ' find_next_student_line counts.
        Do
            Dim line_data As String = ""
            If (str_data.EndOfStream) Then
                Exit Do
            End If
            line_data = str_data.ReadLine
            Dim s_str As String
            s_str = line_data
            If str_data.EndOfStream And line_data.Trim() = "" Then
                Exit Do
            End If
            If str_data.EndOfStream = True And s_str.Replace(" ", "").Length < 4 Then
                Exit Do
            End If
            row = dtStudent.NewRow()
            row("line_number") = i
            If str_data.EndOfStream = True Then
                s_str = RTrim(s_str)
            End If
            If s_str <> "" Then
                row("line_words") = s_str
                row("line_strikes") = s_str.Length
                row("ex_num") = p
                dtStudent.Rows.Add(row)
                ' Word tokens are appended to dtStudentWords under the same line number and
                ' ex_num; only dtStudent and dtAnswer are cleared in this routine.
                write_to_words(i, s_str, dtStudentWords, p)
                i += 1
            End If
        Loop
        str_data.Close()
        ' i is one past the last number used, so i-1 selects the final kept line for is_last_line.
        ' With no kept lines the select finds nothing.
        line_row = dtStudent.Select("line_number=" & i - 1 & " and ex_num=" & p)
        If line_row.Length > 0 Then
            line_row(0)("is_last_line") = 1
        End If

        i = 1
        '清空 answer table
        Try
            dtAnswer.Rows.Clear()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
        Do
            Dim line_data As String = ""
            ' Every answer line is kept, including empty ones, and each is numbered and flagged
            ' is_src 1.
            If (ans.EndOfStream) Then
                Exit Do
            End If
            line_data = ans.ReadLine
            row = dtAnswer.NewRow()
            row("line_number") = i
            row("line_words") = line_data
            row("line_strikes") = line_data.Length
            row("ex_num") = p
            row("is_src") = 1
            dtAnswer.Rows.Add(row)
            '設定 paragrapy 的最後一行標記
            If line_data.StartsWith("     ") And i > 1 Then
                Dim darr As DataRow() = dtAnswer.Select("line_number=" & i - 1 & " and ex_num=" & p)
                If darr.Length > 0 Then
                    darr(0)("is_paragrpah_last_line") = 1
                End If
            End If
            write_to_words(i, line_data, dtAnswerWords, p)
            i += 1

        Loop
        line_row = dtAnswer.Select("line_number=" & i - 1 & " and ex_num=" & p)
        If line_row.Length > 0 Then
            line_row(0)("is_paragrpah_last_line") = 1
        End If
        total_rows = dtAnswer.Rows.Count
        ans.Close()

    End Sub
    ''' <summary>
    ''' 1 行寫入 words table
    ''' </summary>
    ''' <param name="i">refresh answer 的 row number</param>
    ''' <param name="line_data"></param>
    ''' <remarks></remarks>
    Public Sub write_to_words(ByVal i As Integer, ByVal line_data As String, ByVal dt As DataTable, ByVal p As Integer)
        ' Splits a line into alternating tokens: each run of non-space characters and each run of
        ' spaces becomes one row, numbered from 1 in words_number. Example: '  Hi  you' gives '
        ' ', 'Hi', '  ', 'you', and 'a b' gives 'a', ' ', 'b'. This is why other methods test
        ' tokens against ' ' and '  '.
        Dim str_no As Integer = -1
        Dim str_index As Integer = 0
        Dim c As String = ""
        Dim is_last_space As Boolean = 0
        ' An empty line still yields one row with empty words, so the line has a token.
        If line_data = "" Then
            Dim row As DataRow = dt.NewRow()
            row("line_number") = i
            row("words") = ""
            row("ex_num") = p
            row("words_number") = 1
            dt.Rows.Add(row)
            Exit Sub
        End If
        Dim j As Integer = 0 'counters of words
        Do
            Dim char_string As String = line_data.Substring(str_index, 1)
            If char_string <> " " Then
                ' A non-space character after spaces first writes out the pending space run held
                ' in c.
                If is_last_space Then
                    'write a word to table,and clear c
                    j += 1
                    Dim row As DataRow
                    row = dt.NewRow
                    row("line_number") = i
                    row("words") = c
                    row("ex_num") = p
                    row("words_number") = j
                    dt.Rows.Add(row)
                    c = ""
                    is_last_space = False
                End If
                c &= char_string
            Else
                ' A space writes out a pending word; the IndexOf test stops a run of several
                ' spaces from being split.
                If c <> "" And c.IndexOf(" ") = -1 Then
                    j += 1
                    'write a word to table,and clear c
                    Dim row As DataRow
                    row = dt.NewRow
                    row("line_number") = i
                    row("words") = c
                    row("ex_num") = p
                    row("words_number") = j
                    dt.Rows.Add(row)
                    c = ""
                End If
                is_last_space = True
                c &= char_string
            End If
            str_index += 1
            If str_index > line_data.Length - 1 Then
                Exit Do
            End If
        Loop
        ' Writes whatever run is left at the end, whether a word or trailing spaces.
        If c <> "" Then
            j += 1
            Dim row As DataRow
            row = dt.NewRow
            row("line_number") = i
            row("words") = c
            row("ex_num") = p
            row("words_number") = j
            dt.Rows.Add(row)
        End If
    End Sub

    ''' <summary>
    ''' 讀取正確答案
    ''' </summary>
    ''' <param name="answer_file"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function get_answer(ByVal answer_file As String, ByVal iType As Integer) As String
        ' The file is decrypted whole and split at each '.pa' followed by CRLF. iType 1 joins the
        ' first two parts in order, 2 swaps them, and any other value gives an empty string. At
        ' least two parts are needed, parts after the second are ignored, and the separators are
        ' removed, so the parts are joined directly.
        Dim str As String = ""
        Dim answer_data As StreamReader = New StreamReader(answer_file)
        Dim answer_string As String = answer_data.ReadToEnd()
        answer_data.Close()
        Dim cc As Crypt = New Crypt
        answer_string = cc.Decrypt(answer_string)
        Dim sep() As String = {".pa" & vbCrLf}
        Dim arr() As String = answer_string.Split(sep, StringSplitOptions.None)
        If iType = 1 Then
            str &= arr(0) & arr(1)
        ElseIf iType = 2 Then
            str &= arr(1) & arr(0)
        End If
        Return str
    End Function

    ''' <summary>
    ''' 讀取 student data file
    ''' </summary>
    ''' <param name="student_file">檔案名稱</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function get_Student(ByVal student_file As String) As String
        Dim str As String = ""
        Dim student_data As StreamReader = New StreamReader(student_file)
        str = student_data.ReadToEnd()
        student_data.Close()
        Return str
    End Function
    ''' <summary>
    ''' 讀取 ini file
    ''' </summary>
    ''' <param name="ini_file">檔案名稱</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function get_INIdata(ByVal ini_file As String) As String
        ' Only the first line is returned; for an empty file ReadLine gives Nothing.
        Dim ini_data As StreamReader = New StreamReader(ini_file)
        Dim str As String = ini_data.ReadLine
        ini_data.Close()
        Return str
    End Function

    Public Function check_blank(ByVal str As String) As Boolean
        ' True when every character is a plain space (code 32), and also for an empty string; a
        ' tab makes it False.
        For x As Integer = 0 To str.Length - 1
            If Convert.ToInt32(str(x)) <> 32 Then
                Return False
            End If
        Next
        Return True
    End Function

    Public Function upper_lower1(ByVal a_word As String, ByVal s_word As String) As Boolean
        ' A case-sensitive check: a lone-space a_word always passes. Words of different lengths
        ' fail unless s_word contains a_word, and characters are then compared only up to the
        ' shorter length. Example: 'cat' vs 'cats' is True, 'cat' vs 'Cats' is False, and 'at' vs
        ' 'cat' fails at the first character.
        Dim fd As Boolean = True
        If a_word = " " Then
            Return True
        End If
        If a_word.Length <> s_word.Length Then
            If s_word.IndexOf(a_word) = -1 Then
                Return False
            End If
        End If
        For i As Integer = 0 To a_word.Length - 1
            Dim t1 As Char
            Dim t2 As Char
            If i <= a_word.Length - 1 And i <= s_word.Length - 1 Then
                t1 = a_word(i)
                t2 = s_word(i)
                If t1 <> t2 Then
                    fd = False
                    Exit For
                End If
            End If
        Next
        Return fd
    End Function

    Public Function upper_lower(ByVal a_word As String, ByVal s_word As String) As Boolean
        Dim fd As Boolean = True
        If a_word = " " Then
            Return True
        End If
        ' Lengths are compared after trimming, but characters are read case-sensitively from the
        ' untrimmed strings starting at index 0. Example: 'Cat' against 'cat' gives False, and
        ' 'cat' against 'cat ' gives True.
        If a_word.Trim.Length <> s_word.Trim.Length Then
            Return False
        End If
        For i As Integer = 0 To a_word.Trim.Length - 1
            Dim t1 As Char
            Dim t2 As Char
            If i <= a_word.Trim.Length - 1 And i <= s_word.Trim.Length - 1 Then
                t1 = a_word(i)
                t2 = s_word(i)
                If t1 <> t2 Then
                    fd = False
                    Exit For
                End If
            Else
                Return False
            End If
        Next
        Return fd
    End Function

    Public Sub InsertToDB(ByVal sql As String)
        ' Runs sql only when db_connection is already open and otherwise returns without doing
        ' anything. Any exception from the command is caught and discarded.
        If db_connection.State = System.Data.ConnectionState.Open Then
            Dim OleDbCommand As New OleDbCommand
            OleDbCommand.Connection = db_connection
            OleDbCommand.CommandText = sql
            Try
                OleDbCommand.ExecuteNonQuery()
            Catch ex As Exception

            End Try
        End If
    End Sub

    Function ProcessStr(ByVal str As String)
        ' Doubles each apostrophe, the escape SQL string literals use for quotes. InStr and Mid
        ' are 1-based, and the search resumes at nPos+2, past both quotes, so the loop ends.
        ' Example: "it's" has nPos 3 and becomes "it''s", and the next search from 5 finds none.
        Dim nPos As Integer = InStr(str, "'")
        Do While (nPos > 0)
            str = Mid(str, 1, nPos) & "'" & Mid(str, nPos + 1)
            nPos = InStr(nPos + 2, str, "'")
        Loop
        Return str
    End Function

End Class
