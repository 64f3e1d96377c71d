''' <summary>
''' Scores number typing: each paper group holds "|"-separated entries, and each typed line is
''' compared in order with one entry. Each test writes NTest-1 or NTest-2 into the save folder and
''' runs the program once per Start with a window mode and test number. It then reads the .scr
''' report and the rows left in Csfkeyin.mdb or, for mode 5, in ANS.mdb.
''' </summary>
Public Class NumScoreTests
    Const Paper As String = "G1|123|456|789|1011" & vbLf & "G2|22|33|44" & vbLf & ".pa" & vbLf & "G3|555|666" & vbLf & "G4|7|8|9" & vbLf

    Private Shared Function NewRun() As ExamRun
        Return New ExamRun(GetType(NumScore.Crypt).Assembly, Paper)
    End Function

    <Fact>
    Public Sub ScoresOneTestAndStoresItAsPractice()
        Dim run As ExamRun = NewRun()
        ' Six entries against G1 and G2, with "457" and "3" wrong; the default 120-second times
        ' make this a two-minute test.
        run.Typed("NTest-1", "123" & vbLf & "457" & vbLf & "789" & vbLf & "1011" & vbLf & "22" & vbLf & "3" & vbLf)
        run.Start("1", "1")

        Dim report As String = run.Report("NTest-1")
        ' 22 strokes (each entry's length plus one), 2 wrong entries, 22 - 2 * 5 = 12 net in 2 minutes.
        Assert.Contains("總擊鍵數 （Ｂ）：            22", report)
        Assert.Contains("錯誤筆數 （Ｃ）：             2", report)
        Assert.Contains("淨擊鍵數 （Ｄ）：            12", report)
        ' E is 22 strokes over 2 minutes, F is 2 errors over those 11 per-minute strokes, 18 %,
        ' and G is 12 net over 2 minutes, 6.
        Assert.Contains("每分鐘總擊鍵數（Ｅ）：       11", report)
        Assert.Contains("擊鍵錯誤率（Ｆ）：           18 %", report)
        Assert.Contains("每分鐘淨擊鍵數（Ｇ）：        6", report)
        Assert.Contains("     1       2                     457                  456      F", report)
        Assert.Contains("     2       2                       3                   33      F", report)
        ' Counting the "      F" marks proves that only the two wrong entries are flagged.
        Assert.Equal(2, report.Split(New String() {"      F"}, StringSplitOptions.None).Length - 1)
        ' Window mode 1 stores one row in TempScore with the error rate and the per-minute net
        ' score.
        Assert.Equal({"S001|Amy|05|文章練習（單）|P001|NUM|18|6"}, run.Db("SELECT ID,StuName,ClassNum,Topic,Tno,Keyin,ErrPercen,Average FROM TempScore"))
    End Sub

    ''' <summary>n right and k wrong entries of the paper's "1234" (5 strokes each): in one minute
    ''' the score is 5 * n and the error rate k / (5 * (n + k)) in percent.</summary>
    Private Shared Function Entries(ByVal n As Integer, ByVal k As Integer) As String
        Return String.Concat(Enumerable.Repeat("1234" & vbLf, n)) & String.Concat(Enumerable.Repeat("1235" & vbLf, k))
    End Function

    Private Shared Function RunOf1234() As ExamRun
        ' Twenty "1234" entries on each side of ".pa" cover every n + k these tests use.
        Return New ExamRun(GetType(NumScore.Crypt).Assembly, "G1|" & String.Join("|", Enumerable.Repeat("1234", 20)) & vbLf & ".pa" & vbLf & "G2|" & String.Join("|", Enumerable.Repeat("1234", 20)) & vbLf)
    End Function

    ''' <summary>
    ''' Both tests share the run's folder and databases, so the second Start sees what the first one
    ''' stored.
    ''' </summary>
    Private Shared Sub TwoTests(ByVal run As ExamRun, ByVal mode As String, ByVal first As String, ByVal second As String)
        run.Typed("NTest-1", first)
        run.Start(mode, "1", times:="60,60")
        run.Typed("NTest-2", second)
        run.Start(mode, "2", times:="60,60")
    End Sub

    ''' <summary>A test under one minute, and an empty typing file.</summary>
    <Theory>
    <InlineData(5, "30,30", "       50", "50|0")>
    <InlineData(0, "60,60", "        0", "0|0")>
    Public Sub ScoresAShortOrEmptyTest(ByVal n As Integer, ByVal times As String, ByVal perMinute As String, ByVal row As String)
        Dim run As ExamRun = RunOf1234()
        run.Typed("NTest-1", Entries(n, 0))
        ' Five entries in 30 seconds are 25 strokes, 50 per minute; an empty file scores 0 without
        ' failing.
        run.Start("1", "1", times:=times)
        Assert.Contains("每分鐘總擊鍵數（Ｅ）：" & perMinute, run.Report("NTest-1"))
        Assert.Equal({row}, run.Db("SELECT Average,ErrPercen FROM TempScore"))
    End Sub

    <Theory>
    <InlineData(10, 0, 8, 2, "50|0|40|4|50|0")>
    <InlineData(6, 4, 5, 0, "30|8|25|0|25|0")>
    <InlineData(8, 2, 8, 0, "40|4|40|0|40|0")>
    Public Sub ExamModeKeepsTheScoreThatCompareScoreChooses(ByVal n1 As Integer, ByVal k1 As Integer, ByVal n2 As Integer, ByVal k2 As Integer, ByVal row As String)
        Dim run As ExamRun = RunOf1234()
        Dim ans As String = Path.Combine(run.Save, "ANS.mdb")
        ExamRun.MakeDb(ans)
        ' Rows are kept in ANS.mdb, which must exist in the save folder first. Traced: 50|0 is
        ' kept over 40|4, 25|0 over 30|8, and with equal 40, 0 % over 4 %.
        TwoTests(run, "5", Entries(n1, k1), Entries(n2, k2))
        Assert.Equal({"01|E001|S001|P001|" & row}, ExamRun.Query(ans, "SELECT ExamPlaceNo,ExamNo,UserID,ExamPaperNo,Score1,Err1,Score2,Err2,Score,Err FROM KeyIn"))
    End Sub

    <Fact>
    Public Sub ExamModeReplacesTest1AndInsertsALoneTest2()
        Dim run As ExamRun = RunOf1234()
        Dim ans As String = Path.Combine(run.Save, "ANS.mdb")
        ExamRun.MakeDb(ans)
        run.Typed("NTest-2", Entries(6, 0))
        run.Start("5", "2", times:="60,60")
        ' Null columns join as empty text: a lone test 2 fills only Score2 and Err2, with six
        ' entries scoring 30.
        Assert.Equal({"||30|0|"}, ExamRun.Query(ans, "SELECT Score1,Err1,Score2,Err2,Score FROM KeyIn"))
        run.Typed("NTest-1", Entries(7, 0))
        run.Start("5", "1", times:="60,60")
        run.Start("5", "1", times:="60,60")
        ' Test 1 with seven entries scores 35 and leaves Score2 empty, and running it twice still
        ' leaves one row.
        Assert.Equal({"35|0|"}, ExamRun.Query(ans, "SELECT Score1,Err1,Score2 FROM KeyIn"))
    End Sub

    <Fact>
    Public Sub SimulatedTestComparesTodaysRow()
        Dim run As ExamRun = RunOf1234()
        TwoTests(run, "3", Entries(10, 0), Entries(8, 2))
        ' TestNum is class "A" joined to number "05"; only TestDay's first ten characters, the
        ' date, are compared.
        Assert.Equal({"S001|Amy|A05|P001|50|0|40|4|50|0|5|NUM|" & DateTime.Now.ToString("yyyy/MM/dd")},
                     run.Db("SELECT ID,StuName,TestNum,Tno,Score1,Err1,Score2,Err2,Score,Err,SubtractScore,Keyin,substr(TestDay,1,10) FROM TestScore_Student"))
    End Sub

    <Fact>
    Public Sub OfflineModeComparesWithTest1()
        Dim run As ExamRun = RunOf1234()
        run.Typed("NTest-1", Entries(5, 0))
        run.Start("4", "1", times:="60,60")
        TwoTests(run, "4", Entries(10, 0), Entries(8, 2))
        ' The earlier test 1 scoring 25 leaves no row of its own; OfflineScore holds the later
        ' pair only.
        Assert.Equal({"A05|P001|50|0|40|4|50|0"}, run.Db("SELECT * FROM OfflineScore"))
    End Sub

    <Fact>
    Public Sub StudentIsInsertedOnceThenUpdated()
        Dim run As ExamRun = RunOf1234()
        run.Typed("NTest-2", Entries(8, 0))
        run.Start("2", "2", times:="60,60")
        run.Start("2", "2", times:="60,60")
        run.Start("2", "2", "A234567890", "60,60")
        ' A repeated user id adds no personal_student row, and only the new id adds one, while
        ' TempScore gains a row per run.
        Assert.Equal({"S001|Amy|05|True", "A234567890|Amy|05|True"}, run.Db("SELECT * FROM personal_student"))
        Assert.Equal({"文章練習（雙）|40|0", "文章練習（雙）|40|0", "文章練習（雙）|40|0"}, run.Db("SELECT Topic,Average,ErrPercen FROM TempScore"))
    End Sub

    <Fact>
    Public Sub TestNo3ScoresBothTestsInOneRun()
        Dim run As ExamRun = RunOf1234()
        run.Typed("NTest-1", Entries(10, 0))
        run.Typed("NTest-2", Entries(8, 2))
        ' Test number 3 scores both typing files in one run and writes a report for each.
        run.Start("2", "3", times:="60,60")
        Assert.Contains("每分鐘淨擊鍵數（Ｇ）：       50", run.Report("NTest-1"))
        Dim report2 As String = run.Report("NTest-2")
        Assert.Contains("每分鐘淨擊鍵數（Ｇ）：       40", report2)
        Assert.Contains("錯誤筆數 （Ｃ）：             2", report2)
        Assert.Equal({"0|0", "40|4"}, run.Db("SELECT Average,ErrPercen FROM TempScore"))
    End Sub

    <Fact>
    Public Sub TestNo3SkipsAMissingTypingFile()
        Dim run As ExamRun = RunOf1234()
        run.Typed("NTest-1", Entries(10, 0))
        ' Without NTest-2 only test 1 is scored, so no NTest-2.scr appears and TempScore gets one
        ' row.
        run.Start("1", "3", times:="60,60")
        Assert.Contains("每分鐘淨擊鍵數（Ｇ）：       50", run.Report("NTest-1"))
        Assert.False(File.Exists(Path.Combine(run.Save, "NTest-2.scr")))
        Assert.Equal({"50|0"}, run.Db("SELECT Average,ErrPercen FROM TempScore"))
    End Sub
End Class
