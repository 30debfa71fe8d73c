#Region "Namespaces"
#End Region

Namespace UI.Windows.Forms
	'''<exclude/>
	<System.ComponentModel.DesignerGenerated()> Partial Class ThemedGroupBox
		Inherits VelmeNex.StrataFrame.UI.StrataUserControlBase

		'System.Windows.Forms.UserControl overrides dispose to clean up the component list.
		<System.Diagnostics.DebuggerNonUserCode()> _
		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			Try
				If disposing Then
					If (Not (_Background Is Nothing)) Then
						_Background.Dispose()
					End If
				End If
			Catch ex As System.Exception
				'Disregard exceptions
			Finally
				_Background = Nothing
			End Try

			If disposing Then
				If Not (components Is Nothing) Then
					Try
						RemoveParentHandlers()
					Catch ex As Exception
						'Disregard exceptions
					End Try
					components.Dispose()
				End If
			End If
			MyBase.Dispose(disposing)
		End Sub

		'Required by the Windows Form Designer

		'NOTE: The following procedure is required by the Component Designer
		'It can be modified using the Component Designer.  Do not modify it
		'using the code editor.
		<System.Diagnostics.DebuggerStepThrough()> _
		        Private Sub InitializeComponent()
			SuspendLayout()
			' 
			' ThemedGroupBox
			' 
			AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
			Name = "ThemedGroupBox"
			Size = New System.Drawing.Size(268, 123)
			ResumeLayout(False)
		End Sub

	End Class
End Namespace
