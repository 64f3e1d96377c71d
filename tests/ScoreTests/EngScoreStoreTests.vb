''' <summary>EngScore's storing paths, with 60-second tests: the score is (strokes - 5 * errors) / 5.</summary>
Public Class EngScoreStoreTests
    ' Paper lines 1 to 7 and a start of line 9: 492 strokes, 99.
    Shared ReadOnly Long1 As String = EngScoreTests.Typing(1, 2, 3, 4, 5, 6, 7, "     A letter arrived")
    ' 66 + 13 strokes, 16.
    Shared ReadOnly Short1 As String = EngScoreTests.Typing(1, "began to sing")
    ' Lines 9 to 11 and a start of line 12: 217 strokes, 44.
    Shared ReadOnly Long2 As String = EngScoreTests.Typing(9, 10, 11, "sent to her shop")
    ' 65 + 10 strokes, 15.
    Shared ReadOnly Short2 As String = EngScoreTests.Typing(9, "who wanted")
    ' 60 strokes each, 12.
    Shared ReadOnly Tie1 As String = EngScoreTests.Typing("     The morning sun rose slowly over the quiet village, and")
    Shared ReadOnly Tie2 As String = EngScoreTests.Typing("     A letter arrived at the office on Monday morning from a")
    ''' <summary>
    ''' The theories name their typings by key because attribute arguments must be constants, and
    ''' these strings are built at run time.
    ''' </summary>
    Shared ReadOnly Typings As New Dictionary(Of String, String) From {{"long1", Long1}, {"short1", Short1}, {"long2", Long2}, {"short2", Short2}, {"tie1", Tie1}, {"tie2", Tie2}}

    ''' <summary>
    ''' Scores test 1 and then test 2 in one run in the given mode, each with its own Start, so the
    ''' second scoring finds the rows the first stored.
    ''' </summary>
    Private Shared Function TwoTests(ByVal mode As String, ByVal first As String, ByVal second As String) As ExamRun
        Dim run As ExamRun = EngScoreTests.NewRun()
        ' The exam-mode KeyIn row is read back from this ANS.mdb in the run's Save folder.
        ExamRun.MakeDb(Path.Combine(run.Save, "ANS.mdb"))
        run.Typed("ETest-1", first)
        run.Start(mode, "1", times:="60,60")
        run.Typed("ETest-2", second)
        run.Start(mode, "2", times:="60,60")
        Return run
    End Function

    ''' <summary>
    ''' Each row reads Score1|Err1|Score2|Err2|Score|Err; the kept Score is the larger test score:
    ''' 99 over 15, 44 over 16, and 12 when both are 12.
    ''' </summary>
    <Theory>
    <InlineData("long1", "short2", "99|0|15|0|99|0")>
    <InlineData("short1", "long2", "16|0|44|0|44|0")>
    <InlineData("tie1", "tie2", "12|0|12|0|12|0")>
    Public Sub ExamModeKeepsTheHigherScore(ByVal first As String, ByVal second As String, ByVal row As String)
        Dim run As ExamRun = TwoTests("5", Typings(first), Typings(second))
        ' There is a single row, so test 2 updates the row test 1 made rather than adding a second
        ' one.
        Assert.Equal({"01|E001|S001|P001|" & row}, ExamRun.Query(Path.Combine(run.Save, "ANS.mdb"), "SELECT ExamPlaceNo,ExamNo,UserID,ExamPaperNo,Score1,Err1,Score2,Err2,Score,Err FROM KeyIn"))
    End Sub

    <Fact>
    Public Sub ExamModeInsertsALoneTest2AndReplacesTest1()
        Dim run As ExamRun = EngScoreTests.NewRun()
        Dim ans As String = Path.Combine(run.Save, "ANS.mdb")
        ExamRun.MakeDb(ans)
        run.Typed("ETest-2", Long2)
        run.Start("5", "2", times:="60,60")
        ' A lone test 2 fills only Score2 and Err2; Score1, Err1 and the kept Score stay empty.
        Assert.Equal({"||44|0|"}, ExamRun.Query(ans, "SELECT Score1,Err1,Score2,Err2,Score FROM KeyIn"))
        run.Typed("ETest-1", Short1)
        run.Start("5", "1", times:="60,60")
        ' Test 1 then rewrites the row with its 16 and leaves Score2 empty, so the earlier 44 is
        ' not carried over.
        Assert.Equal({"16|0|"}, ExamRun.Query(ans, "SELECT Score1,Err1,Score2 FROM KeyIn"))
    End Sub

    <Theory>
    <InlineData("long1", "short2", "99|0|15|0|99|0")>
    <InlineData("short1", "long2", "16|0|44|0|44|0")>
    Public Sub SimulatedTestComparesTodaysRow(ByVal first As String, ByVal second As String, ByVal row As String)
        Dim run As ExamRun = TwoTests("3", Typings(first), Typings(second))
        ' Simulated mode writes TestScore_Student stamped with today's date, and keeps the higher
        ' score by the same rule as exam mode.
        Assert.Equal({"S001|Amy|A05|P001|" & row & "|5|ENG|" & DateTime.Now.ToString("yyyy/MM/dd")},
                     run.Db("SELECT ID,StuName,TestNum,Tno,Score1,Err1,Score2,Err2,Score,Err,SubtractScore,Keyin,substr(TestDay,1,10) FROM TestScore_Student"))
    End Sub

    <Fact>
    Public Sub SimulatedTestOf840SecondsIsScoredAs600()
        Dim run As ExamRun = EngScoreTests.NewRun()
        run.Typed("ETest-1", Long1)
        ' 840 seconds are asked for, yet the report shows 10Min0Sec, so the time is held to 600
        ' seconds and 9.84 shows as 10.
        run.Start("3", "1", times:="840,700")
        ' (492 - 0) / 5 / 600 * 60 = 9.84
        Assert.EndsWith("Score:     10 Word/Min.    Allerror:0    Allstroke:492    UseTime:10Min0Sec", run.Report("ETest-1"))
        Assert.Equal({"10"}, run.Db("SELECT Score1 FROM TestScore_Student"))
    End Sub

    <Fact>
    Public Sub OfflineModeReplacesTest1AndComparesTest2()
        Dim run As ExamRun = EngScoreTests.NewRun()
        run.Typed("ETest-1", Long1)
        run.Start("4", "1", times:="60,60")
        run.Typed("ETest-1", Short1)
        run.Start("4", "1", times:="60,60")
        run.Typed("ETest-2", Long2)
        run.Start("4", "2", times:="60,60")
        ' OfflineScore holds the second test 1's 16, not the first's 99, so a repeated test 1
        ' replaces the earlier one; test 2's 44 is compared with it and kept as the higher.
        Assert.Equal({"A05|P001|16|0|44|0|44|0"}, run.Db("SELECT * FROM OfflineScore"))
    End Sub

    ''' <summary>
    ''' At 90 seconds the same typing gives 27.6 * 60 / 90 = 18.4 a minute, stored as 19, and 27.6
    ''' is stored as 28, so the stored average is rounded up.
    ''' </summary>
    <Theory>
    <InlineData("60,60", "1分0秒", 28)>
    <InlineData("90,90", "1分30秒", 19)>
    Public Sub PracticeStoresTheTestScored(ByVal times As String, ByVal useTime As String, ByVal score As Integer)
        Dim run As ExamRun = EngScoreTests.NewRun()
        run.Typed("ETest-2", EngScoreTests.Typing(9, "who wanted to know about the new products that we had shown at", "the spring"))
        run.Start("2", "2", times:=times)
        ' 65 + 68 + 10 strokes, 1 missing word: (143 - 5) / 5 = 27.6 a minute
        Assert.Equal({"S001|Amy|05|文章練習（雙）|P001-2|ENG|" & useTime & "|143|138|1|0|" & score},
                     run.Db("SELECT ID,StuName,ClassNum,Topic,Tno,Keyin,UseTime,TotalChr,RightChr,ErrChr,ErrPercen,Average FROM TempScore"))
    End Sub

    <Fact>
    Public Sub TestNo3ReportsEachTestAsIfScoredAlone()
        ' Test 1's missing word on line 4 must not count on test 2's line 4, where the student stopped.
        Dim first As String = EngScoreTests.Typing(1, 2, 3, EngScoreTests.Typing(4).TrimEnd().Replace("the dusty", "the"), "     In the town square")
        Dim second As String = EngScoreTests.Typing(9, 10, 11, "sent to her shop before the end")
        Dim both As ExamRun = EngScoreTests.NewRun()
        both.Typed("ETest-1", first)
        both.Typed("ETest-2", second)
        ' Test number 3 scores both typed tests in this one run.
        both.Start("1", "3", times:="60,60")
        ' Each test is scored again alone in a fresh run, and its report must match the combined
        ' run's exactly.
        For Each test As Integer In {1, 2}
            Dim alone As ExamRun = EngScoreTests.NewRun()
            alone.Typed("ETest-" & test, If(test = 1, first, second))
            alone.Start("1", test.ToString(), times:="60,60")
            Assert.Equal(alone.Report("ETest-" & test), both.Report("ETest-" & test))
        Next
        ' The combined run stores one TempScore row for each of the two tests.
        Assert.Equal(2, both.Db("SELECT * FROM TempScore").Count)
    End Sub
End Class
