' Writes a per-student ".scr" score report for one exam pass, then records the score in the
' database tables that the current window mode selects. write_log walks the source answer rows for
' pass p in line order. For each row it writes the answer text, an "A" marker line from the
' answer-word marks, a "B" marker line, the student's typed line and a running stroke and error
' tally, followed by one block for each further student line mapped to that answer line. The
' totals give a per-minute score held in Score1 or Score2, which the database branches may combine
' with the other pass through CompareScore. SetCommandParameters rebinds the positional parameters
' of the single OleDb command that every branch reuses.
Imports System.IO

Partial Public Class score_new

    ''' <summary>
    ''' p selects the exam pass: 1 fills Score1/Err1, 2 fills Score2/Err2, and any other value
    ''' leaves both untouched but still writes the report and runs the database branches. The report
    ''' and totals come from dtAnswer, dtAnswerWords, dtStudent and dtStudentWords, which must
    ''' already hold the comparison results for pass p.
    ''' </summary>
    Public Sub write_log(ByVal student_file_name As String, ByVal p As Integer)

        ' False truncates any earlier report of the same name. The folder and file name are joined
        ' by plain concatenation, so SaveExamFilePath must already end with a path separator.
        Dim sw As New System.IO.StreamWriter(ExamArgs.SaveExamFilePath + student_file_name + ".scr", False)
        Dim i As Integer
        Dim countAllStroke As Integer = 0
        Dim all_error As Integer = 0
        ' This is the table's shared default view, so the filter and sort set here stay on
        ' dtAnswer.DefaultView after the method returns. Only source rows (is_src=1) of this pass
        ' are walked, in line_number order.
        Dim dv As DataView = dtAnswer.DefaultView
        dv.RowFilter = "is_src=1 and ex_num=" & p
        dv.Sort = "line_number asc"

        Dim SN As Double
        For i = 0 To dv.Count - 1
            Dim aline As String = "A  "
            Dim bline As String = "B  "
            Dim cline As String = ""

            '第一筆
            If Not dv.Item(i).Item("line_number").ToString = dv.Item(i).Item("line_compare").ToString Then
                Dim drStudent() As DataRow = dtStudent.Select("ex_num=" + p.ToString + " and line_number=" + dv.Item(i).Item("line_number").ToString)
                If drStudent.Length > 0 Then

                End If
                ' When an answer line is not paired with its own number and its extra data
                ' contains "Loss", it is reported as a lost line: the answer text, the A marks, a
                ' bare "B" and the line number. Every marked word counts as an error.
                If (dv.Item(i).Item("line_extra_data").ToString.IndexOf("Loss") > -1) Then
                    sw.WriteLine(dv.Item(i).Item("line_number").ToString + "  " + dv.Item(i).Item("line_words").ToString)
                    Dim drAnswerWords() As DataRow = dtAnswerWords.Select("line_number=" + dv.Item(i).Item("line_number").ToString + " and ex_num=" + p.ToString)
                    Dim error_count_word As Integer = 0
                    For iword As Integer = 0 To drAnswerWords.Length - 1
                        If drAnswerWords(iword).Item("a_line").ToString = "" Then
                            ' An unmarked word adds spaces equal to its length. A marked word adds
                            ' its mark plus length-1 spaces, so with a one-character mark the
                            ' column width still equals the word length. For example, "cat" with a
                            ' mark gives the mark and two spaces.
                            aline &= StrDup(drAnswerWords(iword).Item("words").ToString.Length, " ")
                        Else
                            aline &= drAnswerWords(iword).Item("a_line").ToString & StrDup(drAnswerWords(iword).Item("words").ToString.Length - 1, " ")
                            error_count_word += 1
                        End If
                    Next
                    sw.WriteLine(aline)
                    sw.WriteLine("B")
                    sw.WriteLine(dv.Item(i).Item("line_number"))
                    all_error += error_count_word
                    ' Five leading spaces are a paragraph indent and are not counted as strokes.
                    ' The extra one counts the line end: "     Hello" has length 10, giving 10 + 1
                    ' - 5 = 6 strokes.
                    If dv.Item(i).Item("line_words").ToString.StartsWith("     ") Then
                        countAllStroke += dv.Item(i).Item("line_words").ToString.Length + 1 - 5

                        sw.WriteLine("Linestroke:" & dv.Item(i).Item("line_words").ToString.Length + 1 - 5 & "   Allstroke:" & countAllStroke & "   Lineerror:" & error_count_word & "   Allerror:" & all_error & "  - Loss Line")
                    Else
                        countAllStroke += dv.Item(i).Item("line_words").ToString.Length + 1
                        sw.WriteLine("Linestroke:" & dv.Item(i).Item("line_words").ToString.Length + 1 & "   Allstroke:" & countAllStroke & "   Lineerror:" & error_count_word & "   Allerror:" & all_error & "  - Loss Line")
                    End If
                End If
            End If
            ' With no student line paired to this answer line, nothing else is written for it. The
            ' walk ends at the row flagged is_last_line and otherwise moves to the next row.
            Dim drStudent1() As DataRow = dtStudent.Select("line_compare=" & dv.Item(i).Item("line_number") & " and ex_num=" & p)
            If drStudent1.Length = 0 Then
                If dv.Item(i).Item("is_last_line").ToString = "1" Then
                    Exit For
                Else
                    Continue For
                End If
            End If
            ' The prefix is padded to three characters, e.g. "7  " and "12 ", so that text starts
            ' in the same column as after the "A  " and "B  " marker prefixes.
            If Convert.ToInt32(dv.Item(i).Item("line_number").ToString) <= 9 Then
                sw.WriteLine(dv.Item(i).Item("line_number").ToString + "  " + dv.Item(i).Item("line_words").ToString)
            Else
                sw.WriteLine(dv.Item(i).Item("line_number").ToString + " " + dv.Item(i).Item("line_words").ToString)
            End If

            ' Marks are first taken from word rows tied to the paired student line
            ' (stu_line_number = line_compare). Only if there are none are all word rows of this
            ' answer line used instead.
            Dim drAnswerWord1() As DataRow = dtAnswerWords.Select("stu_line_number=" & dv.Item(i).Item("line_compare").ToString & " and line_number=" & dv.Item(i).Item("line_number").ToString & " and ex_num=" & p)
            If drAnswerWord1.Length > 0 Then
                For iword As Integer = 0 To drAnswerWord1.Length - 1
                    If (drAnswerWord1(iword).Item("a_line").ToString = "") Then
                        aline &= StrDup(drAnswerWord1(iword).Item("words").ToString.Length, " ")
                    Else
                        aline &= drAnswerWord1(iword).Item("a_line").ToString & StrDup(drAnswerWord1(iword).Item("words").ToString.Length - 1, " ")
                    End If
                Next
            Else
                Dim drAnswerWord2() As DataRow = dtAnswerWords.Select("line_number=" & dv.Item(i).Item("line_number").ToString & " and ex_num=" & p)
                For iword As Integer = 0 To drAnswerWord2.Length - 1
                    If (drAnswerWord2(iword).Item("a_line").ToString = "") Then
                        aline &= StrDup(drAnswerWord2(iword).Item("words").ToString.Length, " ")
                    Else
                        aline &= drAnswerWord2(iword).Item("a_line").ToString & StrDup(drAnswerWord2(iword).Item("words").ToString.Length - 1, " ")
                    End If
                Next
            End If

            ' This line's word and line errors join the total before the tally is written, so
            ' Allerror already includes the current line.
            all_error += Convert.ToInt32(dv.Item(i).Item("line_word_errors").ToString) + Convert.ToInt32(dv.Item(i).Item("line_errors").ToString)
            Dim drStudent2() As DataRow = dtStudent.Select("line_compare=" & dv.Item(i).Item("line_number") & " and ex_num=" & p)
            sw.WriteLine(aline)
            Dim ResultString As String = ""
            ' A line_compare above zero names the paired student line. Otherwise only the bare "B
            ' " prefix is written, and the tally below starts with no stroke part.
            If Convert.ToInt32(dv.Item(i).Item("line_compare").ToString) > 0 Then
                Dim drStudent As DataRow() = dtStudent.Select("ex_num=" + p.ToString + " and line_number=" & Convert.ToInt32((dv.Item(i).Item("line_compare").ToString)))
                If drStudent.Length > 0 Then
                    ' This is the shared default view of dtStudentWords. It is narrowed to the
                    ' paired student line's words in typing order, from which both the typed text
                    ' (cline) and its marker line (bline) are built.
                    Dim dvWords As DataView = dtStudentWords.DefaultView
                    dvWords.RowFilter = "line_number=" + drStudent(0).Item("line_number").ToString + " and ex_num=" + p.ToString
                    dvWords.Sort = "words_number asc"
                    If Convert.ToInt32(drStudent(0).Item("line_number").ToString) <= 9 Then
                        cline &= drStudent(0).Item("line_number").ToString + "  "
                    Else
                        cline &= drStudent(0).Item("line_number").ToString + " "
                    End If
                    For iword As Integer = 0 To dvWords.Count - 1
                        cline &= dvWords.Item(iword).Item("words").ToString
                        If dvWords.Item(iword).Item("b_line").ToString = "" Then
                            bline &= StrDup(dvWords.Item(iword).Item("words").ToString.Length, " ")
                        Else
                            ' StrDup rejects a negative count, so an empty word with a mark adds
                            ' just the mark and no padding.
                            If (dvWords.Item(iword).Item("words").ToString.Length > 0) Then
                                bline &= dvWords.Item(iword).Item("b_line").ToString & StrDup(dvWords.Item(iword).Item("words").ToString.Length - 1, " ")
                            Else
                                bline &= dvWords.Item(iword).Item("b_line").ToString & StrDup(dvWords.Item(iword).Item("words").ToString.Length, " ")
                            End If

                        End If
                    Next

                    sw.WriteLine(bline)
                    sw.WriteLine(cline)
                    If dv.Item(i).Item("is_last_line").ToString = "1" Then
                        If Not dv.Item(i).Item("line_number").ToString = dv.Item(i).Item("is_last_line").ToString Then
                            If Convert.ToInt32(drStudent(0).Item("line_strikes").ToString) > 0 Then
                                If drStudent(0).Item(0).ToString.StartsWith("     ") Then
                                    countAllStroke += Convert.ToInt32(drStudent(0).Item("line_strikes").ToString) - 5
                                    ResultString = "Linestroke:" & Convert.ToInt32(drStudent(0).Item("line_strikes").ToString) - 5 & "    Allstroke:" & countAllStroke
                                Else
                                    countAllStroke += Convert.ToInt32(drStudent(0).Item("line_strikes").ToString)
                                    ResultString = "Linestroke:" & Convert.ToInt32(drStudent(0).Item("line_strikes").ToString) & "    Allstroke:" & countAllStroke
                                End If
                            Else
                                ResultString = "Linestroke:0" & "    Allstroke:" & countAllStroke
                            End If
                        Else
                            ' Worked example: a trimmed answer of 20 characters caps the count at
                            ' 21. A student with 30 line_strikes is credited 21, and one with 15
                            ' is credited 15.
                            If Convert.ToInt32(drStudent(0).Item("line_strikes").ToString) > dv.Item(i).Item("line_words").ToString.Trim.Length + 1 Then
                                countAllStroke += dv.Item(i).Item("line_words").ToString.Trim.Length + 1
                                ResultString = "Linestroke:" & dv.Item(i).Item("line_words").ToString.Trim.Length + 1 & "    Allstroke:" & countAllStroke
                            Else
                                countAllStroke += Convert.ToInt32(drStudent(0).Item("line_strikes").ToString)
                                ResultString = "Linestroke:" & Convert.ToInt32(drStudent(0).Item("line_strikes").ToString) & "    Allstroke:" & countAllStroke
                            End If
                        End If
                    Else
                        ' Rows that are not last are credited by the answer text, not by what was
                        ' typed: "The cat." trims to 8 characters, giving 9 strokes.
                        countAllStroke += dv.Item(i).Item("line_words").ToString.Trim.Length + 1
                        ResultString = "Linestroke:" & dv.Item(i).Item("line_words").ToString.Trim.Length + 1 & "    Allstroke:" & countAllStroke
                    End If
                    ' Only the sort is reset. The row filter set above stays on the shared view
                    ' until the next paired line replaces it.
                    dvWords.Sort = "line_number asc"
                End If
            Else
                sw.WriteLine(bline)
            End If
            ' The error part always follows, so a row with no paired student line still reports
            ' its errors and the running Allerror.
            ResultString += "   Lineerror:" & Convert.ToInt32(dv.Item(i).Item("line_word_errors").ToString) + Convert.ToInt32(dv.Item(i).Item("line_errors").ToString) & "   Allerror:" & all_error & "   " & dv.Item(i).Item("line_extra_data")
            Console.WriteLine(ResultString)
            Console.WriteLine(Convert.ToInt32(dv.Item(i).Item("line_errors").ToString))
            sw.WriteLine(ResultString)
            sw.WriteLine()
            '分號另一行
            Dim drAnswer2() As DataRow
            ' Non-source rows with the same line_number and a line_compare below total_rows are
            ' further student lines mapped to this answer line. Each one gets its own block with
            ' the answer text repeated.
            drAnswer2 = dtAnswer.Select("line_number=" & dv.Item(i).Item("line_number").ToString & " and line_compare<" & total_rows & " and is_src=0 and ex_num=" & p)
            For i1 As Integer = 0 To drAnswer2.Length - 1

                If Convert.ToInt32(dv.Item(i).Item("line_number").ToString) <= 9 Then

                    sw.WriteLine(dv.Item(i).Item("line_number").ToString + "  " + dv.Item(i).Item("line_words").ToString)
                Else
                    sw.WriteLine(dv.Item(i).Item("line_number").ToString + " " + dv.Item(i).Item("line_words").ToString)
                End If

                ' The markers and typed text are reset per block so marks from the main row do not
                ' carry over.
                aline = "A  " : bline = "B  " : cline = ""
                Dim drAnswerWord As DataRow() = dtAnswerWords.Select("stu_line_number=" & drAnswer2(i1).Item("line_compare").ToString & " and line_number=" & dv.Item(i).Item("line_number").ToString & " and ex_num=" & p)
                For i2 As Integer = 0 To drAnswerWord.Length - 1
                    If (drAnswerWord(i2).Item("a_line").ToString = "") Then
                        aline &= StrDup(drAnswerWord(i2).Item("words").ToString.Length, " ")
                    Else
                        aline &= drAnswerWord(i2).Item("a_line").ToString & StrDup(drAnswerWord(i2).Item("words").ToString.Length - 1, " ")
                    End If
                Next
                sw.WriteLine(aline)

                If Convert.ToInt32(drAnswer2(i1).Item("line_compare").ToString) > 0 Then
                    Dim drStudent As DataRow() = dtStudent.Select("ex_num=" + p.ToString + " and line_number=" & Convert.ToInt32((drAnswer2(i1).Item("line_compare").ToString)))
                    If drStudent.Length > 0 Then
                        Dim dvWords As DataView = dtStudentWords.DefaultView
                        dvWords.RowFilter = "line_number=" + drStudent(0).Item("line_number").ToString + " and ex_num=" + p.ToString
                        dvWords.Sort = "words_number asc"
                        If Convert.ToInt32(drStudent(0).Item("line_number").ToString) <= 9 Then
                            cline &= drStudent(0).Item("line_number").ToString + "  "
                        Else
                            cline &= drStudent(0).Item("line_number").ToString + " "
                        End If
                        For iword As Integer = 0 To dvWords.Count - 1
                            cline &= dvWords.Item(iword).Item("words").ToString
                            If dvWords.Item(iword).Item("b_line").ToString = "" Then
                                bline &= StrDup(dvWords.Item(iword).Item("words").ToString.Length, " ")
                            Else
                                ' Math.Max keeps the padding count at zero for an empty word, for
                                ' the same reason as the length check in the main block.
                                bline &= dvWords.Item(iword).Item("b_line").ToString & StrDup(Math.Max(dvWords.Item(iword).Item("words").ToString.Length - 1, 0), " ")
                            End If
                        Next

                        sw.WriteLine(bline)
                        sw.WriteLine(cline)
                    End If
                Else
                    ' An extra row with no paired student line writes the bare "B  " prefix and a
                    ' blank line where the typed text would be.
                    sw.WriteLine(bline)
                    sw.WriteLine()
                End If
                all_error += Convert.ToInt32(drAnswer2(i1).Item("line_word_errors").ToString) + Convert.ToInt32(drAnswer2(i1).Item("line_errors").ToString)
                ' Extra blocks never add strokes, only errors, so Allstroke repeats the running
                ' total.
                ResultString = "Linestroke:0     Allstroke:" & countAllStroke
                ResultString += "   Lineerror:" & Convert.ToInt32(drAnswer2(i1).Item("line_word_errors").ToString) + Convert.ToInt32(drAnswer2(i1).Item("line_errors").ToString) & "   Allerror:" & all_error & "   " & drAnswer2(i1).Item("line_extra_data")
                sw.WriteLine(ResultString)
                sw.WriteLine()
            Next
            ' The last flagged row ends the walk, so any rows sorted after it are not reported.
            If dv.Item(i).Item("is_last_line").ToString = "1" Then
                Exit For
            End If
        Next
        ' The score subtracts TestRates strokes per error, then divides by para2 and by the time
        ' in seconds, scaled to a minute. Example: 300 strokes, 4 errors, TestRates 5, para2 1 and
        ' ex_time 120 give (300 - 20) / 1 / 120 * 60 = 140.
        Dim exam_score As Double = (countAllStroke - (all_error * ExamArgs.TestRates)) / para2 / ex_time * 60
        Dim right_chr As Integer = countAllStroke - (all_error * ExamArgs.TestRates)
        SN = (all_error / countAllStroke) * 100
        ' Only exam_score is clamped at zero; right_chr can stay negative and is stored as
        ' RightChr in practice mode.
        If exam_score < 0 Then
            exam_score = 0
        End If
        ' The stored score is rounded up, so 140.2 becomes 141, and the matching error field is
        ' set to 0.
        If p = 1 Then
            Score1 = Math.Ceiling(exam_score)
            Err1 = 0
        ElseIf p = 2 Then
            Score2 = Math.Ceiling(exam_score)
            Err2 = 0
        End If

        sw.WriteLine("FileName:" & student_file_name & ".scr")

        ' ex_time is in seconds: 125 splits into 2 Min and 5 Sec for the footer.
        Dim UseTimeMins As Integer = ex_time \ 60   '使用時間-分
        Dim UseTimeSecs As Integer = ex_time Mod 60 '使用時間-秒
        sw.WriteLine("Score:     " & Math.Ceiling(exam_score).ToString & " Word/Min.    Allerror:" & all_error & "    Allstroke:" & countAllStroke & "    UseTime:" & UseTimeMins & "Min" & UseTimeSecs & "Sec")
        sw.Close()
        '將.scr寫入資料庫

        Dim oleCmd1 As New OleDb.OleDbCommand
        ' Every branch below reuses this one command. Mode 5 swaps in a separate connection to
        ' ANS.mdb in the save folder, which is closed again in its Finally block.
        oleCmd1.Connection = db_connection
        If ExamArgs.WindowMode = "5" Then
            Dim dbBuilder As Common.DbConnectionStringBuilder = DbConBuilder.AccessDbConBuilder.GetBuilderWithPassword("Microsoft.ACE.OLEDB.12.0", "<ANS_DB_PASSWORD>", ExamArgs.SaveExamFilePath + "ANS.mdb")
            Dim ans_connection As New OleDb.OleDbConnection(dbBuilder.ConnectionString)
            oleCmd1.Connection = ans_connection
            '處理T3資料庫
            Try
                ans_connection.Open()
                ' On the first pass, any KeyIn row for the same place, exam, user and paper is
                ' deleted before inserting, so a retake replaces the earlier first-pass result.
                If ExamArgs.TestNo = "1" Then '刪除當前KeyIn資料
                    oleCmd1.CommandText = "Delete * from KeyIn where ExamPlaceNo=? and ExamNo=? and UserID=? AND ExamPaperNo=?"
                    SetCommandParameters(oleCmd1, ExamArgs.ExamPlaceNo, ExamArgs.ExamNo, ExamArgs.UserID, ExamArgs.ExamPaperNo)
                    oleCmd1.ExecuteNonQuery()
                    oleCmd1.CommandText = "INSERT INTO Keyin(ExamPlaceNo,ExamNo,UserID,ExamPaperNo,Score1,Err1,ExamDate)VALUES(?,?,?,?," & Score1 & "," & Err1 & ",'" & DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss") & "')"
                    SetCommandParameters(oleCmd1, ExamArgs.ExamPlaceNo, ExamArgs.ExamNo, ExamArgs.UserID, ExamArgs.ExamPaperNo)
                    oleCmd1.ExecuteNonQuery()
                End If
                ' On the second pass, the stored first-pass score and errors are read back into
                ' Score1/Err1 before CompareScore runs. The row is then updated with both passes
                ' and the combined Score/Err. With no first-pass row, only the second-pass fields
                ' are inserted.
                If ExamArgs.TestNo = "2" Then
                    oleCmd1.CommandText = "SELECT * FROM Keyin WHERE ExamPlaceNo=? AND ExamNo=? and UserID=? AND ExamPaperNo=?"
                    SetCommandParameters(oleCmd1, ExamArgs.ExamPlaceNo, ExamArgs.ExamNo, ExamArgs.UserID, ExamArgs.ExamPaperNo)
                    Dim DR As OleDb.OleDbDataReader = oleCmd1.ExecuteReader
                    If DR.Read Then
                        Score1 = DR("Score1")
                        Err1 = DR("Err1")
                        ' The reader is closed before the next command on the same connection,
                        ' since an open DataReader keeps that connection busy.
                        DR.Close()
                        CompareScore()
                        oleCmd1.CommandText = "UPDATE Keyin SET Score2=" & Score2 & ", Err2=" & Err2 & ", Score=" & Score3 & ", Err=" & Err3 & ", ExamDate='" & DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss") & "' WHERE ExamPlaceNo=? AND ExamNo=? and UserID=? AND ExamPaperNo=?"
                        SetCommandParameters(oleCmd1, ExamArgs.ExamPlaceNo, ExamArgs.ExamNo, ExamArgs.UserID, ExamArgs.ExamPaperNo)
                        oleCmd1.ExecuteNonQuery()
                    Else
                        DR.Close()
                        oleCmd1.CommandText = "INSERT INTO Keyin(ExamPlaceNo,ExamNo,UserID,ExamPaperNo,Score2,Err2,ExamDate)VALUES(?,?,?,?," & Score2 & "," & Err2 & ",'" & DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss") & "')"
                        SetCommandParameters(oleCmd1, ExamArgs.ExamPlaceNo, ExamArgs.ExamNo, ExamArgs.UserID, ExamArgs.ExamPaperNo)
                        oleCmd1.ExecuteNonQuery()
                    End If

                End If
            Catch ex As Exception
                MessageBox.Show("T3測驗資料庫錯誤！" & ex.ToString)
            Finally
                If ans_connection.State = ConnectionState.Open Then ans_connection.Close()
            End Try
        End If
        Try
            ' In mode 3 on the first pass, today's row for the user, TestNum and Tno is matched by
            ' the formatted date and deleted before inserting. TestNum is ExamIndex and SeatNo
            ' joined as one string.
            If ExamArgs.WindowMode = "3" And ExamArgs.TestNo = "1" Then '模擬測驗，第一次測驗
                oleCmd1.CommandText = "DELETE FROM TestScore_Student WHERE ID=? AND TestNum=? AND Tno=? AND Format(TestDay,'yyyy/MM/dd')='" & DateTime.Now.ToString("yyyy/MM/dd") & "'"
                SetCommandParameters(oleCmd1, ExamArgs.UserID, ExamArgs.ExamIndex & ExamArgs.SeatNo, ExamArgs.ExamPaperNo)
                oleCmd1.ExecuteNonQuery()
                oleCmd1.CommandText = "Insert Into TestScore_Student(StuName,TestNum,Tno,Score1,Err1,SubtractScore,Keyin,TestDay,ID,Localhostname) values( ?,?,?," & Score1 & "," & Err1 & ",?,'ENG','" & DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss") & "',?,?)"
                ' TestRates goes through the String parameter array, so SubtractScore is bound as
                ' text.
                SetCommandParameters(oleCmd1, ExamArgs.UserName, ExamArgs.ExamIndex & ExamArgs.SeatNo, ExamArgs.ExamPaperNo, ExamArgs.TestRates, ExamArgs.UserID, Environment.MachineName)
                oleCmd1.ExecuteNonQuery()
            ElseIf ExamArgs.WindowMode = "3" And ExamArgs.TestNo = "2" Then
                oleCmd1.CommandText = "select Score1,Err1 FROM TestScore_Student WHERE ID=? and Tno=? and TestNum=? AND Format(TestDay,'yyyy/MM/dd')='" & DateTime.Now.ToString("yyyy/MM/dd") & "'"
                ' Positional "?" placeholders bind in the order values are passed. This SELECT
                ' lists ID, Tno, TestNum, so the values follow that order, not the order used by
                ' the INSERT above.
                SetCommandParameters(oleCmd1, ExamArgs.UserID, ExamArgs.ExamPaperNo, ExamArgs.ExamIndex & ExamArgs.SeatNo)
                Dim DR As OleDb.OleDbDataReader
                DR = oleCmd1.ExecuteReader()
                If DR.Read() Then
                    Score1 = DR("Score1")
                    Err1 = DR("Err1")
                    DR.Close()
                    CompareScore()
                    oleCmd1.CommandText = "UPDATE TestScore_Student SET Score2='" & Score2 & "',Err2='" & Err2 & "',Score='" & Score3 & "', Err='" & Err3 & "',Tno=? WHERE ID=? AND TestNum=? AND Tno=? AND Format(TestDay,'yyyy/MM/dd')='" & DateTime.Now.ToString("yyyy/MM/dd") & "'"
                    ' Tno appears twice, once as the value set and once in the filter, so the
                    ' paper number is passed in both places.
                    SetCommandParameters(oleCmd1, ExamArgs.ExamPaperNo, ExamArgs.UserID, ExamArgs.ExamIndex & ExamArgs.SeatNo, ExamArgs.ExamPaperNo)
                    oleCmd1.ExecuteNonQuery()
                Else
                    DR.Close()
                    ' A failed second-pass insert shows its own message instead of falling to the
                    ' outer mode 3 handler.
                    Try
                        oleCmd1.CommandText = "Insert Into TestScore_Student(StuName,TestNum,Tno,Score2,Err2,SubtractScore,Keyin,TestDay,ID,Localhostname) values( ?,?,?," & Score2 & "," & Err2 & ",?,'ENG','" & DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss") & "',?,?)"
                        SetCommandParameters(oleCmd1, ExamArgs.UserName, ExamArgs.ExamIndex & ExamArgs.SeatNo, ExamArgs.ExamPaperNo, ExamArgs.TestRates, ExamArgs.UserID, Environment.MachineName)
                        oleCmd1.ExecuteNonQuery()
                    Catch ex As Exception
                        MessageBox.Show("模擬測驗：" & ex.ToString)
                    End Try
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("模擬測驗資料庫錯誤！" & ex.ToString)
        End Try
        Try
            If ExamArgs.WindowMode = "1" Or ExamArgs.WindowMode = "2" Then
                Dim modestr As String = String.Empty
                If ExamArgs.WindowMode = "1" Then
                    modestr = "文章練習（單）"
                ElseIf ExamArgs.WindowMode = "2" Then
                    modestr = "文章練習（雙）"
                End If

                ' Practice modes 1 and 2 record only the current pass, so Score3/Err3 simply copy
                ' that pass's score and errors before the TempScore insert.
                If p = 1 Then
                    Score3 = Score1
                    Err3 = Err1
                ElseIf p = 2 Then
                    Score3 = Score2
                    Err3 = Err2
                End If

                ' Int truncates to whole minutes, so 90 seconds gives 1 minute and the 30 left over.
                oleCmd1.CommandText = "Insert into TempScore(ID,StuName,ClassNum,Topic,Tno,Keyin,UseTime,TotalChr,RightChr,ErrChr,ErrPercen,Average,TestDate) Values (?,?,?,?,?,'ENG','" & Int(ExamArgs.UseExamTime / 60) & "分" & ExamArgs.UseExamTime Mod 60 & "秒'," & countAllStroke & "," & right_chr & "," & all_error & "," & Err3 & "," & Score3 & ",'" & DateTime.Now.ToString() & "')"
                ' Tno is stored as the paper number, a dash and the pass, e.g. paper "12" on pass
                ' 2 becomes "12-2".
                SetCommandParameters(oleCmd1, ExamArgs.UserID, ExamArgs.UserName, ExamArgs.SeatNo, modestr, ExamArgs.ExamPaperNo & "-" & ExamArgs.TestNo)
                oleCmd1.ExecuteNonQuery()
            End If
        Catch ex As Exception
            MessageBox.Show("練習模式資料庫錯誤！" & ex.ToString)
        End Try
        Try
            ' Mode 4 first pass: an existing OfflineScore row for the same session seat and paper
            ' is deleted, then the first-pass score is inserted fresh.
            If ExamArgs.WindowMode = "4" And ExamArgs.TestNo = "1" Then

                oleCmd1.CommandText = "SELECT * FROM OfflineScore WHERE SessionSeatNo=? AND Tno=?"
                SetCommandParameters(oleCmd1, ExamArgs.ExamIndex & ExamArgs.SeatNo, ExamArgs.ExamPaperNo)
                ' The adapter runs oleCmd1 as its SELECT, so its parameters must already be bound
                ' before Fill.
                Dim adp As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter(oleCmd1)
                Dim dt As DataTable = New DataTable
                adp.Fill(dt)
                If dt.Rows.Count > 0 Then
                    oleCmd1.CommandText = "DELETE FROM OfflineScore WHERE SessionSeatNo=? AND Tno=?"
                    SetCommandParameters(oleCmd1, ExamArgs.ExamIndex & ExamArgs.SeatNo, ExamArgs.ExamPaperNo)
                    oleCmd1.ExecuteNonQuery()
                End If

                oleCmd1.CommandText = "INSERT INTO OfflineScore(SessionSeatNo,Tno,Score1,Err1)VALUES(?,?," & Score1 & "," & Err1 & ")"
                SetCommandParameters(oleCmd1, ExamArgs.ExamIndex & ExamArgs.SeatNo, ExamArgs.ExamPaperNo)
                oleCmd1.ExecuteNonQuery()

            ElseIf ExamArgs.WindowMode = "4" And ExamArgs.TestNo = "2" Then
                oleCmd1.CommandText = "SELECT * FROM OfflineScore WHERE SessionSeatNo=? AND Tno=?"
                SetCommandParameters(oleCmd1, ExamArgs.ExamIndex & ExamArgs.SeatNo, ExamArgs.ExamPaperNo)
                Dim adp As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter(oleCmd1)
                Dim dt As DataTable = New DataTable
                adp.Fill(dt)
                If dt.Rows.Count > 0 Then
                    ' Mode 4 second pass: the stored first-pass values are loaded before
                    ' CompareScore. The row is then updated with the second-pass and combined
                    ' values, and inserted with only second-pass fields if none exists.
                    Score1 = dt.Rows(0)("Score1")
                    Err1 = dt.Rows(0)("Err1")
                    CompareScore()

                    oleCmd1.CommandText = "UPDATE OfflineScore SET Score2=" & Score2 & ", Err2=" & Err2 & ", Score3=" & Score3 & ", Err3=" & Err3 & " WHERE SessionSeatNo=? AND Tno=?"
                    SetCommandParameters(oleCmd1, ExamArgs.ExamIndex & ExamArgs.SeatNo, ExamArgs.ExamPaperNo)
                    oleCmd1.ExecuteNonQuery()
                Else
                    oleCmd1.CommandText = "INSERT INTO OfflineScore(Score2, Err2, SessionSeatNo, Tno)VALUES(" & Score2 & ", " & Err2 & ", ?, ?)"
                    SetCommandParameters(oleCmd1, ExamArgs.ExamIndex & ExamArgs.SeatNo, ExamArgs.ExamPaperNo)
                    oleCmd1.ExecuteNonQuery()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("離線評分資料庫錯誤！" & ex.ToString)
        End Try

        sw.Close()
    End Sub

    ''' <summary>
    ''' Each call clears the bindings left by the previous statement, because one command object is
    ''' reused throughout write_log. OleDb binds "?" by position and ignores the name, and a Nothing
    ''' value is bound as an empty string.
    ''' </summary>
    Private Shared Sub SetCommandParameters(ByVal cmd As OleDb.OleDbCommand, ByVal ParamArray values() As String)
        cmd.Parameters.Clear()
        For Each value As String In values
            cmd.Parameters.AddWithValue("?", If(value, ""))
        Next
    End Sub

End Class
