Namespace Application

	Partial Class ApplicationErrorWindow
		Inherits System.Windows.Forms.Form

		'Form overrides dispose to clean up the component list.
		<System.Diagnostics.DebuggerNonUserCode()> _
		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If Not (components Is Nothing) Then
					components.Dispose()
				End If
			End If
			MyBase.Dispose(disposing)
		End Sub

		'Required by the Windows Form Designer
		Private components As System.ComponentModel.IContainer

		'NOTE: The following procedure is required by the Windows Form Designer
		'It can be modified using the Windows Form Designer.  
		'Do not modify it using the code editor.
		<System.Diagnostics.DebuggerStepThrough()> _
		Private Sub InitializeComponent()
			Me.components = New System.ComponentModel.Container
			Me.GradientFormHeader1 = New VelmeNex.StrataFrame.UI.Windows.Forms.GradientFormHeader(Me.components)
			Me.txtError = New System.Windows.Forms.TextBox
			Me.SuspendLayout()
			'
			'GradientFormHeader1
			'
			Me.GradientFormHeader1.DetailText = "See below for more detail about the error."
			Me.GradientFormHeader1.Dock = System.Windows.Forms.DockStyle.Top
			Me.GradientFormHeader1.HeaderImage = Global.VelmeNex.StrataFrame.My.Resources.Resources.error_48
			Me.GradientFormHeader1.LineColor = System.Drawing.Color.DarkRed
			Me.GradientFormHeader1.Location = New System.Drawing.Point(0, 0)
			Me.GradientFormHeader1.Name = "GradientFormHeader1"
			Me.GradientFormHeader1.ParentContainer = Nothing
			Me.GradientFormHeader1.PrimaryGradient = System.Drawing.Color.Maroon
			Me.GradientFormHeader1.PropertyToLocalize = "Title"
			Me.GradientFormHeader1.SecondaryGradient = System.Drawing.Color.Red
			Me.GradientFormHeader1.Size = New System.Drawing.Size(593, 60)
			Me.GradientFormHeader1.TabIndex = 0
			Me.GradientFormHeader1.TabStop = False
			Me.GradientFormHeader1.ThemeSupport = VelmeNex.StrataFrame.UI.Windows.Forms.ApplicationThemeSupport.Default
			Me.GradientFormHeader1.Title = "Error..."
			'
			'txtError
			'
			Me.txtError.BackColor = System.Drawing.Color.White
			Me.txtError.Dock = System.Windows.Forms.DockStyle.Fill
			Me.txtError.Location = New System.Drawing.Point(0, 60)
			Me.txtError.Multiline = True
			Me.txtError.Name = "txtError"
			Me.txtError.ReadOnly = True
			Me.txtError.ScrollBars = System.Windows.Forms.ScrollBars.Both
			Me.txtError.Size = New System.Drawing.Size(593, 344)
			Me.txtError.TabIndex = 1
			Me.txtError.WordWrap = False
			'
			'ApplicationErrorWindow
			'
			Me.ClientSize = New System.Drawing.Size(593, 404)
			Me.Controls.Add(Me.txtError)
			Me.Controls.Add(Me.GradientFormHeader1)
			Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
			Me.Name = "ApplicationErrorWindow"
			Me.ShowInTaskbar = False
			Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
			Me.Text = Global.Microsoft.VisualBasic.ChrW(160)
			Me.TopMost = True
			Me.ResumeLayout(False)
			Me.PerformLayout()

		End Sub
		Friend WithEvents GradientFormHeader1 As VelmeNex.StrataFrame.UI.Windows.Forms.GradientFormHeader
		Friend WithEvents txtError As System.Windows.Forms.TextBox
	End Class

End Namespace
