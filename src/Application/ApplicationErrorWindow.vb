' Displays an exception: its message titles the header and its formatted details fill the text
' box.
Namespace Application
	''' <summary>
	''' Provides a simple error window
	''' </summary>
	Public Class ApplicationErrorWindow

		<System.Diagnostics.DebuggerNonUserCode()> _
		Public Sub New(ByVal Ex As Exception)
			InitializeComponent()
			GradientFormHeader1.Title = Ex.Message
			txtError.Text = StrataFrame.Tools.Exceptions.CreateExceptionDetails(Ex)
			' Courier New is monospaced, keeping detail columns aligned.
			txtError.Font = New Font("Courier New", 8.0!, FontStyle.Regular, GraphicsUnit.Point)
			Media.SystemSounds.Hand.Play()
		End Sub
	End Class

End Namespace
