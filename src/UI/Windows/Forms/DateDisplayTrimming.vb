Imports VelmeNex.StrataFrame.Tools
Namespace UI.Windows.Forms
''' <summary>
''' Set of values that determine how or when a date control will
''' trim zero values when the accompanying element loses focus.
''' </summary>
''' <remarks>
''' The assumption of this enumeration is that the we are trimming
''' zeros AND by default the date control displays in a two digit
''' process.
''' 
''' This enumeration can control this trimming.
''' </remarks>
Public Enum DateDisplayTrimming
    ''' <summary>
    ''' Implicit values run 0 to 2, so NeverTrimNonEssentialZeros is the default. The
    ''' EnumDisplayValue text is separate from the numeric value.
    ''' </summary>
    <EnumDisplayValue("Never Trim Non-Essential Zeros")>
    NeverTrimNonEssentialZeros
    <EnumDisplayValue("Always Trim Non-Essential Zeros")>
    AlwaysTrimNonEssentialZeros
    <EnumDisplayValue("Trim Non-Essential Zeros When Not in Control")>
    TrimNonEssentialZerosWhenNoFocus
End Enum
End Namespace
