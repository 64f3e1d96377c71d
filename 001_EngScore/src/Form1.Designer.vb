<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.gvAnswer = New System.Windows.Forms.DataGridView()
        Me.gvAnswerWord = New System.Windows.Forms.DataGridView()
        Me.gvStudentWord = New System.Windows.Forms.DataGridView()
        Me.gvStudent = New System.Windows.Forms.DataGridView()
        Me.gvCompare = New System.Windows.Forms.DataGridView()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer3 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer4 = New System.Windows.Forms.SplitContainer()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ScoreToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.gvAnswer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvAnswerWord, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvStudentWord, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvStudent, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gvCompare, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        CType(Me.SplitContainer3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer3.Panel1.SuspendLayout()
        Me.SplitContainer3.Panel2.SuspendLayout()
        Me.SplitContainer3.SuspendLayout()
        CType(Me.SplitContainer4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer4.Panel1.SuspendLayout()
        Me.SplitContainer4.Panel2.SuspendLayout()
        Me.SplitContainer4.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(104, 65)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(228, 36)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Score"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'gvAnswer
        '
        Me.gvAnswer.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gvAnswer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gvAnswer.Location = New System.Drawing.Point(0, 0)
        Me.gvAnswer.Name = "gvAnswer"
        Me.gvAnswer.RowTemplate.Height = 24
        Me.gvAnswer.Size = New System.Drawing.Size(664, 256)
        Me.gvAnswer.TabIndex = 3
        Me.gvAnswer.Tag = "gvAnswer"
        '
        'gvAnswerWord
        '
        Me.gvAnswerWord.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gvAnswerWord.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gvAnswerWord.Location = New System.Drawing.Point(0, 0)
        Me.gvAnswerWord.Name = "gvAnswerWord"
        Me.gvAnswerWord.RowTemplate.Height = 24
        Me.gvAnswerWord.Size = New System.Drawing.Size(665, 113)
        Me.gvAnswerWord.TabIndex = 4
        Me.gvAnswerWord.Tag = "gvAnswerWord"
        '
        'gvStudentWord
        '
        Me.gvStudentWord.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gvStudentWord.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gvStudentWord.Location = New System.Drawing.Point(0, 0)
        Me.gvStudentWord.Name = "gvStudentWord"
        Me.gvStudentWord.RowTemplate.Height = 24
        Me.gvStudentWord.Size = New System.Drawing.Size(515, 113)
        Me.gvStudentWord.TabIndex = 7
        Me.gvStudentWord.Tag = "gvStudentWord"
        '
        'gvStudent
        '
        Me.gvStudent.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gvStudent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gvStudent.Location = New System.Drawing.Point(0, 0)
        Me.gvStudent.Name = "gvStudent"
        Me.gvStudent.RowTemplate.Height = 24
        Me.gvStudent.Size = New System.Drawing.Size(516, 256)
        Me.gvStudent.TabIndex = 6
        Me.gvStudent.Tag = "gvStudent"
        '
        'gvCompare
        '
        Me.gvCompare.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gvCompare.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gvCompare.Location = New System.Drawing.Point(0, 0)
        Me.gvCompare.Name = "gvCompare"
        Me.gvCompare.RowTemplate.Height = 24
        Me.gvCompare.Size = New System.Drawing.Size(1184, 135)
        Me.gvCompare.TabIndex = 8
        Me.gvCompare.Tag = "gvCompare"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(386, 52)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 23)
        Me.Button2.TabIndex = 9
        Me.Button2.Text = "Button2"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.gvAnswer)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.gvStudent)
        Me.SplitContainer1.Size = New System.Drawing.Size(1184, 256)
        Me.SplitContainer1.SplitterDistance = 664
        Me.SplitContainer1.TabIndex = 10
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.gvAnswerWord)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.gvStudentWord)
        Me.SplitContainer2.Size = New System.Drawing.Size(1184, 113)
        Me.SplitContainer2.SplitterDistance = 665
        Me.SplitContainer2.TabIndex = 11
        '
        'SplitContainer3
        '
        Me.SplitContainer3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer3.Location = New System.Drawing.Point(0, 24)
        Me.SplitContainer3.Name = "SplitContainer3"
        Me.SplitContainer3.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer3.Panel1
        '
        Me.SplitContainer3.Panel1.Controls.Add(Me.SplitContainer1)
        '
        'SplitContainer3.Panel2
        '
        Me.SplitContainer3.Panel2.Controls.Add(Me.SplitContainer4)
        Me.SplitContainer3.Size = New System.Drawing.Size(1184, 512)
        Me.SplitContainer3.SplitterDistance = 256
        Me.SplitContainer3.TabIndex = 12
        '
        'SplitContainer4
        '
        Me.SplitContainer4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer4.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer4.Name = "SplitContainer4"
        Me.SplitContainer4.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer4.Panel1
        '
        Me.SplitContainer4.Panel1.Controls.Add(Me.SplitContainer2)
        '
        'SplitContainer4.Panel2
        '
        Me.SplitContainer4.Panel2.Controls.Add(Me.gvCompare)
        Me.SplitContainer4.Size = New System.Drawing.Size(1184, 252)
        Me.SplitContainer4.SplitterDistance = 113
        Me.SplitContainer4.TabIndex = 0
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ScoreToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1184, 24)
        Me.MenuStrip1.TabIndex = 13
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ScoreToolStripMenuItem
        '
        Me.ScoreToolStripMenuItem.Name = "ScoreToolStripMenuItem"
        Me.ScoreToolStripMenuItem.Size = New System.Drawing.Size(52, 20)
        Me.ScoreToolStripMenuItem.Text = "Score"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1184, 536)
        Me.Controls.Add(Me.SplitContainer3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Form1"
        Me.Text = "Form1"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.gvAnswer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvAnswerWord, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvStudentWord, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvStudent, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gvCompare, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        Me.SplitContainer3.Panel1.ResumeLayout(False)
        Me.SplitContainer3.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer3.ResumeLayout(False)
        Me.SplitContainer4.Panel1.ResumeLayout(False)
        Me.SplitContainer4.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer4.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents gvAnswer As System.Windows.Forms.DataGridView
    Friend WithEvents gvAnswerWord As System.Windows.Forms.DataGridView
    Friend WithEvents gvStudentWord As System.Windows.Forms.DataGridView
    Friend WithEvents gvStudent As System.Windows.Forms.DataGridView
    Friend WithEvents gvCompare As System.Windows.Forms.DataGridView
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitContainer3 As System.Windows.Forms.SplitContainer
    Friend WithEvents SplitContainer4 As System.Windows.Forms.SplitContainer
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ScoreToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
