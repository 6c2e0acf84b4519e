' STAND-IN for the outside CmdButton control, which no registry serves: a plain button with the
' members that PollQuery uses. ButtonMouseClick is raised when the button is clicked.
Imports System.Windows.Forms

Namespace CmdButton
  Public Class CmdButton
    Inherits Button

    Public Event ButtonMouseClick(ByVal sender As Object)

    Public Property ButtonText() As String
      Get
        Return Text
      End Get
      Set(ByVal value As String)
        Text = value
      End Set
    End Property

    Public Property ButtonImageList() As ImageList
      Get
        Return ImageList
      End Get
      Set(ByVal value As ImageList)
        ImageList = value
      End Set
    End Property

    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
      MyBase.OnClick(e)
      RaiseEvent ButtonMouseClick(Me)
    End Sub
  End Class
End Namespace
