' Tutor's poll window. Typed answer lines become a lettered list that Send passes up through
' ScoresAvailable; the tutor then marks one answer and Submit raises AnswerSelected, while End
' raises AlertScores and resets the window for a new question. Client calls the public setters
' from other threads, and each setter requeues itself with BeginInvoke onto the window's own
' thread. Vote counts arrive through SetTotals and are shown on the answer buttons.
Partial Friend NotInheritable Class TutorForm
  Inherits System.Windows.Forms.Form

  Private mLanguage As String = StringResolver.DecodeString(-916892352)
  Private mCaption As String = String.Empty
  Private mFormLocation As Point
  Private mLocalizer As New ResourceLocalizer
  Private selectedTag As String = String.Empty
  Private messageOptions As MessageBoxOptions
  Private HighlightPanel As Panel
  Private AnswerButton As Button

  Friend Event ScoresAvailable(ByVal list As SortedList)
  Friend Event AlertScores()
  Friend Event AnswerSelected(ByVal answer As String)
  Friend Event TutorVisible()

  Private Delegate Sub StatusHandler(ByVal value As String)
  Private Delegate Sub LocationHandler(ByVal newLocation As Point)
  Private Delegate Sub TotalsHandler(ByVal totals As SortedList)

  Public Sub New(ByVal language As String, ByVal startLocation As Point)
    InitializeComponent()
    ' A Nothing language keeps the default set by the field initializer.
    If language IsNot Nothing Then mLanguage = language
    mFormLocation = startLocation
  End Sub

  Private Sub TutorForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
    ' The localizer must be set up here, before RefreshTitle reads from it.
    mLocalizer.Initialize(mLanguage, Application.StartupPath)
    Location = mFormLocation
    RefreshTitle()
    RaiseEvent TutorVisible()
  End Sub

  Public Function GetCaption() As String
    Return mCaption
  End Function

  Public Sub SetCaption(ByVal caption As String)
    mCaption = caption
    SetStoredTitle(mLanguage)
  End Sub

  Public Sub SetStoredTitle(ByVal language As String)
    ' As PollForm's setters: BeginInvoke queues the call on the window's own thread.
    If Me.InvokeRequired Then
      Me.BeginInvoke(New StatusHandler(AddressOf SetStoredTitle), New Object() {language})
      Exit Sub
    End If
    mLocalizer.SetCulture(language)
    RefreshTitle()
  End Sub

  Private Sub RefreshTitle()
    Text = mLocalizer.GetResourceString(StringResolver.DecodeString(-916892051), StringResolver.DecodeString(-916892006))
    ' A caption, when present, is put in front of the localized title.
    If mCaption.Length > 0 Then Text = mCaption & StringResolver.DecodeString(-916892027) & Text
  End Sub

  Public Sub SetFormLocation(ByVal newLocation As Point)
    If Me.InvokeRequired Then
      Me.BeginInvoke(New LocationHandler(AddressOf SetFormLocation), New Object() {newLocation})
      Exit Sub
    End If
    Location = newLocation
  End Sub

  ''' <summary>
  ''' Shows each letter's count on its answer button (0 where the letter is absent), Abstain's on
  ''' its own, and the total.
  ''' </summary>
  Public Sub SetTotals(ByVal totals As SortedList)
    If Me.InvokeRequired Then
      ' A window that has closed takes no more totals.
      If IsHandleCreated Then Me.BeginInvoke(New TotalsHandler(AddressOf SetTotals), New Object() {totals})
      Exit Sub
    End If
    For Each ctrl As Control In AnswerPanel.Controls
      ' Example: totals A=2, Abstain=1 and buttons A, B and Abstain produce "A: 2", "B: 0" and
      ' "Abstain: 1"; a missing key reads as Nothing and shows 0.
      ctrl.Text = CStr(ctrl.Tag) & ": " & CStr(If(totals(ctrl.Tag), 0))
    Next
    lblTotal.Text = "Total: " & CStr(totals("PollQuery/Total"))
  End Sub

  ''' <summary>
  ''' Sends the question under the heading key that PollForm reads and each typed answer under its
  ''' letter. With no answer typed nothing is sent.
  ''' </summary>
  Private Sub cmdSend_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSend.Click
    Dim list As New SortedList
    For Each line As String In txtAnswers.Lines
      ' Blank lines are skipped and letters are given in order. Lines "Red", "", " Blue " become
      ' A=Red and B=Blue; lines past the tenth non-blank one are dropped.
      If line.Trim().Length > 0 AndAlso list.Count < Constants.ReservedKeys.Length Then
        list.Add(Constants.ReservedKeys(list.Count), line.Trim())
      End If
    Next
    If list.Count = 0 Then Exit Sub

    AnswerPanel.Controls.Clear()
    ' SortedList keys come out in letter order, so the buttons follow the letters and Abstain is
    ' added last.
    For Each letter As String In list.Keys
      AddAnswerButton(letter)
    Next
    AddAnswerButton("Abstain")
    ' The question is added after the buttons are built, so it never becomes an answer button.
    list.Add(StringResolver.DecodeString(-916892092), txtQuestion.Text)
    selectedTag = String.Empty
    ' Send stays off until End is clicked, allowing only one question at a time.
    cmdSend.Enabled = False
    SubmitButton.Enabled = True
    RaiseEvent ScoresAvailable(list)
  End Sub

  Private Sub AddAnswerButton(ByVal tag As String)
    AnswerButton = New Button
    AnswerButton.Tag = tag
    AnswerButton.Text = tag
    AnswerPanel.Controls.Add(AnswerButton)
    AddHandler AnswerButton.Click, AddressOf Answer_Click
  End Sub

  Private Sub SubmitButton_ButtonMouseClick(ByVal sender As Object) Handles SubmitButton.ButtonMouseClick
    ' Submit does nothing until an answer has been picked.
    If selectedTag.Length = 0 Then Exit Sub
    SubmitButton.Enabled = False
    RaiseEvent AnswerSelected(selectedTag)
  End Sub

  Private Sub cmdEnd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdEnd.Click
    RaiseEvent AlertScores()
    AnswerPanel.Controls.Clear()
    lblTotal.Text = String.Empty
    SubmitButton.Enabled = False
    cmdSend.Enabled = True
  End Sub

  Private Sub Answer_Click(ByVal sender As Object, ByVal e As EventArgs)
    If SubmitButton.Enabled Then
      Dim clicked As Control = CType(sender, Control)

      ' Abstain, the answer already picked, or a cancelled confirmation leave the choice as it
      ' was.
      If clicked.Tag IsNot Nothing AndAlso Not "Abstain".Equals(CStr(clicked.Tag)) AndAlso Not selectedTag.Equals(CStr(clicked.Tag)) AndAlso MessageBox.Show(mLocalizer.GetResourceString("", "") & " " & CStr(clicked.Tag), Me.Text, MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1, messageOptions) <> DialogResult.Cancel Then
        HighlightPanel = New Panel()
        Dim ctrl As Control

        For Each ctrl In AnswerPanel.Controls
          ' Every answer button except Abstain turns salmon, and only the picked one is then
          ' turned green.
          If ctrl.GetType() Is AnswerButton.GetType() AndAlso Not "Abstain".Equals(ctrl.Tag) Then
            ctrl.BackColor = Color.Salmon
          End If
          ctrl.Refresh()
        Next

        If sender.GetType() Is AnswerButton.GetType() Then
          clicked.BackColor = Color.LightGreen
          selectedTag = CStr(clicked.Tag)
        Else
          For Each ctrl In AnswerPanel.Controls
            If ctrl.Tag IsNot Nothing AndAlso CStr(ctrl.Tag).Equals(CStr(clicked.Tag)) AndAlso ctrl.GetType() Is AnswerButton.GetType() Then
              ctrl.BackColor = Color.LightGreen
              ctrl.Refresh()
              selectedTag = CStr(clicked.Tag)
              Exit For
            End If
          Next
        End If

        Trace.WriteLine(selectedTag)
      End If
    End If
  End Sub

End Class
