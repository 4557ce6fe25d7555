''' <summary>
''' Paired on/off font flags for strikeout and underline; each uses 0 for off and 1 for on.
''' </summary>
Public Enum Strikeout_State
  S_OFF = 0
  S_ON = 1
End Enum
Public Enum Underline_State
  S_OFF = 0
  S_ON = 1
End Enum
