Namespace UI.Windows.Forms
''' <summary>
''' An enumeration of the different date elements of a DateControl.
''' </summary>
''' <remarks>
''' <para>
''' <see cref="Month"/>, <see cref="Day"/>, and <see cref="Year"/> are
''' elements considered date segments, and with our DateChanging Event we
''' allow programmers to tell us mmm how each segment is valid or invalid. There 
''' ARE basic validations within the code to turn the segments green or red.
''' </para>
''' <para>
''' Segments are capable of significant behaviour pass the normal original
''' validations.:
''' 
''' * AUTO-ADVANCE is supported in the original date control, in brief, this
''' is moving focus to the next segment when the final number of the segment
''' is typed.  
''' <example>
''' <code>
''' In a MM/dd/yyyy (two digit day and month) date control type a '4'
''' would move the focus to the day segment.  If the <see cref="DateDisplayTrimming"/>
''' is set to allow it, typing '4' would place a '04' in the field with 
''' the focus moving to the next segment.
''' 
''' In a two digit format when entering a february date you would 
''' type "02" which would cause the focus to advance.  If it an 
''' auto trimming type of situation you could simply type "2"
''' to achieve the same thing.
''' 
''' This is done on numeric values, but NOT date values.  SO
''' typing '4' in the second example does result in the '04'
''' placed in the appropriate segment of the date control.
''' </code>
''' </example>
''' </para>
''' </remarks>
''' 
Public Enum DateSegment
  ''' <summary>
  ''' The values Month 0, Day 1 and Year 2 do not follow the on-screen order. In dd/MM/yyyy the Day
  ''' segment comes first, so segment position must come from the chosen format.
  ''' </summary>
  Month
  Day
  Year
End Enum
End Namespace
