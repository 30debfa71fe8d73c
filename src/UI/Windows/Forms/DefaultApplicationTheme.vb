' A designer-placed component that exposes the application's ApplicationTheme settings (theme,
' glass opacity and refracted-light opacity) as editable properties without keeping its own copy
' of them. Each setter writes straight through to ApplicationTheme and then calls RedrawControls.
' RedrawControls gets the root control from SynchronizingObject and invalidates it and every
' descendant so that theme-aware controls repaint. At design time, SynchronizingObject is found
' lazily from the designer host's root component. At run time it stays Nothing unless it is
' assigned, and then changes repaint nothing.
Imports System.Drawing
Imports System.ComponentModel

Namespace UI.Windows.Forms

    <ToolboxBitmap(GetType(IconFinder), "DefaultApplicationTheme.bmp")> _
    Public Class DefaultApplicationTheme
        Inherits Component

#Region " Component Designer generated code "

        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Sub New(ByVal Container As System.ComponentModel.IContainer)
            ' MyClass.New runs the parameterless constructor first, so InitializeComponent has
            ' created the components container before this instance is added to the designer's
            ' container.
            MyClass.New()

            'Required for Windows.Forms Class Composition Designer support
            Container.Add(Me)
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Sub New()
            MyBase.New()

            'This call is required by the Component Designer.
            InitializeComponent()
        End Sub

        'Component overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            ' Only an explicit Dispose call (disposing True) releases the child container; the
            ' base class is always notified.
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Component Designer
        Private components As System.ComponentModel.IContainer

        'NOTE: The following procedure is required by the Component Designer
        'It can be modified using the Component Designer.
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            components = New System.ComponentModel.Container()
        End Sub

#End Region

        <Category("StrataFrame: Framework"), Description("The color scheme and settings that will be used within application when rendering controls that support themes.")> _
        <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Theme() As ApplicationThemeName
            Get
                ' The value lives in ApplicationTheme, so every instance of this component reads
                ' and writes the same setting.
                Return ApplicationTheme.Theme
            End Get
            Set(ByVal value As ApplicationThemeName)
                ApplicationTheme.Theme = value
                ' Repaint happens after the assignment so controls draw with the new theme.
                RedrawControls()
            End Set
        End Property

        <Category("StrataFrame: Framework"), Description("Determines the opacity to which the glass is rendered (0 to 100).")> _
        <DefaultValue(75)> _
        Public Property GlassOpacityPercent() As Integer
            Get
                Return ApplicationTheme.GlassOpacityPercent
            End Get
            Set(ByVal value As Integer)
                ' Values outside 0 to 100 are ignored without an exception. For example, 150
                ' leaves the old value in place and triggers no repaint.
                If (value >= 0 AndAlso value <= 100) Then
                    ApplicationTheme.GlassOpacityPercent = value
                    RedrawControls()
                End If
            End Set
        End Property

        <Category("StrataFrame: Framework"), Description("Determines the opacity to which the refracted light is rendered (0 to 100).")> _
        <DefaultValue(75)> _
            Public Property RefractedLightOpacityPercent() As Integer
            Get
                Return ApplicationTheme.RefractedLightOpacityPercent
            End Get
            Set(ByVal value As Integer)
                If (value >= 0 AndAlso value <= 100) Then
                    ApplicationTheme.RefractedLightOpacityPercent = value
                    RedrawControls()
                End If
            End Set
        End Property

        'Holds the object we perform invocations on
        Private _SyncObject As System.ComponentModel.ISynchronizeInvoke

        'Standard method to try and recover the root form
        <Browsable(False), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property SynchronizingObject() As System.ComponentModel.ISynchronizeInvoke
            Get
                ' The lookup runs only while _SyncObject is Nothing and the component is in design
                ' mode. A failed lookup leaves it Nothing, so the next Get tries again.
                Try
                    If _SyncObject Is Nothing Then
                        If DesignMode Then
                            Dim designerHostService As System.ComponentModel.Design.IDesignerHost = DirectCast(Me.GetService(GetType(System.ComponentModel.Design.IDesignerHost)), System.ComponentModel.Design.IDesignerHost)
                            If Not designerHostService Is Nothing Then
                                Try
                                    ' DirectCast throws when the root component does not implement
                                    ' ISynchronizeInvoke. That exception is swallowed, leaving
                                    ' _SyncObject as Nothing.
                                    _SyncObject = DirectCast(designerHostService.RootComponent, System.ComponentModel.ISynchronizeInvoke)
                                Catch ex As Exception
                                End Try
                            End If
                        End If
                    End If
                Catch ex As Exception
                End Try
                Return _SyncObject
            End Get
            Set(ByVal value As System.ComponentModel.ISynchronizeInvoke)
                ' An explicit value skips the design-time lookup; assigning Nothing lets the
                ' lookup run again on the next Get.
                _SyncObject = value
            End Set
        End Property

#Region " Private Methods "

        Private Function ShouldSerializeThemeColor() As Boolean
            ' Returns True whenever the theme is not the enum member with value 0.
            Return (ApplicationTheme.Theme <> 0)
        End Function

        Private Sub ResetThemeColor()
            ' Writes the shared setting directly, so no repaint follows.
            ApplicationTheme.Theme = 0
        End Sub

        Private Sub RedrawControls()
            ' This reads SynchronizingObject, so the design-time lookup of the root form applies.
            ' While it is Nothing, changes repaint nothing.
            Dim syncObject As System.ComponentModel.ISynchronizeInvoke = SynchronizingObject
            If syncObject IsNot Nothing Then
                Try
                    ' If the object is not a Control, the cast throws and is swallowed, so nothing is
                    ' repainted.
                    InvalidateControl(DirectCast(syncObject, Control))
                Catch ex As Exception

                End Try
            End If
        End Sub

        Private Sub InvalidateControl(ByVal Item As Control)

            Try
                ' Each call catches its own exceptions, so a failure inside one child's subtree
                ' stops only that subtree while the parent's loop continues with the next sibling.
                Item.Invalidate()

                For Each Child As Control In Item.Controls
                    ' Recursion walks the control tree depth first; its depth equals the nesting
                    ' depth of the controls.
                    Call InvalidateControl(Child)
                Next

            Catch ex As Exception

            End Try
        End Sub

#End Region

    End Class

End Namespace
