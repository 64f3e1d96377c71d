''' <summary>
''' Scores English typing against a twelve-line paper whose eighth line is the page break ".pa",
''' checking the text of the .scr report. NewRun builds an ExamRun with the EngScore program and
''' that paper. Typing builds a typing file from paper line numbers and free text. Score writes that
''' file as ETest-1, runs test 1 in window mode 1 with 600-second times, which the report shows as
''' UseTime:10Min0Sec, and reads the report back.
''' </summary>
Public Class EngScoreTests
    Shared ReadOnly Lines() As String = {
        "     The morning sun rose slowly over the quiet village, and the birds",
        "began to sing in the tall trees beside the river. Farmers walked out",
        "to their fields with tools on their shoulders, talking about the rain",
        "that had fallen during the night. Children ran along the dusty road.",
        "     In the town square the market was already busy with traders who",
        "had come from far away to sell cloth, spices, fruit and fresh bread.",
        "Old men sat on the benches under the clock tower and watched people.",
        ".pa",
        "     A letter arrived at the office on Monday morning from a customer",
        "who wanted to know more about the new products that we had shown at",
        "the spring fair. She asked for a price list and a few samples to be",
        "sent to her shop before the end of the month, if that is possible."}

    Friend Shared Function NewRun() As ExamRun
        ' The paper ends with a newline, like each typing file, and ExamRun turns vbLf into vbCrLf
        ' before encrypting it.
        Return New ExamRun(GetType(EngScore.Crypt).Assembly, String.Join(vbLf, Lines) & vbLf)
    End Function

    ''' <summary>Paper lines by number (1 to 7, then 9 on), and any other text as it is.</summary>
    Friend Shared Function Typing(ByVal ParamArray typed() As Object) As String
        ' Integers are 1-based paper line numbers, so 8 would give ".pa"; the trailing vbLf ends
        ' the last typed line too.
        Return String.Join(vbLf, typed.Select(Function(t) If(TypeOf t Is Integer, Lines(CInt(t) - 1), CStr(t)))) & vbLf
    End Function

    Private Shared Function Score(ByVal typed As String) As String
        Dim run As ExamRun = NewRun()
        run.Typed("ETest-1", typed)
        run.Start("1", "1", times:="600,600")
        Return run.Report("ETest-1")
    End Function

    <Fact>
    Public Sub ScoresATypedTextWithMistakes()
        Dim run As ExamRun = NewRun()
        run.Typed("ETest-1", Typing(1, Lines(1).Replace("tall", "tull"), Lines(2).Replace("with tools", "with big tools"), Lines(3).Replace("the dusty", "the"), 5, "had come from far away to sell cloth,"))
        run.Start("1", "1", times:="600,600")
        Dim report As String = run.Report("ETest-1")

        ' The mark under "A" or "B" sits in the column where the changed word starts, counting the
        ' "2  " prefix: "-" under "tull", "*" under the inserted "big", "-" under "road." where
        ' "dusty" is gone.
        Assert.Contains("A                       -" & vbLf & "B" & vbLf & "2  began to sing in the tull trees", report)
        Assert.Contains("Linestroke:69    Allstroke:135   Lineerror:1   Allerror:1", report)
        Assert.Contains("B                       *" & vbLf & "3  to their fields with big tools", report)
        Assert.Contains("Linestroke:70    Allstroke:205   Lineerror:1   Allerror:2", report)
        Assert.Contains("A                                                           -" & vbLf & "B" & vbLf & "4  that had fallen during the night. Children ran along the road." & vbLf & "Linestroke:69    Allstroke:274   Lineerror:1   Allerror:3", report)
        ' The last line stops at "cloth,": its 37 strokes count and the words not reached do not.
        Assert.Contains("Linestroke:37    Allstroke:375   Lineerror:0   Allerror:3", report)
        ' (375 - 3 * 5) / 5 / 600 s * 60 = 7.2
        Assert.EndsWith("Score:     8 Word/Min.    Allerror:3    Allstroke:375    UseTime:10Min0Sec", report)
    End Sub

    ''' <summary>Paper lines 1 to 7 with one of them changed, then a last line stopped early.</summary>
    <Theory>
    <InlineData(2, "the tall", "the tull", 1, "")>
    <InlineData(3, "with tools", "with big tools", 1, "")>
    <InlineData(4, "the dusty", "the", 1, "")>
    <InlineData(6, "far away", "far a way", 1, "")>
    <InlineData(7, "clock tower", "clocktower", 1, "")>
    <InlineData(2, " Farmers walked out", "", 4, "* Line length < 61")>
    <InlineData(3, "the rain", "the rain and the wind", 4, "* Line length > 76")>
    Public Sub CountsWordAndLengthErrorsOfALine(ByVal line As Integer, ByVal paper As String, ByVal typed As String, ByVal errors As Integer, ByVal note As String)
        Dim text As New List(Of Object) From {1, 2, 3, 4, 5, 6, 7, "     A letter arrived"}
        text(line - 1) = Lines(line - 1).Replace(paper, typed)
        Dim report As String = Score(Typing(text.ToArray()))
        ' TrimEnd drops the spaces an empty note would leave, since Report trims each line, and
        ' vbLf requires the line to end there.
        Assert.Contains(("   Lineerror:" & errors & "   Allerror:" & errors & "   " & note).TrimEnd() & vbLf, report)
        Assert.Contains("Allerror:" & errors & "    Allstroke:", report)
    End Sub

    <Fact>
    Public Sub CountsAnOverlongWrongLastWordAsTheLinesLastWord()
        ' "arrivedxyz" (10) is longer than "customer" (8): 24 - 10 + 8 + 1 = 23 strokes, less the indent.
        Assert.Contains("Linestroke:18    Allstroke:494", Score(Typing(1, 2, 3, 4, 5, 6, 7, "     A letter arrivedxyz")))
    End Sub

    <Theory>
    <InlineData("1,2,4,5,6,7", 12, "Lineerror:12   Allerror:12  - Loss Line")>
    <InlineData("1,2,3,          ,4,5,6,7", 1, "Lineerror:1   Allerror:1")>
    <InlineData("1,2,3,4,5,6,6,7", 1, "Linestroke:0     Allstroke:407   Lineerror:1   Allerror:1")>
    Public Sub CountsSkippedBlankAndRepeatedLines(ByVal lineList As String, ByVal errors As Integer, ByVal shown As String)
        ' CObj gives both branches of If the type Object; blank entries stay text and are typed as
        ' they are.
        Dim text As List(Of Object) = lineList.Split(","c).Select(Function(l) If(l.Trim = "", CObj(l), CObj(CInt(l)))).ToList()
        text.Add("     A letter arrived")
        Dim report As String = Score(Typing(text.ToArray()))
        Assert.Contains(shown, report)
        Assert.Contains("Allerror:" & errors & "    Allstroke:", report)
    End Sub
End Class
