' Compares a student's submitted text with an answer text, line by line and word by word, and
' derives scores and levels from the results. set_data reads the exam arguments from a
' comma-separated command line and opens the Access database. It then builds empty answer, student
' and comparison tables and calls ex_score. For each test, ex_score loads the answer and student
' data and then runs a fixed chain of steps, and those steps pass results to each other through
' the shared tables. CompareScore and GetLevel turn two test scores into one kept score and a
' level.
Imports System.Data.OleDb
Partial Public Class score_new
    Dim ex_type As Integer = 0
    Dim strPara As String
    Dim number_type As Integer = 0
    ''' <summary>
    ''' Set by ex_score from ExamArgs.UseExamTime before any test is scored.
    ''' </summary>
    Dim ex_time As Integer = 0

    Dim ini_files() As String
    Dim lib_path As String
    Dim scr_path As String
    Dim a_line As String = ""
    Dim b_line As String = ""
    Dim db_connection As OleDbConnection
    Dim strArray() As String
    Dim para1 As Integer
    Dim para2 As Integer = 5
    Dim errs(2) As Double
    Dim scores(2) As Double
    Dim sqls(2) As String
    ''' <summary>
    ''' Holds every table that set_data builds, so all of them live in one DataSet for the whole
    ''' run.
    ''' </summary>
    Dim dsMe As New System.Data.DataSet
    ''' <summary>
    ''' These tables are shared by the methods of this partial class and are only created in
    ''' set_data, so no scoring step can run before set_data has built them.
    ''' </summary>
    Public dtAnswerWords As DataTable
    Public dtAnswer As DataTable
    Public dtStudentWords As DataTable
    Public dtStudent As DataTable
    Public dtCompare As DataTable
    Public dtCompareDetail As DataTable

    Dim total_rows As Integer = 0
    ''' <summary>
    ''' Score1/Err1 and Score2/Err2 are the inputs that CompareScore reads; Score3, Err3 and level
    ''' hold its result.
    ''' </summary>
    Dim Score1 As Double
    Dim Err1 As Double
    Dim Score2 As Double
    Dim Err2 As Double
    Dim Score3 As Double
    Dim Err3 As Double
    Dim level As Integer

    Sub set_data()

        ' The whole command line is split on commas, and fields 0 through 14 are all read, so a
        ' line with fewer than 15 fields throws before the database is opened. A comma inside any
        ' value shifts every later field by one.
        strPara = Command()
        strArray = strPara.Split(",")
        ExamArgs.ExamPlaceNo = strArray(0)
        ExamArgs.ExamNo = strArray(1)
        ExamArgs.ExamPaperNo = strArray(2)
        ExamArgs.SoftVersion = strArray(3)
        ExamArgs.WindowMode = strArray(4)
        ExamArgs.UserID = strArray(5).Trim
        ExamArgs.UserName = strArray(6).Trim
        ExamArgs.ExamIndex = strArray(7)
        ExamArgs.SeatNo = strArray(8)
        ExamArgs.TestNo = strArray(9)
        ExamArgs.TotalExamTime = strArray(10)
        ExamArgs.UseExamTime = strArray(11)
        ExamArgs.TestRates = strArray(12)
        ' With window mode "3", a total time of 840 is cut to 600, and the usable time is forced
        ' to 600 as well.
        If ExamArgs.WindowMode = "3" And ExamArgs.TotalExamTime = 840 Then
            ExamArgs.TotalExamTime = 600
            ExamArgs.UseExamTime = 600
        End If
        ' A trailing backslash is ensured so that later concatenations such as path & "ETest-1"
        ' name a file inside the folder; for example, "D:\Save" becomes "D:\Save\".
        If strArray(13).EndsWith("\") = False Then
            ExamArgs.ExamPaperFilePath = strArray(13) & "\"
        Else
            ExamArgs.ExamPaperFilePath = strArray(13)
        End If
        If strArray(14).EndsWith("\") = False Then
            ExamArgs.SaveExamFilePath = strArray(14) & "\"
        Else
            ExamArgs.SaveExamFilePath = strArray(14)
        End If

        db_connection = New OleDbConnection
        Dim connstrbuil As New OleDbConnectionStringBuilder
        connstrbuil.Provider = "Microsoft.Jet.OLEDB.4.0"
        ' The database file is expected next to the running executable.
        connstrbuil.DataSource = Application.StartupPath & "\" & "Csfkeyin.mdb"
        connstrbuil.Add("Jet OLEDB:Database Password", "DB_PASSWORD_PLACEHOLDER")
        db_connection.ConnectionString = connstrbuil.ConnectionString

        ' If the open fails, the method returns before any table is built, so ex_score never runs
        ' and nothing is scored.
        Try
            db_connection.Open()
        Catch ex As Exception
            MessageBox.Show("資料庫開啟失敗，原因：" & ex.Message)
            Exit Sub
        End Try

        ' Compare gets one row per pairing of an answer line with a student line, filled by
        ' compare_line_words. The count columns default to 0 so that "+= 1" works on a new row.
        dtCompare = New DataTable("Compare")
        Dim dcM As New DataColumn
        dcM.ColumnName = "ans_line_number"
        dcM.DefaultValue = 0
        dcM.DataType = Type.GetType("System.Int32")
        dtCompare.Columns.Add(dcM)

        dcM = New DataColumn
        dcM.ColumnName = "stu_line_number"
        dcM.DefaultValue = 0
        dcM.DataType = Type.GetType("System.Int32")
        dtCompare.Columns.Add(dcM)

        dcM = New DataColumn
        dcM.ColumnName = "ex_num"
        dcM.DataType = Type.GetType("System.String")
        dtCompare.Columns.Add(dcM)

        dcM = New DataColumn
        dcM.ColumnName = "word_errors"
        dcM.DefaultValue = 0
        dcM.DataType = Type.GetType("System.Int32")
        dtCompare.Columns.Add(dcM)


        dcM = New DataColumn
        dcM.ColumnName = "word_corrects"
        dcM.DefaultValue = 0
        dcM.DataType = Type.GetType("System.Int32")
        dtCompare.Columns.Add(dcM)

        dcM = New DataColumn
        dcM.ColumnName = "line_words"
        dcM.DefaultValue = 0
        dcM.DataType = Type.GetType("System.Int32")
        dtCompare.Columns.Add(dcM)
        dsMe.Tables.Add(dtCompare)

        ' compare_line_words reads words, line_number and ex_num from this table and takes each
        ' line's words in the order Select returns them.
        dtAnswerWords = New DataTable("AnswerWords")
        Dim dc As New DataColumn
        dc.ColumnName = "words"
        dc.DataType = Type.GetType("System.String")
        dtAnswerWords.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "words_number"
        dc.DataType = Type.GetType("System.Int32")
        dtAnswerWords.Columns.Add(dc)


        dc = New DataColumn
        dc.ColumnName = "word_compare"
        dc.DataType = Type.GetType("System.Int32")
        dc.DefaultValue = 0
        dtAnswerWords.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "word_compare_s"
        dc.DataType = Type.GetType("System.Int32")
        dc.DefaultValue = 0
        dtAnswerWords.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "line_number"
        dc.DataType = Type.GetType("System.Int32")
        dtAnswerWords.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "stu_line_number"
        dc.DataType = Type.GetType("System.Int32")
        dtAnswerWords.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "ex_num"
        dc.DataType = Type.GetType("System.String")
        dtAnswerWords.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "a_line"
        dc.DataType = Type.GetType("System.String")
        dtAnswerWords.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "stu_words_number"
        dc.DataType = Type.GetType("System.Int32")
        dtAnswerWords.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "b_line"
        dc.DataType = Type.GetType("System.String")
        dtAnswerWords.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "error"
        dc.DefaultValue = 0
        dc.DataType = Type.GetType("System.Int32")
        dtAnswerWords.Columns.Add(dc)
        dsMe.Tables.Add(dtAnswerWords)


        ' Student words are read by line_number and ex_num, and their row order is the word order
        ' that compare_line_words walks with its position cursor.
        dtStudentWords = New DataTable("StudentWords")
        dc = New DataColumn
        dc.ColumnName = "words"
        dc.DataType = Type.GetType("System.String")
        dtStudentWords.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "words_number"
        dc.DataType = Type.GetType("System.Int32")
        dtStudentWords.Columns.Add(dc)


        dc = New DataColumn
        dc.ColumnName = "word_compare"
        dc.DataType = Type.GetType("System.Int32")
        dc.DefaultValue = 0
        dtStudentWords.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "line_number"
        dc.DataType = Type.GetType("System.Int32")
        dtStudentWords.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "ex_type"
        dc.DataType = Type.GetType("System.String")
        dtStudentWords.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "ex_num"
        dc.DataType = Type.GetType("System.String")
        dtStudentWords.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "b_line"
        dc.DataType = Type.GetType("System.String")
        dtStudentWords.Columns.Add(dc)
        dsMe.Tables.Add(dtStudentWords)

        ' One row per answer line. check_student_compare treats a line_compare of 0 as a line that
        ' still has no match, and check_line_reverse reads line_compare as the paired line number.
        dtAnswer = New DataTable("Answer")
        dc = New DataColumn
        dc.ColumnName = "line_words"
        dc.DataType = Type.GetType("System.String")
        dtAnswer.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "line_number"
        dc.DataType = Type.GetType("System.Int32")
        dc.DefaultValue = 0
        dtAnswer.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "is_paragrpah_last_line"
        dc.DataType = Type.GetType("System.Int32")
        dc.DefaultValue = 0
        dtAnswer.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "line_compare"
        dc.DataType = Type.GetType("System.Int32")
        dc.DefaultValue = 0
        dtAnswer.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "line_word_errors"
        dc.DataType = Type.GetType("System.Int32")
        dc.DefaultValue = 0
        dtAnswer.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "line_errors"
        dc.DataType = Type.GetType("System.Int32")
        dc.DefaultValue = 0
        dtAnswer.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "line_strikes"
        dc.DataType = Type.GetType("System.Int32")
        dtAnswer.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "get_strikes"
        dc.DataType = Type.GetType("System.Int32")
        dc.DefaultValue = 0
        dtAnswer.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "line_extra_data"
        dc.DataType = Type.GetType("System.String")
        dtAnswer.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "is_src"
        dc.DataType = Type.GetType("System.Int32")
        dc.DefaultValue = 0
        dtAnswer.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "is_reverse"
        dc.DataType = Type.GetType("System.Int32")
        dc.DefaultValue = 0
        dtAnswer.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "ex_num"
        dc.DataType = Type.GetType("System.String")
        dtAnswer.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "is_last_line"
        dc.DataType = Type.GetType("System.Int32")
        dc.DefaultValue = 0
        dtAnswer.Columns.Add(dc)
        dsMe.Tables.Add(dtAnswer)


        ' compare_line_words pairs every row of this table with each answer line.
        dtStudent = New DataTable("Student")
        dc = New DataColumn
        dc.ColumnName = "line_words"
        dc.DataType = Type.GetType("System.String")
        dtStudent.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "line_number"
        dc.DataType = Type.GetType("System.Int32")
        dtStudent.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "line_strikes"
        dc.DataType = Type.GetType("System.Int32")
        dc.DefaultValue = 0
        dtStudent.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "ex_type"
        dc.DataType = Type.GetType("System.String")
        dtStudent.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "ex_num"
        dc.DataType = Type.GetType("System.String")
        dtStudent.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "line_errors"
        dc.DataType = Type.GetType("System.Int32")
        dc.DefaultValue = 0
        dtStudent.Columns.Add(dc)


        dc = New DataColumn
        dc.ColumnName = "line_compare"
        dc.DataType = Type.GetType("System.Int32")
        dc.DefaultValue = 0
        dtStudent.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "is_last_line"
        dc.DataType = Type.GetType("System.Int32")
        dc.DefaultValue = 0
        dtStudent.Columns.Add(dc)

        dc = New DataColumn
        dc.ColumnName = "is_use"
        dc.DataType = Type.GetType("System.Int32")
        dc.DefaultValue = 0
        dtStudent.Columns.Add(dc)
        dsMe.Tables.Add(dtStudent)
        ' Any exception from the scoring chain is shown as text and not rethrown, so the
        ' connection below is still closed.
        Try
            ex_score()
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
        If db_connection.State = ConnectionState.Open Then
            db_connection.Close()
        End If

    End Sub



    Sub ex_score()
        ex_time = Convert.ToInt32(ExamArgs.UseExamTime)
        ' A TestNo below 3 (for example "1" or "2") scores only that test, and a value of 3 or
        ' more scores tests 1 and 2 in turn.
        If CDbl(ExamArgs.TestNo) < 3 Then
            Dim ans_info As String = get_answer(ExamArgs.ExamPaperFilePath & ExamArgs.ExamPaperNo & ".lib", ExamArgs.TestNo)
            ' In this branch, scoring is skipped entirely when get_answer returns Nothing.
            If ans_info IsNot Nothing Then
                ' This relies on the trailing backslash added in set_data; for example, with
                ' "D:\Save\" and test 2 it gives "D:\Save\ETest-2".
                Dim Str_path As String = ExamArgs.SaveExamFilePath & "ETest-" & ExamArgs.TestNo
                Dim stu_info As String = get_Student(Str_path)
                write_to_table(ans_info, Str_path, ExamArgs.TestNo)
                ' compare_line_words reads the answer and student tables, which set_data leaves
                ' empty, so it must come after the loading calls above. The later steps keep this
                ' fixed order within each test.
                compare_line_words(ExamArgs.TestNo)
                check_student_number(ExamArgs.TestNo)
                check_last_line(ExamArgs.TestNo)
                compare_words_from_answer(ExamArgs.TestNo)
                check_line_compare_0(ExamArgs.TestNo)
                check_blank_duplicate_line(ExamArgs.TestNo)
                add_blank_strikes(ExamArgs.TestNo)

                write_log("ETest-" & ExamArgs.TestNo, ExamArgs.TestNo)
            End If
        Else
            Dim ans_info As String
            ' Both tests run the same chain with p = 1 and then p = 2, and rows written by
            ' compare_line_words are told apart by ex_num.
            For i As Integer = 1 To 2
                ans_info = get_answer(ExamArgs.ExamPaperFilePath & ExamArgs.ExamPaperNo & ".lib", i)
                Dim Str_path As String = ExamArgs.SaveExamFilePath & "ETest-" & i
                Dim stu_info As String = get_Student(Str_path)
                write_to_table(ans_info, Str_path, i)
                compare_line_words(i)
                check_student_number(i)
                check_last_line(i)
                compare_words_from_answer(i)
                check_line_compare_0(i)
                check_blank_duplicate_line(i)
                add_blank_strikes(i)

                write_log("ETest-" & i, i)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Keeps the higher score and its error count. On a tie, the error count comes from test 1 when
    ''' TestNo is "1", and from test 2 otherwise.
    ''' </summary>
    Sub CompareScore()
        If Score1 > Score2 Then
            Score3 = Score1
            Err3 = Err1
            level = GetLevel(Score3)
        ElseIf Score1 < Score2 Then
            Score3 = Score2
            Err3 = Err2
            level = GetLevel(Score3)
        ElseIf Score1 = Score2 Then
            Score3 = Score2
            If ExamArgs.TestNo = "1" Then
                Err3 = Err1
            Else
                Err3 = Err2
            End If
            level = GetLevel(Score3)
        End If
    End Sub
    ''' <summary>
    ''' The score arrives as an Integer, so a Double argument is rounded half-to-even first. For
    ''' example, 29.5 becomes 30 and gives level 2, while 18.5 becomes 18 and gives level 0. Levels
    ''' are 19–29 → 1, 30–49 → 2 and 50 or more → 3, and anything below 19 returns 0.
    ''' </summary>
    Function GetLevel(ByVal score As Integer)
        If score >= 19 And score <= 29 Then
            Return 1
        ElseIf score >= 30 And score <= 49 Then
            Return 2
        ElseIf score >= 50 Then
            Return 3
        End If
        Return 0
    End Function
    Sub check_line_reverse(ByVal p As Integer)
        ' The loop runs from 1 to the highest line number of test p and expects a row for every
        ' number in that range, because dr(0) is read without a length check.
        Dim max As Integer = dtAnswer.Compute("Max(line_number)", "ex_num=" & p)
        For i As Integer = 1 To max
            Dim dr() As DataRow = dtAnswer.Select("ex_num=" & p & " and line_number=" & i)
            If dr(0)("line_compare") = (i + 1) Then
                Dim nr() As DataRow = dtAnswer.Select("ex_num=" & p & " and line_number=" & (i + 1))
                If nr.Length > 0 Then
                    If nr(0)("line_compare") = i Then
                        dr(0)("is_reverse") = 1
                        ' Changing i inside the For takes effect. With Next adding one more,
                        ' checking resumes at the line after the pair.
                        i = i + 1
                        ' When the skipped partner is the last line, nothing is left to scan.
                        If i = max Then
                            Exit Sub
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' For each answer line of test p, this counts its non-blank words and then walks its words
    ''' against each student line with a moving cursor. It records errors and correct matches in one
    ''' new Compare row per pair.
    ''' </summary>
    Sub compare_line_words(ByVal p As Integer)
        Dim line_words As Integer
        Dim drAnswer As DataRow
        Dim words_filter As String

        Dim stu_pos As Integer

        Dim ir As DataRow
        Dim swt As String

        Dim word_errors As Integer

        Dim str1 As String
        Dim a As Integer
        Dim str2 As String

        For Each drAnswer In dtAnswer.Select("ex_num=" & p)
            words_filter = "line_number=" & drAnswer("line_number") & " and ex_num=" & p
            Dim drAW() As DataRow = dtAnswerWords.Select(words_filter)
            ' Only words that are non-empty after trimming count toward line_words, so spacer
            ' entries do not inflate the total.
            line_words = 0
            For j As Integer = 0 To drAW.Length - 1
                If drAW(j)("words").ToString.Trim <> "" Then
                    line_words = line_words + 1
                End If

            Next
            ' This is every row of dtStudent, so 3 answer lines and 4 student rows give 12 Compare
            ' rows.
            For Each drStudent As DataRow In dtStudent.Rows
                ir = dtCompare.NewRow
                ir("ans_line_number") = drAnswer("line_number")
                ir("stu_line_number") = drStudent("line_number")
                ir("ex_num") = p
                ir("line_words") = line_words
                word_errors = 0
                swt = "line_number=" & drStudent("line_number") & " and ex_num=" & p
                Dim dr() As DataRow = dtStudentWords.Select(swt)
                stu_pos = 0
                ' stu_pos is the position in the student line being paired with the current answer
                ' word.
                For i As Integer = 0 To drAW.Length - 1
                    str1 = drAW(i)("words").ToString
                    str2 = ""
                    ' Once the student words run out, the remaining answer words are counted as
                    ' neither errors nor corrects.
                    If stu_pos > dr.Length - 1 Then
                        Exit For
                    Else
                        str2 = dr(stu_pos)("words").ToString
                    End If

                    If str1 <> str2 Then
                        ' On a mismatch, get_student_word looks for the answer word in the student
                        ' line, starting from the cursor, and a result of -1 means it was not
                        ' found.
                        a = get_student_word(dr, str1, stu_pos)
                        If a <> -1 Then
                            ' A hit is only accepted within 4 positions of the cursor. With
                            ' stu_pos 3, a hit at 7 moves the cursor to 7, while a hit at 8 is
                            ' ignored and the word at 3 is compared instead.
                            If Math.Abs(a - stu_pos) < 5 Then
                                stu_pos = a
                                str2 = dr(a)("words").ToString
                            Else
                                str2 = dr(stu_pos)("words").ToString
                            End If
                        Else
                            str2 = ""
                        End If
                    End If

                    ' Answer words made of exactly one, two or five spaces are not scored at all.
                    If str1 <> " " And str1 <> "     " And str1 <> "  " Then
                        If upper_lower(str1, str2) = False Then
                            word_errors = word_errors + 1
                            ' word_errors is written only when an error occurs, so a line with no
                            ' errors keeps the column default of 0.
                            ir("word_errors") = word_errors
                        Else
                            ir("word_corrects") += 1
                        End If
                    End If
                    ' The cursor stays put when no student word was paired. For example, if "cat"
                    ' is not found, the next answer word is still compared at the same student
                    ' position.
                    If str2 <> "" Then
                        stu_pos = stu_pos + 1
                    End If

                Next
                dtCompare.Rows.Add(ir)
            Next
        Next


    End Sub

    '資料型態布林
    Function check_student_compare(ByVal correct As Integer, ByVal stu_line_number As Integer, ByVal p As Integer) As Boolean

        ' The method returns True as soon as a Compare row for this student line with at least
        ' `correct` matching words points to an answer line whose line_compare is still 0.
        ' Otherwise it returns False.
        Dim wd As String = "stu_line_number=" & stu_line_number & " and ex_num=" & p & " and word_corrects>=" & correct
        Dim dr() As DataRow = dtCompare.Select(wd)
        If dr.Length > 0 Then
            For i As Integer = 0 To dr.Length - 1
                Dim an As String = dr(i)("ans_line_Number").ToString
                ' This lookup filters dtAnswer by line number and line_compare only.
                wd = "line_Number=" & an & " and line_compare=0"
                Dim dra() As DataRow = dtAnswer.Select(wd)
                If dra.Length > 0 Then
                    Return True
                Else
                    ' False is returned only after the last candidate has also failed, so every
                    ' qualifying Compare row gets checked.
                    If i = dr.Length - 1 Then
                        Return False
                    End If
                End If
            Next
        Else
            Return False
        End If
    End Function

    Sub test(ByVal p As Integer)
        Dim dr() As DataRow = dtStudent.Select("ex_num=" & p)
        For i As Integer = 0 To dr.Length - 1

        Next
    End Sub


End Class
