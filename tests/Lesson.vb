Imports System.Reflection
Imports System.Threading
Imports STM
Imports STM.Objects
Imports Xunit

''' <summary>
''' A classroom of a teacher and two students, each with a Client, as the host sets them up, and
''' what a person does in their windows (each runs on its own thread).
''' </summary>
Friend NotInheritable Class Lesson
  Implements IDisposable

  Friend ReadOnly Room As New ClassRoom("Teacher", "Student1", "Student2")
  Friend ReadOnly Teacher As New StateManager(Room, "Teacher")
  Friend ReadOnly Tutor As Client
  Friend ReadOnly Students() As Client

  Friend Sub New()
    WindowThreads.Install()
    Tutor = New Client(Teacher, True, New Point(10, 10))
    Students = {New Client(New StateManager(Room, "Student1"), New Point(500, 10)),
                New Client(New StateManager(Room, "Student2"), New Point(500, 400))}
  End Sub

  ''' <summary>The host's poll command: "PollQuery/Target" on the teacher's own user.</summary>
  Friend Sub StartPoll()
    Dim bag As New PropertyBag
    bag.SetProperty(PN_POLLQUERY_TARGET, Room)
    Teacher.CommonOperations.SetState(Room, User(0), bag)
    WaitFor(Function() Tutor.TutorViewVisible AndAlso True.Equals(State(0, "PollQuery/StudentViewVisible")))
  End Sub

  ''' <summary>The teacher types a question and answers and sends them; with answers, waits for the students' windows.</summary>
  Friend Sub Send(ByVal question As String, ByVal ParamArray answers() As String)
    Dim tv As TutorForm = TutorView(Tutor)
    OnUi(tv, Sub()
               tv.txtQuestion.Text = question
               tv.txtAnswers.Text = String.Join(vbCrLf, answers)
               tv.cmdSend.PerformClick()
             End Sub)
    If Array.Exists(answers, Function(a) a.Trim().Length > 0) Then
      WaitFor(Function() True.Equals(State(1, "PollQuery/StudentViewVisible")) AndAlso True.Equals(State(2, "PollQuery/StudentViewVisible")))
    End If
  End Sub

  ''' <summary>The student chooses the answer at that place and presses Submit.</summary>
  Friend Sub Vote(ByVal student As Integer, ByVal answer As Integer)
    Dim pv As PollForm = PollView(Students(student))
    OnUi(pv, Sub()
               Answers(pv)(answer).Checked = True
               Submit(pv).PerformClick()
             End Sub)
  End Sub

  ''' <summary>The teacher clicks an answer's button and answers the confirmation.</summary>
  Friend Sub Mark(ByVal letter As String, ByVal confirm As DialogResult)
    Dim click As IAsyncResult = TutorView(Tutor).BeginInvoke(New Action(AddressOf AnswerButton(letter).PerformClick))
    WaitFor(Function() MessageBox() IsNot Nothing AndAlso MessageBox().Visible)
    Dim box As Form = MessageBox()
    box.Invoke(Sub() box.DialogResult = confirm)
    TutorView(Tutor).EndInvoke(click)
  End Sub

  Private Shared Function MessageBox() As Form
    SyncLock Application.OpenForms
      Return Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
    End SyncLock
  End Function

  Friend Function AnswerButton(ByVal tag As String) As Button
    Return TutorView(Tutor).AnswerPanel.Controls.OfType(Of Button)().First(Function(b) tag.Equals(b.Tag))
  End Function

  Friend Shared Function Answers(ByVal pv As PollForm) As RadioButton()
    Return pv.Controls.OfType(Of RadioButton)().ToArray()
  End Function

  Friend Shared Function Submit(ByVal pv As PollForm) As CmdButton.CmdButton
    Return pv.Controls.OfType(Of CmdButton.CmdButton)().Single()
  End Function

  Friend Function User(ByVal index As Integer) As IUser
    Return Room.GetUserInterface(index)
  End Function

  Friend Function State(ByVal index As Integer, ByVal name As String) As Object
    Return User(index).StateListInterface.GetProperty(name)
  End Function

  Friend Shared Function TutorView(ByVal c As Client) As TutorForm
    Return CType(View(c, "tutorView"), TutorForm)
  End Function

  Friend Shared Function PollView(ByVal c As Client) As PollForm
    Return CType(View(c, "pollView"), PollForm)
  End Function

  ''' <summary>The student's poll window has closed and its thread has ended.</summary>
  Friend Shared Function PollClosed(ByVal c As Client) As Boolean
    Return PollView(c) Is Nothing AndAlso GetType(Client).GetField("pollThread", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(c) Is Nothing
  End Function

  Private Shared Function View(ByVal c As Client, ByVal name As String) As Form
    Return CType(GetType(Client).GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(c), Form)
  End Function

  ''' <summary>Runs the action on the window's own thread and waits for it.</summary>
  Friend Shared Sub OnUi(ByVal f As Form, ByVal action As Action)
    f.Invoke(action)
  End Sub

  Friend Shared Sub WaitFor(ByVal condition As Func(Of Boolean))
    Dim until As Date = Date.Now.AddSeconds(15)
    Do Until condition() OrElse Date.Now > until
      Thread.Sleep(50)
    Loop
    Assert.True(condition(), "timed out")
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    For Each s As Client In Students
      s.Dispose()
    Next
    Tutor.Dispose()
  End Sub
End Class
