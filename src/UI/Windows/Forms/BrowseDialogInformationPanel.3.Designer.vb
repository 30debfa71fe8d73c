Namespace UI.Windows.Forms

	<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
	Partial Class BrowseDialogInformationPanel
		Inherits UserControl

#Region "Dispose"

		<System.Diagnostics.DebuggerNonUserCode()> _
		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
			MyBase.Dispose(disposing)
		End Sub

#End Region

#Region "Component Designer generated code"
		'Required by the Windows Form Designer

		' NOTE: The following procedure is required by the Windows Form Designer
		' It can be modified using the Windows Form Designer.  
		' Do not modify it using the code editor.
		<System.Diagnostics.DebuggerStepThrough()> _
		Private Sub InitializeComponent()
			Me.SuspendLayout()
			'
			'BrowseDialogInformationPanel
			'
			Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
			Me.Name = "BrowseDialogInformationPanel"
			Me.Size = New System.Drawing.Size(251, 359)
			Me.ResumeLayout(False)

		End Sub

#End Region

	End Class

End Namespace
