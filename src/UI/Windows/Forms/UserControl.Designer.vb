Namespace UI.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class UserControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Dispose of the component.
    ''' </summary>
    ''' <param name="disposing"></param>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            Me._ObjectsToInit.Clear()
            Me._PreInitObjects.Clear()
            If Me.AutoManageBOTranslations Then
                BusinessObjectTranslator.UnTranslateBusinessObjects(Me._BOTranslations, CType(Me.ParentContainer, System.Windows.Forms.ContainerControl), Me)
            End If
        End If
        If disposing Then
            ' dispose of any references we have to dispose of here
            _ParentContainer = Nothing
            _TranslationObject = Nothing

        End If
        If disposing Then
            If Not components Is Nothing Then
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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    End Sub

End Class

End Namespace
