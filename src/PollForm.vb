''' <summary>
''' Shows a poll as a form: the answers list gives a header text, shown in lblHead1, and the
''' remaining key/value pairs, each shown as one radio button tagged with the matching entry of
''' PollQuery.Constants.ReservedKeys. Choosing a button enables submit. Clicking submit raises
''' AnswerSelected with the chosen tag and then locks every button. A one-shot timer raises
''' QueryCompleted just after Load finishes. The public setters can be called from other threads
''' because they marshal themselves onto the form's thread with BeginInvoke.
''' </summary>
Public Class PollForm

    Private mAnswers As New SortedList
    Private mSelectedAnswer As String = String.Empty
    Private mLanguage As String = StringResolver.DecodeString(-916892352)
    Private mCaption As String = String.Empty
    Private mFormLocation As Point
    Private WithEvents cmdSubmit As New CmdButton.CmdButton
    Private rdoAnswer As RadioButton
    Private mLocalizer As New ResourceLocalizer

    Friend Event AnswerSelected As AnswerHandler
    Friend Event QueryCompleted As CompletedHandler

    Private Delegate Sub StatusHandler(ByVal value As String)
    Friend Delegate Sub AnswerHandler(ByVal answer As String)
    Private Delegate Sub LocationHandler(ByVal newLocation As Point)
    Friend Delegate Sub CompletedHandler()

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal answers As SortedList, ByVal language As String, ByVal startLocation As Point)
        Me.New()
        mLanguage = language
        ' Falls back to the same default that the field initializer uses.
        If mLanguage Is Nothing Then
            mLanguage = StringResolver.DecodeString(-916892352)
        End If
        ' Only the reference is kept, so removing the header in Load also changes the caller's
        ' list.
        mAnswers = answers
        mFormLocation = startLocation
    End Sub

    Private Sub PollForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Must run before RefreshTitle below, which reads localized strings.
        mLocalizer.Initialize(mLanguage, Application.StartupPath)
        BackColor = PollQuery.Constants.DefaultColor
        Label1.Left = 15
        With lblHead1
            .Text = CStr(mAnswers(StringResolver.DecodeString(-916892092)))
            .Left = Label1.Left + Label1.Width + 10
            .Width = Me.Width - .Left
            ' Centres the header on Label1. For example, a height difference of 7 gives 3.5, and
            ' CInt rounds that to even, 4.
            .Top = CInt(Label1.Top + (Label1.Height - .Height) / 2)
            .Refresh()
        End With
        ' Removing the header leaves only the answers for the loop, so Count and the indexes cover
        ' answers alone.
        mAnswers.Remove(StringResolver.DecodeString(-916892092))
        Dim i As Integer
        With lblLine1
            .Left = Label1.Left
            ' Leaves the same margin on both sides: a width of 300 with Left 15 gives 270.
            .Width = Me.Width - .Left * 2
            .Top = lblHead1.Top + lblHead1.Height + 15
            .BackColor = PollQuery.Constants.AccentColor
        End With
        Dim top As Integer = Label1.Top + Label1.Height + 15
        For i = 0 To mAnswers.Count - 1
            rdoAnswer = New RadioButton
            With rdoAnswer
                Me.Controls.Add(rdoAnswer)
                .Parent = Me
                .Location = New Point(20, top)
                ' Keeps the right edges aligned with lblLine1: with its Left 15 and Width 270, a
                ' button at 20 gets width 265.
                .Width = lblLine1.Width - (.Left - lblLine1.Left)
                .Text = CStr(mAnswers.GetKey(i)) & StringResolver.DecodeString(-916892036) & CStr(mAnswers.GetByIndex(i))
                .Font = New Font("Microsoft Sans Serif", 8.25!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
                ' Relies on ReservedKeys having at least as many entries as there are answers.
                .Tag = PollQuery.Constants.ReservedKeys(i)
            End With
            ' Stacks the buttons with a 3-pixel gap.
            top += rdoAnswer.Height + 3
            AddHandler rdoAnswer.CheckedChanged, AddressOf rdoAnswer_CheckedChanged
        Next
        With lblLine2
            .Left = lblLine1.Left
            .Width = lblLine1.Width
            ' Depends on at least one answer besides the header, because rdoAnswer holds the last
            ' button created.
            .Top = rdoAnswer.Top + rdoAnswer.Height + 10
            .BackColor = PollQuery.Constants.AccentColor
        End With
        With cmdSubmit
            Me.Controls.Add(cmdSubmit)
            .ButtonImageList = cmdIcons
            .Location = New Point(lblLine2.Left, lblLine2.Top + lblLine2.Height + 10)
            .Enabled = False
        End With
        Me.Height = cmdSubmit.Top + cmdSubmit.Height + 50
        ' Stops the user from shrinking the form below the laid-out height.
        MinimumSize = Size
        Location = mFormLocation
        RefreshTitle()
        tmrQuery.Interval = 50
        ' Fires once after 50 ms because the Tick handler disables the timer.
        tmrQuery.Enabled = True
    End Sub

    Public Function GetCaption() As String
        Return mCaption
    End Function

    Public Sub SetCaption(ByVal caption As String)
        mCaption = caption
        ' Reapplies the current language so the new caption appears at once.
        SetStoredTitle(mLanguage)
    End Sub

    Public Sub SetStoredTitle(ByVal language As String)
        If Me.InvokeRequired Then
            Dim args As Object() = New Object() {language}
            ' BeginInvoke queues the call and returns, so the title updates later on the form's
            ' thread.
            Me.BeginInvoke(New StatusHandler(AddressOf SetStoredTitle), args)
            Exit Sub
        End If
        mLocalizer.SetCulture(language)
        RefreshTitle()
        Me.BringToFront()
    End Sub

    Public Sub RefreshTitle()
        If GetCaption().Length = 0 Then
            Text = mLocalizer.GetResourceString(StringResolver.DecodeString(-916892051), StringResolver.DecodeString(-916892006))
        Else
            ' The caption is prefixed only when it is non-empty.
            Text = GetCaption() & StringResolver.DecodeString(-916892027) & mLocalizer.GetResourceString(StringResolver.DecodeString(-916892051), StringResolver.DecodeString(-916892006))
        End If
        cmdSubmit.ButtonText = mLocalizer.GetResourceString(StringResolver.DecodeString(-916891969), StringResolver.DecodeString(-916891992))
    End Sub

    ''' <summary>
    ''' Like the setters above, runs on the window's own thread. Every radio button is locked, and
    ''' only the one whose tag matches is coloured.
    ''' </summary>
    Public Sub HighlightAnswer(ByVal answer As String)
        If Me.InvokeRequired Then
            Me.BeginInvoke(New StatusHandler(AddressOf HighlightAnswer), New Object() {answer})
            Exit Sub
        End If
        cmdSubmit.Enabled = False
        For Each ctl As Control In Me.Controls
            If ctl.GetType() Is GetType(RadioButton) Then
                ' String.Equals(Object) matches only a string Tag with the same text, and a
                ' Nothing answer would fail on this call.
                If answer.Equals(ctl.Tag) Then
                    ctl.BackColor = Color.LightGreen
                End If
                ctl.Enabled = False
            End If
            ' Refreshes every control, not only the radio buttons.
            ctl.Refresh()
        Next
    End Sub

    Public Sub SetFormLocation(ByVal newLocation As Point)
        If Me.InvokeRequired Then
            Dim args As Object() = New Object() {newLocation}
            Me.BeginInvoke(New LocationHandler(AddressOf SetFormLocation), args)
            Exit Sub
        End If
        Location = newLocation
    End Sub

    Private Sub rdoAnswer_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Any change of checked state enables submit.
        cmdSubmit.Enabled = True
        Dim rdo As RadioButton = CType(sender, RadioButton)
        mSelectedAnswer = CStr(rdo.Tag)
    End Sub

    Private Sub cmdSubmit_ButtonMouseClick(ByVal sender As Object) Handles cmdSubmit.ButtonMouseClick
        RaiseEvent AnswerSelected(mSelectedAnswer)
        ' The event is raised before the buttons are locked.
        HighlightAnswer(StringResolver.DecodeString(-916892493))
    End Sub

    Private Sub tmrQuery_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrQuery.Tick
        tmrQuery.Enabled = False
        RaiseEvent QueryCompleted()
    End Sub

End Class
