Namespace UI.Windows.Forms

	<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
	Partial Class UserControl
		Inherits System.Windows.Forms.UserControl

#Region "Component Base Code"

		'UserControl overrides dispose to clean up the component list.
		<System.Diagnostics.DebuggerNonUserCode()> _
		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				_ObjectsToInit.Clear()
				_PreInitObjects.Clear()

				If AutoManageBOTranslations Then
					'Unwire the translations if and only if the translation was automanaged
					BusinessObjectTranslator.UnTranslateBusinessObjects(Me._BOTranslations, Me.ParentContainer, Me)
				End If
			End If
			If disposing Then
				_ParentContainer = Nothing
				_TranslationObject = Nothing
			End If
			If disposing AndAlso Not (components Is Nothing) Then
				components.Dispose()
			End If
			MyBase.Dispose(disposing)
		End Sub

		'Required by the Windows Form Designer

		'NOTE: The following procedure is required by the Windows Form Designer
		'It can be modified using the Windows Form Designer. 
		'Do not modify it using the code editor.
		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
			components = New System.ComponentModel.Container
			Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		End Sub

#End Region

	End Class

End Namespace
