Imports STM
Imports Xunit

''' <summary>A poll from its start to its close.</summary>
Public Class PollTests

  <Fact>
  Public Sub StartingAPollOpensTheTeachersWindowOnAClearedClass()
    Using lesson As New Lesson
      Dim leftover As New PropertyBag
      leftover.SetProperty("PollQuery/Yes", New SortedList)
      ' This is a state left on the teacher's user by an earlier poll; starting a poll must remove
      ' it, as the last assertion checks.
      lesson.Teacher.CommonOperations.SetState(lesson.Room, lesson.User(0), leftover)

      lesson.StartPoll()

      ' StartPoll has already waited for the window and the visible state, so both are checked
      ' directly.
      Assert.True(Lesson.TutorView(lesson.Tutor).Visible)
      Assert.Equal(True, lesson.State(0, "PollQuery/StudentViewVisible"))
      Assert.Null(lesson.State(0, "PollQuery/Yes"))
    End Using
  End Sub

  <Fact>
  Public Sub SendingPublishesTheQuestionAndSetsEveryStudentToAbstain()
    Using lesson As New Lesson
      lesson.StartPoll()
      lesson.Send("Capital of France?", "Berlin", "Paris")

      ' The question and its answers go out as one SortedList on the teacher's user: the question
      ' under the key StringResolver gives for that id, and each answer under its letter in the
      ' order typed.
      Dim sent As SortedList = CType(lesson.State(0, "PollQuery/Yes"), SortedList)
      Assert.Equal("Capital of France?", sent(StringResolver.DecodeString(-916892092)))
      Assert.Equal("Berlin", sent("A"))
      Assert.Equal("Paris", sent("B"))
      ' Each student's vote state is kept on that student's own user (user 1 for Student1) and
      ' reads Abstain until the student votes.
      Assert.Equal("Abstain", lesson.State(1, "PollQuery/Vote/Student1"))
      Assert.Equal("Abstain", lesson.State(2, "PollQuery/Vote/Student2"))
    End Using
  End Sub

  <Fact>
  Public Sub WithNoAnswerTypedNothingIsSent()
    Using lesson As New Lesson
      lesson.StartPoll()
      ' Both answers are blank after trimming, so Send does not wait for any window: nothing is
      ' published, Send stays enabled and no poll window opens.
      lesson.Send("Capital of France?", " ", "")

      Assert.Null(lesson.State(0, "PollQuery/Yes"))
      Assert.True(Lesson.TutorView(lesson.Tutor).cmdSend.Enabled)
      Assert.Null(Lesson.PollView(lesson.Students(0)))
    End Using
  End Sub

  <Fact>
  Public Sub EachStudentSeesTheQuestionWithItsAnswersInLetterOrder()
    Using lesson As New Lesson
      lesson.StartPoll()
      lesson.Send("Capital of France?", "Berlin", "Paris", "Rome")

      Dim pv As PollForm = Lesson.PollView(lesson.Students(0))
      Assert.Equal("Capital of France?", pv.lblHead1.Text)
      ' The radio buttons carry their letters as tags, in order; their text only has to end with
      ' the answer, so a prefix is allowed.
      Assert.Equal({"A", "B", "C"}, Lesson.Answers(pv).Select(Function(r) CStr(r.Tag)))
      Assert.EndsWith("Berlin", Lesson.Answers(pv)(0).Text)
      ' Submit stays disabled until an answer is chosen.
      Assert.False(Lesson.Submit(pv).Enabled)
      Dim apartment As System.Threading.ApartmentState
      ' The apartment is read on the poll window's own thread through Invoke, which waits, so the
      ' value is set before the assertion runs.
      Lesson.OnUi(pv, Sub() apartment = System.Threading.Thread.CurrentThread.GetApartmentState())
      Assert.Equal(System.Threading.ApartmentState.STA, apartment)
    End Using
  End Sub

  <Fact>
  Public Sub AVoteForTheFirstAnswerIsRecordedAsAAndLocksTheWindow()
    Using lesson As New Lesson
      lesson.StartPoll()
      lesson.Send("Capital of France?", "Berlin", "Paris")
      lesson.Vote(0, 0)

      ' Vote goes through Invoke and waits, so the vote state and the disabled controls are
      ' checked without WaitFor.
      Assert.Equal("A", lesson.State(1, "PollQuery/Vote/Student1"))
      Dim pv As PollForm = Lesson.PollView(lesson.Students(0))
      Assert.All(Lesson.Answers(pv), Sub(r) Assert.False(r.Enabled))
      Assert.False(Lesson.Submit(pv).Enabled)
    End Using
  End Sub

  <Fact>
  Public Sub TheTeacherSeesEachLettersCountAndAbstain()
    Using lesson As New Lesson
      lesson.StartPoll()
      lesson.Send("Capital of France?", "Berlin", "Paris")
      lesson.Vote(0, 0)

      Lesson.WaitFor(Function() lesson.AnswerButton("A").Text = "A: 1")
      ' Student2 has not voted and still stands as Abstain, so Abstain counts one.
      Lesson.WaitFor(Function() lesson.AnswerButton("Abstain").Text = "Abstain: 1")
      Assert.Equal("B: 0", lesson.AnswerButton("B").Text)
      ' Only the prefix of the total's label is checked.
      Assert.StartsWith("Total: ", Lesson.TutorView(lesson.Tutor).lblTotal.Text)
    End Using
  End Sub

  <Fact>
  Public Sub TheTeachersOwnVoteIsNotCounted()
    Using lesson As New Lesson
      lesson.StartPoll()
      lesson.Send("Capital of France?", "Berlin", "Paris")
      Dim own As New PropertyBag
      own.SetProperty("PollQuery/Vote/Teacher", "B")
      ' The teacher's own user gets a vote for B; together with Student2's vote for B, the count
      ' must still be one.
      lesson.Teacher.CommonOperations.SetState(lesson.Room, lesson.User(0), own)
      lesson.Vote(1, 1)

      Lesson.WaitFor(Function() lesson.AnswerButton("B").Text = "B: 1")
      ' This empty call on the teacher's window thread lets work already queued there finish, so a
      ' late count of the teacher's vote would show before B is read again.
      Lesson.OnUi(Lesson.TutorView(lesson.Tutor), Sub() Return)
      Assert.Equal("B: 1", lesson.AnswerButton("B").Text)
    End Using
  End Sub

  <Fact>
  Public Sub TheRevealedAnswerIsColouredOnEachStudentsWindow()
    Using lesson As New Lesson
      lesson.StartPoll()
      lesson.Send("Capital of France?", "Berlin", "Paris")
      ' Mark answers the confirmation with OK, so B becomes the answer to reveal, and the
      ' teacher's Submit sends it.
      lesson.Mark("B", DialogResult.OK)
      Dim tv As TutorForm = Lesson.TutorView(lesson.Tutor)
      Lesson.OnUi(tv, AddressOf tv.SubmitButton.PerformClick)

      Dim pv As PollForm = Lesson.PollView(lesson.Students(1))
      ' Students(1) is Student2; only the marked second answer turns light green, and afterwards
      ' neither its answers nor the teacher's Submit can be used.
      Lesson.WaitFor(Function() Lesson.Answers(pv)(1).BackColor = Color.LightGreen)
      Assert.NotEqual(Color.LightGreen, Lesson.Answers(pv)(0).BackColor)
      Assert.All(Lesson.Answers(pv), Sub(r) Assert.False(r.Enabled))
      Assert.False(tv.SubmitButton.Enabled)
    End Using
  End Sub

  <Fact>
  Public Sub OnlyAConfirmedAnswerOtherThanAbstainCanBeRevealed()
    Using lesson As New Lesson
      lesson.StartPoll()
      lesson.Send("Capital of France?", "Berlin", "Paris")
      Dim tv As TutorForm = Lesson.TutorView(lesson.Tutor)
      ' This click runs through Invoke, which waits, so clicking Abstain must open no confirmation
      ' box; Submit then reveals nothing and stays enabled.
      Lesson.OnUi(tv, AddressOf lesson.AnswerButton("Abstain").PerformClick)
      Lesson.OnUi(tv, AddressOf tv.SubmitButton.PerformClick)
      Assert.True(tv.SubmitButton.Enabled)

      lesson.Mark("A", DialogResult.OK)
      ' A cancelled mark of B leaves A as the answer to reveal, so only A turns green below.
      lesson.Mark("B", DialogResult.Cancel)
      Lesson.OnUi(tv, AddressOf tv.SubmitButton.PerformClick)

      Dim pv As PollForm = Lesson.PollView(lesson.Students(0))
      Lesson.WaitFor(Function() Lesson.Answers(pv)(0).BackColor = Color.LightGreen)
      Assert.NotEqual(Color.LightGreen, Lesson.Answers(pv)(1).BackColor)
    End Using
  End Sub

  <Fact>
  Public Sub EndingThePollClosesTheStudentsWindowsAndAllowsANewQuestion()
    Using lesson As New Lesson
      lesson.StartPoll()
      lesson.Send("Capital of France?", "Berlin", "Paris")
      Dim tv As TutorForm = Lesson.TutorView(lesson.Tutor)
      ' Ending the poll must close each student's window, end its thread and clear the published
      ' question.
      Lesson.OnUi(tv, AddressOf tv.cmdEnd.PerformClick)

      Lesson.WaitFor(Function() Lesson.PollClosed(lesson.Students(0)) AndAlso Lesson.PollClosed(lesson.Students(1)))
      Assert.Null(lesson.State(0, "PollQuery/Yes"))
      ' Send waits again for both students' windows, so the new question is read at once.
      lesson.Send("Capital of Italy?", "Rome", "Milan")
      Assert.Equal("Capital of Italy?", Lesson.PollView(lesson.Students(0)).lblHead1.Text)
    End Using
  End Sub

  <Fact>
  Public Sub ClosingTheTeachersWindowEndsThePoll()
    Using lesson As New Lesson
      lesson.StartPoll()
      lesson.Send("Capital of France?", "Berlin", "Paris")
      Dim tv As TutorForm = Lesson.TutorView(lesson.Tutor)
      ' Closing the teacher's window has the same effect as ending the poll, and the Client then
      ' reports that window hidden.
      Lesson.OnUi(tv, AddressOf tv.Close)

      Lesson.WaitFor(Function() Lesson.PollClosed(lesson.Students(0)) AndAlso Lesson.PollClosed(lesson.Students(1)))
      Assert.False(lesson.Tutor.TutorViewVisible)
      Assert.Null(lesson.State(0, "PollQuery/Yes"))
    End Using
  End Sub

  <Fact>
  Public Sub TheNextTeachersWindowOpensWhereTheLastWasClosed()
    Using lesson As New Lesson
      lesson.StartPoll()
      Dim tv As TutorForm = Lesson.TutorView(lesson.Tutor)
      Lesson.OnUi(tv, Sub() tv.Location = New Point(300, 200))
      ' The move is made on the window's own thread; after the close, the test waits until the
      ' Client no longer holds a teacher's window.
      Lesson.WaitFor(Function() tv.Location = New Point(300, 200))
      Lesson.OnUi(tv, AddressOf tv.Close)
      Lesson.WaitFor(Function() Lesson.TutorView(lesson.Tutor) Is Nothing)

      lesson.StartPoll()
      ' The same Client opens the next teacher's window at the place the last one was closed.
      Assert.Equal(New Point(300, 200), Lesson.TutorView(lesson.Tutor).Location)
    End Using
  End Sub

  <Fact>
  Public Sub RemovingTheTargetClosesTheTeachersWindow()
    Using lesson As New Lesson
      lesson.StartPoll()
      Dim bag As New PropertyBag
      bag.SetProperty(PN_POLLQUERY_TARGET, Nothing)
      ' A removal stores nothing, and it is raised only because StartPoll stored the target
      ' before, since Change raises no removal for a state that was not there.
      lesson.Teacher.CommonOperations.RemoveState(lesson.Room, lesson.User(0), bag)

      Lesson.WaitFor(Function() Not lesson.Tutor.TutorViewVisible)
    End Using
  End Sub
End Class
