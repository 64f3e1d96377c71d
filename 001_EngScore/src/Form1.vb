''' <summary>
''' Both click handlers fill a new score_new with set_data, clear the row filter on all five of its
''' table views, and bind each view to its grid, so every grid shows all rows. check_is_eng_word
''' reports whether a string holds any character other than a space, and Button2 calls it on a blank
''' string without using the result.
''' </summary>
Public Class Form1
    Dim s As score_new
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Dim s As New score_new
        s.set_data()
        ' Clearing the filters first means each grid starts unfiltered, whatever filter set_data
        ' may have left on a view.
        s.dtAnswer.DefaultView.RowFilter = ""
        s.dtAnswerWords.DefaultView.RowFilter = ""
        s.dtStudent.DefaultView.RowFilter = ""
        s.dtStudentWords.DefaultView.RowFilter = ""
        s.dtCompare.DefaultView.RowFilter = ""


        gvAnswer.DataSource = s.dtAnswer.DefaultView
        gvAnswerWord.DataSource = s.dtAnswerWords.DefaultView

        s.dtStudent.DefaultView.RowFilter = ""

        gvStudent.DataSource = s.dtStudent.DefaultView
        gvStudentWord.DataSource = s.dtStudentWords.DefaultView
        gvCompare.DataSource = s.dtCompare.DefaultView
    End Sub
    ''' <summary>
    ''' Returns True at the first character whose code is not 32, so "" or "   " give False, while "
    ''' a" or a lone tab give True.
    ''' </summary>
    Function check_is_eng_word(ByVal str As String)
        Dim char_ary() As Char = str.ToCharArray
        For i As Integer = 0 To str.Length - 1 Step 1
            Dim cword As Integer = Convert.ToInt32(char_ary(i))

            If cword <> 32 Then
                Return True

            End If
        Next
        Return False
    End Function
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        ' Five spaces are all code 32, so the loop finds no other character and this gives False.
        Dim s As Boolean = check_is_eng_word("     ")
    End Sub

    Private Sub ScoreToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ScoreToolStripMenuItem.Click
        Dim s As New score_new
        s.set_data()
        s.dtAnswer.DefaultView.RowFilter = ""
        s.dtAnswerWords.DefaultView.RowFilter = ""
        s.dtStudent.DefaultView.RowFilter = ""
        s.dtStudentWords.DefaultView.RowFilter = ""
        s.dtCompare.DefaultView.RowFilter = ""


        gvAnswer.DataSource = s.dtAnswer.DefaultView
        gvAnswerWord.DataSource = s.dtAnswerWords.DefaultView

        s.dtStudent.DefaultView.RowFilter = ""

        gvStudent.DataSource = s.dtStudent.DefaultView
        gvStudentWord.DataSource = s.dtStudentWords.DefaultView
        gvCompare.DataSource = s.dtCompare.DefaultView
    End Sub
End Class
