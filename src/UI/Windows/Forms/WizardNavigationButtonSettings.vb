' Holds the width, caption, localization key and tab-stop flag of one wizard navigation button and
' announces every edit through a single PropertyValueChanged event. The string constructors parse
' their width and tab-stop arguments, and a type converter in another assembly is attached by type
' name for designer use.
Imports System.ComponentModel
Imports System.Drawing.Design

Namespace UI.Windows.Forms
	<TypeConverter("VelmeNex.StrataFrame.Extensibility.WizardNavigationButtonSettingsConverter, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7")>
	Public Class WizardNavigationButtonSettings
		''' <summary>
		''' The default of 75 equals the DefaultValue on ButtonWidth, so an untouched width is not
		''' serialized by the designer.
		''' </summary>
		Dim _ButtonWidth As Integer = 75
		Dim _ButtonText As String = ""
		Dim _ButtonLocalizationKey As String = ""
		Dim _ButtonTabStop As Boolean = True
		Public Sub New()

		End Sub
		''' <summary>
		''' Integer.Parse throws FormatException on a non-numeric width. Example: New("90", "Next",
		''' "") gives a width of 90 and keeps the default tab stop of True.
		''' </summary>
		Public Sub New(Width As String, Text As String, LocalizationKey As String)
			_ButtonWidth = Integer.Parse(Width)
			_ButtonText = Text
			_ButtonLocalizationKey = LocalizationKey
		End Sub
		Public Sub New(Width As String, Text As String, LocalizationKey As String, TabStop As String)
			_ButtonWidth = Integer.Parse(Width)
			_ButtonText = Text
			_ButtonLocalizationKey = LocalizationKey
			' Boolean.Parse accepts True or False in any letter case and throws on anything else.
			_ButtonTabStop = Boolean.Parse(TabStop)
		End Sub
		Public Sub New(Width As String, Text As String)
			_ButtonWidth = Integer.Parse(Width)
			_ButtonText = Text
			_ButtonLocalizationKey = ""
		End Sub
		<DefaultValue(True),
		Description("Determines if the button will be a stop in when tabbing through the controls.")>
		Public Property ButtonTabStop As Boolean
			Get
				Return _ButtonTabStop
			End Get
			Set(value As Boolean)
				_ButtonTabStop = value
				' Raised on every set, even when the value is unchanged; the event carries no
				' arguments, so a listener cannot tell which of the four properties changed.
				RaiseEvent PropertyValueChanged()
			End Set
		End Property
		<DefaultValue(75),
		Description("The width of the button.")>
		Public Property ButtonWidth As Integer
			Get
				Return _ButtonWidth
			End Get
			Set(value As Integer)
				_ButtonWidth = value
				RaiseEvent PropertyValueChanged()
			End Set
		End Property
		<DefaultValue(""),
		Description("The caption placed on the button.  This value is over-written when using a localization key.")>
		Public Property ButtonText As String
			Get
				Return _ButtonText
			End Get
			Set(value As String)
				_ButtonText = value
				RaiseEvent PropertyValueChanged()
			End Set
		End Property
		<DefaultValue(""),
		Description("The localization key used to load the caption for the button."),
		Editor("VelmeNex.StrataFrame.Extensibility.LocalizationTypeEditor, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7", GetType(UITypeEditor))>
		Public Property ButtonLocalizationKey As String
			Get
				Return _ButtonLocalizationKey
			End Get
			Set(value As String)
				_ButtonLocalizationKey = value
				RaiseEvent PropertyValueChanged()
			End Set
		End Property

		Public Event PropertyValueChanged()
	End Class
End Namespace
