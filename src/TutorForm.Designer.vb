<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TutorForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblQuestion As System.Windows.Forms.Label
    Friend WithEvents txtQuestion As System.Windows.Forms.TextBox
    Friend WithEvents lblAnswers As System.Windows.Forms.Label
    Friend WithEvents txtAnswers As System.Windows.Forms.TextBox
    Friend WithEvents cmdSend As System.Windows.Forms.Button
    Friend WithEvents cmdEnd As System.Windows.Forms.Button
    Friend WithEvents AnswerPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents SubmitButton As CmdButton.CmdButton
    Friend WithEvents lblTotal As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblQuestion = New System.Windows.Forms.Label
        Me.txtQuestion = New System.Windows.Forms.TextBox
        Me.lblAnswers = New System.Windows.Forms.Label
        Me.txtAnswers = New System.Windows.Forms.TextBox
        Me.cmdSend = New System.Windows.Forms.Button
        Me.cmdEnd = New System.Windows.Forms.Button
        Me.AnswerPanel = New System.Windows.Forms.FlowLayoutPanel
        Me.SubmitButton = New CmdButton.CmdButton
        Me.lblTotal = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblQuestion
        '
        Me.lblQuestion.Location = New System.Drawing.Point(12, 12)
        Me.lblQuestion.Name = "lblQuestion"
        Me.lblQuestion.Size = New System.Drawing.Size(396, 16)
        Me.lblQuestion.Text = "Question"
        '
        'txtQuestion
        '
        Me.txtQuestion.Location = New System.Drawing.Point(12, 30)
        Me.txtQuestion.Name = "txtQuestion"
        Me.txtQuestion.Size = New System.Drawing.Size(396, 20)
        Me.txtQuestion.TabIndex = 0
        '
        'lblAnswers
        '
        Me.lblAnswers.Location = New System.Drawing.Point(12, 58)
        Me.lblAnswers.Name = "lblAnswers"
        Me.lblAnswers.Size = New System.Drawing.Size(396, 16)
        Me.lblAnswers.Text = "Answers, one a line"
        '
        'txtAnswers
        '
        Me.txtAnswers.AcceptsReturn = True
        Me.txtAnswers.Location = New System.Drawing.Point(12, 76)
        Me.txtAnswers.Multiline = True
        Me.txtAnswers.Name = "txtAnswers"
        Me.txtAnswers.Size = New System.Drawing.Size(396, 120)
        Me.txtAnswers.TabIndex = 1
        '
        'cmdSend
        '
        Me.cmdSend.Location = New System.Drawing.Point(12, 204)
        Me.cmdSend.Name = "cmdSend"
        Me.cmdSend.Size = New System.Drawing.Size(90, 24)
        Me.cmdSend.TabIndex = 2
        Me.cmdSend.Text = "Send"
        '
        'cmdEnd
        '
        Me.cmdEnd.Location = New System.Drawing.Point(110, 204)
        Me.cmdEnd.Name = "cmdEnd"
        Me.cmdEnd.Size = New System.Drawing.Size(90, 24)
        Me.cmdEnd.TabIndex = 3
        Me.cmdEnd.Text = "End poll"
        '
        'AnswerPanel
        '
        Me.AnswerPanel.Location = New System.Drawing.Point(12, 236)
        Me.AnswerPanel.Name = "AnswerPanel"
        Me.AnswerPanel.Size = New System.Drawing.Size(396, 96)
        '
        'SubmitButton
        '
        Me.SubmitButton.ButtonText = "Reveal answer"
        Me.SubmitButton.Enabled = False
        Me.SubmitButton.Location = New System.Drawing.Point(12, 340)
        Me.SubmitButton.Name = "SubmitButton"
        Me.SubmitButton.Size = New System.Drawing.Size(120, 24)
        Me.SubmitButton.TabIndex = 4
        '
        'lblTotal
        '
        Me.lblTotal.Location = New System.Drawing.Point(150, 344)
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Size = New System.Drawing.Size(258, 16)
        '
        'TutorForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(420, 376)
        Me.Controls.Add(Me.lblQuestion)
        Me.Controls.Add(Me.txtQuestion)
        Me.Controls.Add(Me.lblAnswers)
        Me.Controls.Add(Me.txtAnswers)
        Me.Controls.Add(Me.cmdSend)
        Me.Controls.Add(Me.cmdEnd)
        Me.Controls.Add(Me.AnswerPanel)
        Me.Controls.Add(Me.SubmitButton)
        Me.Controls.Add(Me.lblTotal)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmPollQueryTutor"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmPollQueryTutor"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
