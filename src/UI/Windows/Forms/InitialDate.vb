Namespace UI.Windows.Forms
''' <summary>
''' Enumerated value that is used whenever a date control is initializing.
''' </summary>
''' <remarks>
'''  Enumerated value that is used whenever a date control is initializing.
''' </remarks>
'''
Public Enum InitialDate
  ''' <summary>
  ''' None is 0 and distinct from Empty, so the default is None.
  ''' </summary>
  None
  Empty
  StartOfYear
  StartOfMonth
  Today
  EndOfMonth
  EndOfYear
End Enum
End Namespace
