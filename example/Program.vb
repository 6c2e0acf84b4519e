' The example host: it does the classroom program's part and no more. One classroom on the
' stand-in state service, a teacher and two students, a Client each; the teacher's poll starts as
' the host's poll command starts it, and the program ends when the teacher's window closes.
Imports System.Drawing
Imports System.Threading
Imports STM
Imports STM.Objects

Module Program
  Sub Main()
    WindowThreads.Install()
    Dim room As New ClassRoom("Teacher", "Student1", "Student2")
    Dim teacher As New StateManager(room, "Teacher")
    Dim clients() As Client = {
      New Client(teacher, True, New Point(20, 20)),
      New Client(New StateManager(room, "Student1"), New Point(20, 440)),
      New Client(New StateManager(room, "Student2"), New Point(20, 720))}

    Dim teacherUser As IUser = Nothing
    teacher.Interface.WhoAmI(teacherUser)
    Dim bag As New PropertyBag
    bag.SetProperty(PN_POLLQUERY_TARGET, room)
    teacher.CommonOperations.SetState(room, teacherUser, bag)

    Do Until clients(0).TutorViewVisible
      Thread.Sleep(100)
    Loop
    Do While clients(0).TutorViewVisible
      Thread.Sleep(250)
    Loop
    For Each c As Client In clients
      c.Dispose()
    Next
  End Sub
End Module
