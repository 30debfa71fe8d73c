Namespace UI.Windows.Forms

	Partial Class SyntaxEditorLineNumbers
		Inherits StrataUserControlBase

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				Try
					RemoveEditorHandlers()
				Catch ex As Exception
				End Try
			End If

			MyBase.Dispose(disposing)
		End Sub

		Private Sub InitializeComponent()
			SuspendLayout()
			'
			'SyntaxEditorLineNumbers
			'
			Name = "SyntaxEditorLineNumbers"
			Size = New System.Drawing.Size(31, 215)
			ResumeLayout(False)

		End Sub

	End Class

End Namespace
