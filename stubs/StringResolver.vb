' STAND-IN for the program's resolver of the strings that it hides from a reader. It decodes
' nothing: every id gives String.Empty, which each caller can use as it is (as a key, a text,
' and as a culture name, where it stands for the invariant culture).
Public NotInheritable Class StringResolver
  Public Shared Function DecodeString(ByVal id As Integer) As String
    Return String.Empty
  End Function
End Class
