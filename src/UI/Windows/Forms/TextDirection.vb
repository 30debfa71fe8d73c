Namespace UI.Windows.Forms
''' <summary>
''' Enumerated value used to describe the focus activity needed.
''' </summary>
''' <remarks>
''' </remarks>
'''
Public Enum TextDirection
  LeftOneCharacter
  RightOneCharacter
  [Home]
  ''' <summary>
  ''' Bracketed because End is a Visual Basic keyword.
  ''' </summary>
  [End]
  Up
  Down
  LeftOneWord
  RightOneWord
End Enum
End Namespace
