' Connects one classroom user's poll windows to the shared state service. Property-change events
' from the service open, update and close either a tutor window or a student poll window, and
' events raised by those windows are written back as states. Each window runs modally on its own
' STA thread; that thread clears the window and thread fields itself when the dialog returns. On
' the tutor side, sending answers stores the list on the tutor, marks the target with ViewExists
' and resets every other user's vote to Abstain; later vote changes trigger a recount. Dispose
' closes both windows, waits for their threads and unhooks the handlers.
Imports System.Collections
Imports System.Threading

Imports STM
Imports STM.Objects
Imports STM.Enums
Imports STM.Events
Imports CmdButton

' ************************************************************************
' *
' * Title
' *    PollQuery.Client
' *
' * Summary
' *    A facility by which the teacher can view user
' *    responses to poll questions.
' *
' ************************************************************************
Public Class Client
  Implements IDisposable

  ' ************************************************************************
  ' *
  ' * Summary
  ' *    Private vars
  ' *
  ' ************************************************************************
  Private targetItem As System.Object = New System.Object
  ''' <summary>
  ''' Only changed through the Culture setter, which also publishes it; both windows are built and
  ''' retitled with this value.
  ''' </summary>
  Private cultureName As System.String
  ''' <summary>
  ''' Shared starting point for whichever window opens next; each window's FormClosing handler
  ''' writes its last position back here, so a reopened window reappears where the previous one was
  ''' closed.
  ''' </summary>
  Private formLocation As System.Drawing.Point

  ' ************************************************************************
  ' *
  ' * Summary
  ' *    For enabling/disabling tutor/student view
  ' *
  ' ************************************************************************
  Private stateMgr As StateManager
  Private WithEvents stateEvents As IStateManagerEvents
  ''' <summary>
  ''' Taken from the most recent ViewExists or Target event for the current user; the state writes,
  ''' RemoveStates and GatherResponses all use it, so they depend on one of those events having
  ''' arrived first.
  ''' </summary>
  Private classRoom As IClassRoom
  Private currentUser As IUser
  ''' <summary>
  ''' On the tutor side this is the current user; on the student side it is resolved from the
  ''' ViewExists value. GatherResponses and ResetVotes both skip this user so the owner never counts
  ''' as a voter.
  ''' </summary>
  Private pollOwner As IUser

  ' ************************************************************************
  ' *
  ' * Summary
  ' *    Feature forms.
  ' *
  ' ************************************************************************
  Private WithEvents tutorView As TutorForm
  Private WithEvents pollView As PollForm


  ' ************************************************************************
  ' *
  ' * Summary
  ' *    There's a better way to do this - but cut and pasted from
  ' *    another feature, which I admit is lame in its own right - but
  ' *    for time and consistency it is being done the same way.
  ' *
  ' ************************************************************************
  Private isDisposing As System.Boolean
  ''' <summary>
  ''' Set by StartTutorThread and cleared by ShowTutorForm on exit; a non-Nothing value means a
  ''' tutor window thread is still running.
  ''' </summary>
  Private tutorThread As System.Threading.Thread
  Private pollThread As System.Threading.Thread

  ''' <summary>
  ''' On the student side this is replaced by the owner's "PollQuery/Yes" list, which holds the
  ''' lettered answers and the question, and is handed to the PollForm constructor.
  ''' </summary>
  Private scoreList As New SortedList


  ' ************************************************************************
  ' *
  ' * Summary
  ' *    Client
  ' *
  ' *    Constructor.
  ' *
  ' * Parameters
  ' *    (IN) oSTM As StateManager       -  The State Manager
  ' *    (IN) pLocation As Point         -  Top-left location on screen
  ' *
  ' ************************************************************************
  <CLSCompliant(False)> _
  Public Sub New(ByVal oSTM As StateManager, ByVal pLocation As Point)
    ' Student-side client: it listens for ViewExists, Language and TargetLetter rather than the
    ' tutor's set.
    MyBase.New()
    stateMgr = oSTM
    stateEvents = stateMgr.Interface.Events
    stateMgr.Interface.WhoAmI(currentUser)

    formLocation = pLocation

    ' Hooking last means no handler can fire before currentUser and formLocation are filled in.
    HookEvents(False)
  End Sub

  <CLSCompliant(False)> _
  Public Sub New(ByVal oSTM As StateManager, ByVal tutorClient As Boolean, ByVal pLocation As Point)
    MyBase.New()
    stateMgr = oSTM
    stateEvents = stateMgr.Interface.Events
    stateMgr.Interface.WhoAmI(currentUser)

    formLocation = pLocation

    ' tutorClient picks which property set is hooked; the same instance is never hooked for both
    ' sets.
    HookEvents(tutorClient)
  End Sub


  ' ************************************************************************
  ' *
  ' * Summary
  ' *    Hook State Manager events.
  ' *
  ' ************************************************************************
  Private Sub HookEvents(ByVal tutorClient As Boolean)
    If tutorClient Then
      ' Tutor hooks: Target opens or closes the tutor window, and the PollQuery wildcard reports
      ' every change under PollQuery so OnPropertyChanged can recount votes.
      stateMgr.Interface.Events.HookProperty(Constants.PN_POLLQUERY_TARGET, AddressOf OnPropertyChanged)
      stateMgr.Interface.Events.HookProperty(Constants.PN_POLLQUERY_LANGUAGE, AddressOf OnPropertyChanged)
      stateMgr.Interface.Events.HookProperty(Names.Concat(Constants.PN_POLLQUERY, Names.Wildcards._Any), AddressOf OnPropertyChanged)
    Else
      ' Student hooks: ViewExists opens or closes the poll window, and TargetLetter carries the
      ' answer the tutor marked.
      stateMgr.Interface.Events.HookProperty(Constants.PN_POLLQUERY_VIEWEXISTS, AddressOf OnPropertyChanged)
      stateMgr.Interface.Events.HookProperty(Constants.PN_POLLQUERY_LANGUAGE, AddressOf OnPropertyChanged)
      stateMgr.Interface.Events.HookProperty("PollQuery/TargetLetter", AddressOf OnPropertyChanged)
    End If
  End Sub


  ' ************************************************************************
  ' *
  ' * Summary
  ' *    Dispose
  ' *
  ' ************************************************************************
  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    System.GC.SuppressFinalize(Me)
  End Sub

  Private Sub Dispose(ByVal disposing As Boolean)    ' same as in VB examples ...we're not sure why this is 'Private', but since the example showed that, we'll use it here
    ' Set before anything else so OnPropertyChanged ignores events that arrive while windows are
    ' being closed.
    isDisposing = disposing

    If disposing Then
      ' Each window is closed on its own thread, which then disposes and clears it; its thread is
      ' awaited so that its closing handlers still reach the state service.
      Dim viewThread As Thread = pollThread
      If pollView IsNot Nothing Then
        ClosePollForm()
        viewThread.Join()
      End If

      viewThread = tutorThread
      If tutorView IsNot Nothing Then
        CloseTutorForm()
        viewThread.Join()
      End If

      If stateMgr IsNot Nothing Then
        ' All five names are unhooked whichever constructor ran, so both the tutor set and the
        ' student set are covered.
        stateMgr.Interface.Events.UnhookProperty(Constants.PN_POLLQUERY_VIEWEXISTS, New STMUserPropertyChanged(AddressOf OnPropertyChanged))
        stateMgr.Interface.Events.UnhookProperty(Constants.PN_POLLQUERY_LANGUAGE, New STMUserPropertyChanged(AddressOf OnPropertyChanged))
        stateMgr.Interface.Events.UnhookProperty(Constants.PN_POLLQUERY_TARGET, New STMUserPropertyChanged(AddressOf OnPropertyChanged))
        stateMgr.Interface.Events.UnhookProperty("PollQuery/TargetLetter", New STMUserPropertyChanged(AddressOf OnPropertyChanged))
        stateMgr.Interface.Events.UnhookProperty(Names.Concat(Constants.PN_POLLQUERY, Names.Wildcards._Any), New STMUserPropertyChanged(AddressOf OnPropertyChanged))
      End If
      targetItem = Nothing
      currentUser = Nothing
      pollOwner = Nothing
      classRoom = Nothing
      stateEvents = Nothing
      stateMgr = Nothing
    End If
  End Sub

  ' ************************************************************************
  ' *
  ' * Summary
  ' *    State Manager events.
  ' *
  ' * Parameters
  ' *    (IN) oClassRoom As IClassRoom       -  A ClassRoom
  ' *    (IN) oUser As IUser                 -  The user
  ' *    (IN) sPropertyName As String        -  The property to search
  ' *    (IN) oStateList As IStateList       -  The list of states
  ' *    (IN) oOperation As StateOperation   -  The operation
  ' *
  ' ************************************************************************
  Private Sub OnPropertyChanged(ByVal oClassRoom As STM.Objects.IClassRoom, ByVal oUser As STM.Objects.IUser, ByVal sPropertyName As String, ByVal oStateList As STM.Objects.IStateList, ByVal oOperation As STM.Enums.StateOperation)
    ' After Dispose has begun, no event may reopen a window or write state.
    If Me.isDisposing Then Exit Sub

    Select Case sPropertyName
      Case Constants.PN_POLLQUERY_VIEWEXISTS
        ' ViewExists is acted on only when the event concerns this client's own user.
        If (oUser.Equals(currentUser)) Then
          classRoom = oClassRoom
          If (oOperation = StateOperation.Add) Then
            ' The value is the owner's simple user form (written by TutorView_ScoresAvailable);
            ' the classroom lookup gives the full user so its states can be read.
            Dim ownerUser As IUser = CType(oStateList.Value, IUser)
            pollOwner = oClassRoom.UserListInterface.GetUserInterface(ownerUser)
            scoreList = CType(pollOwner.StateListInterface.GetProperty("PollQuery/Yes"), SortedList)

            ' With no "PollQuery/Yes" list on the owner, no poll window is opened.
            If Not scoreList Is Nothing Then
              StartPollThread()
            End If
          End If

          If (oOperation = StateOperation.Remove) Then
            ClosePollForm()
          End If
        End If

      Case Constants.PN_POLLQUERY_TARGET
        If (oUser.Equals(currentUser)) Then
          classRoom = oClassRoom

          If oOperation = StateOperation.Add Then
            pollOwner = oUser
            targetItem = oStateList.Value
            ' Clears states left from any earlier poll on both the target and this user before the
            ' new window opens.
            RemoveStates()
            StartTutorThread()
          End If
          If oOperation = StateOperation.Remove Then
            RemoveStates()
            CloseTutorForm()
          End If
        End If

      Case Constants.PN_POLLQUERY_LANGUAGE
        If (oOperation = StateOperation.Add) Then
          If Not tutorView Is Nothing Then
            ' Both windows are retitled with this client's own Culture, not with the value carried
            ' by the event.
            tutorView.SetStoredTitle(Culture)
          End If
          If Not pollView Is Nothing Then
            pollView.SetStoredTitle(Culture)
          End If
        End If

      Case "PollQuery/TargetLetter"
        If (oOperation = StateOperation.Add) Then
          If Not pollView Is Nothing Then
            pollView.HighlightAnswer(CType(oStateList.Value, String))
          End If
        End If

      Case Else
        ' Reached by names caught through the wildcard hook, such as vote changes; any name
        ' starting with PollQuery, in any letter case, triggers a fresh count for the tutor
        ' window.
        If sPropertyName.StartsWith(Constants.PN_POLLQUERY, StringComparison.OrdinalIgnoreCase) Then
          If Not tutorView Is Nothing Then
            tutorView.SetTotals(GatherResponses())
          End If
        End If
    End Select
  End Sub

  ' ************************************************************************
  ' *
  ' * Summary
  ' *    Public accessor method for the language property
  ' *
  ' * Parameters
  ' *    (In) sLanguage As String
  ' *
  ' ************************************************************************
  Public Property Culture() As String
    Get
      Return cultureName
    End Get
    Set(ByVal Value As String)
      ' The value is stored locally and also published as an inherited state on the current user,
      ' so the Language handlers of listening clients refresh their titles.
      cultureName = Value
      Dim atts As New PropertyBag

      atts.SetProperty(Constants.PN_POLLQUERY_LANGUAGE, cultureName)
      atts.Inherit = True

      stateMgr.CommonOperations.SetState(classRoom, currentUser, atts)
    End Set
  End Property

  ' ************************************************************************
  ' *
  ' * Summary
  ' *    Predicate property to indicate whether or not the
  ' *    tutor viewing the poll
  ' *
  ' ************************************************************************
  Public ReadOnly Property TutorViewVisible() As System.Boolean
    Get
      If tutorView Is Nothing Then Return False
      Return tutorView.Visible
    End Get
  End Property

  ' ************************************************************************
  ' *
  ' * Summary
  ' *    Public accessor method for the username property
  ' *
  ' * Parameters
  ' *    (In) sValue As String
  ' *
  ' ************************************************************************
  Public Property UserName() As String
    Get
      ' The caption lives on the tutor window only; with no tutor window open, the getter returns
      ' an empty string.
      If Not tutorView Is Nothing Then
        Return tutorView.GetCaption()
      End If

      Return String.Empty
    End Get

    Set(ByVal Value As String)
      If Not tutorView Is Nothing Then
        tutorView.SetCaption(Value)
      End If

      If Not pollView Is Nothing Then
        pollView.SetCaption(Value)
      End If
    End Set
  End Property

  ' ************************************************************************
  ' *
  ' * Summary
  ' *    Public accessor method for the location property
  ' *
  ' * Parameters
  ' *    (In) pValue As Drawing.Point
  ' *
  ' * Remarks
  ' *    Sets the draw point
  ' *
  ' ************************************************************************
  Public Property Location() As System.Drawing.Point
    Get
      Return formLocation
    End Get
    Set(ByVal Value As System.Drawing.Point)
      ' Pick up the form's location and save it.
      formLocation = Value

      ' Each form's SetFormLocation moves the call onto that form's own thread when needed, so
      ' this setter can run on any thread.
      If Not tutorView Is Nothing Then
        tutorView.SetFormLocation(formLocation)
      End If
      If Not pollView Is Nothing Then
        pollView.SetFormLocation(formLocation)
      End If
    End Set
  End Property

  ' ************************************************************************
  ' *
  ' * Summary
  ' *    Private method to show the 'control' form on a split thread.
  ' *
  ' ************************************************************************
  Private Sub ShowTutorForm()
    ' Runs on tutorThread. ShowDialog blocks until the window closes, after which the window is
    ' disposed and cleared here on its own thread.
    If tutorView Is Nothing Then
      tutorView = New TutorForm(Culture, formLocation)
      tutorView.ShowDialog()

      tutorView.Close()
      tutorView.Dispose()
      tutorView = Nothing
    End If

    If Not tutorThread Is Nothing Then
      ' Clearing the thread field lets a later Target Add start a new window.
      tutorThread = Nothing
    End If

  End Sub

  ' ************************************************************************
  ' *
  ' * Summary
  ' *    Private method to close the 'control' form.
  ' *
  ' ************************************************************************
  Private Delegate Sub CloseWindowCallback()
  Private Sub CloseTutorForm()
    If Not tutorView Is Nothing Then
      If tutorView.InvokeRequired Then
        ' Called off the window's thread, the call is queued to rerun on that thread; Close there
        ' ends ShowDialog in ShowTutorForm.
        tutorView.BeginInvoke(New CloseWindowCallback(AddressOf CloseTutorForm))
      Else
        tutorView.Close()
      End If
    End If
  End Sub

  ' ************************************************************************
  ' *
  ' * Summary
  ' *    Private method to show the 'viewer' form on a split thread.
  ' *
  ' ************************************************************************
  Private Sub ShowPollForm()
    If pollView Is Nothing Then
      pollView = New PollForm(scoreList, Culture, formLocation)
      ' tempform is used only as a TopMost owner for the modal poll window, so the poll window
      ' stays above others; it is disposed with the window.
      Dim tempform As New Form
      tempform.TopMost = True
      tempform.BringToFront()

      pollView.TopMost = True
      pollView.ShowDialog(tempform)
      pollView.Dispose()
      tempform.Dispose()
      pollView = Nothing
    End If

    If Not pollThread Is Nothing Then
      pollThread = Nothing
    End If
  End Sub

  ' ************************************************************************
  ' *
  ' * Summary
  ' *    Private method to close the 'viewer' form.
  ' *
  ' ************************************************************************
  Private Delegate Sub CloseDialogCallback()
  Private Sub ClosePollForm()
    If Not pollView Is Nothing Then
      If pollView.InvokeRequired Then
        pollView.BeginInvoke(New CloseDialogCallback(AddressOf ClosePollForm))
      Else
        pollView.Close()
      End If
    End If
  End Sub

  ' ************************************************************************
  ' *
  ' * Summary
  ' *    Private method to start the 'control' on a split thread
  ' *
  ' ************************************************************************
  Private Sub StartTutorThread()
    ' The guard stops a second tutor window while one thread is still running. STA is set because
    ' the window is shown on this thread.
    If tutorThread Is Nothing Then
      tutorThread = New Thread(New ThreadStart(AddressOf ShowTutorForm))
      tutorThread.SetApartmentState(ApartmentState.STA)
      tutorThread.Start()
    End If
  End Sub

  ' ************************************************************************
  ' *
  ' * Summary
  ' *    Private method to start the 'viewer' on a split thread
  ' *
  ' ************************************************************************
  Private Sub StartPollThread()
    If pollThread Is Nothing Then
      pollThread = New Thread(New ThreadStart(AddressOf ShowPollForm))
      pollThread.SetApartmentState(ApartmentState.STA)
      pollThread.Start()
    End If
  End Sub

  ' ************************************************************************
  ' *
  ' * Summary
  ' *    Private method to gather user data.
  ' *
  ' * Returns
  ' *    A SortedList.
  ' *
  ' ************************************************************************
  Private Function GatherResponses() As SortedList
    ' Counts votes from every user other than the poll owner. Example: three students voting A, A
    ' and Abstain give A=2, Abstain=1 and PollQuery/Total=3; letters nobody chose get no key.
    Dim responses As New SortedList
    Dim vote As String
    Dim i As Integer
    Dim j As Integer

    Dim slist As IStateList
    Dim user As IUser

    Dim count As Integer = 0

    ' The loop runs from the last index down to zero and skips empty slots.
    For i = classRoom.UserListInterface.Count - 1 To 0 Step -1
      user = classRoom.UserListInterface.GetUserInterface(i)
      If Not user Is Nothing Then
        If (Not user.Equals(pollOwner)) Then
          slist = user.StateListInterface.GetStateInterface(Constants.PN_POLLQUERY)
          If Not slist Is Nothing Then

            ' The total adds every child state under PollQuery, whether or not its value matches a
            ' letter or Abstain.
            count += slist.Count

            For j = 0 To slist.Count - 1
              vote = CType(slist.GetStateListInterface(j).Value, String)

              Dim letter As String

              ' The reserved letters are all different, so a vote matches at most one of them and
              ' is counted once.
              For k = 0 To Constants.ReservedKeys.Length - 1
                letter = Constants.ReservedKeys(k)

                If vote.Equals(letter) Then
                  If Not responses.ContainsKey(letter) Then
                    responses.Add(letter, 0)
                  End If
                  responses.Item(letter) = CType(responses.Item(letter), Integer) + 1
                End If
              Next

              If (vote.Equals("Abstain")) Then
                If Not responses.ContainsKey("Abstain") Then
                  responses.Add("Abstain", 0)
                End If
                responses.Item("Abstain") = CType(responses.Item("Abstain"), Integer) + 1
              End If
            Next
          End If
        End If
      End If
    Next

    ' The total is stored in the same list as the letter counts, under a key that none of the
    ' answer buttons carry.
    responses.Add("PollQuery/Total", count)
    Return responses
  End Function

  ' ************************************************************************
  ' *
  ' * Summary
  ' *    Private method to remove property bags.
  ' *
  ' ************************************************************************
  Private Sub RemoveStates()
    Dim atts As New PropertyBag

    ' The bag names every property a poll leaves behind; removing ViewExists from the target makes
    ' the student's Remove case close the poll window.
    atts.SetProperty(Constants.PN_POLLQUERY_VIEWEXISTS, Nothing)
    atts.SetProperty("PollQuery/TargetLetter", Nothing)
    atts.SetProperty(Constants.PN_POLLQUERY, Nothing)
    atts.SetProperty("PollQuery/Yes", Nothing)

    atts.Inherit = True
    atts.SessionsInherit = True
    atts.VisibleToAll = True

    ' The same names are removed from the target and from this user, because the poll writes
    ' states on both.
    stateMgr.CommonOperations.RemoveState(classRoom, targetItem, atts)
    stateMgr.CommonOperations.RemoveState(classRoom, currentUser, atts)
  End Sub


#Region "interface to the tutor view GUI"

  ' ************************************************************************
  ' *
  ' * Summary
  ' *    Private procedures for handling events
  ' *    raised by the 'control' form.
  ' *
  ' ************************************************************************
  Private Sub TutorView_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles tutorView.FormClosing
    ' Saves the position so the next window opens at the same place.
    formLocation = tutorView.Location
  End Sub

  Private Sub TutorView_ScoresAvailable(ByVal sList As SortedList) Handles tutorView.ScoresAvailable
    Dim bag As New PropertyBag
    Dim bag2 As New PropertyBag

    ' The answer list must be stored on this user before ViewExists is set on the target, because
    ' the student's ViewExists handler reads "PollQuery/Yes" straight away and opens no window
    ' when that list is missing.
    bag.SetProperty("PollQuery/Yes", sList)
    bag.Inherit = True
    bag.VisibleToAll = True

    stateMgr.CommonOperations.SetState(classRoom, currentUser, bag)

    bag2.SetProperty(Constants.PN_POLLQUERY_VIEWEXISTS, currentUser.Simple)
    bag2.Inherit = True
    bag2.SessionsInherit = True

    stateMgr.CommonOperations.SetState(classRoom, targetItem, bag2)

    ' Every voter starts at Abstain, so a student who never answers is still counted.
    ResetVotes()
  End Sub

  Private Sub ResetVotes()
    Dim user As IUser
    Dim i As Integer

    For i = classRoom.UserListInterface.Count - 1 To 0 Step -1
      user = classRoom.UserListInterface.GetUserInterface(i)
      If Not user Is Nothing Then
        ' The poll owner gets no vote entry.
        If (Not user.Equals(pollOwner)) Then
          Dim bag As New PropertyBag
          ' The key format must match PollView_AnswerSelected so that a student's answer
          ' overwrites this default.
          bag.SetProperty("PollQuery/Vote/" & user.ToString, "Abstain")
          bag.Inherit = True
          bag.VisibleToAll = True
          stateMgr.CommonOperations.SetState(classRoom, user, bag)
        End If
      End If
    Next
  End Sub

  Private Sub TutorView_AlertScores() Handles tutorView.AlertScores
    ' Ending a poll removes the poll states, which closes the students' poll windows through their
    ' ViewExists Remove case.
    RemoveStates()
  End Sub

  Private Sub TutorView_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tutorView.Closed
    RemoveStates()

    Dim bag As New PropertyBag
    bag.SetProperty("PollQuery/ScoresCount", Nothing)
    bag.Inherit = True
    bag.SessionsInherit = True
    bag.VisibleToAll = True

    stateMgr.CommonOperations.RemoveState(classRoom, currentUser, bag)
    ' ScoresCount is removed from the classroom as well as from this user.
    stateMgr.CommonOperations.RemoveState(classRoom, classRoom, bag)
  End Sub

  Private Sub TutorView_AnswerSelected(ByVal sAnswer As String) Handles tutorView.AnswerSelected
    Dim bag As New PropertyBag
    bag.SetProperty("PollQuery/TargetLetter", sAnswer)
    bag.Inherit = True
    bag.SessionsInherit = True
    bag.VisibleToAll = True

    ' Written on the target, where the student's TargetLetter hook passes it to HighlightAnswer.
    stateMgr.CommonOperations.SetState(classRoom, targetItem, bag)
  End Sub

  Private Sub TutorView_TutorVisible() Handles tutorView.TutorVisible
    Dim bag As New PropertyBag

    bag.SetProperty("PollQuery/StudentViewVisible", True)
    ' Raised from TutorForm's Load, so this marks the current user once the tutor window is
    ' showing.
    stateMgr.CommonOperations.SetState(classRoom, currentUser, bag)
  End Sub

  ' ************************************************************************
  ' *
  ' * Summary
  ' *    Private procedures for handling events
  ' *    raised by the 'viewer' GUI.
  ' *
  ' ************************************************************************
  Private Sub PollView_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles pollView.FormClosing
    ' Saves the poll window's position, as the tutor handler does.
    formLocation = pollView.Location
    Dim bag As New PropertyBag

    bag.Inherit = True
    bag.VisibleToAll = True

    bag.SetProperty("PollQuery/StudentViewVisible", False)

    stateMgr.CommonOperations.RemoveState(classRoom, currentUser, bag)
  End Sub

  Private Sub PollView_AnswerSelected(ByVal sAnswer As String) Handles pollView.AnswerSelected
    Dim bag As New PropertyBag
    ' Same key as ResetVotes writes, so the chosen answer replaces the Abstain default; the
    ' tutor's wildcard hook then triggers a recount.
    bag.SetProperty("PollQuery/Vote/" & currentUser.ToString, sAnswer)
    bag.Inherit = True
    bag.VisibleToAll = True

    stateMgr.CommonOperations.SetState(classRoom, currentUser, bag)
  End Sub

  Private Sub PollView_QueryCompleted() Handles pollView.QueryCompleted
    Dim bag As New PropertyBag

    bag.Inherit = True
    bag.VisibleToAll = True

    bag.SetProperty("PollQuery/StudentViewVisible", True)

    stateMgr.CommonOperations.SetState(classRoom, currentUser, bag)
  End Sub

#End Region
End Class
