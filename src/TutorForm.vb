Partial Friend NotInheritable Class TutorForm
  Inherits System.Windows.Forms.Form

  Private Sub Answer_Click(ByVal sender As Object, ByVal e As EventArgs)
    ' Clicks are handled only while SubmitButton is enabled.
    If CType(SubmitButton, Control).Enabled Then
      Dim clicked As New Control
      clicked = CType(sender, Control)

      ' Untagged controls, "Abstain" and the answer that is already selected are ignored.
      ' Cancelling the confirmation leaves the current selection unchanged.
      If clicked.Tag IsNot Nothing AndAlso Not "Abstain".Equals(CStr(clicked.Tag)) AndAlso Not selectedTag.Equals(CStr(clicked.Tag)) AndAlso MessageBox.Show(New System.Text.StringBuilder().Append(TextHelper.GetText("", "")).Append(" "c).Append(CStr(clicked.Tag)).ToString(), Me.Text, MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1, messageOptions) <> DialogResult.Cancel Then
        HighlightPanel = New Panel()
        Dim ctrl As New Control

        ' Every answer button except Abstain is reset before one is marked as chosen.
        For Each ctrl In AnswerPanel.Controls
          If ctrl.GetType() Is AnswerButton.GetType() AndAlso Not "Abstain".Equals(ctrl.Tag) Then
            ctrl.BackColor = Color.Salmon
          End If
          ctrl.Refresh()
        Next

        If sender.GetType() Is AnswerButton.GetType() Then
          clicked.BackColor = Color.LightGreen
          selectedTag = CStr(clicked.Tag)
        Else
          ' A click from another control is matched to the answer button carrying the same Tag.
          For Each ctrl In AnswerPanel.Controls
            If ctrl.Tag IsNot Nothing AndAlso CStr(ctrl.Tag).Equals(CStr(clicked.Tag)) AndAlso ctrl.GetType() Is AnswerButton.GetType() Then
              ctrl.BackColor = Color.LightGreen
              ctrl.Refresh()
              selectedTag = CStr(clicked.Tag)
              Exit For
            End If
          Next
        End If

        Trace.WriteLine("" & selectedTag)
      End If
    End If
  End Sub

End Class
