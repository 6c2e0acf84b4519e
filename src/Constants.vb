Public Module Constants

#Region "state management constants"
#Region "property names"
  ''' <summary>
  ''' The wildcard hook and the prefix check in OnPropertyChanged both rely on every poll property
  ''' starting with this name.
  ''' </summary>
  Public Const PN_POLLQUERY As String = "PollQuery"
  Public Const PN_POLLQUERY_LANGUAGE As String = "PollQuery/Language"
  Public Const PN_POLLQUERY_TARGET As String = "PollQuery/Target"
  Public Const PN_POLLQUERY_VIEWEXISTS As String = "PollQuery/ViewExists"
  ''' <summary>
  ''' These are the answer letters that get tallied. PollForm tags the i-th answer, in key order,
  ''' with the i-th letter, so the letters run in alphabetical order as the answers' keys do.
  ''' </summary>
  Friend ReservedKeys() As String = New String() {"A", "B", "C", "D", "E", "F", "G", "H", "I", "J"}
#End Region
#End Region

#Region "Colors and fonts"
  Friend DefaultColor As System.Drawing.Color = Color.White
  Friend AccentColor As System.Drawing.Color = System.Drawing.Color.FromArgb(3, 170, 109)
#End Region

End Module
