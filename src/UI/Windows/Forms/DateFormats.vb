Imports VelmeNex.StrataFrame.Tools
Namespace UI.Windows.Forms
''' <summary>
''' This enumeration determines the three elements that make up a 
''' DateControl, which are segments, separators, and rules.
''' </summary>
''' <remarks>
'''     This enumeration determines the three elements that make up a 
''' DateControl, which are segments, separators, and rules.
''' 
''' Segments: Month, Day, Year
''' Separators: '/', '-'
''' Rules: Day can not be larger than 31
'''        Month can not be larger than 12
''' </remarks>
Public Enum DateFormats
    <EnumDisplayValue("MM/dd/yyyy")>  MonthDayYear
    <EnumDisplayValue("dd/MM/yyyy")>  DayMonthYear
    <EnumDisplayValue("yyyy/MM/dd")>  YearMonthDay
    ''' <summary>
    ''' Pinned at 100, away from the formats' 0 to 2, so formats added after YearMonthDay do not
    ''' collide with it.
    ''' </summary>
    [Default] = 100
End Enum
End Namespace
