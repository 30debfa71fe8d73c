Imports System.ComponentModel
Imports VelmeNex.StrataFrame.Business

Namespace UI.Windows.Forms

    ''' <summary>
    ''' This is a component that allows instantiation and launch of a child form without
    ''' having to do any coding.
    ''' </summary>
    <ToolboxBitmapAttribute(GetType(VelmeNex.StrataFrame.IconFinder), "ChildFormDialog.bmp")>
    Public Class ChildFormDialog
        Inherits System.ComponentModel.Component
        Implements IChildFormDialog

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New(ByVal Container As IContainer)
            ' MyClass.New runs this class's parameterless constructor, so InitializeComponent runs
            ' before the component joins the designer container.
            MyClass.New()

            'Required for Windows.Forms Class Composition Designer support
            Container.Add(Me)
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            MyBase.new()

            'This call is required by the Component Designer.
            InitializeComponent()

        End Sub

        'Component overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
        'It can be modified using the Component Designer.  Do not modify it
        'using the code editor.
        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()
            components = New System.ComponentModel.Container()
        End Sub

#Region " Serialization "

        Private Function ShouldSerializeChildForm() As Boolean
            ' An empty type name means no child form is set, so nothing is written to the designer
            ' code.
            Return _ChildForm.Length > 0
        End Function
        Private Sub ResetChildForm()
            _ChildForm = ""
        End Sub

        Private Function ShouldSerializeBusinessObjectTranslations() As Boolean
            Return Me._BusinessObjectTranslations.Count > 0
        End Function
        Private Sub ResetBusinessObjectTranslations()
            Me._BusinessObjectTranslations = New BusinessObjectTranslationCollection
        End Sub

#End Region

#Region " Properties "

        <Category("StrataFrame: Child Form"),
        Description("Collection of translations between source and destination business objects."),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
        Editor("VelmeNex.StrataFrame.Extensibility.ChildFormDialogEditor, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7",
               GetType(System.Drawing.Design.UITypeEditor)),
        System.ComponentModel.TypeConverter("VelmeNex.StrataFrame.Extensibility.BusinessObjectTranslationCollectionConverter, VelmeNex StrataFrame Extensibility, Version=1.8.2026.1, Culture=neutral, PublicKeyToken=99fe9917f71608a7")>
        Public Property BusinessObjectTranslations() As BusinessObjectTranslationCollection
            Get
                Return _BusinessObjectTranslations
            End Get
            Set(ByVal value As BusinessObjectTranslationCollection)
                _BusinessObjectTranslations = value
            End Set
        End Property
        Private _BusinessObjectTranslations As BusinessObjectTranslationCollection = New BusinessObjectTranslationCollection

        ''' <summary>
        ''' Type name of the child form to display
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ChildForm() As String Implements IChildFormDialog.ChildForm
            Get
                Return _ChildForm
            End Get
            Set(ByVal value As String)
                _ChildForm = value
            End Set
        End Property
        Private _ChildForm As String = ""

        <Browsable(False),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property ParentForm() As IContainerControl
            Get
                ' The parent is inferred only in design mode, from the designer's root component,
                ' and only while it is unset. At run time ParentForm must be assigned before
                ' ShowDialog, because the source business objects are read from it by reflection.
                If Me._ParentForm Is Nothing AndAlso Me.DesignMode Then
                    Dim DesignerHost As System.ComponentModel.Design.IDesignerHost
                    DesignerHost = Me.GetService(GetType(System.ComponentModel.Design.IDesignerHost))
                    ' Without a designer host nothing is cached, so the next get tries again.
                    If Not DesignerHost Is Nothing Then
                        Dim RootControl As IContainerControl = TryCast(DesignerHost.RootComponent, IContainerControl)
                        If Not RootControl Is Nothing AndAlso Not RootControl Is Me Then
                            Me._ParentForm = RootControl
                        Else
                            Me._ParentForm = Nothing
                        End If
                    End If
                End If
                Return Me._ParentForm
            End Get
            Set(value As IContainerControl)
                Me._ParentForm = value
            End Set
        End Property
        Private _ParentForm As IContainerControl = Nothing

        Private _BoundControls As New Dictionary(Of BusinessLayer, List(Of IBusinessBindable))

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' Displays the child form defined for the Child Form property
        ''' </summary>
        ''' <returns></returns>
        Public Function ShowDialog() As System.Windows.Forms.DialogResult
            ' An empty argument array makes Activator pick the child form's parameterless
            ' constructor.
            Return Me.ShowDialog(New Object() {})
        End Function
        Public Function ShowDialog(ParamArray Arguments() As Object) As System.Windows.Forms.DialogResult

            Me._BoundControls.Clear()

            Dim FormInstance As BaseForm = CreateForm(Arguments)

            Dim Result As System.Windows.Forms.DialogResult
            ' The call is modal and returns only after the child closes. Meanwhile the child works
            ' on the parent's business objects.
            Result = FormInstance.ShowDialog()

            ' Runs while the child still exists and before it is disposed. It detaches each
            ' borrowed parent object from the child and clears the copied bound controls and
            ' pushed events that CreateForm set up.
            RemoveParentReferences(FormInstance)

            'dispose it properly.
            FormInstance.Close()
            FormInstance.Dispose()

            Return Result
        End Function

        ''' <summary>
        ''' Creates an instance of the child form object contained within this object
        ''' </summary>
        ''' <param name="Arguments"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function CreateForm(ParamArray Arguments() As Object) As BaseForm
            ' Arguments must match a public constructor of the named type, and the type must
            ' derive from BaseForm, or creation throws.
            Dim FormInstance As BaseForm = DirectCast(Activator.CreateInstance(Tools.Common.GetTypeFromReferencedAssemblies(Me._ChildForm), Arguments), BaseForm)

            'This prevents the form from 'attempting' to be closed when there is only
            'a single form being opened.  This is a child form - so it should
            'not set this flag.
            FormInstance.IsChildForm = True

            'loop this to handle multiple form copies...
            For Each BusinessObjectTranslation As BusinessObjectTranslationItem In Me._BusinessObjectTranslations

                'raw Business Obj objects.
                Dim SourceBusinessObjectName As String
                Dim DestinationBusinessObjectName As String
                Dim SourceBusinessObject As BusinessLayer
                Dim DestinationBusinessObject As BusinessLayer

                'This is the object Translation from properties.
                'dont clone because the child form tool strip does not get all the controls copied.
                SourceBusinessObjectName = BusinessObjectTranslation.SourceBusinessObject.Split("."c)(BusinessObjectTranslation.SourceBusinessObject.Split("."c).Length - 1)
                ' Only the last dotted segment is kept as the field name: "Orders.ordersBO1" gives
                ' "ordersBO1". A name without dots is used whole.
                DestinationBusinessObjectName = BusinessObjectTranslation.DestinationBusinessObject.Split("."c)(BusinessObjectTranslation.DestinationBusinessObject.Split("."c).Length - 1)

                'get the raw business objects.
                SourceBusinessObject = GetBusinessObject(Me._ParentForm, SourceBusinessObjectName)
                ' The source comes from the parent form and the destination from the new child.
                ' For each translation, one parent object replaces one of the child's own.
                DestinationBusinessObject = GetBusinessObject(FormInstance, DestinationBusinessObjectName)

                ' Bound controls and events are moved onto the parent's object before the child's
                ' object is disposed below.
                SourceBusinessObject.CopyBoundControlsFrom(DestinationBusinessObject)
                SourceBusinessObject.PushEventsFrom(DestinationBusinessObject)

                'Need to repoint the child forms PBO if it is currently pointing to the destination business object.
                If FormInstance.PrimaryBusinessObject Is DestinationBusinessObject Then FormInstance.PrimaryBusinessObject = SourceBusinessObject

                'this sets the name of the parent form's business object.
                SetBusinessObjectReference(FormInstance, SourceBusinessObject, DestinationBusinessObjectName)

                'instead of removing the object, we must increment the ignore count.
                SourceBusinessObject.IncrementIgnoreDispose()
                ' The child's own object leaves the child's list before it is disposed, and the
                ' parent's object takes its place.
                FormInstance.RemoveBusinessObject(DestinationBusinessObject)
                FormInstance.AddBusinessObject(SourceBusinessObject, False)

                'destroy the raw object...
                DestinationBusinessObject.Dispose()

                SourceBusinessObject.Refresh()

            Next

            Return FormInstance
        End Function

        ''' <summary>
        ''' Removes the parent form references and the parent forms handler types
        ''' </summary>
        ''' <param name="ChildForm"></param>
        ''' <remarks></remarks>
        Private Sub RemoveParentReferences(ByVal ChildForm As BaseForm)

            ' Looks up the same source objects that CreateForm did, so ParentForm must still be
            ' the form used there.
            For Each BusinessObjectTranslation As BusinessObjectTranslationItem In Me._BusinessObjectTranslations

                'raw Business Obj objects.
                Dim SourceBusinessObjectName As String
                Dim DestinationBusinessObjectName As String
                Dim SourceBusinessObject As BusinessLayer

                'This is the object Translation from properties.
                SourceBusinessObjectName = BusinessObjectTranslation.SourceBusinessObject.Split("."c)(BusinessObjectTranslation.SourceBusinessObject.Split("."c).Length - 1)
                DestinationBusinessObjectName = BusinessObjectTranslation.DestinationBusinessObject.Split("."c)(BusinessObjectTranslation.DestinationBusinessObject.Split("."c).Length - 1)

                'get the raw business object.
                SourceBusinessObject = GetBusinessObject(Me._ParentForm, SourceBusinessObjectName)

                'remove the business object from the child...
                ChildForm.RemoveBusinessObject(SourceBusinessObject, False)
                'clear out all the mapped controls.
                SourceBusinessObject.ClearAllCopiedBoundControls()
                'remove all the events that the child handled.
                SourceBusinessObject.PopEvents()

            Next

        End Sub

        ''' <summary>
        ''' Returns a reference to a form's Business Object
        ''' </summary>
        ''' <param name="ParentControl"></param>
        ''' <param name="BusinessObjectName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetBusinessObject(ByVal ParentControl As IContainerControl, ByVal BusinessObjectName As String) As BusinessLayer
            Dim BusinessObjectFieldInfo As Reflection.FieldInfo

            ' A VB WithEvents field Name is stored in a hidden field _Name, so that name is tried
            ' first, then the plain field name. Only non-public instance fields are searched, and
            ' private fields declared on a base class are not found.
            BusinessObjectFieldInfo = ParentControl.GetType.GetField("_" & BusinessObjectName, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            If (BusinessObjectFieldInfo Is Nothing) Then BusinessObjectFieldInfo = ParentControl.GetType.GetField(BusinessObjectName, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)

            ' A translation that names a field which no longer exists fails here.
            If (BusinessObjectFieldInfo Is Nothing) Then Throw New BusinessLayerException("The business object [" & BusinessObjectName & "] could not be located.  It is most likely this object was deleted or renamed.")
            Return CType(BusinessObjectFieldInfo.GetValue(ParentControl), BusinessLayer)
        End Function

        ''' <summary>
        ''' Sets a reference to a form's Business Object
        ''' </summary>
        ''' <param name="ParentControl"></param>
        ''' <param name="SourceBusinessObject"></param>
        ''' <param name="DestinationBusinessObjectName"></param>
        ''' <remarks></remarks>
        Private Sub SetBusinessObjectReference(ByVal ParentControl As BaseForm, ByVal SourceBusinessObject As BusinessLayer, ByVal DestinationBusinessObjectName As String)
            Dim BusinessObjectFieldInfo As Reflection.FieldInfo

            BusinessObjectFieldInfo = ParentControl.GetType.GetField("_" & DestinationBusinessObjectName, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            If (BusinessObjectFieldInfo Is Nothing) Then BusinessObjectFieldInfo = ParentControl.GetType.GetField(DestinationBusinessObjectName, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)

            If (BusinessObjectFieldInfo Is Nothing) Then Throw New BusinessLayerException("The business object [" & DestinationBusinessObjectName & "] could not be located.  It is most likely this object was deleted or renamed.")
            ' Writing the field directly does not run a WithEvents property setter, so this
            ' assignment does not rewire Handles clauses in the child.
            BusinessObjectFieldInfo.SetValue(ParentControl, SourceBusinessObject)

        End Sub

#End Region

    End Class

End Namespace
