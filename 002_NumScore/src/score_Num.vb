' Scores a numeric keying test. Exam settings come from a comma-separated command line, and each
' expected entry comes from a decrypted answer file. These are matched against the lines the
' student typed to get strikes, errors and a net strikes-per-minute score. set_data must run
' first: it opens the Access database, builds dtCompare and calls ex_score. ex_score then runs
' write_to_table, compare_word and write_log, in that order, for each test it scores. write_log
' writes a .scr report and stores the result in the tables that WindowMode selects. For the second
' test it reads back the first test's stored result so CompareScore can pick the final one, using
' the shared Score and Err fields.
Imports System.Data.OleDb
Imports DbConBuilder
Imports System.IO

Public Class score_Num
    Dim strPara As String     '夾帶參數
    ''' <summary>
    ''' Test time in whole seconds, set from UseExamTime by ex_score; write_log divides by it, so it
    ''' must be positive when a test is scored.
    ''' </summary>
    Dim number_type As Integer = 0
    Dim ex_time As Integer = 0
    Dim ini_files() As String
    Dim db_connection As OleDbConnection
    Dim strArray() As String
    Dim para2 As Integer = 5
    Dim errs(2) As Double
    Dim scores(2) As Double
    Dim sqls(2) As String
    Dim dsMe As New DataSet
    ''' <summary>
    ''' One row per expected entry. write_to_table fills it with answers and typed lines,
    ''' compare_word adds strikes, correctness and errors, and write_log sums and lists it.
    ''' </summary>
    Public dtCompare As DataTable
    ''' <summary>
    ''' Score1 and Err1 hold the first test's net score and error rate, set by write_log when p is 1
    ''' or read back from a database row when the second test is stored.
    ''' </summary>
    Private Score1 As Double
    Private Err1 As Double
    Private Score2 As Double
    Private Err2 As Double
    ''' <summary>
    ''' Score3 and Err3 hold the result chosen by CompareScore, or the single test's result in
    ''' practice modes 1 and 2.
    ''' </summary>
    Private Score3 As Double
    Private Err3 As Double
    Private level As Integer


    ''' <summary>
    ''' Entry point: loads the arguments, opens the keying database and builds dtCompare, then
    ''' scores through ex_score and closes the connection only after all database writes are done.
    ''' </summary>
    Public Sub set_data()
        ' Command() gives the arguments after the program name; at least 15 comma-separated fields
        ' are indexed, so a value containing a comma would shift every later field.
        strPara = Command()
        strArray = strPara.Split(",")
        ExamArgs.ExamPlaceNo = strArray(0)
        ExamArgs.ExamNo = strArray(1)
        ExamArgs.ExamPaperNo = strArray(2)
        ExamArgs.SoftVersion = strArray(3)
        ExamArgs.WindowMode = strArray(4)
        ExamArgs.UserID = strArray(5)
        ExamArgs.UserName = strArray(6)
        ExamArgs.ExamIndex = strArray(7)
        ExamArgs.SeatNo = strArray(8)
        ExamArgs.TestNo = strArray(9)
        ' Both times are in seconds, as write_log splits them with Mod 60 and \ 60.
        ExamArgs.TotalExamTime = CDbl(strArray(10))
        ExamArgs.UseExamTime = CDbl(strArray(11))
        ExamArgs.TestRates = strArray(12)
        ' A trailing backslash is ensured so file names can be appended directly, for example the
        ' answer file path plus paper number plus ".lib".
        If Not strArray(13).EndsWith("\") Then
            ExamArgs.ExamPaperFilePath = strArray(13) & "\"
        Else
            ExamArgs.ExamPaperFilePath = strArray(13)
        End If
        If Not strArray(14).EndsWith("\") Then
            ExamArgs.SaveExamFilePath = strArray(14) & "\"
        Else
            ExamArgs.SaveExamFilePath = strArray(14)
        End If
        db_connection = New OleDbConnection
        ' The keying database Csfkeyin.mdb is read from the program's base directory through the
        ' ACE OLEDB provider with a password.
        Dim dbBuilder = AccessDbConBuilder.GetBuilderWithPassword("Microsoft.ACE.OLEDB.12.0", "YOUR_KEYIN_DB_PASSWORD", System.AppDomain.CurrentDomain.BaseDirectory + "Csfkeyin.mdb")
        db_connection.ConnectionString = dbBuilder.ConnectionString

        Try
            db_connection.Open()
        Catch ex As Exception
            MessageBox.Show("資料庫開啟失敗，原因：" & ex.Message)
            ' Returning here skips building dtCompare and all scoring, so no report or score is
            ' written when the database cannot be opened.
            Return
        End Try

        ' Number columns default to 0, so rows never compared keep 0 strikes and 0 errors and add
        ' nothing to the sums in write_log.
        dtCompare = New DataTable("Compare")

        Dim colExNumber As New DataColumn
        colExNumber.ColumnName = "ex_number"
        colExNumber.DefaultValue = 0
        colExNumber.DataType = Type.GetType("System.Int32")
        dtCompare.Columns.Add(colExNumber)

        Dim colGpNumber As New DataColumn
        colGpNumber.ColumnName = "gp_number"
        colGpNumber.DefaultValue = 0
        colGpNumber.DataType = Type.GetType("System.Int32")
        dtCompare.Columns.Add(colGpNumber)

        Dim colGpWordNumber As New DataColumn
        colGpWordNumber.ColumnName = "gp_word_number"
        colGpWordNumber.DefaultValue = 0
        colGpWordNumber.DataType = Type.GetType("System.Int32")
        dtCompare.Columns.Add(colGpWordNumber)

        Dim colAnsWord As New DataColumn
        colAnsWord.ColumnName = "ans_word"
        colAnsWord.DataType = Type.GetType("System.String")
        dtCompare.Columns.Add(colAnsWord)

        Dim colStuWord As New DataColumn
        colStuWord.ColumnName = "stu_word"
        colStuWord.DataType = Type.GetType("System.String")
        dtCompare.Columns.Add(colStuWord)

        Dim colStrikes As New DataColumn
        colStrikes.ColumnName = "strikes"
        colStrikes.DefaultValue = 0
        colStrikes.DataType = Type.GetType("System.Int32")
        dtCompare.Columns.Add(colStrikes)

        ' Set to 1 by compare_word on an exact match; write_log lists only rows left at 0.
        Dim colIsCorrect As New DataColumn
        colIsCorrect.ColumnName = "is_correct"
        colIsCorrect.DefaultValue = 0
        colIsCorrect.DataType = Type.GetType("System.Int32")
        dtCompare.Columns.Add(colIsCorrect)

        Dim colErrors As New DataColumn
        colErrors.ColumnName = "errors"
        colErrors.DefaultValue = 0
        colErrors.DataType = Type.GetType("System.Int32")
        dtCompare.Columns.Add(colErrors)

        dsMe.Tables.Add(dtCompare)

        ' Scoring runs while the connection is open because write_log writes through
        ' db_connection.
        ex_score()
        If db_connection.State = ConnectionState.Open Then
            db_connection.Close()
        End If
    End Sub


    ''' <summary>
    ''' Scores one test or both, depending on TestNo, reading the paper's answer file and the
    ''' student's NTest-n file from the save folder.
    ''' </summary>
    Public Sub ex_score()
        ' Convert.ToInt32 rounds a fractional number of seconds to the nearest whole number.
        ex_time = Convert.ToInt32(ExamArgs.UseExamTime)
        ' A TestNo of 1 or 2 scores just that test. Any higher value scores test 1 and then test
        ' 2, but the database branches in write_log match only TestNo "1" or "2".
        If ExamArgs.TestNo < 3 Then
            Dim answer_data As String = get_answer(ExamArgs.ExamPaperFilePath & ExamArgs.ExamPaperNo & ".lib", ExamArgs.TestNo)
            Dim student_file_name As String = ExamArgs.SaveExamFilePath & "NTest-" & ExamArgs.TestNo
            ' A test without a student file is skipped entirely, with no report and no database
            ' write.
            If IO.File.Exists(student_file_name) Then
                write_to_table(answer_data, ExamArgs.TestNo)
                compare_word()
                write_log("NTest-" & ExamArgs.TestNo, ExamArgs.TestNo)
            End If
        Else
            For xx As Integer = 1 To 2
                Dim answer_data As String = get_answer(ExamArgs.ExamPaperFilePath & ExamArgs.ExamPaperNo & ".lib", xx)
                Dim student_file_name As String = ExamArgs.SaveExamFilePath & "NTest-" & xx
                If IO.File.Exists(student_file_name) Then
                    Dim student_data As String = get_Student(student_file_name)
                    write_to_table(answer_data, xx)
                    compare_word()
                    write_log("NTest-" & xx, xx)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' 依據條件，比較哪一筆是適用的成績。
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CompareScore()
        ' Picks the better of the two tests, where an error rate under 5 counts as valid. A higher
        ' score wins if its rate is valid; otherwise a valid lower score wins. With equal scores
        ' the lower rate wins, and a tie goes to test 1. Example: 300 with 6 against 250 with 3
        ' picks 250 and 3.
        If Score1 > Score2 And Err1 < 5 Then
            Score3 = Score1
            Err3 = Err1
        ElseIf Score2 > Score1 And Err2 < 5 Then
            Score3 = Score2
            Err3 = Err2
        Else
            ' Reached when the higher score has a rate of 5 or more. The other test is used only
            ' if its own rate is under 5; otherwise the higher score is kept.
            If Score1 > Score2 Then
                If Err1 >= 5 And Err2 < 5 Then
                    Score3 = Score2
                    Err3 = Err2
                Else
                    Score3 = Score1
                    Err3 = Err1
                End If
            ElseIf Score2 > Score1 Then
                If Err2 >= 5 And Err1 < 5 Then
                    Score3 = Score1
                    Err3 = Err1
                Else
                    Score3 = Score2
                    Err3 = Err2
                End If
            ElseIf Score1 = Score2 Then
                ' Equal scores: the test with the smaller error rate is chosen, and test 1 on a
                ' tie.
                If Err1 > Err2 Then
                    Score3 = Score2
                    Err3 = Err2
                ElseIf Err1 < Err2 Or Err1 = Err2 Then
                    Score3 = Score1
                    Err3 = Err1
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Maps a score to a band: 80 to 129 gives 1, 130 to 299 gives 2, 300 and above gives 3, and
    ''' anything under 80 gives 0.
    ''' </summary>
    Public Function GetLevel(ByVal score As Integer)
        If score >= 80 And score <= 129 Then
            Return 1
        ElseIf score >= 130 And score <= 299 Then
            Return 2
        ElseIf score >= 300 Then
            Return 3
        End If
        Return 0
    End Function
    ''' <summary>
    ''' OleDb placeholders are positional, so values must be passed in the same order as the ? marks
    ''' in sql. Clearing the old parameters lets one command be reused for each statement.
    ''' </summary>
    Private Sub SetCommand(ByVal comm As OleDbCommand, ByVal sql As String, ByVal ParamArray values() As Object)
        comm.CommandText = sql
        comm.Parameters.Clear()
        For Each value As Object In values
            comm.Parameters.AddWithValue("?", value)
        Next
    End Sub
    ''' <summary>
    ''' Computes the test's figures from dtCompare, writes the report file, stores the score for
    ''' test p, and saves it to the database tables that WindowMode selects.
    ''' </summary>
    Public Sub write_log(ByVal student_file_name As String, p As Integer)
        Dim str_time As String = ""
        Dim str_second As String = ""
        ' For example, 150 seconds gives str_second "30" and str_time "  2" (padded to three
        ' places), while 120 seconds gives str_time "  2" and no seconds part.
        If Not ex_time Mod 60 = 0 Then
            str_second = (ex_time Mod 60)
            str_time = return_str((ex_time \ 60).ToString, 3)
        Else
            str_time = return_str((ex_time / 60).ToString, 3)
        End If

        ' Compute sums over every row; rows never typed still hold the default 0.
        Dim total_strikes As Integer = CInt(dtCompare.Compute("sum(strikes)", ""))
        Dim total_errors As Integer = CInt(dtCompare.Compute("sum(errors)", ""))
        ' Each error costs five strikes, and the result is floored at zero. For example, 600
        ' strikes and 4 errors give 580.
        Dim net_strikes As Integer = total_strikes - (total_errors * 5)
        If net_strikes < 0 Then
            net_strikes = 0
        End If
        ' Uses the exact seconds and rounds up: 580 net strikes in 150 seconds gives 580 / 150 *
        ' 60 = 232.
        Dim net_score As Integer = CInt(Math.Ceiling(net_strikes / ex_time * 60))

        ' Divides by whole minutes only, so leftover seconds are dropped: 600 strikes in 150 s
        ' gives 600 / 2 = 300, not 240. A test under one minute divides by its exact seconds.
        Dim strikes_per_minute As Integer = CInt(Math.Ceiling(total_strikes / If(CDbl(str_time) = 0, ex_time / 60, CDbl(str_time))))

        ' The rate is errors against strikes per minute, not against total strikes, and is rounded
        ' to a whole number. For example, 4 / 300 * 100 = 1.33 gives "1". No strikes give "0".
        Dim err_percent As String = Decimal.Parse(If(strikes_per_minute = 0, 0, total_errors / strikes_per_minute * 100)).ToString("0")

        ' The report is named after the student file, for example NTest-1.scr in the save folder,
        ' and any earlier report is overwritten.
        Dim sw As New StreamWriter(ExamArgs.SaveExamFilePath & student_file_name & ".scr", False)
        sw.WriteLine("評分日期：" & DateTime.Today.ToString("yyyy/MM/dd"))
        sw.WriteLine("試卷編號：" & ExamArgs.ExamPaperNo)
        sw.WriteLine("場次座號：" & ExamArgs.ExamIndex & ExamArgs.SeatNo)
        sw.WriteLine("成　　績：每分鐘擊鍵數（淨值）為" & return_str(net_score.ToString, 9) & "擊")
        sw.WriteLine()
        sw.WriteLine("評分明細")
        ' Whole minutes are printed as minutes only; otherwise minutes and seconds are printed.
        If str_second = "" Then
            sw.WriteLine("測驗時間 （Ａ）：           " & str_time & "分鐘")
        Else
            sw.WriteLine("測驗時間 （Ａ）：           " & str_time & "分" & str_second & "秒")
        End If
        sw.WriteLine("總擊鍵數 （Ｂ）：" & return_str(CStr(total_strikes), 14))
        sw.WriteLine("錯誤筆數 （Ｃ）：" & return_str(CStr(total_errors), 14))
        sw.WriteLine("淨擊鍵數 （Ｄ）：" & return_str(CStr(net_strikes), 14) & "      Ｄ＝Ｂ－Ｃ＊５")
        sw.WriteLine("每分鐘總擊鍵數（Ｅ）：" & return_str(CStr(strikes_per_minute), 9) & "      Ｅ＝Ｂ／Ａ")
        sw.WriteLine("擊鍵錯誤率（Ｆ）：" & return_str(err_percent, 13) & " %    Ｆ＝Ｃ／Ｅ")
        sw.WriteLine("每分鐘淨擊鍵數（Ｇ）：" & return_str(net_score.ToString, 9) & "      Ｇ＝Ｄ／Ａ")
        sw.WriteLine("測驗：")
        sw.WriteLine("　　組　　　筆            學生輸入內容             標準答案     正確")
        sw.WriteLine("============================================================================")
        Dim idxEx As Integer = 0
        Dim idxGp As Integer = 0
        Dim idxWord As Integer = 0
        ' Lists the rows in table order and stops at the first row with no typed line, because the
        ' student file ended there.
        For Each dr As DataRow In dtCompare.Rows
            Dim str As String = ""
            If DBNull.Value.Equals(dr("stu_Word")) Then
                Exit For
            End If
            ' Each incorrect entry is printed with its group, position, typed text, answer and F,
            ' right-aligned to fixed widths by return_str.
            If dr("is_correct").ToString = "0" Then
                str = return_str(dr("gp_number").ToString, 6)
                str &= return_str(dr("gp_word_number").ToString, 8)
                str &= return_str(dr("stu_word").ToString, 24)
                str &= return_str(dr("ans_word").ToString, 21)
                str &= return_str("F", 7)
                sw.WriteLine(str)
            End If
            ' The first row is skipped. After the tenth entry of a group, a dashed separator
            ' follows only if that group had an incorrect entry that was typed.
            If Not idxWord = 0 Then
                If dr("gp_word_number").ToString = "10" Then
                    Dim drs As DataRow() = dtCompare.Select("strikes <>0 and gp_number=" & dr("gp_number") & " and is_correct=0")
                    If drs.Length > 0 Then
                        sw.WriteLine("     ---------------------------------------------------------------")
                    End If
                End If
                idxWord += 1
            Else
                idxWord += 1
            End If
        Next
        sw.Close()
        ' The error rate string converts implicitly to Double here; CompareScore later reads these
        ' fields.
        If p = 1 Then
            Err1 = err_percent
            Score1 = net_score
        ElseIf p = 2 Then
            Err2 = err_percent
            Score2 = net_score
        End If
        ' One command is reused for every statement. Each reader is closed before the next
        ' statement runs on the same connection.
        Dim comm As New OleDbCommand
        comm.Connection = db_connection
        ' For this one fixed ID, the lookup and insert use the ID as written in the SQL, and only
        ' seat number and current-user flag are updated. Any other user is looked up by ID and
        ' name, then updated or inserted.
        If ExamArgs.UserID = "A234567890" Then
            SetCommand(comm, "SELECT * FROM personal_student WHERE ID='A234567890' AND StuName=?", ExamArgs.UserName)
            Dim reader As OleDbDataReader = comm.ExecuteReader
            If reader.Read Then
                reader.Close()
                SetCommand(comm, "UPDATE personal_student SET ClassNum=?, CurrentUser=true WHERE ID='A234567890' AND StuName=?", ExamArgs.SeatNo, ExamArgs.UserName)
                comm.ExecuteNonQuery()
            Else
                reader.Close()
                SetCommand(comm, "INSERT INTO personal_student(ID,StuName,ClassNum,CurrentUser)VALUES('A234567890',?,?,true)", ExamArgs.UserName, ExamArgs.SeatNo)
                comm.ExecuteNonQuery()
            End If
        Else
            SetCommand(comm, "SELECT * FROM personal_student WHERE ID=? AND StuName=?", ExamArgs.UserID, ExamArgs.UserName)
            Dim reader As OleDbDataReader = comm.ExecuteReader
            If reader.Read Then
                reader.Close()
                SetCommand(comm, "UPDATE personal_student SET StuName=?, ClassNum=?, CurrentUser=true WHERE ID=? AND StuName=?", ExamArgs.UserName, ExamArgs.SeatNo, ExamArgs.UserID, ExamArgs.UserName)
                comm.ExecuteNonQuery()
            Else
                reader.Close()
                SetCommand(comm, "INSERT INTO personal_student(ID,StuName,ClassNum,CurrentUser)VALUES(?,?,?,true)", ExamArgs.UserID, ExamArgs.UserName, ExamArgs.SeatNo)
                comm.ExecuteNonQuery()
            End If
        End If
        ' Mode 5 keeps scores in ANS.mdb in the save folder. Test 1 replaces the row for this
        ' place, exam, user and paper, and test 2 completes it.
        If ExamArgs.WindowMode = "5" Then
            Dim dbBuilder = AccessDbConBuilder.GetBuilderWithPassword("Microsoft.ACE.OLEDB.12.0", "YOUR_ANS_DB_PASSWORD", ExamArgs.SaveExamFilePath & "ANS.mdb")

            Dim ans_connection = New System.Data.OleDb.OleDbConnection(dbBuilder.ConnectionString)
            ' comm stays bound to ans_connection after this block. The later blocks need modes 3,
            ' 4, 1 or 2, so they never run with it.
            comm.Connection = ans_connection
            Try
                ans_connection.Open()
                ' Deleting first means a retaken first test leaves one row, holding only Score1
                ' and Err1.
                If ExamArgs.TestNo = "1" Then
                    SetCommand(comm, "Delete * from KeyIn where ExamPlaceNo=? AND ExamNo=? AND UserID=? AND ExamPaperNo=?", ExamArgs.ExamPlaceNo, ExamArgs.ExamNo, ExamArgs.UserID, ExamArgs.ExamPaperNo)
                    comm.ExecuteNonQuery()
                    SetCommand(comm, "INSERT INTO Keyin(ExamPlaceNo,ExamNo,UserID,ExamPaperNo,Score1,Err1,ExamDate)VALUES(?,?,?,?,?,?,?)", ExamArgs.ExamPlaceNo, ExamArgs.ExamNo, ExamArgs.UserID, ExamArgs.ExamPaperNo, Score1, Err1, System.DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss"))
                    comm.ExecuteNonQuery()
                End If
                ' When test 1's row exists, its stored score is reloaded so CompareScore can
                ' choose the final Score and Err. Without that row, only test 2's figures are
                ' inserted.
                If ExamArgs.TestNo = "2" Then
                    SetCommand(comm, "SELECT * FROM Keyin WHERE ExamPlaceNo=? AND ExamNo=? and UserID=? AND ExamPaperNo=?", ExamArgs.ExamPlaceNo, ExamArgs.ExamNo, ExamArgs.UserID, ExamArgs.ExamPaperNo)
                    Dim reader As OleDbDataReader = comm.ExecuteReader
                    If reader.Read Then
                        Score1 = reader("Score1")
                        Err1 = reader("Err1")
                        reader.Close()
                        CompareScore()
                        SetCommand(comm, "UPDATE Keyin SET Score2=?, Err2=?, Score=?, Err=?, ExamDate=? WHERE ExamPlaceNo=? AND ExamNo=? and UserID=? AND ExamPaperNo=?", Score2, Err2, Score3, Err3, System.DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss"), ExamArgs.ExamPlaceNo, ExamArgs.ExamNo, ExamArgs.UserID, ExamArgs.ExamPaperNo)
                        comm.ExecuteNonQuery()
                    Else
                        reader.Close()
                        SetCommand(comm, "INSERT INTO Keyin(ExamPlaceNo,ExamNo,UserID,ExamPaperNo,Score2,Err2,ExamDate)VALUES(?,?,?,?,?,?,?)", ExamArgs.ExamPlaceNo, ExamArgs.ExamNo, ExamArgs.UserID, ExamArgs.ExamPaperNo, Score2, Err2, System.DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss"))
                        comm.ExecuteNonQuery()
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show("T3測驗資料庫錯誤！" & ex.ToString)
            Finally
                If ans_connection.State = ConnectionState.Open Then
                    ans_connection.Close()
                End If
            End Try
        End If
        Try
            ' Mode 3 rows are keyed by ID, the TestNum (exam index joined to seat number), paper
            ' number and today's date, so test 2 finds test 1 only on the same day.
            If ExamArgs.WindowMode = "3" And ExamArgs.TestNo = "1" Then
                SetCommand(comm, "DELETE FROM TestScore_Student WHERE ID=? AND TestNum=? AND Tno=? AND Format(TestDay,'yyyy/MM/dd')=?", ExamArgs.UserID, ExamArgs.ExamIndex & ExamArgs.SeatNo, ExamArgs.ExamPaperNo, DateTime.Now.ToString("yyyy/MM/dd"))
                comm.ExecuteNonQuery()
                SetCommand(comm, "Insert Into TestScore_Student(StuName,TestNum,Tno,Score1,Err1,SubtractScore,Keyin,TestDay,ID,Localhostname) values( ?,?,?,?,?,?,'NUM',?,?,?)", ExamArgs.UserName, ExamArgs.ExamIndex & ExamArgs.SeatNo, ExamArgs.ExamPaperNo, Score1, Err1, ExamArgs.TestRates, System.DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss"), ExamArgs.UserID, System.Environment.MachineName)
                comm.ExecuteNonQuery()
            ElseIf ExamArgs.WindowMode = "3" And ExamArgs.TestNo = "2" Then
                ' The Format call turns the stored date into the same yyyy/MM/dd text as today's
                ' date string.
                SetCommand(comm, "select Score1,Err1 FROM TestScore_Student WHERE ID=? and Tno=? and TestNum=? AND Format(TestDay,'yyyy/MM/dd')=?", ExamArgs.UserID, ExamArgs.ExamPaperNo, ExamArgs.ExamIndex & ExamArgs.SeatNo, DateTime.Now.ToString("yyyy/MM/dd"))
                Dim reader As OleDbDataReader = comm.ExecuteReader
                If reader.Read Then
                    Score1 = reader("Score1")
                    Err1 = reader("Err1")
                    reader.Close()
                    CompareScore()
                    SetCommand(comm, "UPDATE TestScore_Student SET Score2=?,Err2=?,Score=?, Err=?,Tno=? WHERE ID=? AND TestNum=? AND Tno=? AND Format(TestDay,'yyyy/MM/dd')=?", Score2, Err2, Score3, Err3, ExamArgs.ExamPaperNo, ExamArgs.UserID, ExamArgs.ExamIndex & ExamArgs.SeatNo, ExamArgs.ExamPaperNo, DateTime.Now.ToString("yyyy/MM/dd"))
                    comm.ExecuteNonQuery()
                Else
                    reader.Close()
                    Try
                        SetCommand(comm, "Insert Into TestScore_Student(StuName,TestNum,Tno,Score2,Err2,SubtractScore,Keyin,TestDay,ID,Localhostname) values( ?,?,?,?,?,?,'NUM',?,?,?)", ExamArgs.UserName, ExamArgs.ExamIndex & ExamArgs.SeatNo, ExamArgs.ExamPaperNo, Score2, Err2, ExamArgs.TestRates, System.DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss"), ExamArgs.UserID, System.Environment.MachineName)
                        comm.ExecuteNonQuery()
                    Catch ex As Exception
                        ' A failed insert here is reported with its own message, and the outer
                        ' handler is not reached.
                        MessageBox.Show("模擬測驗：" & ex.ToString)
                    End Try


                End If
            ElseIf ExamArgs.WindowMode = "4" And ExamArgs.TestNo = "1" Then
                ' Mode 4 keys OfflineScore by session-seat text and paper number. An existing row
                ' is deleted so the new test 1 result replaces it.
                SetCommand(comm, "SELECT * FROM OfflineScore WHERE SessionSeatNo=? AND Tno=?", ExamArgs.ExamIndex & ExamArgs.SeatNo, ExamArgs.ExamPaperNo)
                Dim da As New OleDbDataAdapter(comm)
                Dim dt As New DataTable
                da.Fill(dt)
                If dt.Rows.Count > 0 Then
                    SetCommand(comm, "DELETE FROM OfflineScore WHERE SessionSeatNo=? AND Tno=?", ExamArgs.ExamIndex & ExamArgs.SeatNo, ExamArgs.ExamPaperNo)
                    comm.ExecuteNonQuery()
                End If
                SetCommand(comm, "INSERT INTO OfflineScore(SessionSeatNo,Tno,Score1,Err1)VALUES(?,?,?,?)", ExamArgs.ExamIndex & ExamArgs.SeatNo, ExamArgs.ExamPaperNo, Score1, Err1)
                comm.ExecuteNonQuery()
            ElseIf ExamArgs.WindowMode = "4" And ExamArgs.TestNo = "2" Then
                ' A DataAdapter fills a table here, so no reader has to be closed before the
                ' following update or insert.
                SetCommand(comm, "SELECT * FROM OfflineScore WHERE SessionSeatNo=? AND Tno=?", ExamArgs.ExamIndex & ExamArgs.SeatNo, ExamArgs.ExamPaperNo)
                Dim da As New OleDbDataAdapter(comm)
                Dim dt As New DataTable
                da.Fill(dt)
                If dt.Rows.Count > 0 Then
                    Score1 = dt.Rows(0)("Score1")
                    Err1 = dt.Rows(0)("Err1")
                    CompareScore()
                    SetCommand(comm, "UPDATE OfflineScore SET Score2=?, Err2=?, Score3=?, Err3=? WHERE SessionSeatNo=? AND Tno=?", Score2, Err2, Score3, Err3, ExamArgs.ExamIndex & ExamArgs.SeatNo, ExamArgs.ExamPaperNo)
                    comm.ExecuteNonQuery()
                Else
                    SetCommand(comm, "INSERT INTO OfflineScore(Score2, Err2, SessionSeatNo, Tno)VALUES(?, ?, ?, ?)", Score2, Err2, ExamArgs.ExamIndex & ExamArgs.SeatNo, ExamArgs.ExamPaperNo)
                    comm.ExecuteNonQuery()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("模擬測驗資料庫錯誤！" & ex.ToString)
        End Try
        Try
            ' Practice mode 1 records the first test's result and mode 2 the second's. Each call
            ' inserts a new row, so scoring both tests in one run inserts two.
            If ExamArgs.WindowMode = "1" Or ExamArgs.WindowMode = "2" Then
                Dim testmode As String = String.Empty
                If ExamArgs.WindowMode = "1" Then
                    testmode = "文章練習（單）"
                    Score3 = Score1
                    Err3 = Err1
                ElseIf ExamArgs.WindowMode = "2" Then
                    testmode = "文章練習（雙）"
                    Score3 = Score2
                    Err3 = Err2
                End If
                ' Times are written as minutes and seconds; for example, 150 seconds becomes
                ' 2分30秒.
                SetCommand(comm, "Insert into TempScore(ID,StuName,ClassNum,Topic,Tno,Keyin,UseTime,TotTime,ErrPercen,Average,TestDate) Values (?,?,?,?,?,'NUM',?,?,?,?,?)", ExamArgs.UserID, ExamArgs.UserName, ExamArgs.SeatNo, testmode, ExamArgs.ExamPaperNo, Int(ExamArgs.UseExamTime / 60) & "分" & ExamArgs.UseExamTime Mod 60 & "秒", Int(ExamArgs.TotalExamTime / 60) & "分" & ExamArgs.TotalExamTime Mod 60 & "秒", Err3, Score3, System.DateTime.Now.ToString)
                comm.ExecuteNonQuery()
            End If
        Catch ex As Exception
            MessageBox.Show("練習模式資料庫錯誤！" & ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Right-aligns str in a field of count characters by padding spaces on the left, or keeps only
    ''' its first count characters. For example, "42" with 5 gives "   42" and "123456" with 3 gives
    ''' "123".
    ''' </summary>
    Public Function return_str(ByVal str As String, ByVal count As Integer) As String
        Dim new_str As String = ""
        If str.Length >= count Then
            new_str = str.Substring(0, count)
        Else
            new_str = New String(" ", count - str.Length) & str
        End If
        Return new_str
    End Function
    ''' <summary>
    ''' Scores each typed row and stops at the first row with no typed line. Rows after that keep
    ''' their defaults of 0 strikes and 0 errors.
    ''' </summary>
    Public Sub compare_word()

        For Each dr As DataRow In dtCompare.Rows

            If DBNull.Value.Equals(dr("stu_word")) Then
                Exit For
            End If
            ' Strikes are one more than the characters typed, so "123" counts 4.
            dr("strikes") = dr("stu_word").ToString.Length + 1
            If dr("ans_word").ToString = dr("stu_word").ToString Then
                dr("is_correct") = 1
            Else
                dr("errors") = count_errors(dr("ans_word").ToString, dr("stu_word").ToString)
                Console.WriteLine(dr("errors"))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Every length case adds one, so any mismatch counts as exactly one error; write_log then
    ''' deducts five strikes for it.
    ''' </summary>
    Public Function count_errors(ByVal ans As String, ByVal stu As String) As Integer
        Dim rReturn As Integer = 0
        Dim idx As Integer = 0
        If ans.Length = stu.Length Then
            rReturn += 1
        ElseIf ans.Length > stu.Length Then
            rReturn += 1
        ElseIf ans.Length < stu.Length Then
            rReturn += 1
        End If
        Return rReturn
    End Function
    Public Function get_Student(ByVal student_file As String) As String
        Dim rReturn As String = ""
        Dim sr As System.IO.StreamReader
        sr = New IO.StreamReader(student_file)
        rReturn = sr.ReadToEnd
        sr.Close()
        Return rReturn
    End Function
    ''' <summary>
    ''' Reads and decrypts the paper's answer file, then splits it on ".pa" plus a line break. Test
    ''' 1 gets the first part followed by the second, and test 2 gets the second part first. Any
    ''' other iType returns an empty string. The decrypted text must contain the separator at least
    ''' once, or index 1 does not exist.
    ''' </summary>
    Public Function get_answer(ByVal answer_file As String, ByVal iType As Integer) As String
        Dim rReturn As String = ""
        Dim sr As System.IO.StreamReader
        sr = New IO.StreamReader(answer_file)
        Dim answer_string As String = sr.ReadToEnd
        sr.Close()
        Dim c As New Crypt
        answer_string = c.Decrypt(answer_string)
        Dim spliter(0) As String
        spliter(0) = ".pa" & vbCrLf
        Dim str() As String = answer_string.Split(spliter, StringSplitOptions.None)
        If iType = 1 Then
            rReturn = rReturn & str(0) & str(1)
        ElseIf iType = 2 Then
            rReturn = rReturn & str(1) & str(0)
        End If
        Return rReturn
    End Function
    ''' <summary>
    ''' Rebuilds dtCompare for test p: one row per answer entry, then one typed line from NTest-p
    ''' per row, in order.
    ''' </summary>
    Public Sub write_to_table(ByVal answer_data As String, ByVal p As Integer)
        Dim str As String = ""
        dtCompare.Clear()
        ' Lines are split on CR, and the LF left at the start of each following line is removed
        ' below.
        Dim str_line() As String = answer_data.Trim.Split(vbCr)
        Dim idxEx As Integer = 0
        For i As Integer = 0 To str_line.Length - 1
            Dim str_ln() As String = str_line(i).Replace(vbLf, "").Split("|")
            Dim idxWord As Integer = 0
            For idxWord = 0 To str_ln.Length - 1
                If idxWord = 0 Then
                    ' The first field of a line is its group number after dropping the field's
                    ' first character. For example, "#3|12|45" gives two rows in group 3, numbered
                    ' 1 and 2.
                    idxEx = str_ln(idxWord).Substring(1)
                Else
                    Dim drInsert As DataRow = dtCompare.NewRow
                    drInsert("gp_number") = idxEx
                    drInsert("gp_word_number") = idxWord
                    drInsert("ans_word") = str_ln(idxWord)
                    dtCompare.Rows.Add(drInsert)
                End If
            Next
            idxWord = 0

        Next
        ' Typed lines are matched to rows by position only. The file must not have more lines than
        ' there are answer rows, and rows past its end keep a null stu_word, which the later loops
        ' stop at.
        Dim student_file_name = ExamArgs.SaveExamFilePath & "NTest-" & p
        Dim sr As New System.IO.StreamReader(student_file_name)
        Dim iRowidx As Integer = 0
        Dim dr As DataRow = Nothing
        Do
            Dim str_student As String = ""
            If Not sr.EndOfStream Then
                dr = dtCompare.Rows(iRowidx)
                str_student = sr.ReadLine
                dr("stu_word") = str_student
                iRowidx += 1
            Else
                sr.Close()
                Exit Do
            End If
        Loop
    End Sub
    ''' <summary>
    ''' Returns only the first line of the file, or Nothing if the file is empty.
    ''' </summary>
    Public Function get_INIdata(ByVal ini_file As String) As String

        Dim openFile As StreamReader
        Dim temp As String
        openFile = New StreamReader(ini_file)
        temp = openFile.ReadLine

        openFile.Close()
        Return temp
    End Function
    ''' <summary>
    ''' Runs sql only while db_connection is open, and any error is ignored. Once set_data has
    ''' returned, the connection is closed, so the call does nothing.
    ''' </summary>
    Public Sub InsertToDB(sql As String)
        If db_connection.State = ConnectionState.Open Then
            Dim comm As New OleDb.OleDbCommand
            comm.Connection = db_connection
            comm.CommandText = sql
            Try
                comm.ExecuteNonQuery()
            Catch ex As Exception

            End Try
        End If
    End Sub
End Class
