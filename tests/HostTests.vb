Imports System.Reflection
Imports Xunit

''' <summary>What the host calls on a Client while a poll runs.</summary>
Public Class HostTests

  ''' <summary>
  ''' Students(0) is the Client of user 1 (Student1), so the user indexes passed to State run one
  ''' ahead of the Students indexes; user 0 is the teacher.
  ''' </summary>
  <Fact>
  Public Sub SettingTheCultureRetitlesEachOpenWindowInThatCulture()
    Using lesson As New Lesson
      lesson.StartPoll()
      lesson.Send("Capital of France?", "Berlin", "Paris")
      lesson.Students(0).Culture = "de-DE"
      lesson.Tutor.Culture = "fr-FR"

      ' This state is checked at once, but the windows are polled through WaitFor, because each
      ' window applies the change on its own thread.
      Assert.Equal("fr-FR", lesson.State(0, "PollQuery/Language"))
      Lesson.WaitFor(Function() Localized(Lesson.TutorView(lesson.Tutor)) = "fr-FR")
      Lesson.WaitFor(Function() Localized(Lesson.PollView(lesson.Students(0))) = "de-DE")
    End Using
  End Sub

  <Fact>
  Public Sub TheUserNameBeginsTheOpenWindowsTitles()
    Using lesson As New Lesson
      lesson.StartPoll()
      lesson.Send("Capital of France?", "Berlin", "Paris")
      lesson.Tutor.UserName = "Ms Smith"
      lesson.Students(0).UserName = "Ann"

      Lesson.WaitFor(Function() Lesson.TutorView(lesson.Tutor).Text.StartsWith("Ms Smith"))
      Lesson.WaitFor(Function() Lesson.PollView(lesson.Students(0)).Text.StartsWith("Ann"))
      ' The getter gives back the name set on the tutor's Client but an empty string on the
      ' student's, even though both window titles took the name.
      Assert.Equal("Ms Smith", lesson.Tutor.UserName)
      Assert.Equal("", lesson.Students(0).UserName)
    End Using
  End Sub

  <Fact>
  Public Sub SettingTheLocationMovesTheOpenWindows()
    Using lesson As New Lesson
      lesson.StartPoll()
      lesson.Send("Capital of France?", "Berlin", "Paris")
      lesson.Tutor.Location = New Point(120, 40)
      lesson.Students(1).Location = New Point(200, 300)

      Lesson.WaitFor(Function() Lesson.TutorView(lesson.Tutor).Location = New Point(120, 40))
      Lesson.WaitFor(Function() Lesson.PollView(lesson.Students(1)).Location = New Point(200, 300))
    End Using
  End Sub

  <Fact>
  Public Sub ADisposedClientClosesItsWindowAndIgnoresLaterPolls()
    Using lesson As New Lesson
      lesson.StartPoll()
      lesson.Send("Capital of France?", "Berlin", "Paris")
      lesson.Students(0).Dispose()

      ' This is checked without waiting, so Dispose must have closed the poll window before it
      ' returns.
      Assert.Null(Lesson.PollView(lesson.Students(0)))
      Dim tv As TutorForm = Lesson.TutorView(lesson.Tutor)
      Lesson.OnUi(tv, AddressOf tv.cmdEnd.PerformClick)
      ' The first poll is ended, and Student2's window and thread are gone, before a second
      ' question goes to the students still joined.
      Lesson.WaitFor(Function() Lesson.PollClosed(lesson.Students(1)))
      Lesson.OnUi(tv, Sub()
                        tv.txtAnswers.Text = "Rome"
                        tv.cmdSend.PerformClick()
                      End Sub)
      Lesson.WaitFor(Function() True.Equals(lesson.State(2, "PollQuery/StudentViewVisible")))
      ' For the second poll, the disposed Client of Student1 neither opens a window nor sets
      ' Student1's visible state.
      Assert.Null(Lesson.PollView(lesson.Students(0)))
      Assert.Null(lesson.State(1, "PollQuery/StudentViewVisible"))
    End Using
  End Sub

  ''' <summary>The culture of the window's ResourceLocalizer, which its title is read through.</summary>
  Private Shared Function Localized(ByVal f As Form) As String
    ' Both private fields are read by name; if either is renamed, GetField gives Nothing and the
    ' call made on it throws a NullReferenceException.
    Dim localizer As Object = f.GetType().GetField("mLocalizer", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
    Return CStr(GetType(ResourceLocalizer).GetField("Language", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(localizer))
  End Function
End Class

''' <summary>The titles are read through ResourceLocalizer, which gives the defaults without resource files.</summary>
Public Class LocalizerTests
  <Fact>
  Public Sub WithoutResourceFilesEachLookupGivesItsDefault()
    Dim localizer As New ResourceLocalizer
    ' Initialize reports False when the folder has no resource file for the culture; lookups then
    ' return the default they are given, and a null default gives an empty string.
    Assert.False(localizer.Initialize("fr-FR", IO.Path.GetTempPath()))
    Assert.Equal("Poll", localizer.GetResourceString("title", "Poll"))
    Assert.Equal("", localizer.GetResourceString("title", Nothing))
    ' SetCulture also reports False for a null culture.
    Assert.False(localizer.SetCulture(Nothing))
  End Sub
End Class
