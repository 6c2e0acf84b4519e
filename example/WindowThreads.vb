' Lets PollQuery's windows, each modal on a thread of its own, run side by side in one process
' under Mono, as they do on Windows. Mono is changed with Lib.Harmony where it differs:
' - libgdiplus lays out text through Pango, and Mono's controls keep caches of their own, neither
'   safe to use from two threads at once: windows drawn at the same moment crash the process.
'   Each method of Graphics, Font and FontFamily, each painting of a control, each layout of a
'   TextBox's text and each change to a window's area to repaint (which any window's thread may
'   make, as it reads the display's events) take one lock in turn (a thread waits for it at most
'   2 seconds).
' - a modal dialog disables every window of the process, where Windows disables only the windows
'   of the dialog's own thread: the teacher's window could not be used while a poll window is
'   open. ShowDialog disables only its own thread's forms, the modal loop's second pass over all
'   windows is skipped, and a form closes even while another thread's modal form is the active one.
' - the window threads share one wake-up pipe, and a thread can sleep through a call queued for
'   it (a Close, a new title): each form gets a timer when it loads, so its thread looks at its
'   queue at least every 100 ms. Which thread a form is on is noted then too, as Mono's own
'   answer is wrong while windows are being created on several threads at once.
' Mono's TextBox layout, and its first reading of a form's resources, also fail now and then when
' several windows work at once: as a host does, an exception on a window's thread is written out
' and the window goes on, and PollForm's resources are read once before any window opens.
Imports System.Drawing
Imports System.Reflection
Imports System.Reflection.Emit
Imports System.Threading
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports HarmonyLib

Public Module WindowThreads
  Private ReadOnly Gate As New Object
  Private ReadOnly LoadedOn As New System.Runtime.CompilerServices.ConditionalWeakTable(Of Control, Thread)
  Private installed As Boolean

  Public Sub Install()
    If installed Then Exit Sub
    installed = True
    Dim patcher As New Harmony("PollQuery.WindowThreads")
    Dim enter As New HarmonyMethod(Hook("Enter"))
    Dim leave As New HarmonyMethod(Hook("Leave"))
    Const members As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.DeclaredOnly
    For Each t As Type In {GetType(Graphics), GetType(Font), GetType(FontFamily)}
      For Each m As MethodBase In t.GetMethods(members Or BindingFlags.Static).Cast(Of MethodBase)().Concat(t.GetConstructors(members))
        If m.GetMethodBody() IsNot Nothing AndAlso Not m.IsGenericMethodDefinition Then patcher.Patch(m, prefix:=enter, finalizer:=leave)
      Next
    Next
    patcher.Patch(AccessTools.Method(GetType(Control), "WmPaint"), prefix:=enter, finalizer:=leave)
    For Each m As MethodInfo In AccessTools.GetDeclaredMethods(AccessTools.TypeByName("System.Windows.Forms.Hwnd")).Where(Function(h) h.Name.Contains("Invalid"))
      patcher.Patch(m, prefix:=enter, finalizer:=leave)
    Next
    patcher.Patch(AccessTools.Method(AccessTools.TypeByName("System.Windows.Forms.Document"), "RecalculateDocument", {GetType(Graphics), GetType(Integer), GetType(Integer), GetType(Boolean)}), prefix:=enter, finalizer:=leave)
    patcher.Patch(GetType(Form).GetMethod("ShowDialog", {GetType(IWin32Window)}), transpiler:=New HarmonyMethod(Hook("OwnThreadOnly")))
    patcher.Patch(AccessTools.Method(GetType(Form), "WmClose"), transpiler:=New HarmonyMethod(Hook("ActiveHereOnly")))
    patcher.Patch(GetType(Application).GetMethod("DisableFormsForModalLoop", BindingFlags.NonPublic Or BindingFlags.Static), prefix:=New HarmonyMethod(Hook("Skip")))
    patcher.Patch(GetType(Form).GetMethod("OnLoad", BindingFlags.NonPublic Or BindingFlags.Instance), postfix:=New HarmonyMethod(Hook("Loaded")))
    AddHandler Application.ThreadException, Sub(sender, e) Console.Error.WriteLine(e.Exception)
    Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(PollQuery.PollForm))
    resources.GetObject("$this.Icon")
  End Sub

  Private Function Hook(ByVal name As String) As MethodInfo
    Return GetType(WindowThreads).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Static)
  End Function

  Private Sub Enter(ByRef __state As Boolean)
    __state = Monitor.TryEnter(Gate, 2000)
  End Sub

  Private Function Leave(ByVal __state As Boolean, ByVal __exception As Exception) As Exception
    If __state Then Monitor.Exit(Gate)
    Return __exception
  End Function

  ''' <summary>ShowDialog's pass over the open forms disables only the other forms of the dialog's thread.</summary>
  Private Function OwnThreadOnly(ByVal instructions As IEnumerable(Of CodeInstruction)) As IEnumerable(Of CodeInstruction)
    Dim code As List(Of CodeInstruction) = instructions.ToList()
    Dim pass As Integer = code.FindIndex(Function(i) i.Calls(AccessTools.PropertyGetter(GetType(Application), "OpenForms")))
    Dim check As Integer = code.FindIndex(pass, Function(i) i.Calls(AccessTools.PropertyGetter(GetType(Control), "Enabled")))
    code(check).opcode = OpCodes.Call
    code(check).operand = Hook("EnabledHere")
    code.Insert(check, New CodeInstruction(OpCodes.Ldarg_0))
    Return code
  End Function

  ''' <summary>In WmClose, the active form counts only on its own thread.</summary>
  Private Function ActiveHereOnly(ByVal instructions As IEnumerable(Of CodeInstruction)) As IEnumerable(Of CodeInstruction)
    Dim active As MethodInfo = AccessTools.PropertyGetter(GetType(Form), "ActiveForm")
    Return instructions.Select(Function(i) If(i.Calls(active), New CodeInstruction(OpCodes.Call, Hook("ActiveHere")).MoveLabelsFrom(i), i))
  End Function

  Private Function ActiveHere() As Form
    Dim active As Form = Form.ActiveForm
    If active IsNot Nothing AndAlso Not Here(active) Then Return Nothing
    Return active
  End Function

  Private Function EnabledHere(ByVal form As Control, ByVal dialog As Form) As Boolean
    Return form IsNot dialog AndAlso form.Enabled AndAlso Here(form)
  End Function

  ''' <summary>Whether the form was loaded on this thread.</summary>
  Private Function Here(ByVal form As Control) As Boolean
    Dim thread As Thread = Nothing
    Return LoadedOn.TryGetValue(form, thread) AndAlso thread Is Thread.CurrentThread
  End Function

  ''' <summary>A form that loads is noted as its thread's, and gets the timer that keeps its thread awake.</summary>
  Private Sub Loaded(ByVal __instance As Form)
    LoadedOn.Remove(__instance)
    LoadedOn.Add(__instance, Thread.CurrentThread)
    Dim awake As New System.Windows.Forms.Timer With {.Interval = 100, .Enabled = True}
    AddHandler __instance.FormClosed, Sub() awake.Dispose()
  End Sub

  Private Function Skip() As Boolean
    Return False
  End Function
End Module
