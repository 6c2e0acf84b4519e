' ************************************************************************
' *
' * STAND-IN for the classroom program's state service (STM), which can't
' * be had here. One in-process ClassRoom stands for the server: it holds
' * its users and every state, and each user's StateManager is joined to
' * it. Only the members that PollQuery calls, and the constructors that a
' * host needs, are here.
' *
' ************************************************************************
Imports System.Collections
Imports System.Collections.Generic
Imports STM.Enums
Imports STM.Events
Imports STM.Objects

Namespace STM.Enums
  Public Enum StateOperation
    Add
    Remove
  End Enum
End Namespace

Namespace STM.Events
  Public Delegate Sub STMUserPropertyChanged(ByVal room As IClassRoom, ByVal user As IUser, ByVal name As String, ByVal state As IStateList, ByVal op As StateOperation)

  Public Interface IStateManagerEvents
    Sub HookProperty(ByVal name As String, ByVal handler As STMUserPropertyChanged)
    Sub UnhookProperty(ByVal name As String, ByVal handler As STMUserPropertyChanged)
  End Interface
End Namespace

Namespace STM.Objects
  Public Interface IUser
    ReadOnly Property StateListInterface() As IStateList
    ReadOnly Property Simple() As IUser
  End Interface

  Public Interface IStateList
    ReadOnly Property Value() As Object
    ReadOnly Property Count() As Integer
    Function GetStateListInterface(ByVal index As Integer) As IStateList
    Function GetStateInterface(ByVal name As String) As IStateList
    Function GetProperty(ByVal name As String) As Object
  End Interface

  Public Interface IUserList
    ReadOnly Property Count() As Integer
    Function GetUserInterface(ByVal index As Integer) As IUser
    Function GetUserInterface(ByVal user As IUser) As IUser
  End Interface

  Public Interface IClassRoom
    ReadOnly Property UserListInterface() As IUserList
  End Interface

  ''' <summary>A value as the network hands it on: the receiver's own copy where it can be cloned.</summary>
  Friend Module Copies
    Friend Function Copy(ByVal value As Object) As Object
      If TypeOf value Is ICloneable Then Return CType(value, ICloneable).Clone()
      Return value
    End Function
  End Module

  ''' <summary>One state (Value), or a set of named states.</summary>
  Friend Class StateList
    Implements IStateList

    Private ReadOnly mValue As Object
    Friend ReadOnly States As New SortedList

    Friend Sub New(ByVal value As Object)
      mValue = value
    End Sub

    Public ReadOnly Property Value() As Object Implements IStateList.Value
      Get
        Return Copy(mValue)
      End Get
    End Property

    Public ReadOnly Property Count() As Integer Implements IStateList.Count
      Get
        Return States.Count
      End Get
    End Property

    Public Function GetStateListInterface(ByVal index As Integer) As IStateList Implements IStateList.GetStateListInterface
      SyncLock States
        Return New StateList(States.GetByIndex(index))
      End SyncLock
    End Function

    Public Function GetStateInterface(ByVal name As String) As IStateList Implements IStateList.GetStateInterface
      Dim found As New StateList(Nothing)
      SyncLock States
        For i As Integer = 0 To States.Count - 1
          If CStr(States.GetKey(i)).StartsWith(name & "/", StringComparison.Ordinal) Then found.States.Add(States.GetKey(i), States.GetByIndex(i))
        Next
      End SyncLock
      If found.Count = 0 Then Return Nothing
      Return found
    End Function

    Public Function GetProperty(ByVal name As String) As Object Implements IStateList.GetProperty
      SyncLock States
        Return Copy(States(name))
      End SyncLock
    End Function

    ''' <summary>Stores or removes a state; tells whether a state was there before.</summary>
    Friend Function Change(ByVal name As String, ByVal value As Object, ByVal op As StateOperation) As Boolean
      SyncLock States
        Change = States.ContainsKey(name)
        If op = StateOperation.Add Then States(name) = value Else States.Remove(name)
      End SyncLock
    End Function
  End Class

  Public Class User
    Implements IUser

    Private ReadOnly mName As String
    Private ReadOnly mStates As StateList

    Friend Sub New(ByVal name As String, ByVal states As StateList)
      mName = name
      mStates = states
    End Sub

    Public ReadOnly Property StateListInterface() As IStateList Implements IUser.StateListInterface
      Get
        Return mStates
      End Get
    End Property

    Public ReadOnly Property Simple() As IUser Implements IUser.Simple
      Get
        Return New User(mName, Nothing)
      End Get
    End Property

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
      Return TypeOf obj Is User AndAlso mName = obj.ToString()
    End Function

    Public Overrides Function GetHashCode() As Integer
      Return mName.GetHashCode()
    End Function

    Public Overrides Function ToString() As String
      Return mName
    End Function
  End Class

  ''' <summary>The classroom, standing for the server: its users, its own states and every StateManager joined to it.</summary>
  Public Class ClassRoom
    Implements IClassRoom, IUserList

    Private ReadOnly mUsers As New List(Of IUser)
    Friend ReadOnly States As New StateList(Nothing)
    Friend ReadOnly Managers As New List(Of StateManager)

    Public Sub New(ByVal ParamArray userNames() As String)
      For Each name As String In userNames
        mUsers.Add(New User(name, New StateList(Nothing)))
      Next
    End Sub

    Public ReadOnly Property UserListInterface() As IUserList Implements IClassRoom.UserListInterface
      Get
        Return Me
      End Get
    End Property

    Public ReadOnly Property Count() As Integer Implements IUserList.Count
      Get
        Return mUsers.Count
      End Get
    End Property

    Public Function GetUserInterface(ByVal index As Integer) As IUser Implements IUserList.GetUserInterface
      Return mUsers(index)
    End Function

    Public Function GetUserInterface(ByVal user As IUser) As IUser Implements IUserList.GetUserInterface
      Return mUsers.Find(Function(u) u.Equals(user))
    End Function
  End Class
End Namespace

Namespace STM
  Public NotInheritable Class Names
    Public NotInheritable Class Wildcards
      Public Const _Any As String = "*"
    End Class

    Public Shared Function Concat(ByVal first As String, ByVal second As String) As String
      Return first & "/" & second
    End Function
  End Class

  Public Class PropertyBag
    Friend ReadOnly Properties As New List(Of KeyValuePair(Of String, Object))
    Public Inherit As Boolean
    Public SessionsInherit As Boolean
    Public VisibleToAll As Boolean

    Public Sub SetProperty(ByVal name As String, ByVal value As Object)
      Properties.Add(New KeyValuePair(Of String, Object)(name, value))
    End Sub
  End Class

  ''' <summary>One user's connection to the classroom. Interface and CommonOperations are the manager itself.</summary>
  Public Class StateManager
    Implements IStateManagerEvents

    Private ReadOnly mRoom As ClassRoom
    Private ReadOnly mUser As IUser
    Private ReadOnly mHooks As New List(Of KeyValuePair(Of String, STMUserPropertyChanged))

    Public Sub New(ByVal room As ClassRoom, ByVal userName As String)
      mRoom = room
      mUser = room.GetUserInterface(New User(userName, Nothing))
      SyncLock room.Managers
        room.Managers.Add(Me)
      End SyncLock
    End Sub

    Public ReadOnly Property [Interface]() As StateManager
      Get
        Return Me
      End Get
    End Property

    Public ReadOnly Property CommonOperations() As StateManager
      Get
        Return Me
      End Get
    End Property

    Public ReadOnly Property Events() As IStateManagerEvents
      Get
        Return Me
      End Get
    End Property

    Public Sub WhoAmI(ByRef user As IUser)
      user = mUser
    End Sub

    Public Sub HookProperty(ByVal name As String, ByVal handler As STMUserPropertyChanged) Implements IStateManagerEvents.HookProperty
      SyncLock mHooks
        mHooks.Add(New KeyValuePair(Of String, STMUserPropertyChanged)(name, handler))
      End SyncLock
    End Sub

    Public Sub UnhookProperty(ByVal name As String, ByVal handler As STMUserPropertyChanged) Implements IStateManagerEvents.UnhookProperty
      SyncLock mHooks
        mHooks.RemoveAll(Function(h) h.Key = name AndAlso h.Value.Equals(handler))
      End SyncLock
    End Sub

    Public Sub SetState(ByVal room As IClassRoom, ByVal target As Object, ByVal bag As PropertyBag)
      Change(target, bag, StateOperation.Add)
    End Sub

    Public Sub RemoveState(ByVal room As IClassRoom, ByVal target As Object, ByVal bag As PropertyBag)
      Change(target, bag, StateOperation.Remove)
    End Sub

    ''' <summary>
    ''' Changes each state of the bag on the target: a user, for that user; the classroom, for
    ''' each of its users where the bag is inherited. A removal of a state that was not there
    ''' raises nothing.
    ''' </summary>
    Private Sub Change(ByVal target As Object, ByVal bag As PropertyBag, ByVal op As StateOperation)
      Dim users As New List(Of IUser)
      Dim states As StateList = mRoom.States
      If target Is mRoom Then
        If bag.Inherit Then
          For i As Integer = 0 To mRoom.Count - 1
            users.Add(mRoom.GetUserInterface(i))
          Next
        End If
      Else
        users.Add(mRoom.GetUserInterface(CType(target, IUser)))
        states = CType(users(0).StateListInterface, StateList)
      End If
      For Each p As KeyValuePair(Of String, Object) In bag.Properties
        If states.Change(p.Key, p.Value, op) OrElse op = StateOperation.Add Then
          For Each user As IUser In users
            Raise(user, p.Key, New StateList(p.Value), op)
          Next
        End If
      Next
    End Sub

    ''' <summary>Every StateManager of the classroom hears the change, on this thread.</summary>
    Private Sub Raise(ByVal user As IUser, ByVal name As String, ByVal state As IStateList, ByVal op As StateOperation)
      Dim managers As StateManager()
      SyncLock mRoom.Managers
        managers = mRoom.Managers.ToArray()
      End SyncLock
      For Each manager As StateManager In managers
        For Each handler As STMUserPropertyChanged In manager.HandlersFor(name)
          handler(mRoom, user, name, state, op)
        Next
      Next
    End Sub

    ''' <summary>The handlers hooked to the name, or to a wildcard above it; each once.</summary>
    Private Function HandlersFor(ByVal name As String) As List(Of STMUserPropertyChanged)
      Dim found As New List(Of STMUserPropertyChanged)
      SyncLock mHooks
        For Each hook As KeyValuePair(Of String, STMUserPropertyChanged) In mHooks
          Dim under As Boolean = hook.Key.EndsWith("/" & Names.Wildcards._Any) AndAlso name.StartsWith(hook.Key.TrimEnd(Names.Wildcards._Any(0)), StringComparison.Ordinal)
          If (hook.Key = name OrElse under) AndAlso Not found.Contains(hook.Value) Then found.Add(hook.Value)
        Next
      End SyncLock
      Return found
    End Function
  End Class
End Namespace
