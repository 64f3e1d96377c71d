Public Class NumScoreTests
    Const Paper As String = "G1|123|456|789|1011" & vbLf & "G2|22|33|44" & vbLf & ".pa" & vbLf & "G3|555|666" & vbLf & "G4|7|8|9" & vbLf

    Private Shared Function NewRun() As ExamRun
        Return New ExamRun(GetType(NumScore.Crypt).Assembly, Paper)
    End Function

    <Fact>
    Public Sub ScoresOneTestAndStoresItAsPractice()
        Dim run As ExamRun = NewRun()
        run.Typed("NTest-1", "123" & vbLf & "457" & vbLf & "789" & vbLf & "1011" & vbLf & "22" & vbLf & "3" & vbLf)
        run.Start("1", "1")

        Dim report As String = run.Report("NTest-1")
        ' 22 strokes (each entry's length plus one), 2 wrong entries, 22 - 2 * 5 = 12 net in 2 minutes.
        Assert.Contains("總擊鍵數 （Ｂ）：            22", report)
        Assert.Contains("錯誤筆數 （Ｃ）：             2", report)
        Assert.Contains("淨擊鍵數 （Ｄ）：            12", report)
        Assert.Contains("每分鐘總擊鍵數（Ｅ）：       11", report)
        Assert.Contains("擊鍵錯誤率（Ｆ）：           18 %", report)
        Assert.Contains("每分鐘淨擊鍵數（Ｇ）：        6", report)
        Assert.Contains("     1       2                     457                  456      F", report)
        Assert.Contains("     2       2                       3                   33      F", report)
        Assert.Equal(2, report.Split(New String() {"      F"}, StringSplitOptions.None).Length - 1)
        Assert.Equal({"S001|Amy|05|文章練習（單）|P001|NUM|18|6"}, run.Db("SELECT ID,StuName,ClassNum,Topic,Tno,Keyin,ErrPercen,Average FROM TempScore"))
    End Sub
End Class
